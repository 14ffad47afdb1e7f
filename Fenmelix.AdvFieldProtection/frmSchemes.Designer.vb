Partial Class frmSchemes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkRecordManagerTabs = New System.Windows.Forms.CheckBox
        Me.chkRecordManagerInit = New System.Windows.Forms.CheckBox
        Me.chkRecordMgrFull = New System.Windows.Forms.CheckBox
        Me.btnALT = New System.Windows.Forms.Button
        Me.btnDuplicate = New System.Windows.Forms.Button
        Me.chkMenus = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.lstTabs = New System.Windows.Forms.CheckedListBox
        Me.mnuTabs = New System.Windows.Forms.ContextMenu
        Me.mnuTabClear = New System.Windows.Forms.MenuItem
        Me.Label4 = New System.Windows.Forms.Label
        Me.lstInitProtect = New System.Windows.Forms.CheckedListBox
        Me.mnuInitProtect = New System.Windows.Forms.ContextMenu
        Me.mnuInitClear = New System.Windows.Forms.MenuItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.lstFullProtect = New System.Windows.Forms.CheckedListBox
        Me.mnuFullyProtect = New System.Windows.Forms.ContextMenu
        Me.mnuFullClear = New System.Windows.Forms.MenuItem
        Me.Label2 = New System.Windows.Forms.Label
        Me.lstCategories = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.btnDelete = New System.Windows.Forms.Button
        Me.cboSchemes = New ComboWLine
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cboSchemesSorted = New System.Windows.Forms.ComboBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkRecordManagerTabs)
        Me.GroupBox1.Controls.Add(Me.chkRecordManagerInit)
        Me.GroupBox1.Controls.Add(Me.chkRecordMgrFull)
        Me.GroupBox1.Controls.Add(Me.btnALT)
        Me.GroupBox1.Controls.Add(Me.btnDuplicate)
        Me.GroupBox1.Controls.Add(Me.chkMenus)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.lstTabs)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.lstInitProtect)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.lstFullProtect)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lstCategories)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Controls.Add(Me.btnDelete)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.GroupBox1.Location = New System.Drawing.Point(16, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(632, 352)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Scheme:"
        '
        'chkRecordManagerTabs
        '
        Me.chkRecordManagerTabs.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkRecordManagerTabs.Location = New System.Drawing.Point(456, 296)
        Me.chkRecordManagerTabs.Name = "chkRecordManagerTabs"
        Me.chkRecordManagerTabs.Size = New System.Drawing.Size(168, 16)
        Me.chkRecordManagerTabs.TabIndex = 22
        Me.chkRecordManagerTabs.Text = "Only if not Record Manager"
        '
        'chkRecordManagerInit
        '
        Me.chkRecordManagerInit.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkRecordManagerInit.Location = New System.Drawing.Point(280, 296)
        Me.chkRecordManagerInit.Name = "chkRecordManagerInit"
        Me.chkRecordManagerInit.Size = New System.Drawing.Size(168, 16)
        Me.chkRecordManagerInit.TabIndex = 21
        Me.chkRecordManagerInit.Text = "Only if not Record Manager"
        '
        'chkRecordMgrFull
        '
        Me.chkRecordMgrFull.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkRecordMgrFull.Location = New System.Drawing.Point(104, 296)
        Me.chkRecordMgrFull.Name = "chkRecordMgrFull"
        Me.chkRecordMgrFull.Size = New System.Drawing.Size(168, 16)
        Me.chkRecordMgrFull.TabIndex = 20
        Me.chkRecordMgrFull.Text = "Only if not Record Manager"
        '
        'btnALT
        '
        Me.btnALT.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnALT.Location = New System.Drawing.Point(448, 320)
        Me.btnALT.Name = "btnALT"
        Me.btnALT.Size = New System.Drawing.Size(112, 24)
        Me.btnALT.TabIndex = 19
        Me.btnALT.Text = "Adv. Layout Tools..."
        Me.btnALT.Visible = False
        '
        'btnDuplicate
        '
        Me.btnDuplicate.Enabled = False
        Me.btnDuplicate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDuplicate.Location = New System.Drawing.Point(208, 48)
        Me.btnDuplicate.Name = "btnDuplicate"
        Me.btnDuplicate.Size = New System.Drawing.Size(72, 21)
        Me.btnDuplicate.TabIndex = 18
        Me.btnDuplicate.Text = "Duplicate"
        '
        'chkMenus
        '
        Me.chkMenus.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.chkMenus.Location = New System.Drawing.Point(16, 320)
        Me.chkMenus.Name = "chkMenus"
        Me.chkMenus.Size = New System.Drawing.Size(408, 24)
        Me.chkMenus.TabIndex = 17
        Me.chkMenus.Text = "Disable field related menu items under the Edit menu (recommended)"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(456, 88)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 16)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Tabs to hide:"
        '
        'lstTabs
        '
        Me.lstTabs.CheckOnClick = True
        Me.lstTabs.ContextMenu = Me.mnuTabs
        Me.lstTabs.DisplayMember = "NameWoutAmpersand"
        Me.lstTabs.Enabled = False
        Me.lstTabs.HorizontalScrollbar = True
        Me.lstTabs.Location = New System.Drawing.Point(456, 104)
        Me.lstTabs.Name = "lstTabs"
        Me.lstTabs.Size = New System.Drawing.Size(168, 184)
        Me.lstTabs.Sorted = True
        Me.lstTabs.TabIndex = 12
        Me.lstTabs.ValueMember = "Item"
        '
        'mnuTabs
        '
        Me.mnuTabs.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTabClear})
        '
        'mnuTabClear
        '
        Me.mnuTabClear.Index = 0
        Me.mnuTabClear.Text = "Uncheck all"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(280, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 16)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Fields to protect if not blank:"
        '
        'lstInitProtect
        '
        Me.lstInitProtect.CheckOnClick = True
        Me.lstInitProtect.ContextMenu = Me.mnuInitProtect
        Me.lstInitProtect.DisplayMember = "NameWoutAmpersand"
        Me.lstInitProtect.Enabled = False
        Me.lstInitProtect.HorizontalScrollbar = True
        Me.lstInitProtect.Location = New System.Drawing.Point(280, 104)
        Me.lstInitProtect.Name = "lstInitProtect"
        Me.lstInitProtect.Size = New System.Drawing.Size(168, 184)
        Me.lstInitProtect.Sorted = True
        Me.lstInitProtect.TabIndex = 10
        Me.lstInitProtect.ValueMember = "Item"
        '
        'mnuInitProtect
        '
        Me.mnuInitProtect.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInitClear})
        '
        'mnuInitClear
        '
        Me.mnuInitClear.Index = 0
        Me.mnuInitClear.Text = "Uncheck all"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(104, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Fields to fully protect:"
        '
        'lstFullProtect
        '
        Me.lstFullProtect.CheckOnClick = True
        Me.lstFullProtect.ContextMenu = Me.mnuFullyProtect
        Me.lstFullProtect.DisplayMember = "NameWoutAmpersand"
        Me.lstFullProtect.Enabled = False
        Me.lstFullProtect.HorizontalScrollbar = True
        Me.lstFullProtect.Location = New System.Drawing.Point(104, 104)
        Me.lstFullProtect.Name = "lstFullProtect"
        Me.lstFullProtect.Size = New System.Drawing.Size(168, 184)
        Me.lstFullProtect.Sorted = True
        Me.lstFullProtect.TabIndex = 1
        Me.lstFullProtect.ValueMember = "Item"
        '
        'mnuFullyProtect
        '
        Me.mnuFullyProtect.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFullClear})
        '
        'mnuFullClear
        '
        Me.mnuFullClear.Index = 0
        Me.mnuFullClear.Text = "Uncheck all"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Record Type:"
        '
        'lstCategories
        '
        Me.lstCategories.Enabled = False
        Me.lstCategories.Location = New System.Drawing.Point(16, 104)
        Me.lstCategories.Name = "lstCategories"
        Me.lstCategories.Size = New System.Drawing.Size(80, 69)
        Me.lstCategories.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label1.Location = New System.Drawing.Point(16, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Enabled = False
        Me.txtName.Location = New System.Drawing.Point(16, 48)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(144, 20)
        Me.txtName.TabIndex = 5
        Me.txtName.Text = ""
        '
        'btnDelete
        '
        Me.btnDelete.Enabled = False
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnDelete.Location = New System.Drawing.Point(296, 48)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(72, 21)
        Me.btnDelete.TabIndex = 11
        Me.btnDelete.Text = "Delete"
        '
        'cboSchemes
        '
        Me.cboSchemes.BackColor = System.Drawing.SystemColors.Window
        Me.cboSchemes.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cboSchemes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSchemes.Location = New System.Drawing.Point(72, 13)
        Me.cboSchemes.Name = "cboSchemes"
        Me.cboSchemes.Size = New System.Drawing.Size(144, 21)
        Me.cboSchemes.TabIndex = 4
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOK.Location = New System.Drawing.Point(265, 384)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnCancel.Location = New System.Drawing.Point(337, 384)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'cboSchemesSorted
        '
        Me.cboSchemesSorted.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSchemesSorted.Location = New System.Drawing.Point(584, 352)
        Me.cboSchemesSorted.Name = "cboSchemesSorted"
        Me.cboSchemesSorted.Size = New System.Drawing.Size(64, 21)
        Me.cboSchemesSorted.Sorted = True
        Me.cboSchemesSorted.TabIndex = 5
        Me.cboSchemesSorted.Visible = False
        '
        'frmSchemes
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(666, 424)
        Me.Controls.Add(Me.cboSchemesSorted)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cboSchemes)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSchemes"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manage schemes"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstCategories As System.Windows.Forms.ListBox
    Friend WithEvents cboSchemes As ComboWLine
    Friend WithEvents cboSchemesSorted As System.Windows.Forms.ComboBox
    Friend WithEvents lstFullProtect As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lstInitProtect As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lstTabs As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkMenus As System.Windows.Forms.CheckBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnDuplicate As System.Windows.Forms.Button
    Friend WithEvents mnuFullyProtect As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuFullClear As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInitProtect As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuInitClear As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTabs As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuTabClear As System.Windows.Forms.MenuItem
    Friend WithEvents btnALT As System.Windows.Forms.Button
    Friend WithEvents chkRecordMgrFull As System.Windows.Forms.CheckBox
    Friend WithEvents chkRecordManagerTabs As System.Windows.Forms.CheckBox
    Friend WithEvents chkRecordManagerInit As System.Windows.Forms.CheckBox
End Class
