Imports System.Windows.Forms
Public Class CompanyComboBox
    Dim _Field As Act.Framework.Companies.CompanyFieldDescriptor
    Dim _cbo As Object
    Dim _origForeColor As Color
    Dim _OrigBackColor As Color
    Dim _HideContent As Boolean
    ''' <summary>
    ''' This is captured when the instance is created, from whatever view is current at that moment.
    ''' GetCbo and GetNavComboBox scan it for the wrapped control, so an instance must not outlive
    ''' that view.
    ''' </summary>
    Dim cControl As ContainerControl = CType(Plugin.ACTAPP.CurrentView, ContainerControl)
    Dim i As Integer
    Dim _FullProtect As Boolean


    ''' <summary>
    ''' Each constructor first refuses to run unless the company detail view is showing. This one
    ''' finds the view control bound to the given company field, then saves its fore and back colors
    ''' so HideContent can later restore the text color.
    ''' </summary>
    Sub New(ByVal Field As Act.Framework.Companies.CompanyFieldDescriptor, ByVal FullProtect As Boolean)
        If Not Plugin.ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If

        _Field = Field
        _cbo = GetCbo(_Field)
        _origForeColor = _cbo.ForeColor
        _OrigBackColor = _cbo.BackColor
        _FullProtect = FullProtect

    End Sub


    Sub New(ByVal cbo As Object, ByVal FullProtect As Boolean)
        If Not Plugin.ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        ' The control itself supplies its field descriptor through a late-bound call, so the
        ' argument must be a control that exposes CompanyFieldDescriptor.
        _Field = cbo.CompanyFieldDescriptor()
        _cbo = cbo
        _origForeColor = _cbo.ForeColor
        _OrigBackColor = _cbo.BackColor
        _FullProtect = FullProtect

    End Sub


    Sub New(ByVal Field As Act.Framework.Database.FieldDescriptor, ByVal FullProtect As Boolean)
        If Not Plugin.ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        ' A general field descriptor is turned into a company descriptor by its table and column
        ' name before the view is scanned.
        _Field = Convert(Field)
        _cbo = GetCbo(_Field)
        _origForeColor = _cbo.ForeColor
        _OrigBackColor = _cbo.BackColor
        _FullProtect = FullProtect
    End Sub


    Sub New(ByVal FieldName As String, ByVal FullProtect As Boolean)
        If Not Plugin.ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        End If
        ' The name must have a table.column form. A name with no dot leaves narr(1) out of range
        ' and throws. The column part is compared without regard to case, so
        ' "tbl_company.hierarchy" also takes this branch.
        Dim narr() As String = FieldName.Split(".")
        If UCase(narr(1)) = "HIERARCHY" Then
            Me._Field = Nothing
            ' The hierarchy has no field descriptor, so Value returns Nothing for it. The control
            ' is found by name instead. If the panel has no NavComboBox, _cbo stays Nothing and
            ' the colors are left unset.
            Me._cbo = GetNavComboBox()
            If _cbo IsNot Nothing Then
                _origForeColor = _cbo.ForeColor
                _OrigBackColor = _cbo.BackColor
            End If
            _FullProtect = FullProtect
        Else

            Try
                Me._Field = Plugin.ACTAPP.ActFramework.Companies.GetCompanyFieldDescriptor(FieldName)
                Me._cbo = GetCbo(_Field)
                _origForeColor = _cbo.ForeColor
                _OrigBackColor = _cbo.BackColor
                _FullProtect = FullProtect
            Catch ex As Exception
                ' If the descriptor lookup or the control scan throws, only the record manager
                ' field falls back to a search by control type. For any other name the exception
                ' is thrown on.
                If FieldName.ToUpper = "TBL_COMPANY.RECORDMANAGER" Then
                    ' The search result lands in _cbo. The colors are read only if something was
                    ' found.
                    clsScan.GetControlByType(_cbo, cControl, "CompanyRecordManagerSelector", "Record Manager")
                    _FullProtect = FullProtect
                    If _cbo IsNot Nothing Then
                        _origForeColor = _cbo.ForeColor
                        _OrigBackColor = _cbo.BackColor

                    End If
                Else
                    Throw
                End If
            End Try
        End If

    End Sub


    Public Property Value() As Object
        Get

            If _Field IsNot Nothing Then
                ' The getter reads the stored field of the application's current company, not the
                ' control's text. A value just written through the setter is therefore not seen
                ' here until it reaches the record.
                Return _Field.GetValue(Plugin.ACTAPP.ApplicationState.CurrentCompany)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Object)
            ' The setter writes the control's displayed text through late binding and does not
            ' touch the record.
            _cbo.Text = value
        End Set
    End Property

    Public ReadOnly Property LayoutControl() As Object
        Get
            LayoutControl = _cbo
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
        Set(ByVal value As Boolean)
            _cbo.Visible = value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            ' A disabled memo stays enabled but is read-only.
            If _cbo.GetType().ToString() = "Act.Framework.ComponentModel.CompanyMemoControl" Then Return Not _cbo.ReadOnly
            Enabled = _cbo.Enabled
        End Get
        Set(ByVal value As Boolean)
            If _cbo.GetType().ToString() = "Act.Framework.ComponentModel.CompanyCheckBox" Then
                If Not value Then


                    ' A checkbox is "disabled" by hiding it and placing a 13x13 static image of
                    ' its current checked state at the same spot. The image's Tag holds this
                    ' wrapper, and the image is recorded in Plugin.arrCompanyCheckBoxes. An image
                    ' that an earlier disable placed is used again.
                    Dim pb As PictureBox = clsScan.GetOverlay(_cbo)
                    ' Both glyphs are read from resources embedded in this assembly, chosen by the
                    ' checkbox's current Checked state at the time of disabling.
                    If _cbo.Checked Then
                        pb.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.checked.gif"))
                    Else
                        pb.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.unchecked.gif"))
                    End If

                    ' The overlay keeps the 13x13 size of a standard checkbox glyph. It is placed
                    ' at the checkbox's location so it covers the spot exactly.
                    pb.Size = New Size(13, 13)
                    pb.Tag = Me
                    pb.Visible = True
                    pb.Location = _cbo.Location
                    If Not Plugin.arrCompanyCheckBoxes.Contains(pb) Then Plugin.arrCompanyCheckBoxes.Add(pb)
                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pb)
                    pb.BringToFront()
                Else
                    ' Re-enabling only shows the real checkbox again and raises it above the
                    ' overlay. The overlay itself stays in the parent and in the array.
                    _cbo.visible = True
                    _cbo.BringToFront()
                End If
            ElseIf _cbo.GetType().ToString() = "Act.Framework.ComponentModel.CompanyMemoControl" Then
                If Not value Then
                    _cbo.BackColor = System.Drawing.SystemColors.Control
                    _cbo.ReadOnly = True
                Else
                    _cbo.BackColor = System.Drawing.SystemColors.Window
                    _cbo.ReadOnly = False
                End If


            ElseIf _cbo.GetType().ToString() = "Act.Framework.ComponentModel.CompanyPictureBox" Then
                If Not value Then

                    ' A picture field is disabled the same way as a checkbox. A disabled
                    ' PictureBox showing a copy of the field's image and size covers the hidden
                    ' original, so it takes no input.
                    Dim pb As PictureBox = clsScan.GetOverlay(_cbo)
                    pb.Enabled = False
                    pb.Image = _cbo.image
                    pb.Size = _cbo.size
                    pb.Tag = Me
                    pb.Visible = True
                    pb.Location = _cbo.Location
                    If Not Plugin.arrCompanyPictureBoxes.Contains(pb) Then Plugin.arrCompanyPictureBoxes.Add(pb)
                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pb)
                    pb.BringToFront()
                Else
                    _cbo.visible = True
                    _cbo.BringToFront()
                End If
            Else
                ' Any other control type is toggled directly. Its background switches between the
                ' Window color (editable) and the Control color (locked).
                _cbo.enabled = value
                If value Then
                    _cbo.BackColor = System.Drawing.SystemColors.Window
                Else
                    _cbo.backcolor = System.Drawing.SystemColors.Control
                End If

            End If
        End Set
    End Property

    Public Property HideContent() As Boolean
        Get
            Return _HideContent
        End Get
        Set(ByVal value As Boolean)
            _HideContent = value
            ' Hiding also disables the control, which for ordinary controls sets the background to
            ' the Control color. Setting the text to that same color makes the content blend into
            ' the background. Clearing the flag re-enables the control and restores the fore color
            ' saved at construction.
            Me.Enabled = Not (value)
            If Not (value) Then
                _cbo.ForeColor = _origForeColor
            Else
                _cbo.ForeColor = System.Drawing.SystemColors.Control
            End If

        End Set
    End Property


    ''' <summary>
    ''' This switches to the company detail view if needed, then disables every pick-list and
    ''' designer combo box found after PanelDetail in tab order. It works on the view's own
    ''' controls, not on a wrapper instance.
    ''' </summary>
    Shared Sub DisableAll()

        If Not Plugin.ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
            Plugin.ACTAPP.UICompanyManager.ShowDetailView()
        End If
        Dim cControl As ContainerControl = CType(Plugin.ACTAPP.CurrentView, ContainerControl)
        For Each ctl As Control In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                ' Starting from PanelDetail, GetNextControl walks forward through the view's
                ' controls in tab order until it returns Nothing. Only the first PanelDetail found
                ' is processed.
                Do

                    If ctl.GetType().ToString() = "Act.UI.PickList.CompanyPickListControl" OrElse ctl.GetType().ToString() = "Act.UI.Designer.Controls.ComboBox" Then
                        ctl.Enabled = False
                    End If
                    ctl = cControl.GetNextControl(ctl, True)
                Loop Until ctl Is Nothing
                Exit For
            End If

        Next
    End Sub

    ''' <summary>
    ''' This returns the first entry whose Tag has a Name equal to the given one, or Nothing if none
    ''' matches or the list is empty. It suits the overlay arrays, whose Tags are set to wrappers.
    ''' </summary>
    Private Function GetControlFromArray(ByVal arr As ArrayList, ByVal Name As String) As Object
        Dim i As Integer
        GetControlFromArray = Nothing
        For i = 0 To arr.Count - 1
            If arr.Item(i).Tag.Name = Name Then
                GetControlFromArray = arr.Item(i)
                Exit For
            End If

        Next

    End Function

    Private Function Convert(ByVal Field As Act.Framework.Database.FieldDescriptor) As Act.Framework.Companies.CompanyFieldDescriptor
        ' The lookup name is built as table, a dot, then column, the same form the string
        ' constructor accepts.
        Convert = Plugin.ACTAPP.ActFramework.Companies.GetCompanyFieldDescriptor(Field.TableName & "." & Field.ColumnName)
    End Function

    Private Function GetCbo(ByVal Field As Act.Framework.Companies.CompanyFieldDescriptor) As Object
        ' The function's own return variable is handed to the scan, and nothing else here assigns
        ' it.
        clsScan.ScanForFieldControl(GetCbo, cControl, Field)

    End Function
    Private Function GetNavComboBox() As Object

        ' The panel is found among the view's direct children, then the controls that follow it
        ' are walked in tab order. If no NavComboBox is reached, the function returns Nothing.
        For Each ctl As Control In cControl.Controls
            If ctl.Name = "PanelDetail" Then
                Do
                    If ctl.Name = "NavComboBox" Then
                        GetNavComboBox = ctl
                        Exit Function
                    End If
                    ctl = cControl.GetNextControl(ctl, True)
                Loop Until ctl Is Nothing
                Exit For
            End If

        Next

    End Function

End Class
