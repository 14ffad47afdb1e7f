Imports Microsoft.Win32
Imports ACTFramework = Act.Framework

Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Index of the scheme column; rows carry the user ID in column 0, the display name in column 1
    ''' and the scheme name here, as built by Populate_lvwUsers.
    ''' </summary>
    Public cColumnWithCombo As Integer = 2

    ''' <summary>
    ''' The row last clicked in the scheme column; the floating combo's key and selection handlers
    ''' read and write this row's scheme cell.
    ''' </summary>
    Dim lvItem As ListViewItem
    ''' <summary>
    ''' Set by any scheme choice in the combo; only used to decide whether OK shows the restart
    ''' notice.
    ''' </summary>
    Dim isDirty As Boolean = False
    ''' <summary>
    ''' Shared by several handlers, but each one reopens it with CreateSubKey and closes it again,
    ''' so no handler relies on it staying open.
    ''' </summary>
    Dim Key As RegistryKey

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Populate_lvwUsers()
        Populate_cboFloating()

        ' An empty or missing password stays so: SaveData asks for one before it saves.

        Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Application")
        ' Width 0 hides the user ID column, which SaveData still reads as the key for each row.
        lvwUsers.Columns(0).Width = 0
        Dim i As Integer
        For i = 1 To lvwUsers.Columns.Count - 1
            ' Column widths come from values ColWidth1, ColWidth2 and so on, with 106 pixels when
            ' a value is absent; SaveData writes the same names back.
            lvwUsers.Columns(i).Width = CInt(Key.GetValue("ColWidth" & CStr(i), "106"))
        Next
        Key.Close()

    End Sub

    Private Sub mnuManageSchemes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuManageSchemes.Click

        cboFloating.Visible = False

        Dim newSchemes As New frmSchemes
        newSchemes.ShowDialog()

        ' Each key/value pair in colNamesChanged moves rows showing the value's scheme name to the
        ' key's name; for the pairs A to B and then C to A, a row showing B becomes A and is not
        ' then turned into C.
        If newSchemes.colNamesChanged.Count > 0 Then
            Dim i As Integer
            Dim sOldScheme As String, sNewScheme As String
            Dim coll As ICollection = newSchemes.colNamesChanged.Keys
            Dim enm As IEnumerator = coll.GetEnumerator
            ' Rows already renamed, so that a name given up and taken by another scheme in the
            ' same session does not move them twice.
            Dim colRenamed As New Hashtable
            While enm.MoveNext
                sOldScheme = CStr(enm.Current)
                sNewScheme = CStr(newSchemes.colNamesChanged(sOldScheme))
                For i = 0 To lvwUsers.Items.Count - 1
                    If lvwUsers.Items(i).SubItems(cColumnWithCombo).Text = sNewScheme AndAlso Not colRenamed.Contains(i) Then
                        lvwUsers.Items(i).SubItems(cColumnWithCombo).Text = sOldScheme
                        colRenamed.Add(i, Nothing)
                    End If
                Next
            End While
        End If

        ' Reloaded after the dialog so the combo offers the current scheme names.
        Populate_cboFloating()

        If newSchemes.bSchemesDeleted Then
            ' Cancel is disabled so the form can only be left through OK, which saves the grid
            ' with the blanked users.
            btnCancel.Enabled = False
            ' Blanks any user whose scheme is no longer in Plugin.Schemes; other unsaved
            ' choices in the grid stay.
            For i As Integer = 0 To lvwUsers.Items.Count - 1
                If Not Plugin.Schemes.Contains(lvwUsers.Items(i).SubItems(cColumnWithCombo).Text) Then lvwUsers.Items(i).SubItems(cColumnWithCombo).Text = ""
            Next
        End If

    End Sub

    Private Sub cboFloating_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cboFloating.KeyPress
        ' Move back to list
        Select Case e.KeyChar
            ' Escape copies the cell's text back into the combo and hides it; Enter just hides it,
            ' because the cell was already updated when the selection changed.
            Case Chr(27)
                cboFloating.Text = lvItem.SubItems(cColumnWithCombo).Text
                cboFloating.Visible = False
            Case Chr(13)
                cboFloating.Visible = False
        End Select

    End Sub

    Private Sub lvwUsers_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwUsers.MouseUp
        ' Display and use the combo box to change values
        ' Get location of mouse click and translate to column/row

        Dim i As Integer
        Dim pxEdit As Integer ' pixels to edit

        ' pxEdit is the summed width of the columns left of the scheme column, e.g. 0 + 106 = 106,
        ' so a click at X = 50 is ignored.
        For i = 0 To cColumnWithCombo - 1
            pxEdit += Me.lvwUsers.Columns(i).Width
        Next

        If e.X < pxEdit Then Exit Sub

        ' If subitem hit, find location and then put a combobox on it
        lvItem = lvwUsers.GetItemAt(e.X, e.Y)
        If Not lvItem Is Nothing Then
            ' Size the combo to the subitem bounds
            Dim bounds As Rectangle = lvItem.Bounds
            ' The rectangle starts at pxEdit and spans the scheme column's width on the clicked
            ' row.
            Dim r As New Rectangle(pxEdit, bounds.Y, Me.lvwUsers.Columns(cColumnWithCombo).Width, bounds.Height)

            ' Adjust for if the edited value is scrolled out of view
            If r.Left + Me.lvwUsers.Columns(cColumnWithCombo).Width < 0 Then
                Exit Sub
            ElseIf r.Left < 0 Then
                If r.Left + Me.lvwUsers.Columns(cColumnWithCombo).Width > Me.lvwUsers.Width Then
                    'Rectangle is longer than lvwUsers width too
                    r.Width = Me.lvwUsers.Width
                    r.X = 0
                Else
                    ' Only bit of column is off - Left I believe
                    r.Width = Me.lvwUsers.Columns(cColumnWithCombo).Width + r.Left
                    r.X = pxEdit
                End If
            ElseIf (pxEdit + Me.lvwUsers.Columns(cColumnWithCombo).Width) > Me.lvwUsers.Width Then
                ' Only Bit of column is right of control - Right I believe
                ' Resize rectangle to "bit of columnn" through to end of listview
                r.Width = Me.lvwUsers.Columns(cColumnWithCombo).Width + (lvwUsers.Width - pxEdit - Me.lvwUsers.Columns(cColumnWithCombo).Width)
            Else
                ' Entire column on screen so do nothing
            End If

            ' Offset rectangle for listview "border"
            r.Y += Me.lvwUsers.Top + 4
            r.X += Me.lvwUsers.Left + 5
            r.Width -= 4
            r.Height -= 3

            ' Size the combo to fit
            cboFloating.Bounds = r

            ' Any failure reading the cell leaves the combo blank rather than showing stale text.
            Try
                cboFloating.Text = lvItem.SubItems(cColumnWithCombo).Text
                cboFloating.Text = Trim(cboFloating.Text)
            Catch ex As Exception
                cboFloating.Text = ""
            End Try

            cboFloating.Visible = True
            cboFloating.BringToFront()
            ' Focus is given to the combo so that Leave fires and hides it when the user moves
            ' elsewhere.
            cboFloating.Focus()

        End If

    End Sub

    Private Sub lvwUsers_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwUsers.Click
        cboFloating.Visible = False
    End Sub

    Private Sub lvwUsers_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwUsers.ColumnClick
        cboFloating.Visible = False
    End Sub

    Private Sub cboFloating_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFloating.Leave
        cboFloating.Visible = False
    End Sub

    Private Sub cboFloating_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFloating.SelectedIndexChanged
        ' The "none" entry is stored as an empty cell, the same as a user with no scheme.
        If cboFloating.Text = cNone Then
            lvItem.SubItems(cColumnWithCombo).Text = ""
        Else
            lvItem.SubItems(cColumnWithCombo).Text = cboFloating.Text
        End If
        isDirty = True
    End Sub

    Private Sub Populate_lvwUsers()

        lstUsers.Items.Clear()
        ' lstUsers serves as a source of ACT users; each of its items is cast to a User below.
        lstUsers.Populate(ACTAPP)

        lvwUsers.Items.Clear()

        Dim i As Integer
        Dim user As ACTFramework.Users.User
        Dim lstVI As ListViewItem
        For i = 0 To lstUsers.Items.Count - 1
            user = CType(lstUsers.Items(i), ACTFramework.Users.User)
            lstVI = New ListViewItem(user.ID.ToString())
            lstVI.SubItems.Add(user.DisplayName)
            ' A user gets a scheme cell only if UsersData holds an entry for the ID and that
            ' scheme still exists; a stale or missing entry shows blank.
            If Not Plugin.UsersData.Contains(user.ID.ToString()) OrElse Not Plugin.Schemes.Contains(Plugin.UsersData(user.ID.ToString())) Then
                lstVI.SubItems.Add("")
            Else
                lstVI.SubItems.Add(Plugin.UsersData(user.ID.ToString()))
            End If
            lvwUsers.Items.Add(lstVI)
        Next

    End Sub

    Private Sub Populate_cboFloating()

        Dim enm As IEnumerator = Plugin.Schemes.Keys.GetEnumerator
        cboFloating.Items.Clear()
        ' The "none" entry always comes first, followed by the scheme names in the order the
        ' Schemes keys enumerate.
        cboFloating.Items.Add(Plugin.cNone)
        While enm.MoveNext
            cboFloating.Items.Add(enm.Current)
        End While

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes without saving anything, including column widths.
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If isDirty Then
            ' The notice is shown before saving, and the form closes whether or not SaveData
            ' completes.
            MessageBox.Show("You need to re-start ACT! for any changes to take effect!", cAppName)
        End If

        SaveData()

        Me.Close()

    End Sub

    Private Sub SaveData()

        ' Saving needs a password; if the user cancels the prompt, neither the schemes nor the
        ' column widths are written.
        If sPassword Is Nothing OrElse sPassword = "" Then
            Dim MyGetPassword As New frmPassword(False, "")
            If MyGetPassword.ShowDialog() = DialogResult.OK Then
                ChangePassword(MyGetPassword.ReturnedValue)
            Else
                MessageBox.Show("Save operation aborted. No password set.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        ' These are parallel arrays, pairing UsersKey(i) with UsersScheme(i). With no rows, both
        ' are empty.
        Dim UsersScheme(lvwUsers.Items.Count - 1) As String
        Dim UsersKey(lvwUsers.Items.Count - 1) As String

        Dim i As Integer

        For i = 0 To lvwUsers.Items.Count - 1
            ' The key for each row is the user ID from the hidden column; blank scheme cells are
            ' saved as empty strings.
            UsersKey(i) = lvwUsers.Items(i).SubItems(0).Text
            UsersScheme(i) = lvwUsers.Items(i).SubItems(cColumnWithCombo).Text
        Next

        UserFileData.Save(UsersKey, UsersScheme)

        ' Save column widths
        Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Application")
        ' Starts at 1, matching the load in frmMain_Load; column 0 is never stored and stays
        ' hidden.
        For i = 1 To lvwUsers.Columns.Count - 1
            Key.SetValue("ColWidth" & CStr(i), lvwUsers.Columns(i).Width)
        Next
        Key.Close()

    End Sub

    Private Sub mnuPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPassword.Click
        Dim MyGetPassword As New frmPassword(True, sPassword)
        If MyGetPassword.ShowDialog() = DialogResult.OK Then
            ' ChangePassword is only called when the entered value differs from the current one.
            If sPassword <> MyGetPassword.ReturnedValue Then
                ' For security reasons we need to also re-save data (encrypt) this file
                ChangePassword(MyGetPassword.ReturnedValue)
            End If
        End If

    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        FenmelixRegistrationInfo.DisplayHelpScreen(ExpReg, cAppName, cAppVersion, cAppKey, cAppCode)
    End Sub

    Private Sub mnuManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuManual.Click
        Try
            ' Opens the manual with whatever program the system associates with the file; any
            ' failure shows the message instead.
            Process.Start(cUsersManualPath)
        Catch ex As Exception
            MessageBox.Show("Unable to locate the User's manual or Adobe Reader is not installed on this machine.", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub mnuSyncOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSyncOptions.Click
        Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Application")
        ' The value named by sActualDBName is read before and after the options dialog so a change
        ' can be detected.
        Dim sOldValue As String = CStr(Key.GetValue(sActualDBName, String.Empty))
        Key.Close()
        Dim syncOptions As New frmSyncOptions
        If syncOptions.ShowDialog() = DialogResult.OK Then
            Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Application")
            Dim sNewValue As String = CStr(Key.GetValue(sActualDBName, String.Empty))
            Key.Close()
            ' The comparison ignores case, so "Db" and "db" count as unchanged; on a real change
            ' the form closes without saving grid edits.
            If sOldValue.ToLower() <> sNewValue.ToLower() Then
                MessageBox.Show("Please close ACT! for the changes to take effect.", cAppName, MessageBoxButtons.OK)
                Me.Close()
            End If
        End If

    End Sub

End Class
