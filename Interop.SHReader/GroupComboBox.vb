' Wraps one control on the group detail view so callers can read its value and change its
' visibility, enablement and hidden state. Each of the four constructors first requires the group
' detail view to be current. They then locate the control from a group descriptor, an
' already-found control, a general field descriptor, or a "Table.Column" name, and save its
' colours. Checkboxes and picture boxes cannot be disabled directly. The Enabled setter instead
' hides them under overlay pictures and records those pictures in the shared lists
' arrGroupCheckBoxes and arrGroupPictureBoxes. HideContent builds on Enabled, and DisableAll
' switches to the view itself instead of throwing.
Imports System.Collections
Imports Act.Framework.Groups
Imports Act.Framework
Imports Act.Framework.Database

Public Class GroupComboBox

    ''' <summary>
    ''' Stays Nothing for the hierarchy combo box, so Value returns Nothing for it.
    ''' </summary>
    Private _Field As GroupFieldDescriptor
    Private _cbo As Object
    ''' <summary>
    ''' Saved at construction; HideContent(False) restores this colour.
    ''' </summary>
    Private _origForeColor As System.Drawing.Color
    Private _OrigBackColor As System.Drawing.Color
    Private _HideContent As Boolean

    ''' <summary>
    ''' The view current at construction; every control lookup in this class searches only it.
    ''' </summary>
    Private cControl As ContainerControl
    Private i As Integer
    Private _FullProtect As Boolean

    Public Sub New(ByVal Field As GroupFieldDescriptor, _
                   ByVal FullProtect As Boolean)

        cControl = CType(ACTAPP.CurrentView, ContainerControl)

        ' Without this check the scans below would search a view that holds no group fields.
        If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        _Field = Field
        _cbo = GetCbo(_Field)
        _origForeColor = _cbo.ForeColor
        _OrigBackColor = _cbo.BackColor
        _FullProtect = FullProtect
    End Sub
    ''' <summary>
    ''' The control must expose GroupFieldDescriptor through late binding, or this raises a
    ''' missing-member error.
    ''' </summary>
    Public Sub New(ByVal cbo As Object, _
                   ByVal FullProtect As Boolean)

        cControl = CType(ACTAPP.CurrentView, ContainerControl)

        If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        _Field = cbo.GroupFieldDescriptor
        _cbo = cbo
        _origForeColor = _cbo.ForeColor
        _OrigBackColor = _cbo.BackColor
        _FullProtect = FullProtect

    End Sub
    Public Sub New(ByVal Field As FieldDescriptor, _
                   ByVal FullProtect As Boolean)

        cControl = CType(ACTAPP.CurrentView, ContainerControl)

        If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        ' The descriptor is looked up again by its "Table.Column" name so that a group-specific
        ' descriptor is used.
        _Field = Convert(Field)
        _cbo = GetCbo(_Field)
        _origForeColor = _cbo.ForeColor
        _OrigBackColor = _cbo.BackColor
        _FullProtect = FullProtect

    End Sub
    Public Sub New(ByVal FieldName As String, _
                   ByVal FullProtect As Boolean)

        cControl = CType(ACTAPP.CurrentView, ContainerControl)

        If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        ' The name must contain a dot, or str(1) raises IndexOutOfRangeException. Only the column
        ' part is compared, without regard to case, so "tbl_group.Hierarchy" selects the
        ' navigation combo box.
        Dim str() As String = FieldName.Split(New Char() {"."})
        If UCase(str(1)) = "HIERARCHY" Then
            _Field = Nothing
            _cbo = GetNavComboBox()
        Else
            Try
                ' Record Manager and Access have no field control that this lookup finds. When the
                ' lookup fails for them, the catch below searches by control type and display name
                ' instead.
                _Field = ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(FieldName)
                _cbo = GetCbo(_Field)
                _origForeColor = _cbo.ForeColor
                _OrigBackColor = _cbo.BackColor
                _FullProtect = FullProtect
            Catch ex As Exception
                If FieldName.ToUpper = "TBL_GROUP.RECORDMANAGER" Then
                    clsScan.GetControlByType(_cbo, cControl, "GroupRecordManagerSelector", "Record Manager")
                    If Not _cbo Is Nothing Then
                        _origForeColor = _cbo.ForeColor
                        _OrigBackColor = _cbo.BackColor
                    End If
                ElseIf FieldName.ToUpper = "TBL_GROUP.ACCESS" Then
                    clsScan.GetControlByType(_cbo, cControl, "GroupAccessorComposite", "Access")
                    If Not _cbo Is Nothing Then
                        _origForeColor = _cbo.ForeColor
                        _OrigBackColor = _cbo.BackColor
                        _FullProtect = FullProtect
                    End If
                Else
                    ' A bare Throw re-raises the original exception with its stack, for any other
                    ' name whose lookup failed.
                    Throw
                End If
            End Try
        End If

        ' Colours and FullProtect are set again here so every branch, including the hierarchy one,
        ' ends with them set; the colours only where a control was found.
        If Not _cbo Is Nothing Then
            _origForeColor = _cbo.ForeColor
            _OrigBackColor = _cbo.BackColor
        End If
        _FullProtect = FullProtect
    End Sub

    Private Function Convert(ByVal Field As FieldDescriptor) As GroupFieldDescriptor
        Return ACTAPP.ActFramework.Groups.GetGroupFieldDescriptor(Field.TableName & "." & Field.ColumnName)
    End Function

    Public Property Value() As Object

        Get

            ' The getter reads the record, not the control. For the hierarchy case, or any case
            ' with no descriptor, it returns Nothing.
            If Not _Field Is Nothing Then
                ' Reads from the current group through the mutable entity descriptor. The setter
                ' only writes the control's text, not the record.
                Return _Field.GetValue(ACTAPP.ApplicationState.CurrentGroup)
            Else
                Return Nothing
            End If

        End Get

        Set(ByVal newValue As Object)
            _cbo.Text = newValue

        End Set

    End Property

    Public ReadOnly Property LayoutControl() As Object
        Get
            Return _cbo
        End Get
    End Property

    Public ReadOnly Property FullProtect() As Boolean
        Get
            Return _FullProtect
        End Get
    End Property

    Public Property Visible() As Boolean
        Get
            Visible = _cbo.Visible
        End Get
        Set(ByVal Vis As Boolean)
            _cbo.Visible = Vis
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            ' A disabled memo stays enabled but is read-only.
            If _cbo.GetType.ToString = "Act.Framework.ComponentModel.GroupMemoControl" Then Return Not _cbo.ReadOnly
            Return _cbo.Enabled
        End Get

        Set(ByVal IsEnabled As Boolean)

            ' Types are matched by their full name as a string, so a subclass of these controls
            ' falls through to the final Else.
            If _cbo.GetType.ToString = "Act.Framework.ComponentModel.GroupCheckBox" Then

                ' A disabled checkbox is hidden and covered by a 13x13 picture of its current
                ' checked state, so it cannot be clicked. Tag = Me lets the picture be traced back
                ' to this wrapper; a picture that an earlier disable placed is used again.
                If IsEnabled = False Then

                    Dim pb As PictureBox = clsScan.GetOverlay(_cbo)
                    If _cbo.Checked Then
                        ' The image shows the checked state at the moment of disabling. A later
                        ' change to Checked is not shown until Enabled is set to False again.
                        pb.Image = System.Drawing.Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Interop.SHReader.checked.gif"))
                    Else
                        pb.Image = System.Drawing.Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("Interop.SHReader.unchecked.gif"))
                    End If

                    pb.Size = New Size(13, 13)
                    pb.Tag = Me
                    pb.Visible = True
                    pb.Location = _cbo.Location

                    ' The Contains test keeps repeated disables from adding the same overlay twice
                    ' to the shared list.
                    If Not arrGroupCheckBoxes.Contains(pb) Then arrGroupCheckBoxes.Add(pb)

                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pb)
                    pb.BringToFront()
                Else
                    ' The overlay stays in the parent and in the list; bringing the checkbox to
                    ' the front is what puts it above the picture.
                    _cbo.visible = True
                    _cbo.BringToFront()

                End If



            ElseIf _cbo.GetType.ToString = "Act.Framework.ComponentModel.GroupMemoControl" Then

                If IsEnabled = False Then
                    ' The Control colour shades the memo like a disabled control while it stays
                    ' scrollable.
                    _cbo.BackColor = SystemColors.Control
                    _cbo.ReadOnly = True
                Else
                    _cbo.BackColor = SystemColors.Window
                    _cbo.ReadOnly = False
                End If

            ElseIf _cbo.GetType.ToString = "Act.Framework.ComponentModel.GroupPictureBox" Then

                If IsEnabled = False Then

                    Dim pb As PictureBox = clsScan.GetOverlay(_cbo)
                    ' The overlay copies the picture's image and size, so the view looks unchanged
                    ' while the real control is hidden.
                    pb.Enabled = False
                    pb.Image = _cbo.image
                    pb.Size = _cbo.size
                    pb.Tag = Me
                    pb.Visible = True
                    pb.Location = _cbo.Location

                    If Not arrGroupPictureBoxes.Contains(pb) Then arrGroupPictureBoxes.Add(pb)

                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pb)
                    pb.BringToFront()
                Else
                    _cbo.visible = True
                    _cbo.BringToFront()

                End If

            Else

                ' Any other control is truly disabled, and its back colour is switched between the
                ' usual window and disabled shades.
                _cbo.enabled = IsEnabled
                If IsEnabled = True Then
                    _cbo.BackColor = SystemColors.Window
                Else
                    _cbo.backcolor = SystemColors.Control
                End If

            End If

        End Set

    End Property

    Public Property HideContent() As Boolean
        Get
            Return _HideContent
        End Get
        Set(ByVal newValue As Boolean)

            _HideContent = newValue
            ' Enabled is set first; then the text colour is set to SystemColors.Control, which
            ' matches the disabled back colour set by the plain and memo branches, so the text
            ' blends in.
            Enabled = Not newValue

            If newValue = False Then
                _cbo.ForeColor = _origForeColor
            Else
                _cbo.ForeColor = SystemColors.Control
            End If

        End Set
    End Property

    ''' <summary>
    ''' Unlike the constructors, this shows the group detail view itself when another view is
    ''' current.
    ''' </summary>
    Public Shared Sub DisableAll()

        If ACTAPP.CurrentViewName <> "Act.UI.IGroupDetailView" Then
            ACTAPP.UIGroupManager.ShowDetailView()
        End If

        Dim ContainerCtl As ContainerControl
        Dim FirstCtrl As Control
        ContainerCtl = CType(ACTAPP.CurrentView, ContainerControl)

        ' The walk starts at PanelDetail and follows the container's tab order forward until
        ' GetNextControl returns Nothing. Only pick-list controls and designer combo boxes are
        ' disabled, and Exit For stops after the first PanelDetail found.
        For Each ctrl As Control In ContainerCtl.Controls
            If ctrl.Name = "PanelDetail" Then
                FirstCtrl = ctrl
                Do Until FirstCtrl Is Nothing
                    If FirstCtrl.GetType().ToString() = "Act.UI.PickList.GroupPickListControl" OrElse _
                       FirstCtrl.GetType().ToString() = "Act.UI.Designer.Controls.ComboBox" Then
                        FirstCtrl.Enabled = False
                    End If
                    FirstCtrl = ContainerCtl.GetNextControl(FirstCtrl, True)
                Loop
                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' A linear search that compares each element's Tag.Name through late binding. It returns the
    ''' first match, or Nothing when none matches or the list is empty.
    ''' </summary>
    Private Function GetControlFromArray(ByVal arr As ArrayList, ByVal Name As String) As Object

        Dim idx As Integer
        For idx = 0 To arr.Count - 1
            If arr(idx).Tag.Name = Name Then
                Return arr(idx)
            End If
        Next

    End Function

    ''' <summary>
    ''' The scan delivers its result through the first argument, so cbo stays Nothing when no
    ''' control for the field is found.
    ''' </summary>
    Private Function GetCbo(ByVal Field As GroupFieldDescriptor) As Object
        Dim cbo As Object
        clsScan.ScanForFieldControl(cbo, cControl, Field)
        Return cbo
    End Function

    ''' <summary>
    ''' The same tab-order walk as DisableAll, but it looks for a control named NavComboBox; with no
    ''' match the function ends and returns Nothing.
    ''' </summary>
    Private Function GetNavComboBox() As Object
        Dim ctl As Control
        Dim FirstCtrl As Control

        For Each ctl In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                FirstCtrl = ctl
                Do Until FirstCtrl Is Nothing
                    If FirstCtrl.Name = "NavComboBox" Then
                        Return FirstCtrl
                    End If
                    FirstCtrl = cControl.GetNextControl(FirstCtrl, True)
                Loop
                Exit For
            End If
        Next

    End Function

End Class

''' <summary>
''' The exception the constructors raise when the group detail view is not current.
''' </summary>
Public Class clsLayoutControlsException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

End Class
