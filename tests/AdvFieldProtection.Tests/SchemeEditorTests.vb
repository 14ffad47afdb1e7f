Imports System.IO
Imports Act.UI
Imports Interop.SHReader
Imports Fenmelix.AdvFieldProtection
Imports AdminPlugin = Fenmelix.AdvFieldProtection.Plugin
Imports Xunit

''' <summary>The scheme editor (frmSchemes) and the layout-tools dialog, opened as frmMain opens them.</summary>
Public Class SchemeEditorTests

    ''' <summary>
    ''' Edits the scheme through the menu that frmMain uses to open the editor, then restarts the
    ''' host as anna and checks that the reader applies the edits to John's record.
    ''' </summary>
    <Fact>
    Public Sub RenamedAndEditedSchemeReachesTheUsersAndTheReader()
        PrepareAddOn("pw", Sales, Anna)
        Dim app As ActApplication = StartAdmin()
        Dim main As New frmMain
        main.Show()
        Dim schemes As String() = Nothing, companyFields As String() = Nothing, companyTabs As String() = Nothing
        WithDialogs(Sub() main.mnuManageSchemes.PerformClick(),
                    Sub(f)
                        ' Any dialog other than the editor, such as a save prompt, is answered Yes
                        ' or OK.
                        If Not TypeOf f Is frmSchemes Then Answer(f) : Return
                        Dim e As frmSchemes = CType(f, frmSchemes)
                        schemes = e.cboSchemes.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray
                        e.cboSchemes.SelectedIndex = 0
                        ' The asserts on TBL_COMPANY keys show that index 1 is the Company
                        ' category. Its lists are read before going back to index 0 for the edits.
                        e.lstCategories.SelectedIndex = 1
                        companyFields = e.lstFullProtect.Items.Cast(Of Object).Select(AddressOf Key).ToArray
                        companyTabs = e.lstTabs.Items.Cast(Of Object).Select(AddressOf Key).ToArray
                        e.lstCategories.SelectedIndex = 0
                        e.txtName.Text = "Office"
                        ' John has a company name, so an if-not-blank protection of COMPANYNAME
                        ' must disable that field.
                        Tick(e.lstInitProtect, "TBL_CONTACT.COMPANYNAME")
                        ' The menu setting is checked through the replacedata menu item being
                        ' disabled.
                        e.chkMenus.Checked = True
                        e.btnOK.PerformClick()
                    End Sub)
        Assert.Equal({"Sales", "Create new scheme"}, schemes)
        ' Subset lets the list hold more entries besides these three.
        Assert.Subset(companyFields.ToHashSet, {"TBL_COMPANY.KEYACCOUNT", "TBL_COMPANY.RECORDMANAGER", "TBL_COMPANY.HIERARCHY"}.ToHashSet)
        ' In BaseDatabase, Details is the only tab any Company field names.
        Assert.Equal({"Company.Details"}, companyTabs)
        Assert.Equal("Office", AnnasScheme(main))
        main.btnOK.PerformClick()

        app = StartHost() ' "re-start ACT! for any changes to take effect"
        app.Logon("anna")
        ShowRecord(app, Act.Framework.RecordType.Contact, John)
        ' PHONE comes from the scheme's full protection; COMPANYNAME comes from the edit made
        ' above.
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Assert.False(Find(app, "TBL_CONTACT.COMPANYNAME").Enabled)
        Assert.False(app.MenuToolbarManager.Items.Find(Function(i) i.Name.EndsWith("/replacedata")).Enabled)
    End Sub

    ''' <summary>
    ''' Renames Sales to Old and Draft to Sales in one editor session. Each user must keep the
    ''' scheme they had, now under its new name.
    ''' </summary>
    <Fact>
    Public Sub NameGivenUpAndTakenInOneSessionLeavesEachUserOnTheirScheme()
        PrepareAddOn("pw", Sales, Anna)
        Dim data As New clsDataFileData(AddOnFile("Data.dat"), DBName)
        ' Draft has empty lists and every flag False. Users.dat then gives Sales to Anna and Draft
        ' to Admin.
        data.AddScheme("Draft", New ArrayList, New ArrayList, New ArrayList, New ArrayList, New ArrayList, False, False, False, False)
        data.Save()
        Call New clsUserFileData(AddOnFile("Users.dat"), DBName).Save({Anna, Admin}, {"Sales", "Draft"})
        StartAdmin()
        Dim main As New frmMain
        main.Show()
        WithDialogs(Sub() main.mnuManageSchemes.PerformClick(),
                    Sub(f)
                        If Not TypeOf f Is frmSchemes Then Answer(f) : Return
                        Dim e As frmSchemes = CType(f, frmSchemes)
                        ' Index 0 is Draft and index 1 is Sales, because the names are listed in
                        ' sorted order.
                        e.cboSchemes.SelectedIndex = 1 ' Sales becomes Old
                        e.txtName.Text = "Old"
                        ' Each scheme gets an edit, so switching away from it saves it.
                        Tick(e.lstFullProtect, "TBL_CONTACT.VIP")
                        e.cboSchemes.SelectedIndex = 0 ' Draft becomes Sales
                        e.txtName.Text = "Sales"
                        Tick(e.lstFullProtect, "TBL_CONTACT.VIP")
                        e.btnOK.PerformClick()
                    End Sub)
        Assert.Equal("Old", AnnasScheme(main))
        ' Admin's scheme was Draft; the user list now shows it under the name it took over.
        Assert.Equal("Sales", main.lvwUsers.Items.Cast(Of ListViewItem).First(Function(i) i.Text = Admin).SubItems(main.cColumnWithCombo).Text)
    End Sub

    ''' <summary>
    ''' A rename and a tick are saved by switching schemes, and Cancel must undo both in the file
    ''' and in memory.
    ''' </summary>
    <Fact>
    Public Sub CancelRestoresDataFileAndDropsTheRename()
        PrepareAddOn("pw", Sales, Anna)
        StartAdmin()
        ' Data.dat is read after StartAdmin and before any edit, then compared as whole text.
        Dim original As String = File.ReadAllText(AddOnFile("Data.dat"))
        Dim main As New frmMain
        main.Show()
        WithDialogs(Sub() main.mnuManageSchemes.PerformClick(),
                    Sub(f)
                        If Not TypeOf f Is frmSchemes Then Answer(f) : Return
                        Dim e As frmSchemes = CType(f, frmSchemes)
                        e.cboSchemes.SelectedIndex = 0
                        e.txtName.Text = "Office"
                        Tick(e.lstFullProtect, "TBL_CONTACT.VIP")
                        e.cboSchemes.SelectedIndex = 1 ' saves the rename (Yes)
                        e.btnCancel.PerformClick()     ' and takes it back (Yes)
                    End Sub)
        Assert.Equal(original, File.ReadAllText(AddOnFile("Data.dat")))
        ' The admin plug-in's in-memory scheme list holds only Sales again.
        Assert.Equal({"Sales"}, AdminPlugin.Schemes.Keys.Cast(Of String).ToArray)
        Assert.Equal("Sales", AnnasScheme(main))
    End Sub

    <Fact>
    Public Sub ListsKeepTheirEditsAndAnUnnamedSchemeIsNotSaved()
        PrepareAddOn("pw", Sales, Anna)
        StartAdmin()
        ' Sales is the only scheme here, so OpenEditor's index 0 selects it.
        Dim e As frmSchemes = OpenEditor()
        ' Full and if-not-blank protection exclude each other.
        Tick(e.lstInitProtect, "TBL_CONTACT.PHONE")
        Assert.Empty(Checked(e.lstFullProtect))
        Tick(e.lstFullProtect, "TBL_CONTACT.PHONE")
        Assert.Empty(Checked(e.lstInitProtect))
        ' An edit survives a switch to another category, and choosing "Create new scheme" saves it.
        Tick(e.lstInitProtect, "TBL_CONTACT.NOTES")
        Tick(e.lstTabs, "Contact.Personal")
        ' Moves to another category before switching schemes, so the edits have to survive the
        ' category change.
        e.lstCategories.SelectedIndex = 2
        ' Index 1 is "Create new scheme". Answer says Yes to saving the changes to Sales.
        WithDialogs(Sub() e.cboSchemes.SelectedIndex = 1, AddressOf Answer)
        Assert.Equal({"TBL_CONTACT.NOTES"}, Saved("Sales", clsDataFileData.ProtectType.Init))
        Assert.Equal({"Contact.Personal"}, Saved("Sales", clsDataFileData.ProtectType.Tabs))
        ' A new scheme without a name, or with another scheme's name, is neither saved on
        ' switching away nor on OK.
        Tick(e.lstFullProtect, "TBL_CONTACT.VIP")
        WithDialogs(Sub() e.cboSchemes.SelectedIndex = 0, AddressOf Answer)
        ' The combo stays on "Create new scheme", which shows the unnamed scheme was not saved.
        Assert.Equal("Create new scheme", e.cboSchemes.Text)
        WithDialogs(Sub() e.btnOK.PerformClick(), AddressOf Answer)
        ' Sales is already taken, so this name must be refused in the same way as an empty one.
        e.txtName.Text = "Sales"
        WithDialogs(Sub() e.cboSchemes.SelectedIndex = 0, AddressOf Answer)
        Assert.Equal("Create new scheme", e.cboSchemes.Text)
        WithDialogs(Sub() e.btnOK.PerformClick(), AddressOf Answer)
        ' OK was refused, so the editor stays open.
        Assert.False(e.IsDisposed)
        ' The VIP tick made on the new scheme never reached Sales.
        Assert.Equal({"TBL_CONTACT.PHONE"}, Saved("Sales", clsDataFileData.ProtectType.Full))
        Assert.Equal(1, New clsDataFileData(AdminPlugin.cSchemesFile, DBName).SchemesData.Count)
        ' A free name lets OK save the pending VIP tick.
        e.txtName.Text = "New"
        WithDialogs(Sub() e.btnOK.PerformClick(), AddressOf Answer)
        Assert.Equal({"TBL_CONTACT.VIP"}, Saved("New", clsDataFileData.ProtectType.Full))
    End Sub

    <Fact>
    Public Sub DuplicateKeepsTheOriginalAndDeleteRemovesTheScheme()
        PrepareAddOn("pw", Sales, Anna)
        StartAdmin()
        Dim e As frmSchemes = OpenEditor()
        ' The copy starts with Sales's lists, PHONE already ticked, so Copy ends with PHONE and
        ' VIP.
        e.btnDuplicate.PerformClick()
        e.txtName.Text = "Copy"
        Tick(e.lstFullProtect, "TBL_CONTACT.VIP")
        WithDialogs(Sub() e.btnOK.PerformClick(), AddressOf Answer)
        Assert.Equal({"TBL_CONTACT.PHONE"}, Saved("Sales", clsDataFileData.ProtectType.Full))
        Assert.Equal({"TBL_CONTACT.PHONE", "TBL_CONTACT.VIP"}, Saved("Copy", clsDataFileData.ProtectType.Full))

        e = OpenEditor() ' "Copy" sorts first
        WithDialogs(Sub() e.btnDelete.PerformClick(), AddressOf Answer)
        Assert.Equal({"Sales"}, New clsDataFileData(AdminPlugin.cSchemesFile, DBName).SchemesData.Keys.Cast(Of String).ToArray)
        ' bSchemesDeleted records that the session removed a scheme.
        Assert.True(e.bSchemesDeleted)
    End Sub

    <Fact>
    Public Sub LayoutToolsStoreTickedControlsPerViewAndTheReaderProtectsThem()
        ' Adds a NoteBox named noteCompany to the Company view of the test database.
        Dim extra As String() = {"control|Company|" & GetType(Fenmelix.AdvancedLayoutControls.NoteBox).FullName & "|noteCompany|"}
        PrepareAddOn("pw", Sales, Anna)
        StartAdmin(extra)
        ' The host's build puts the layout-controls add-on into Plugins\, where the editor looks for it.
        File.Copy(GetType(Fenmelix.AdvancedLayoutControls.NoteBox).Assembly.Location, Path.Combine(Application.StartupPath, "Plugins", "Fenmelix.AdvancedLayoutControls.dll"), True)
        Dim e As frmSchemes = OpenEditor()
        Assert.True(e.btnALT.Visible)
        ' In the Contact category, btnWebsite is protected and noteInfo hidden. In Company only
        ' noteCompany is hidden, so ToProtect is Nothing there.
        LayoutTools(e, "btnWebsite", "noteInfo")
        e.lstCategories.SelectedIndex = 1
        LayoutTools(e, Nothing, "noteCompany")
        WithDialogs(Sub() e.btnOK.PerformClick(), AddressOf Answer)
        ' Each entry reads category index, control type name, control name. Hidden controls are
        ' stored under ExpoCtrlInit.
        Assert.Equal({"0,WebButton,btnWebsite"}, Saved("Sales", clsDataFileData.ProtectType.ExpoCtrlFull))
        Assert.Equal({"0,NoteBox,noteInfo", "1,NoteBox,noteCompany"}, Saved("Sales", clsDataFileData.ProtectType.ExpoCtrlInit))

        Dim app As ActApplication = StartHost(extra)
        app.Logon("anna")
        Assert.False(Find(app, "btnWebsite").Enabled)
        Assert.False(Find(app, "noteInfo").Visible)
    End Sub

    ''' <summary>Each test's scheme for Anna: "Sales", PHONE fully protected.</summary>
    Private ReadOnly Sales As New Scheme With {.Full = New ArrayList From {"TBL_CONTACT.PHONE"}}

    ''' <summary>
    ''' The editor is shown modeless, so the tests can drive its controls directly. Index 0 selects
    ''' the first scheme in the combo.
    ''' </summary>
    Private Function OpenEditor() As frmSchemes
        Dim e As New frmSchemes
        e.Show()
        e.cboSchemes.SelectedIndex = 0
        Return e
    End Function

    Private Sub LayoutTools(ByVal e As frmSchemes, ByVal ToProtect As String, ByVal ToHide As String)
        WithDialogs(Sub() e.btnALT.PerformClick(),
                    Sub(f)
                        ' Only the layout-tools dialog is expected here; any other form would make
                        ' the cast throw.
                        Dim c As frmFenmelixControls = CType(f, frmFenmelixControls)
                        If ToProtect IsNot Nothing Then Tick(c.lstFullProtect, ToProtect)
                        Tick(c.lstHide, ToHide)
                        c.btnOK.PerformClick()
                    End Sub)
    End Sub

    ''' <summary>Answers a message box Yes, or OK where it has no Yes.</summary>
    Private Sub Answer(ByVal f As Form)
        ' Only the form's direct child buttons are searched.
        Dim buttons = f.Controls.OfType(Of Button)()
        If buttons.Any(Function(b) b.Text = "Yes") Then
            buttons.First(Function(b) b.Text = "Yes").PerformClick()
        Else
            ' First throws if the form has neither a Yes nor an OK button.
            buttons.First(Function(b) b.Text = "OK").PerformClick()
        End If
    End Sub

    ''' <summary>A list item's key: TABLE.COLUMN for fields, View.Tab for tabs, the name for controls.</summary>
    Private Shared Function Key(ByVal it As Object) As String
        If TypeOf it Is Control Then Return CType(it, Control).Name
        ' Other items are read late-bound, so any further item type must have TableName and
        ' ColumnName.
        Return If(TypeOf it Is Fenmelix.AdvFieldProtection.LayoutTabPage, it.FullName, it.TableName & "." & it.ColumnName)
    End Function

    Private Shared Sub Tick(ByVal lst As CheckedListBox, ByVal k As String)
        For i As Integer = 0 To lst.Items.Count - 1
            ' Stops at the first match. If no item matches, the ArgumentException names the
            ' missing key, so a mistyped key fails the test.
            If Key(lst.Items(i)) = k Then lst.SetItemChecked(i, True) : Return
        Next
        Throw New ArgumentException(k)
    End Sub

    Private Shared Function Checked(ByVal lst As CheckedListBox) As String()
        Return lst.CheckedItems.Cast(Of Object).Select(AddressOf Key).ToArray
    End Function

    ''' <summary>The scheme's items as Data.dat now holds them (the reader's read), empty entries left out.</summary>
    Private Shared Function Saved(ByVal Scheme As String, ByVal Type As clsDataFileData.ProtectType) As String()
        ' A new clsDataFileData reads the file again, so the editor's in-memory state plays no
        ' part in the result.
        Return New clsDataFileData(AdminPlugin.cSchemesFile, DBName).GetItemsToProtect(Scheme, Type).Cast(Of String).Where(Function(x) x <> "").ToArray
    End Function

    Private Shared Function AnnasScheme(ByVal main As frmMain) As String
        ' First throws if Anna has no row in the user list.
        Return main.lvwUsers.Items.Cast(Of ListViewItem).First(Function(i) i.Text = Anna).SubItems(main.cColumnWithCombo).Text
    End Function

End Class
