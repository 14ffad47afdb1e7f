' Wraps a WinForms TabPage from the host application's detail view together with a record type,
' and lists the tab pages of such a view. Tabs are found by taking the control named "PanelDetail"
' and stepping forward in tab order with GetNextControl. The name-based constructor needs the
' matching detail view to be current already and otherwise throws clsLayoutControlsException.
' GetTabPages instead switches to that view itself, and it also adds unparented pages for each
' name listed in the tab control's Tag. FullName produces the same "Type.Text" form that the
' name-based constructor parses.
Imports System.Windows.Forms
Imports Act.Framework

Public Class LayoutTabPage

    ''' <summary>
    ''' Inside this class the unqualified RecordType means this enum, so Act.Framework.RecordType
    ''' values passed in are stored and compared by their numeric value.
    ''' </summary>
    Private Enum RecordType
        Contact = 0
        Company = 1
        Opportunity = 2
        Group = 3
    End Enum

    Private _Tab As TabPage
    Private _rType As RecordType
    ''' <summary>
    ''' Captured when the instance is created, so GetTab searches whichever view was current at that
    ''' moment.
    ''' </summary>
    Private cControl As ContainerControl = CType(Plugin.ACTAPP.CurrentView, ContainerControl)

    Public Sub New(ByVal Tab As TabPage, ByVal rType As Act.Framework.RecordType)
        _Tab = Tab
        _rType = rType
    End Sub

    ''' <summary>
    ''' The name must split into exactly two parts, and only the Contact, Company and Group prefixes
    ''' are accepted. _rType still comes from the rType argument and not from the prefix.
    ''' </summary>
    Public Sub New(ByVal FullName As String, ByVal rType As Act.Framework.RecordType)
        'Create from full name string i.e. Contact.Tab1, Company.Main
        Dim arrL() As String = FullName.Split(".")
        If arrL.GetUpperBound(0) <> 1 Then
            Throw New clsLayoutControlsException("Invalid Tab Name.")
        Else
            If arrL(0) = "Contact" Then
                _Tab = CType(GetTab(arrL(1), RecordType.Contact), TabPage)
            ElseIf arrL(0) = "Company" Then
                _Tab = CType(GetTab(arrL(1), RecordType.Company), TabPage)
            ElseIf arrL(0) = "Group" Then
                _Tab = CType(GetTab(arrL(1), RecordType.Group), TabPage)
            Else
                Throw New clsLayoutControlsException("Invalid Tab Name.")
            End If
            ' No page of the current view has that text.
            If _Tab Is Nothing Then Throw New clsLayoutControlsException("Invalid Tab Name.")
        End If
        _rType = rType
    End Sub

    ''' <summary>
    ''' The new page has no parent, so Parent returns Nothing for a tab built this way.
    ''' </summary>
    Public Sub New(ByVal rType As Act.Framework.RecordType, ByVal VirtualTabName As String)
        _Tab = New TabPage(VirtualTabName)
        _rType = rType
    End Sub

    'Properties
    Public ReadOnly Property FullName() As String
        Get
            ' Any other type, such as Opportunity, reaches no Return, so the property yields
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

    Public ReadOnly Property [Type]() As Act.Framework.RecordType
        Get
            Return _rType
        End Get
    End Property

    Public ReadOnly Property Parent() As TabControl
        Get
            Return CType(_Tab.Parent, TabControl)
        End Get
    End Property

    Public ReadOnly Property TabPage() As TabPage
        Get
            Return _Tab
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return _Tab.Text
        End Get
    End Property

    'Shared Functions
    Private Function GetTab(ByVal Text As String, ByVal ViewType As RecordType) As Object

        ' Throws unless the current view matches the requested type. Opportunity skips this check.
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

        Dim c As Control
        ' Only the first control named "PanelDetail" is used. The walk then runs from it through
        ' the rest of the view's controls until GetNextControl returns Nothing, and the first page
        ' whose Text matches exactly is returned, or Nothing if none does.
        For Each c In cControl.Controls
            If c.Name = "PanelDetail" Then
                Do
                    If TypeOf c Is TabPage Then
                        Dim t As TabPage = CType(c, TabPage)
                        If t.Text = Text Then
                            Return t
                        End If
                    End If
                    c = cControl.GetNextControl(c, True)
                Loop Until c Is Nothing
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Returns plain TabPage objects, not LayoutTabPage instances: the real pages come first, in
    ''' tab order, followed by one unparented page for each non-empty name in the Tag.
    ''' </summary>
    Public Shared Function GetTabPages(ByVal ViewType As Act.Framework.RecordType) As ArrayList
        Dim ar As New ArrayList

        Select Case ViewType
            Case RecordType.Contact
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

        Dim cControl As ContainerControl = CType(Plugin.ACTAPP.CurrentView, ContainerControl)
        Dim c As Control
        Dim tabHeadings As TabControl
        For Each c In cControl.Controls
            If c.Name = "PanelDetail" Then
                Do
                    ' The colon puts both statements in the If body, so tabHeadings ends up as the
                    ' parent of the last page found.
                    If TypeOf c Is TabPage Then ar.Add(c) : tabHeadings = CType(c.Parent, TabControl)
                    c = cControl.GetNextControl(c, True)
                Loop Until c Is Nothing
                Exit For
            End If
        Next

        ' The Tag is read as a comma-separated list of names, and empty entries, such as a
        ' trailing comma, are skipped.
        If Not tabHeadings Is Nothing AndAlso Not tabHeadings.Tag Is Nothing Then
            Dim arrL() As String = tabHeadings.Tag.ToString.Split(",")
            Dim i As Integer
            For i = 0 To arrL.GetUpperBound(0)
                If arrL(i) <> "" Then
                    Dim ltp As LayoutTabPage
                    ltp = New LayoutTabPage(ViewType, arrL(i))
                    ar.Add(ltp.TabPage)
                End If
            Next
        End If

        Return ar

    End Function

End Class
