Imports Act.Framework.Contacts
Imports System.Windows.Forms

Public Class ContactComboBox
    Private Enum SpecialButton
        CompanyFromContactScreen = 0
        Contact = 1
    End Enum

    '-------------------------------------------------------------------------------------------------------
    '--- Fields
    Private _Field As Act.Framework.Contacts.ContactFieldDescriptor
    Private _cbo As Object
    Private _origForeColor As Color
    Private _OrigBackColor As Color
    Private _HideContent As Boolean
    ''' <summary>
    ''' Captured when the object is built, before any constructor checks the view. GetCbo, the
    ''' itemized-field scans and GetSpecialButton all search this container, so it must be the
    ''' contact detail view.
    ''' </summary>
    Private cControl As Windows.Forms.ContainerControl = CType(ACTAPP.CurrentView, Windows.Forms.ContainerControl)
    Private cCompanyFieldName As String = "TBL_CONTACT.COMPANYNAME"
    Private cContactFieldName As String = "TBL_CONTACT.FULLNAME"
    Private i As Integer
    Private _FullProtect As Boolean
    Private bSkip As Boolean
    '-------------------------------------------------------------------------------------------------------
    '--- Constructor
    ''' <summary>
    ''' Standard ContactFieldDescriptor Constructor
    ''' </summary>
    ''' <param name="FieldName">"TableName.FieldName"</param>
    Public Sub New(ByVal FieldName As String)
        ' Every constructor refuses other views because the field control is located by scanning
        ' the current view's controls.
        If Not (ACTAPP.CurrentViewName = "Act.UI.IContactDetailView") Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        Else
            _Field = ACTAPP.ActFramework.Contacts.GetContactFieldDescriptor(FieldName)
            _cbo = GetCbo(_Field)
            ' The original colors are kept so HideContent can restore the fore color when content
            ' is shown again.
            _origForeColor = _cbo.ForeColor
            _OrigBackColor = _cbo.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Constructor for a field descriptor
    ''' </summary>
    ''' <param name="Field">The contact field descriptor</param>
    ''' <param name="FullProtect">A boolean value that specifies the required security.</param>
    Public Sub New(ByVal Field As ContactFieldDescriptor, ByVal FullProtect As Boolean)
        If Not (ACTAPP.CurrentViewName = "Act.UI.IContactDetailView") Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        Else
            _Field = Field
            _cbo = GetCbo(_Field)
            _origForeColor = _cbo.ForeColor
            _OrigBackColor = _cbo.BackColor
            _FullProtect = FullProtect
        End If
    End Sub

    ''' <summary>
    ''' Constructor for a Combobox created outside the class
    ''' </summary>
    ''' <param name="cbo">The combobox object</param>
    ''' <param name="FullProtect">A boolean value that specifies the required security.</param>
    ''' <remarks>The combobox object must expose "ContactFieldDescriptor"</remarks>
    Public Sub New(ByVal cbo As Object, ByVal FullProtect As Boolean)
        If Not (ACTAPP.CurrentViewName = "Act.UI.IContactDetailView") Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        Else
            _Field = cbo.ContactFieldDescriptor
            _cbo = cbo
            _origForeColor = _cbo.ForeColor
            _OrigBackColor = _cbo.BackColor
            _FullProtect = FullProtect
        End If
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks>Allows users to specify the access level to this combobox.</remarks>
    Public Sub New(ByVal Field As Act.Framework.Database.FieldDescriptor, ByVal FullProtect As Boolean)
        If Not (ACTAPP.CurrentViewName = "Act.UI.IContactDetailView") Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        Else
            _Field = Convert(Field)
            _cbo = GetCbo(_Field)
            _origForeColor = _cbo.ForeColor
            _OrigBackColor = _cbo.BackColor
            _FullProtect = FullProtect
        End If
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="FieldName">"TableName.FieldName"</param>
    ''' <remarks>Allows users to specify the access level to this combobox. will not accept
    ''' custom field names.  </remarks>
    Public Sub New(ByVal FieldName As String, ByVal FullProtect As Boolean)
        If Not (ACTAPP.CurrentViewName = "Act.UI.IContactDetailView") Then
            Throw New clsLayoutControlsException("Current View is incompatible.")
        Else
            Try
                _Field = ACTAPP.ActFramework.Contacts.GetContactFieldDescriptor(FieldName)
                _cbo = GetCbo(_Field)
                _origForeColor = _cbo.ForeColor
                _OrigBackColor = _cbo.BackColor
                _FullProtect = FullProtect
            Catch ex As Exception
                'this is for itemized fields
                If FieldName.ToUpper = "TBL_CONTACT.RECORDMANAGER" Then
                    ' Itemized fields are found by control type and caption instead of by
                    ' descriptor. When the descriptor lookup threw, _Field is not assigned on this
                    ' path.
                    clsScan.GetControlByType(_cbo, cControl, "ContactRecordManagerSelector", "Record Manager")
                    If Not _cbo Is Nothing Then
                        _origForeColor = _cbo.ForeColor
                        _OrigBackColor = _cbo.BackColor
                        _FullProtect = FullProtect
                    End If
                ElseIf FieldName.ToUpper = "TBL_CONTACT.ACCESS" Then
                    clsScan.GetControlByType(_cbo, cControl, "ContactAccessorComposite", "Access")
                    If Not _cbo Is Nothing Then
                        _origForeColor = _cbo.ForeColor
                        _OrigBackColor = _cbo.BackColor
                        _FullProtect = FullProtect
                    End If
                Else
                    Throw
                End If
            End Try
        End If
    End Sub

    Private Function Convert(ByVal Field As Act.Framework.Database.FieldDescriptor) As ContactFieldDescriptor
        ' Rebuilds the "TableName.FieldName" form that GetContactFieldDescriptor expects, e.g.
        ' "TBL_CONTACT" and "FULLNAME" give "TBL_CONTACT.FULLNAME".
        Return ACTAPP.ActFramework.Contacts.GetContactFieldDescriptor(Field.TableName & "." & Field.ColumnName)
    End Function
    '-------------------------------------------------------------------------------------------------------
    '--- Properties
    ''' <summary>
    ''' Gets the field value of the current contact, sets the text of the layoutcontrol on the active window.
    ''' </summary>
    ''' <value> The .Text value of the control</value>
    Public Property Value() As Object
        Get
            ' Reads the stored value of the current contact, not the control text, so it can
            ' differ from what the setter just wrote. Itemized fields have no descriptor.
            If _Field Is Nothing Then Return Nothing
            Return _Field.GetValue(ACTAPP.ApplicationState.CurrentContact)
        End Get
        Set(ByVal value As Object)
            _cbo.Text = value
        End Set
    End Property

    Public ReadOnly Property Name() As String
        Get
            If _Field Is Nothing Then Return Nothing
            Return _Field.Name
        End Get
    End Property

    Public ReadOnly Property FullProtect() As Boolean
        Get
            Return _FullProtect
        End Get
    End Property

    Public ReadOnly Property LayoutControl() As Object
        Get
            Return _cbo
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the combobox visibility.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return _cbo.Visible
        End Get
        Set(ByVal value As Boolean)
            _cbo.Visible = value
        End Set
    End Property


    ''' <summary>
    ''' Gets/Sets the combobox enabled state.
    ''' </summary>
    ''' <remarks>This is used to modify the appearance of the control.
    ''' To affect actual security, use SecuritySettings. </remarks>
    Public Property Enabled() As Boolean
        Get
            ' A disabled memo stays enabled but is read-only.
            If _cbo.GetType.ToString = "Act.Framework.ComponentModel.ContactMemoControl" Then Return Not _cbo.ReadOnly
            Return _cbo.Enabled
        End Get
        Set(ByVal value As Boolean)
            'Special handling for contactcheckbox
            If _cbo.GetType.ToString = "Act.Framework.ComponentModel.ContactCheckBox" Then
                If Not value Then
                    ' A disabled checkbox is hidden and covered by a 13x13 picture of its current
                    ' checked state. The picture is tagged with this wrapper and kept in
                    ' Plugin.arrContactCheckBoxes so it can be found again by field name. A picture
                    ' that an earlier disable placed is used again.
                    Dim pb As PictureBox = clsScan.GetOverlay(_cbo)

                    If _cbo.Checked Then
                        pb.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.checked.gif"))
                    Else
                        pb.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.unchecked.gif"))
                    End If
                    pb.Size = New Size(13, 13)
                    pb.Tag = Me
                    pb.Visible = True
                    pb.Location = _cbo.Location
                    If Not Plugin.arrContactCheckBoxes.Contains(pb) Then Plugin.arrContactCheckBoxes.Add(pb)
                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pb)
                    pb.BringToFront()
                Else
                    _cbo.visible = True
                    _cbo.BringToFront()
                End If
            ElseIf _cbo.GetType.ToString = "Act.Framework.ComponentModel.ContactMemoControl" Then
                If Not value Then
                    ' Memo fields are made read-only rather than disabled, with the grey back
                    ' color giving the disabled look.
                    _cbo.BackColor = SystemColors.Control
                    _cbo.ReadOnly = True
                Else
                    _cbo.BackColor = SystemColors.Window
                    _cbo.ReadOnly = False
                End If
            ElseIf _cbo.GetType.ToString = "Act.Framework.ComponentModel.ContactPictureBox" Then
                If Not value Then
                    Dim pb As PictureBox = clsScan.GetOverlay(_cbo)
                    pb.Enabled = False
                    pb.Image = _cbo.image
                    pb.Size = _cbo.size
                    pb.Tag = Me
                    pb.Visible = True
                    pb.Location = _cbo.Location
                    If Not Plugin.arrContactPictureBoxes.Contains(pb) Then Plugin.arrContactPictureBoxes.Add(pb)
                    _cbo.visible = False
                    _cbo.Parent.Controls.Add(pb)
                    pb.BringToFront()
                Else
                    _cbo.visible = True
                    _cbo.BringToFront()
                End If
            Else
                _cbo.enabled = value

                'workaround for the picklist problem
                If value Then
                    _cbo.BackColor = SystemColors.Window
                Else
                    _cbo.backcolor = SystemColors.Control
                End If
            End If

            'Special handling for company and contact names. Enable/Disable the find button next
            'to the field. This fixes customer problem 26527 and 33658.
            If Name = cCompanyFieldName OrElse Name = cContactFieldName Then
                ' The find button is matched by position: same Top, and Left two pixels past the
                ' field's right edge. For example, a field at Left 100 with Width 200 matches a
                ' button at Left 302. If no button sits there, the result is Nothing.
                Dim sp As Button = GetSpecialButton()
                If sp IsNot Nothing Then sp.Enabled = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether the text in the textbox should be hidden.
    ''' </summary>
    Public Property HideContent() As Boolean
        Get
            Return _HideContent
        End Get
        Set(ByVal value As Boolean)
            _HideContent = value
            ' Hiding content also disables the field. The fore color is then set to the same
            ' system color as the disabled back color, so the text blends in. Un-hiding re-enables
            ' the field and restores the saved fore color.
            Enabled = If(value, False, True)
            'for label
            If Not value Then
                _cbo.ForeColor = _origForeColor
            Else
                _cbo.ForeColor = SystemColors.Control
            End If

        End Set
    End Property


    '-------------------------------------------------------------------------------------------------------
    '--- Methods
    ''' <summary>
    ''' Static function to disable all contact picklist fields.
    ''' </summary>
    ''' <remarks>Switches to the contact detail view first if another view is active.</remarks>
    Public Shared Sub DisableAll()
        If ACTAPP.CurrentViewName <> "Act.UI.IContactDetailView" Then
            ACTAPP.UIContactManager.ShowDetailView()
        End If
        ' Walks the tab order of the whole view, starting from PanelDetail, until GetNextControl
        ' returns Nothing. Only picklist controls are disabled, and only the first PanelDetail is
        ' used.
        Dim _cControl As Windows.Forms.ContainerControl = CType(ACTAPP.CurrentView, Windows.Forms.ContainerControl)
        Dim _ctrl As Windows.Forms.Control
        For Each _ctrl In _cControl.Controls
            If _ctrl.Name = "PanelDetail" Then
                While _ctrl Is Nothing = False
                    If _ctrl.GetType.ToString = "Act.UI.PickList.NuPicklistControl" Then
                        _ctrl.Enabled = False
                    End If
                    _ctrl = _cControl.GetNextControl(_ctrl, True)
                End While
                Exit For
            End If
        Next
    End Sub

    Private Function GetControlFromArray(ByVal arr As ArrayList, ByVal Name As String) As Object
        For i As Integer = 0 To arr.Count - 1
            If arr(i).Tag.Name = Name Then
                Return arr(i)
            End If
        Next
    End Function

    Private Function GetSpecialButton() As Windows.Forms.Button
        Dim _cControl As Windows.Forms.ContainerControl = cControl
        Dim _ctrl As Windows.Forms.Control
        For Each _ctrl In _cControl.Controls
            If _ctrl.Name = "PanelDetail" Then
                ' Starts at PanelDetail itself and follows tab order across the whole container,
                ' not just the panel's children.
                Do
                    If TypeOf _ctrl Is Windows.Forms.Button Then
                        If _ctrl.Top = _cbo.Top AndAlso _ctrl.Left = _cbo.Left + _cbo.Width + 2 Then
                            Return CType(_ctrl, Windows.Forms.Button)
                        End If
                    End If
                    _ctrl = _cControl.GetNextControl(_ctrl, True)
                Loop While Not _ctrl Is Nothing
                Exit For
            End If
        Next
    End Function

    Private Function GetCbo(ByVal Field As ContactFieldDescriptor)
        Dim cbo As Object
        clsScan.ScanForFieldControl(cbo, cControl, Field)
        Return cbo
    End Function

End Class
