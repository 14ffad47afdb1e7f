Imports Act.Framework
Imports Act.UI
Imports System


''' <summary>
''' Represents a Act! TabPage.
''' </summary>
Public Class LayoutTabPage

    ''' <summary>
    ''' Current Act! view.
    ''' </summary>

    Private cControl As ContainerControl = Plugin.ACTAPP.CurrentView
    ''' <summary>
    ''' Encapsulated System.Windows.Forms.TabPage object.
    ''' </summary>
    Private _Tab As TabPage
    ''' <summary>
    ''' Act! view on which the TabPage is found.
    ''' </summary>
    Private _rType As RecordType

    ''' <summary>
    ''' <c>LayoutTabPage</c>'s constructor
    ''' </summary>
    ''' <param name="Tab">TabPage object.</param>
    ''' <param name="rType">Act! view.</param>
    Public Sub New(ByVal Tab As TabPage, ByVal rType As Act.Framework.RecordType)
        _Tab = Tab
        _rType = rType
    End Sub


    ''' <summary>
    ''' <c>LayoutTabPage</c>'s constructor.
    ''' </summary>
    ''' <param name="FullName">Full TabPage Name ('ViewName.TabName').</param>
    ''' <param name="rType">Act! view.</param>
    Public Sub New(ByVal FullName As String, ByVal rType As Act.Framework.RecordType)
        ' FullName must be exactly "View.Tab". A tab name that contains a dot splits into more
        ' parts and is rejected.
        Dim NameParts() As String = FullName.Split(".")

        If NameParts.GetUpperBound(0) <> 1 Then
            Throw New clsLayoutControlsException("Invalid Tab Name.")
        End If

        If NameParts(0) = "Contact" Then
            ' GetTab throws unless the matching detail view is already showing. It returns Nothing
            ' when no tab has that text, so _Tab may be Nothing. The prefix picks the view
            ' searched, but FullName and Type use rType, so the two should agree.
            _Tab = CType(GetTab(NameParts(1), RecordType.Contact), TabPage)
        ElseIf NameParts(0) = "Company" Then
            _Tab = CType(GetTab(NameParts(1), RecordType.Company), TabPage)
        ElseIf NameParts(0) = "Group" Then
            _Tab = CType(GetTab(NameParts(1), RecordType.Group), TabPage)
        Else
            Throw New clsLayoutControlsException("Invalid Tab Name.")
        End If

        _rType = rType
    End Sub

    ''' <summary>
    ''' <c>LayoutTabPage</c>'s constructor
    ''' </summary>
    ''' <param name="rType">Act! view.</param>
    ''' <param name="VirtualTabName">Tab.Name.</param>
    ''' <remarks>Used only in GetTabPages function.</remarks>
    Public Sub New(ByVal rType As Act.Framework.RecordType, ByVal VirtualTabName As String)
        ' This TabPage is detached and has no parent, so Parent returns Nothing for these entries.
        _Tab = New TabPage(VirtualTabName)
        _rType = rType
    End Sub

    ''' <summary>
    ''' Returns TabPage's complete name.
    ''' </summary>
    ''' <returns>Full TabPage Name ('ViewType.TabName').</returns>
    Public ReadOnly Property FullName() As String
        Get
            ' Opportunity, or any other type, falls through the Select, and FullName returns
            ' Nothing.
            Select Case _rType
                Case RecordType.Contact
                    Return "Contact." & _Tab.Text
                Case RecordType.Company
                    Return "Company." & _Tab.Text
                Case RecordType.Group
                    Return "Group." & _Tab.Text

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns current Act! view.
    ''' </summary>
    Public ReadOnly Property Type() As Act.Framework.RecordType
        Get
            Return _rType
        End Get
    End Property

    ''' <summary>
    ''' Returns TabPage's parent object.
    ''' </summary>
    ''' <returns>Parent control.</returns>
    Public ReadOnly Property Parent() As TabControl
        Get
            Return _Tab.Parent
        End Get

    End Property

    ''' <summary>
    ''' Returns TabPage.
    ''' </summary>
    Public ReadOnly Property TabPage() As TabPage
        Get
            Return _Tab
        End Get
    End Property


    ''' <summary>
    ''' Returns TabPage's name.
    ''' </summary>
    ''' <returns>Name of the Tab</returns>
    Public ReadOnly Property Text() As String
        Get
            Return _Tab.Text
        End Get
    End Property

    ''' <summary>
    ''' Returns System.Windows.Forms.TabPage.
    ''' </summary>
    ''' <param name="Text">TabPage's name.</param>
    ''' <param name="ViewType">Act! view.</param>
    ''' <returns>The TabPage found, or Nothing.</returns>
    Private Function GetTab(ByVal Text As String, ByVal ViewType As RecordType) As Object
        Select Case ViewType
            Case RecordType.Contact
                If Plugin.ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
                    Throw New clsLayoutControlsException("Current View is incompatible.")
                End If
            Case RecordType.Company
                If Plugin.ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
                    Throw New clsLayoutControlsException("Current View is incompatible.")
                End If
            Case RecordType.Group
                If Plugin.ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
                    Throw New clsLayoutControlsException("Current View is incompatible.")
                End If
        End Select

        ' cControl is the view that was current when this object was built. It is read by the
        ' field initialiser and not again per call.
        Dim oCtrl As Control
        For Each oCtrl In cControl.Controls
            If oCtrl.Name = "PanelDetail" Then
                ' The walk starts at the child named PanelDetail. GetNextControl then follows tab
                ' order across the whole view, and the first tab page with matching text wins.
                Do
                    If TypeOf oCtrl Is TabPage Then
                        Dim oTab As TabPage = oCtrl
                        If oTab.Text = Text Then
                            GetTab = oTab
                            Exit Function
                        End If
                    End If
                    oCtrl = cControl.GetNextControl(oCtrl, True)
                Loop Until oCtrl Is Nothing
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns all Act! view TabPage's name.
    ''' </summary>
    ''' <param name="ViewType">The Act! view to inspect</param>
    ''' <returns>Arraylist of LayoutTabPage objects.</returns>
    Public Shared Function GetTabPages(ByVal ViewType As Act.Framework.RecordType) As ArrayList
        Dim arTabs As New ArrayList

        Select Case ViewType
            Case RecordType.Contact
                ' The matching detail view is shown first, so CurrentView below holds its tab
                ' pages. This changes what the user sees.
                If Plugin.ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
                    Plugin.ACTAPP.UIContactManager.ShowDetailView()
                End If
            Case RecordType.Company
                If Plugin.ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
                    Plugin.ACTAPP.UICompanyManager.ShowDetailView()
                End If
            Case RecordType.Group
                If Plugin.ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
                    Plugin.ACTAPP.UIGroupManager.ShowDetailView()
                End If

        End Select

        Dim cControl As ContainerControl = Plugin.ACTAPP.CurrentView
        Dim oCtrl As Control
        Dim oTabCtrl As TabControl

        For Each oCtrl In cControl.Controls
            If oCtrl.Name = "PanelDetail" Then
                Do
                    If TypeOf oCtrl Is TabPage Then
                        arTabs.Add(oCtrl)
                        ' Only the parent of the last tab page found is kept, and its Tag is read
                        ' after the walk.
                        oTabCtrl = CType(oCtrl.Parent, TabControl)
                    End If
                    oCtrl = cControl.GetNextControl(oCtrl, True)
                Loop Until oCtrl Is Nothing
                Exit For
            End If
        Next


        If Not oTabCtrl Is Nothing AndAlso Not oTabCtrl.Tag Is Nothing Then
            ' The Tag is read as a comma list with pipe marks removed. Each non-empty name becomes
            ' a detached placeholder, added after the real pages. For example, "|A|,|B|," adds A
            ' and B.
            Dim s() As String = oTabCtrl.Tag.ToString.Replace("|", "").Split(",")
            Dim i As Integer

            For i = 0 To s.GetUpperBound(0)
                If s(i) <> "" Then
                    Dim ltp As New LayoutTabPage(ViewType, s(i))
                    arTabs.Add(ltp.TabPage)
                End If
            Next

        End If


        Return arTabs

    End Function

#Region "   /   Private Enums    /"
    ''' <summary>
    ''' This enumeration defines Act! Views.
    ''' </summary>
    Private Enum RecordType
        ''' <summary>
        ''' Inside this class, unqualified RecordType means this enum. It is compared by number with
        ''' the Act.Framework.RecordType values passed in, so these numbers must match those values.
        ''' </summary>
        Contact = 0
        Company = 1
        Opportunity = 2
        Group = 3
    End Enum
#End Region

End Class
