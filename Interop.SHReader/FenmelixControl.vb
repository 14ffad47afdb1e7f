' Wraps one control on the current Act view, found once by type name and display name, and reads
' or sets it through late binding. Value reads the control's contact field for whichever contact
' is current at read time. Enabled and Visible pass straight through to the control. The shared
' GetControls first makes the detail view for the given record type current, then scans that view
' for the wrapper controls.
Imports Act.Framework
Imports Act.Framework.Database
Imports Act.Framework.Contacts

Public Class FenmelixControl

    Private _Control As Object
    Private _TypeName As String

    Public Sub New(ByVal ControlType As String, _
                   ByVal ControlName As String)
        _TypeName = ControlType
        ' The lookup runs only here, so the target view must already be current; a later view
        ' change leaves this pointing at the control found now.
        _Control = GetControl(_TypeName, ControlName)
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Dim fd As ContactFieldDescriptor
            ' Late-bound: the found control must expose ContactFieldDescriptor, or this raises a
            ' missing-member error at run time.
            fd = _Control.ContactFieldDescriptor
            Return CStr(fd.GetValue(ACTAPP.ApplicationState.CurrentContact))
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Dim ex As Exception
            ' Any failure is swallowed, and the getter then returns False, the Boolean default.
            Try
                Return _Control.Enabled
            Catch ex
            End Try
        End Get

        Set(ByVal NewValue As Boolean)
            Dim ex As Exception
            Try
                _Control.Enabled = NewValue
            Catch ex
            End Try
        End Set

    End Property

    Public Property Visible() As Boolean
        Get
            Return _Control.Visible
        End Get

        Set(ByVal NewValue As Boolean)
            Dim ex As Exception
            Try
                _Control.Visible = NewValue
            Catch ex
            End Try
        End Set

    End Property


    Private Function GetControl(ByVal TypeName As String, _
                                ByVal Name As String) As Object

        ' With no current view the If is skipped and the function ends without Return, giving
        ' Nothing.
        Dim ctlContainer As ContainerControl = CType(ACTAPP.CurrentView, ContainerControl)

        If Not ctlContainer Is Nothing Then
            Dim ctrl As Object
            clsScan.GetControlByType(ctrl, ctlContainer, TypeName, Name)
            Return ctrl
        End If

    End Function


    Public Shared Function GetControls(ByVal ViewType As Act.Framework.RecordType) As ArrayList

        Dim arr As New ArrayList

        ' Other record types leave the current view as it is.
        Select Case ViewType
            Case Act.Framework.RecordType.Contact

                If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
                    ACTAPP.UIContactManager.ShowDetailView()
                End If

            Case Act.Framework.RecordType.Company

                If ACTAPP.CurrentViewName <> "Act.UI.ICompanyDetailView" Then
                    ACTAPP.UICompanyManager.ShowDetailView()
                End If

            Case Act.Framework.RecordType.Group

                If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
                    ACTAPP.UIGroupManager.ShowDetailView()
                End If

        End Select

        Dim FirstCtrl As Control

        ' Read after the switch above, so the scan walks the detail view just shown rather than
        ' the one that was open before.
        FirstCtrl = CType(ACTAPP.CurrentView, Control)


        arr = clsScan.GetFenmelixControls(FirstCtrl)

        Return arr

    End Function

End Class
