' Stand-in for the host program's SDK (user-interface side): the main window with its views,
' menus and events, and the detail-view controls whose type names the add-on compares. Only what
' the add-on calls, written from its callers.
Imports System.IO
Imports System.Reflection
Imports Act.Framework
Imports Act.Framework.Database
Imports Act.Framework.MutableEntities

Namespace Act.UI.LayoutDesigner

    Public Class LayoutFileInfo
        Public ReadOnly Property FileName As String

        Public Sub New(ByVal FileName As String)
            Me.FileName = FileName
        End Sub
    End Class

End Namespace

Namespace Act.UI

    Public Interface IPlugin
        Sub OnLoad(ByVal App As ActApplication)
        Sub OnUnLoad()
    End Interface

    Public Class ViewEventArgs
        Inherits EventArgs
        Public ReadOnly Property ViewName As String

        Public Sub New(ByVal ViewName As String)
            Me.ViewName = ViewName
        End Sub
    End Class

    Public Class ApplicationState
        Public Event LayoutLoaded(ByVal layoutfile As LayoutDesigner.LayoutFileInfo)
        Public Property CurrentContact As Contacts.Contact
        Public Property CurrentCompany As Companies.Company
        Public Property CurrentGroup As Groups.Group

        Friend Sub OnLayoutLoaded(ByVal ViewName As String)
            ' This stub passes the view name where the real event gives the layout file's name.
            RaiseEvent LayoutLoaded(New LayoutDesigner.LayoutFileInfo(ViewName))
        End Sub

        Friend Function GetCurrent(ByVal Type As RecordType) As MutableEntity
            Select Case Type
                Case RecordType.Company : Return CurrentCompany
                Case RecordType.Group : Return CurrentGroup
                Case Else : Return CurrentContact
            End Select
        End Function

        Friend Sub SetCurrent(ByVal Entity As MutableEntity)
            If TypeOf Entity Is Companies.Company Then
                CurrentCompany = CType(Entity, Companies.Company)
            ElseIf TypeOf Entity Is Groups.Group Then
                CurrentGroup = CType(Entity, Groups.Group)
            Else
                CurrentContact = CType(Entity, Contacts.Contact)
            End If
        End Sub
    End Class

    ''' <summary>UIContactManager, UICompanyManager and UIGroupManager: each switches to its detail view.</summary>
    Public Class UIRecordManager
        Private ReadOnly _App As ActApplication
        Private ReadOnly _View As String

        Friend Sub New(ByVal App As ActApplication, ByVal View As String)
            _App = App : _View = View
        End Sub

        Public Sub ShowDetailView()
            _App.ShowView(_View)
        End Sub
    End Class

    Public Class MenuToolbarManager
        Private ReadOnly _Menu As MenuStrip

        Friend Sub New(ByVal Menu As MenuStrip)
            _Menu = Menu
        End Sub

        ''' <summary>Every menu command of the main window, those of the sub-menus included.</summary>
        Public ReadOnly Property Items As List(Of ToolStripItem)
            Get
                Dim all As New List(Of ToolStripItem)
                Collect(_Menu.Items, all)
                Return all
            End Get
        End Property

        Private Shared Sub Collect(ByVal Items As ToolStripItemCollection, ByVal All As List(Of ToolStripItem))
            For Each i As ToolStripItem In Items
                All.Add(i)
                If TypeOf i Is ToolStripMenuItem Then Collect(CType(i, ToolStripMenuItem).DropDownItems, All)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The main window: opens the database, loads the plug-ins, logs a user on and shows one view
    ''' at a time, raising the events that plug-ins subscribe to.
    ''' </summary>
    Public Class ActApplication
        Inherits Form

        Public Const ContactDetailView As String = "Act.UI.IContactDetailView"
        Public Const CompanyDetailView As String = "Act.UI.ICompanyDetailView"
        Public Const GroupDetailView As String = "Act.UI.IGroupDetailView"
        Public Const ContactListView As String = "Act.UI.IContactListView"

        Public Event AfterLogon As EventHandler
        Public Event BeforeLogoff As EventHandler
        Public Event CurrentViewChanged As EventHandler
        Public Event ViewLoaded(ByVal sender As Object, ByVal e As ViewEventArgs)
        Public Event CurrentContactChanged As EventHandler
        Public Event CurrentCompanyChanged As EventHandler
        Public Event CurrentGroupChanged As EventHandler
        Public Event CurrentContactListChanged As EventHandler

        Public ReadOnly Property ActFramework As ActFramework
        Public ReadOnly Property ApplicationState As New ApplicationState
        Public ReadOnly Property UIContactManager As UIRecordManager
        Public ReadOnly Property UICompanyManager As UIRecordManager
        Public ReadOnly Property UIGroupManager As UIRecordManager
        Public ReadOnly Property MenuToolbarManager As MenuToolbarManager
        Public ReadOnly Property PADFileToOpen As String
        Public ReadOnly Property CurrentView As Control
        Public ReadOnly Property CurrentViewName As String
        Public ReadOnly Property Plugins As New List(Of IPlugin)

        Private ReadOnly _Views As New Dictionary(Of String, Control)
        Private ReadOnly _ViewHost As New Panel With {.Dock = DockStyle.Fill}
        Private ReadOnly _Status As New Label With {.Dock = DockStyle.Bottom, .Height = 20}

        Public Sub New(ByVal DatabasePath As String)
            ActFramework = New ActFramework(DatabasePath)
            PADFileToOpen = ActFramework.ActDatabase.DatabasePath
            Text = "CRM host stand-in - " & Path.GetFileName(PADFileToOpen)
            ClientSize = New Size(760, 600)
            UIContactManager = New UIRecordManager(Me, ContactDetailView)
            UICompanyManager = New UIRecordManager(Me, CompanyDetailView)
            UIGroupManager = New UIRecordManager(Me, GroupDetailView)

            Dim menu As New MenuStrip
            menu.Items.Add(NewMenu("File", "act-ui://com.act/application/menu/file",
                NewItem("Log on...", "", Sub() Logon(InputBox("Log on name:", Text))),
                NewItem("Log off", "", Sub() Logoff()),
                NewItem("Exit", "", Sub() Close())))
            menu.Items.Add(NewMenu("Edit", "act-ui://com.act/application/menu/edit",
                NewItem("Replace data...", "act-ui://com.act/application/menu/edit/replacedata", Nothing),
                NewItem("Swap data...", "act-ui://com.act/application/menu/edit/swapdata", Nothing),
                NewItem("Copy data...", "act-ui://com.act/application/menu/edit/copydata", Nothing)))
            menu.Items.Add(NewMenu("View", "act-ui://com.act/application/menu/view",
                NewItem("Contacts", "", Sub() ShowView(ContactDetailView)),
                NewItem("Companies", "", Sub() ShowView(CompanyDetailView)),
                NewItem("Groups", "", Sub() ShowView(GroupDetailView)),
                NewItem("Contact List", "", Sub() ShowView(ContactListView))))
            menu.Items.Add(NewMenu("Record", "act-ui://com.act/application/menu/record",
                NewItem("Previous", "", Sub() MoveRecord(-1)),
                NewItem("Next", "", Sub() MoveRecord(1)),
                NewItem("New", "", Sub() NewRecord())))
            menu.Items.Add(NewMenu("Tools", "act-ui://com.act/application/menu/tools"))
            MenuToolbarManager = New MenuToolbarManager(menu)

            Controls.Add(_ViewHost)
            Controls.Add(_Status)
            Controls.Add(menu)
            MainMenuStrip = menu
        End Sub

        Private Shared Function NewMenu(ByVal Text As String, ByVal Name As String, ByVal ParamArray Items() As ToolStripItem) As ToolStripMenuItem
            Dim m As New ToolStripMenuItem(Text) With {.Name = Name}
            m.DropDownItems.AddRange(Items)
            Return m
        End Function

        Private Shared Function NewItem(ByVal Text As String, ByVal Name As String, ByVal Click As System.Action) As ToolStripMenuItem
            Dim m As New ToolStripMenuItem(Text) With {.Name = Name}
            If Click IsNot Nothing Then AddHandler m.Click, Sub() Click()
            Return m
        End Function

        ''' <summary>Loads every IPlugin of the DLLs in Folder and calls its OnLoad.</summary>
        Public Sub LoadPlugins(ByVal Folder As String)
            If Not Directory.Exists(Folder) Then Exit Sub
            For Each f As String In Directory.GetFiles(Folder, "*.dll")
                Dim types() As Type
                Try
                    types = Assembly.LoadFrom(f).GetTypes
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types
                End Try
                For Each t As Type In types
                    If t IsNot Nothing AndAlso Not t.IsAbstract AndAlso GetType(IPlugin).IsAssignableFrom(t) Then
                        Dim p As IPlugin = CType(Activator.CreateInstance(t), IPlugin)
                        p.OnLoad(Me)
                        Plugins.Add(p)
                    End If
                Next
            Next
        End Sub

        ''' <summary>Logs the user on and shows the contact detail view on the user's own record.</summary>
        Public Sub Logon(ByVal LogOn As String)
            Dim u As Users.User = Array.Find(ActFramework.Users.Users, Function(x) String.Equals(x.UserLogOn, LogOn, StringComparison.OrdinalIgnoreCase))
            If u Is Nothing Then Throw New ArgumentException("No such user: " & LogOn)
            If ActFramework.CurrentUser IsNot Nothing Then Logoff()
            ActFramework.CurrentUser = u
            For Each t As RecordType In {RecordType.Contact, RecordType.Company, RecordType.Group}
                Dim records As List(Of MutableEntity) = ActFramework.GetRecords(t)
                ApplicationState.SetCurrent(If(records.Count > 0, records(0), ActFramework.NewEntity(t.ToString.ToLower)))
            Next
            If ActFramework.Contacts.GetMyRecord IsNot Nothing Then ApplicationState.SetCurrent(ActFramework.Contacts.GetMyRecord)
            RaiseEvent AfterLogon(Me, EventArgs.Empty)
            ShowView(ContactDetailView)
            ShowRecord()
        End Sub

        Public Sub Logoff()
            If ActFramework.CurrentUser Is Nothing Then Exit Sub
            SaveCurrent()
            RaiseEvent BeforeLogoff(Me, EventArgs.Empty)
            ActFramework.CurrentUser = Nothing
            ' The views close with the session; the next logon loads their layouts afresh.
            _ViewHost.Controls.Clear() : _Views.Clear()
            _CurrentViewName = Nothing
            _CurrentView = Nothing
            _Status.Text = "Logged off"
        End Sub

        ''' <summary>
        ''' Switches views. The first time a view shows after a logon, its layout loads (ViewLoaded, then
        ''' LayoutLoaded); every switch raises CurrentViewChanged, and entering or leaving the
        ''' contact list raises CurrentContactListChanged.
        ''' </summary>
        Public Sub ShowView(ByVal Name As String)
            If Name = _CurrentViewName Then Exit Sub
            SaveCurrent()
            Dim wasList As Boolean = (_CurrentViewName = ContactListView)
            Dim first As Boolean = Not _Views.ContainsKey(Name)
            If first Then
                Select Case Name
                    Case CompanyDetailView : _Views(Name) = New DetailView(Me, RecordType.Company)
                    Case GroupDetailView : _Views(Name) = New DetailView(Me, RecordType.Group)
                    Case ContactListView : _Views(Name) = New ListViewHost(Me)
                    Case Else : _Views(Name) = New DetailView(Me, RecordType.Contact)
                End Select
            End If
            _ViewHost.Controls.Clear()
            _ViewHost.Controls.Add(_Views(Name))
            _CurrentView = _Views(Name)
            _CurrentViewName = Name
            ShowRecord()
            If first Then
                RaiseEvent ViewLoaded(Me, New ViewEventArgs(Name))
                ApplicationState.OnLayoutLoaded(Name)
            End If
            RaiseEvent CurrentViewChanged(Me, EventArgs.Empty)
            If wasList OrElse Name = ContactListView Then RaiseEvent CurrentContactListChanged(Me, EventArgs.Empty)
        End Sub

        Private ReadOnly Property CurrentRecordType As RecordType
            Get
                Select Case _CurrentViewName
                    Case CompanyDetailView : Return RecordType.Company
                    Case GroupDetailView : Return RecordType.Group
                    Case Else : Return RecordType.Contact
                End Select
            End Get
        End Property

        Public Sub MoveRecord(ByVal Offset As Integer)
            SaveCurrent()
            Dim records As List(Of MutableEntity) = ActFramework.GetRecords(CurrentRecordType)
            If records.Count = 0 Then Exit Sub
            Dim i As Integer = records.IndexOf(ApplicationState.GetCurrent(CurrentRecordType)) + Offset
            SetCurrentRecord(records(Math.Max(0, Math.Min(records.Count - 1, i))))
        End Sub

        Public Sub NewRecord()
            SaveCurrent()
            SetCurrentRecord(ActFramework.NewEntity(CurrentRecordType.ToString.ToLower))
        End Sub

        ''' <summary>Makes Entity the current record of its kind and raises the matching event.</summary>
        Public Sub SetCurrentRecord(ByVal Entity As MutableEntity)
            ApplicationState.SetCurrent(Entity)
            ShowRecord()
            Select Case Entity.RecordType
                Case RecordType.Company : RaiseEvent CurrentCompanyChanged(Me, EventArgs.Empty)
                Case RecordType.Group : RaiseEvent CurrentGroupChanged(Me, EventArgs.Empty)
                Case Else : RaiseEvent CurrentContactChanged(Me, EventArgs.Empty)
            End Select
        End Sub

        Private Sub ShowRecord()
            Dim e As MutableEntity = ApplicationState.GetCurrent(CurrentRecordType)
            If TypeOf _CurrentView Is DetailView AndAlso e IsNot Nothing Then CType(_CurrentView, DetailView).ShowRecord(e)
            _Status.Text = "User: " & If(ActFramework.CurrentUser Is Nothing, "-", ActFramework.CurrentUser.DisplayName) &
                "   View: " & _CurrentViewName & "   Record: " & If(e Is Nothing, "", e.Values.Values.FirstOrDefault) & If(e IsNot Nothing AndAlso e.isNew, " (new)", "")
        End Sub

        ''' <summary>Keeps what the detail view shows in the current record; a new record is added.</summary>
        Private Sub SaveCurrent()
            If Not TypeOf _CurrentView Is DetailView OrElse ActFramework.CurrentUser Is Nothing Then Exit Sub
            Dim e As MutableEntity = ApplicationState.GetCurrent(CurrentRecordType)
            If e Is Nothing Then Exit Sub
            CType(_CurrentView, DetailView).SaveRecord(e)
            If e.isNew Then
                e.isNew = False
                ActFramework.GetRecords(e.RecordType).Add(e)
            End If
        End Sub
    End Class

    ''' <summary>The contact list view: the contacts' names.</summary>
    Friend Class ListViewHost
        Inherits UserControl

        Public Sub New(ByVal App As ActApplication)
            Dock = DockStyle.Fill
            Dim lv As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .Name = "ContactList"}
            lv.Columns.Add("Contact", 300)
            For Each c As MutableEntity In App.ActFramework.GetRecords(RecordType.Contact)
                lv.Items.Add(CType(c, Contacts.Contact).FullName)
            Next
            Controls.Add(lv)
        End Sub
    End Class

    ''' <summary>
    ''' A detail view: PanelDetail holds one control per field (those without a tab at the top, the
    ''' others on the pages of a tab control), the record manager selector, the access control,
    ''' the hierarchy combo box and the find buttons beside the contact's name and company.
    ''' </summary>
    Friend Class DetailView
        Inherits UserControl

        Private ReadOnly _Bound As New Dictionary(Of Control, FieldDescriptor)
        Private ReadOnly _Manager As Control

        Public Sub New(ByVal App As ActApplication, ByVal Type As RecordType)
            Dock = DockStyle.Fill
            Dim panel As New Panel With {.Name = "PanelDetail", .Dock = DockStyle.Fill, .AutoScroll = True}
            Controls.Add(panel)
            Dim tabs As New TabControl With {.Name = "TabControl1"}
            Dim y As Integer = 8

            Select Case Type
                Case RecordType.Company : _Manager = New CompanyRecordManagerSelector
                Case RecordType.Group : _Manager = New GroupRecordManagerSelector
                Case Else : _Manager = New ContactRecordManagerSelector
            End Select
            _Manager.Name = "Record Manager"
            y = Place(panel, "Record Manager", _Manager, y)
            If Type <> RecordType.Company Then
                y = Place(panel, "Access", If(Type = RecordType.Group, New GroupAccessorComposite With {.Name = "Access"}, New ContactAccessorComposite With {.Name = "Access"}), y)
            End If
            If Type <> RecordType.Contact Then
                Dim nav As New ComboBox With {.Name = "NavComboBox"}
                nav.Items.Add("(top level)")
                y = Place(panel, "Hierarchy", nav, y)
            End If

            Dim pageRows As New Dictionary(Of String, Integer)
            For Each f As FieldDescriptor In App.ActFramework.Fields.GetFields(Type)
                Dim c As Control = NewFieldControl(f)
                _Bound(c) = f
                If f.TabName = "" Then
                    y = Place(panel, f.DisplayName, c, y)
                    If f.Name = "TBL_CONTACT.FULLNAME" OrElse f.Name = "TBL_CONTACT.COMPANYNAME" Then
                        panel.Controls.Add(New Button With {.Name = "btnFind" & f.ColumnName, .Text = "...", .Size = New Size(26, c.Height), .Location = New Point(c.Left + c.Width + 2, c.Top)})
                    End If
                Else
                    pageRows(f.TabName) = Place(GetPage(tabs, f.TabName), f.DisplayName, c, If(pageRows.ContainsKey(f.TabName), pageRows(f.TabName), 8))
                End If
            Next

            ' Controls of other add-ons that the layout places on this view.
            For Each p As String() In App.ActFramework.LayoutControls
                If p(1) <> Type.ToString Then Continue For
                Dim t As Type = System.Type.GetType(p(2) & ", " & p(2).Substring(0, p(2).LastIndexOf(".")))
                For Each a As Assembly In AppDomain.CurrentDomain.GetAssemblies
                    If t Is Nothing Then t = a.GetType(p(2))
                Next
                If t Is Nothing Then Continue For
                Dim c As Control = CType(Activator.CreateInstance(t), Control)
                c.Name = p(3)
                c.Text = p(3)
                If p.Length > 4 AndAlso p(4) <> "" Then
                    pageRows(p(4)) = Place(GetPage(tabs, p(4)), p(3), c, If(pageRows.ContainsKey(p(4)), pageRows(p(4)), 8))
                Else
                    y = Place(panel, p(3), c, y)
                End If
            Next

            tabs.Location = New Point(8, y + 8)
            tabs.Size = New Size(700, 240)
            panel.Controls.Add(tabs)
        End Sub

        Private Shared Function GetPage(ByVal Tabs As TabControl, ByVal Name As String) As TabPage
            For Each p As TabPage In Tabs.TabPages
                If p.Text = Name Then Return p
            Next
            Dim page As New TabPage(Name) With {.Name = "Tab" & Name}
            Tabs.TabPages.Add(page)
            Return page
        End Function

        Private Shared Function Place(ByVal Parent As Control, ByVal Caption As String, ByVal c As Control, ByVal y As Integer) As Integer
            Parent.Controls.Add(New Label With {.Text = Caption, .Location = New Point(8, y + 3), .AutoSize = True})
            c.Location = New Point(140, y)
            If c.Width < 200 Then c.Width = 200
            Parent.Controls.Add(c)
            Return y + Math.Max(c.Height, 22) + 6
        End Function

        Private Shared Function NewFieldControl(ByVal f As FieldDescriptor) As Control
            Dim prefix As String = f.RecordType.ToString
            Dim typeName As String
            Select Case f.Kind
                Case FieldKind.Check : typeName = "Act.Framework.ComponentModel." & prefix & "CheckBox"
                Case FieldKind.Memo : typeName = "Act.Framework.ComponentModel." & prefix & "MemoControl"
                Case FieldKind.Picture : typeName = "Act.Framework.ComponentModel." & prefix & "PictureBox"
                Case Else : typeName = "Act.UI.PickList." & If(f.RecordType = RecordType.Contact, "Nu", prefix) & "PickListControl"
            End Select
            Dim c As Control = CType(Activator.CreateInstance(GetType(DetailView).Assembly.GetType(typeName, True, True)), Control)
            c.Name = f.Name
            CType(c, IFieldControl).FieldDescriptor = f
            If f.Kind = FieldKind.Memo OrElse f.Kind = FieldKind.Picture Then c.Height = 44
            Return c
        End Function

        Friend Sub ShowRecord(ByVal Entity As MutableEntity)
            For Each b As KeyValuePair(Of Control, FieldDescriptor) In _Bound
                Dim v As Object = CType(b.Value, MutableEntityFieldDescriptor).GetValue(Entity)
                Select Case b.Value.Kind
                    Case FieldKind.Check : CType(b.Key, CheckBox).Checked = CBool(v)
                    Case FieldKind.Picture : CType(b.Key, PictureBox).Image = CType(v, Image)
                    Case Else : b.Key.Text = CStr(v)
                End Select
            Next
            _Manager.Text = Entity.RecordManager
        End Sub

        Friend Sub SaveRecord(ByVal Entity As MutableEntity)
            For Each b As KeyValuePair(Of Control, FieldDescriptor) In _Bound
                Select Case b.Value.Kind
                    Case FieldKind.Check : Entity.Values(b.Value.Name) = CType(b.Key, CheckBox).Checked.ToString
                    Case FieldKind.Picture
                    Case Else : Entity.Values(b.Value.Name) = b.Key.Text
                End Select
            Next
        End Sub
    End Class

    Public Class ContactRecordManagerSelector
        Inherits ComboBox
    End Class

    Public Class CompanyRecordManagerSelector
        Inherits ComboBox
    End Class

    Public Class GroupRecordManagerSelector
        Inherits ComboBox
    End Class

    ''' <summary>Who may see the record: public or private.</summary>
    Public Class ContactAccessorComposite
        Inherits Panel

        Public Sub New()
            Size = New Size(200, 22)
            Controls.Add(New RadioButton With {.Text = "Public", .Checked = True, .Location = New Point(0, 0), .Width = 80})
            Controls.Add(New RadioButton With {.Text = "Private", .Location = New Point(90, 0), .Width = 80})
        End Sub
    End Class

    Public Class GroupAccessorComposite
        Inherits ContactAccessorComposite
    End Class

End Namespace

Namespace Act.UI

    ''' <summary>A control bound to one field.</summary>
    Friend Interface IFieldControl
        Property FieldDescriptor As FieldDescriptor
    End Interface

End Namespace

Namespace Act.UI.PickList

    Public Class NuPicklistControl
        Inherits ComboBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public ReadOnly Property ContactFieldDescriptor As Contacts.ContactFieldDescriptor
            Get
                Return CType(FieldDescriptor, Contacts.ContactFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class CompanyPickListControl
        Inherits ComboBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public ReadOnly Property CompanyFieldDescriptor As Companies.CompanyFieldDescriptor
            Get
                Return CType(FieldDescriptor, Companies.CompanyFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class GroupPickListControl
        Inherits ComboBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public ReadOnly Property GroupFieldDescriptor As Groups.GroupFieldDescriptor
            Get
                Return CType(FieldDescriptor, Groups.GroupFieldDescriptor)
            End Get
        End Property
    End Class

End Namespace

Namespace Act.Framework.ComponentModel

    Public Class ContactCheckBox
        Inherits CheckBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public ReadOnly Property ContactFieldDescriptor As Contacts.ContactFieldDescriptor
            Get
                Return CType(FieldDescriptor, Contacts.ContactFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class ContactPictureBox
        Inherits PictureBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
            BorderStyle = BorderStyle.FixedSingle
        End Sub
        Public ReadOnly Property ContactFieldDescriptor As Contacts.ContactFieldDescriptor
            Get
                Return CType(FieldDescriptor, Contacts.ContactFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class ContactMemoControl
        Inherits TextBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public Sub New()
            Multiline = True
        End Sub
        Public ReadOnly Property ContactFieldDescriptor As Contacts.ContactFieldDescriptor
            Get
                Return CType(FieldDescriptor, Contacts.ContactFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class CompanyCheckBox
        Inherits CheckBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public ReadOnly Property CompanyFieldDescriptor As Companies.CompanyFieldDescriptor
            Get
                Return CType(FieldDescriptor, Companies.CompanyFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class CompanyPictureBox
        Inherits PictureBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
            BorderStyle = BorderStyle.FixedSingle
        End Sub
        Public ReadOnly Property CompanyFieldDescriptor As Companies.CompanyFieldDescriptor
            Get
                Return CType(FieldDescriptor, Companies.CompanyFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class CompanyMemoControl
        Inherits TextBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public Sub New()
            Multiline = True
        End Sub
        Public ReadOnly Property CompanyFieldDescriptor As Companies.CompanyFieldDescriptor
            Get
                Return CType(FieldDescriptor, Companies.CompanyFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class GroupCheckBox
        Inherits CheckBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public ReadOnly Property GroupFieldDescriptor As Groups.GroupFieldDescriptor
            Get
                Return CType(FieldDescriptor, Groups.GroupFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class GroupPictureBox
        Inherits PictureBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public Sub New()
            SizeMode = PictureBoxSizeMode.Zoom
            BorderStyle = BorderStyle.FixedSingle
        End Sub
        Public ReadOnly Property GroupFieldDescriptor As Groups.GroupFieldDescriptor
            Get
                Return CType(FieldDescriptor, Groups.GroupFieldDescriptor)
            End Get
        End Property
    End Class

    Public Class GroupMemoControl
        Inherits TextBox
        Implements Global.Act.UI.IFieldControl
        Friend Property FieldDescriptor As FieldDescriptor Implements Global.Act.UI.IFieldControl.FieldDescriptor
        Public Sub New()
            Multiline = True
        End Sub
        Public ReadOnly Property GroupFieldDescriptor As Groups.GroupFieldDescriptor
            Get
                Return CType(FieldDescriptor, Groups.GroupFieldDescriptor)
            End Get
        End Property
    End Class

End Namespace
