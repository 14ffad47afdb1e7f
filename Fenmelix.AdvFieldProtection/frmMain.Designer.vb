Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cboFloating As System.Windows.Forms.ComboBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuManageSchemes As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuManual As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents lvwUsers As Fenmelix.AdvFieldProtection.ListViewWCombo
    Friend WithEvents lstUsers As lbACTUsers
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPassword As System.Windows.Forms.MenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mnuSyncOptions As System.Windows.Forms.MenuItem
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.lvwUsers = New Fenmelix.AdvFieldProtection.ListViewWCombo
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cboFloating = New System.Windows.Forms.ComboBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.mnuManageSchemes = New System.Windows.Forms.MenuItem
        Me.mnuPassword = New System.Windows.Forms.MenuItem
        Me.mnuSyncOptions = New System.Windows.Forms.MenuItem
        Me.menuHelp = New System.Windows.Forms.MenuItem
        Me.mnuManual = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.lstUsers = New lbACTUsers
        Me.Label1 = New System.Windows.Forms.Label
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'lvwUsers
        '
        Me.lvwUsers.AllowColumnResize = True
        Me.lvwUsers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvwUsers.FullRowSelect = True
        Me.lvwUsers.GridLines = True
        Me.lvwUsers.Location = New System.Drawing.Point(16, 16)
        Me.lvwUsers.MultiSelect = False
        Me.lvwUsers.Name = "lvwUsers"
        Me.lvwUsers.Size = New System.Drawing.Size(232, 216)
        Me.lvwUsers.SmallImageList = Me.ImageList1
        Me.lvwUsers.TabIndex = 2
        Me.lvwUsers.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "ID"
        Me.ColumnHeader1.Width = 0
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "User"
        Me.ColumnHeader2.Width = 103
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(1, 22)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(264, 16)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(264, 48)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'cboFloating
        '
        Me.cboFloating.Location = New System.Drawing.Point(128, 208)
        Me.cboFloating.Name = "cboFloating"
        Me.cboFloating.Size = New System.Drawing.Size(121, 21)
        Me.cboFloating.Sorted = True
        Me.cboFloating.TabIndex = 3
        Me.cboFloating.Text = "ComboBox1"
        Me.cboFloating.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptions, Me.menuHelp})
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 0
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuManageSchemes, Me.mnuPassword, Me.mnuSyncOptions})
        Me.mnuOptions.Text = "Options"
        '
        'mnuManageSchemes
        '
        Me.mnuManageSchemes.Index = 0
        Me.mnuManageSchemes.Text = "Manage schemes..."
        '
        'mnuPassword
        '
        Me.mnuPassword.Index = 1
        Me.mnuPassword.Text = "Change password..."
        '
        'mnuSyncOptions
        '
        Me.mnuSyncOptions.Index = 2
        Me.mnuSyncOptions.Text = "Synchronization environment..."
        '
        'menuHelp
        '
        Me.menuHelp.Index = 1
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuManual, Me.MenuItem2, Me.mnuAbout})
        Me.menuHelp.Text = "Help"
        '
        'mnuManual
        '
        Me.mnuManual.Index = 0
        Me.mnuManual.Text = "User's manual"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        Me.MenuItem2.Text = "-"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 2
        Me.mnuAbout.Text = "About..."
        '
        'lstUsers
        '
        Me.lstUsers.Location = New System.Drawing.Point(272, 208)
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.ShowActiveUsers = True
        Me.lstUsers.ShowAdministratorRole = True
        Me.lstUsers.ShowBrowseRole = True
        Me.lstUsers.ShowInactiveUsers = True
        Me.lstUsers.ShowManagerRole = True
        Me.lstUsers.ShowRestrictedRole = True
        Me.lstUsers.ShowStandardRole = True
        Me.lstUsers.Size = New System.Drawing.Size(40, 17)
        Me.lstUsers.Sorted = True
        Me.lstUsers.TabIndex = 5
        Me.lstUsers.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 248)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(296, 24)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "You need to restart ACT! for any changes to take effect."
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Scheme"
        Me.ColumnHeader3.Width = 110
        '
        'frmMain
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 275)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstUsers)
        Me.Controls.Add(Me.cboFloating)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lvwUsers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Advanced Field Protection"
        Me.ResumeLayout(False)

    End Sub

End Class
