' Edits named protection schemes held by Plugin.DataFileData, each listing fields to protect fully
' or initially, tabs to hide, two control lists and four flags. Picking a scheme in the combo
' loads its lists into form-level ArrayLists. The category list then fills the three checked lists
' for contact, company or group from those arrays, and UpdateItemsToProtect merges the check marks
' back before a category switch or a save. SaveChanges replaces the scheme under the name in
' txtName, writes the file and rebuilds the combo, with bSkip holding back the selection handler
' that the rebuild raises. isDirty drives the save prompts, the file text read at load lets Cancel
' restore it, and colNamesChanged and bSchemesDeleted report renames and deletions to the caller.
Option Explicit On 

Imports System
Imports System.Windows.Forms
Imports Act.Framework
Imports System.Drawing

Public Class frmSchemes
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
#Region " Declarations "

    ''' <summary>
    ''' Values follow the order of the items in lstCategories (Contact, Company, Group), so a list
    ''' index can be cast to this enum.
    ''' </summary>
    Private Enum FieldType
        Contact = 0
        Company = 1
        Group = 2
    End Enum
    ''' <summary>
    ''' Name of the scheme loaded in the editor; it is empty while a new, unsaved scheme is being
    ''' built, which makes SaveChanges skip the rename record.
    ''' </summary>
    Private sCurrentScheme As String
    ''' <summary>
    ''' Holds "Table.Column" keys for all three record types at once; a checked list shows only the
    ''' selected category, and UpdateItemsToProtect adds or removes only the keys on screen, so keys
    ''' of other categories survive a category switch.
    ''' </summary>
    Private arrFieldsToFullyProtect As New ArrayList
    Private arrFieldsToInitProtect As New ArrayList
    ''' <summary>
    ''' Holds the FullName of each LayoutTabPage to hide, for every category.
    ''' </summary>
    Private arrTabsToHide As New ArrayList
    ''' <summary>
    ''' Controls of the selected record type, refetched on each category change when bFenmelix is
    ''' set and handed to frmFenmelixControls together with the two lists below.
    ''' </summary>
    Private arrFenmelixControls As New ArrayList
    Private arrFenmelixToFullyProtect As New ArrayList
    Private arrFenmelixToHide As New ArrayList
    ''' <summary>
    ''' Set by edits to the name, the checked lists, the checkboxes or the control dialog; OK and
    ''' the scheme combo read it to prompt for a save, and it is cleared after each load or merge.
    ''' </summary>
    Private isDirty As Boolean = False
    Private bSkip As Boolean = False 'used to skip cboSchemes_SelectedIndexChanged
    Private bSkipIt As Boolean = False 'used to skip txtName_Click()
    Private bLoading As Boolean = False 'set to True while form is loading
    Private bAuto As Boolean = False 'set to true when checking/unchecking fields through code.
    Private cNewItem As String = "Create new scheme"
    Private cTypeAName As String = "<Type a name>"
    Private bHasSavedChanges As Boolean = False 'used in btnCancel_Click
    ''' <summary>
    ''' Declared with no type, so it is an Object and TableName and ColumnName are resolved at run
    ''' time, letting the same code read framework field descriptors and VirtualField items alike.
    ''' </summary>
    Private FieldDesc
    Private tTabPage As LayoutTabPage
    Private bMenuDisable As Boolean
    Public bSchemesDeleted As Boolean
    ''' <summary>
    ''' Maps a scheme's new name to the name it had when the editor opened; SaveChanges fills it on
    ''' a rename and Cancel empties it when the file is restored.
    ''' </summary>
    Public colNamesChanged As New Hashtable
    ''' <summary>
    ''' Set at load when the plugin DLL exists; only then are controls fetched and can the button
    ''' that edits them appear.
    ''' </summary>
    Private bFenmelix As Boolean
    Private bRecordMgrFull As Boolean
    Private bRecordMgrInit As Boolean
    Private bRecordMgrTab As Boolean
    ''' <summary>Data.dat as it was when the editor opened, for Cancel.</summary>
    Private sOriginalData As String

#End Region

#Region " Form Events "

    ''' <summary>
    ''' bLoading stays True while the category list is bound, because binding its DataSource raises
    ''' SelectedIndexChanged and both Populate_lst methods return early while loading.
    ''' </summary>
    Private Sub frmSchemes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bLoading = True

        Dim finfo As New System.IO.FileInfo(Application.StartupPath & "\Plugins\Fenmelix.AdvancedLayoutControls.dll")
        bFenmelix = finfo.Exists
        ' Read before anything can save in this session, so this copy is the file as the editor
        ' found it and Cancel can write it back.
        sOriginalData = IO.File.ReadAllText(Plugin.DataFileData.FileLocation)

        Populate_lstCategories()
        Populate_cboSchemes(Nothing)

        cboSchemes.Focus()

        ' Hidden until a scheme is picked and the selected record type turns out to have controls.
        btnALT.Visible = False
        bLoading = False
    End Sub

    ''' <summary>
    ''' Saves only when edits are pending and the user agrees; a missing or already used name stops
    ''' the close so the user can fix it, otherwise the dialog closes with OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If isDirty Then
            If MessageBox.Show("Do you want to save the changes you made to the current scheme?", Plugin.cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                'Make sure the user didn't forget to name the scheme.
                If (txtName.Text = "" OrElse txtName.Text = cTypeAName) Then
                    MessageBox.Show("Please give a name to your new scheme.", Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtName.Text = ""
                    txtName.Focus()
                    Exit Sub
                End If
                'Nor gave it the name of another scheme: each name is stored once.
                If txtName.Text <> sCurrentScheme AndAlso Plugin.Schemes.Contains(txtName.Text) Then
                    MessageBox.Show("A scheme with this name already exists.", Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtName.Focus()
                    Exit Sub
                End If

                ' The new name is passed as the combo value, so after SaveChanges rebuilds the
                ' list the renamed scheme stays selected.
                SaveChanges(txtName.Text)
                btnDelete.Enabled = True
            End If
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Restores the ini file to its original state.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only after SaveChanges has run in this session is there something to offer to undo;
        ' otherwise this handler does nothing.
        If bHasSavedChanges Then
            If MessageBox.Show("Do you want to cancel all changes made?", Plugin.cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' Yes writes back the file as it was when the editor opened and replaces the
                ' in-memory data with a new instance read from it; no rename is carried over.
                IO.File.WriteAllText(Plugin.DataFileData.FileLocation, sOriginalData)
                colNamesChanged.Clear()
                ' The data object is rebuilt from the restored file, so what is in memory matches
                ' the disk again.
                Plugin.DataFileData = New clsDataFileData(Plugin.DataFileData.FileLocation, Plugin.sDBName)
                DialogResult = DialogResult.Cancel
            Else
                ' No keeps what was saved: the data is written once more and the dialog returns
                ' OK.
                Plugin.DataFileData.Save()
                DialogResult = DialogResult.OK
            End If
        End If
    End Sub

#End Region

#Region " Populate Functions "

    ''' <summary>
    ''' Populates the Schemes combo box.
    ''' </summary>
    ''' <param name="defaultValue">The value to select in the combo upon the end of population.</param>
    Private Sub Populate_cboSchemes(ByVal defaultValue As String)
        ' Names come from the keys of Plugin.Schemes, pass through cboSchemesSorted and are copied
        ' in its order into cboSchemes, with the create-new entry last. With "Sales" and "Admin"
        ' and defaultValue "Sales", that item is selected, txtName shows it, and its five lists
        ' and four flags are loaded. Setting SelectedIndex raises the combo's change event, so
        ' callers that must not trigger a reload set bSkip first.
        cboSchemes.Items.Clear()
        cboSchemesSorted.Items.Clear()

        'used to populate the combo
        Dim i As Integer

        If Not (Plugin.Schemes.Count = 0) Then
            For Each o As DictionaryEntry In Plugin.Schemes
                cboSchemesSorted.Items.Add(o.Key.ToString)
            Next
        End If

        For i = 0 To cboSchemesSorted.Items.Count - 1
            cboSchemes.Items.Add(cboSchemesSorted.Items.Item(i))
        Next
        cboSchemes.Items.Add(cNewItem)

        If defaultValue Is Nothing = False Then
            For i = 0 To cboSchemes.Items.Count - 1
                If cboSchemes.Items.Item(i).ToString = defaultValue Then
                    cboSchemes.SelectedIndex = i
                    If cboSchemes.Text <> cNewItem Then txtName.Text = defaultValue
                    ' The create-new entry has no stored settings, so the loop stops once it is
                    ' selected.
                    If cboSchemes.Text = cNewItem Then Exit For 'it has no settings to load
                    arrFieldsToFullyProtect = Plugin.DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.Full)
                    arrFieldsToInitProtect = Plugin.DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.Init)
                    arrTabsToHide = Plugin.DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.Tabs)
                    arrFenmelixToFullyProtect = Plugin.DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.ExpoCtrlFull)
                    arrFenmelixToHide = Plugin.DataFileData.GetItemsToProtect(defaultValue, clsDataFileData.ProtectType.ExpoCtrlInit)
                    bMenuDisable = Plugin.DataFileData.IsMenuHide(defaultValue)
                    chkMenus.Checked = bMenuDisable
                    bRecordMgrFull = Plugin.DataFileData.IsRecordManagerBased(defaultValue, clsDataFileData.ProtectType.Full)
                    chkRecordMgrFull.Checked = bRecordMgrFull
                    bRecordMgrInit = Plugin.DataFileData.IsRecordManagerBased(defaultValue, clsDataFileData.ProtectType.Init)
                    chkRecordManagerInit.Checked = bRecordMgrInit
                    bRecordMgrTab = Plugin.DataFileData.IsRecordManagerBased(defaultValue, clsDataFileData.ProtectType.Tabs)
                    chkRecordManagerTabs.Checked = bRecordMgrTab
                End If
            Next
        Else
            ' With no name given nothing is selected, and the arrays and checkboxes keep their
            ' values.
            cboSchemes.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Populates the Categories list box.
    ''' </summary>
    Private Sub Populate_lstCategories()
        ' The order must match the FieldType enum, since the selected index is cast to it.
        Dim arrData() As String = {"Contact", "Company", "Group"}
        lstCategories.DataSource = arrData
    End Sub

    ''' <summary>
    ''' Populates one of the check list boxes containing Act! fields.
    ''' </summary>
    ''' <param name="lst">the check list box to take care of.</param>
    ''' <param name="arrChecked">an arraylist containing the items that should be checked.</param>
    ''' <param name="FieldType">the record type of the fields.</param>
    Private Sub Populate_lstFields(ByVal lst As CheckedListBox, ByVal arrChecked As ArrayList, ByVal FieldType As RecordType)
        ' Returns while the form loads; the lists are filled later by the combo and category
        ' handlers.
        If bLoading Then Exit Sub

        lst.SuspendLayout()
        lst.Items.Clear()
        lst.DisplayMember = "Name"
        Dim flds As Global.Act.Framework.Database.FieldDescriptorCollection = Plugin.ACTAPP.ActFramework.Fields.GetFields(FieldType)

        Dim enumField As System.Collections.IEnumerator = flds.GetEnumerator
        ' A framework field is checked when its TableName.ColumnName key is in arrChecked; an
        ' empty arrChecked skips the lookups and leaves every item unchecked.
        If arrChecked.Count = 0 Then
            While enumField.MoveNext
                lst.Items.Add(enumField.Current, False)
            End While
        Else
            While enumField.MoveNext
                FieldDesc = enumField.Current
                If arrChecked.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                    lst.Items.Add(enumField.Current, True)
                Else
                    lst.Items.Add(enumField.Current, False)
                End If
            End While
        End If

        Dim fldVirtualData As VirtualField

        '--- ADD MANUAL FIELDS ---

        Select Case FieldType
            Case RecordType.Contact
                fldVirtualData = New VirtualField("TBL_CONTACT.ACCESS")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
                fldVirtualData = New VirtualField("TBL_CONTACT.RECORDMANAGER")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
            Case RecordType.Company
                fldVirtualData = New VirtualField("TBL_COMPANY.RECORDMANAGER")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
                fldVirtualData = New VirtualField("TBL_COMPANY.HIERARCHY")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
            Case RecordType.Group
                fldVirtualData = New VirtualField("TBL_GROUP.ACCESS")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
                fldVirtualData = New VirtualField("TBL_GROUP.RECORDMANAGER")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
                fldVirtualData = New VirtualField("TBL_GROUP.HIERARCHY")
                lst.Items.Add(fldVirtualData, arrChecked.Contains(fldVirtualData.TableName & "." & fldVirtualData.ColumnName))
        End Select

        lst.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Populates one of the check list boxes containing Act! tabs.
    ''' </summary>
    ''' <param name="lst">the check list box to take care of.</param>
    ''' <param name="arrChecked">an arraylist containing the items that should be checked.</param>
    ''' <param name="FieldType">the tab type.</param>
    Private Sub Populate_lstTabs(ByVal lst As CheckedListBox, ByVal arrChecked As ArrayList, ByVal FieldType As RecordType)
        If bLoading Then Exit Sub

        ' Each tab page is wrapped in a LayoutTabPage for its record type, and a page whose
        ' wrapping throws is left out of the list. Items are checked when their FullName is in
        ' arrChecked, the same key UpdateItemsToProtect stores.
        Dim ar As ArrayList = LayoutTabPage.GetTabPages(FieldType)

        lst.SuspendLayout()
        lst.Items.Clear()
        lst.DisplayMember = "Text"
        Dim enumTab As System.Collections.IEnumerator = ar.GetEnumerator
        If arrChecked.Count = 0 Then
            While enumTab.MoveNext
                Dim t As TabPage = CType(enumTab.Current, TabPage)
                Try
                    Dim ltp As New LayoutTabPage(t, FieldType)
                    lst.Items.Add(ltp, False)
                Catch ex As Exception
                End Try
            End While
        Else
            While enumTab.MoveNext
                Dim t As TabPage = CType(enumTab.Current, TabPage)
                Try
                    Dim ltp As New LayoutTabPage(t, FieldType)
                    lst.Items.Add(ltp, arrChecked.Contains(ltp.FullName))
                Catch ex As Exception
                End Try
            End While
        End If
    End Sub

    Private Sub cboSchemes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSchemes.SelectedIndexChanged
        ' bSkip is set whenever code changes the combo itself, so only a pick by the user prompts
        ' and reloads.
        If bSkip Then Exit Sub
        If bLoading Then Exit Sub

        If isDirty Then
            If MessageBox.Show("Do you want to save the changes you made to this scheme?", Plugin.cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
            MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ' Applies the same name checks as OK; the message names a duplicate when the typed
                ' name already exists, otherwise it asks for a name.
                If txtName.Text = "" OrElse txtName.Text = cTypeAName OrElse (txtName.Text <> sCurrentScheme AndAlso Plugin.Schemes.Contains(txtName.Text)) Then
                    ' As on OK, a scheme without a name of its own is not saved: the combo goes back to it.
                    MessageBox.Show(If(Plugin.Schemes.Contains(txtName.Text), "A scheme with this name already exists.", "Please give a name to your new scheme."), Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    bSkip = True
                    ' Puts the combo back on the scheme being edited, or on the create-new entry
                    ' when that scheme has no name yet, with bSkip set so this handler does not
                    ' run again.
                    cboSchemes.Text = If(sCurrentScheme = "", cNewItem, sCurrentScheme)
                    bSkip = False
                    Exit Sub
                End If
                bSkip = True
                ' sCurrentScheme still names the old scheme here, so SaveChanges replaces that one
                ' under txtName; passing the combo text keeps the user's new pick selected, and
                ' SaveChanges then sets sCurrentScheme to it before the code below loads it.
                SaveChanges(cboSchemes.Text)
                bSkip = False
            End If
        End If

        If cboSchemes.Text <> cNewItem Then
            sCurrentScheme = cboSchemes.Text
            txtName.Text = sCurrentScheme
            btnDelete.Enabled = True

            'Now here's the deal.
            'When a user selects a scheme from the combo, the saved settings have to be shown.
            arrFieldsToFullyProtect = Plugin.DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.Full)
            arrFieldsToInitProtect = Plugin.DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.Init)
            arrTabsToHide = Plugin.DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.Tabs)
            arrFenmelixToFullyProtect = Plugin.DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.ExpoCtrlFull)
            arrFenmelixToHide = Plugin.DataFileData.GetItemsToProtect(sCurrentScheme, clsDataFileData.ProtectType.ExpoCtrlInit)
            'End populate action

            btnDuplicate.Enabled = True
            ' Flags are held in fields first and copied to the checkboxes only after the lists are
            ' refilled.
            bMenuDisable = Plugin.DataFileData.IsMenuHide(sCurrentScheme)
            bRecordMgrFull = Plugin.DataFileData.IsRecordManagerBased(sCurrentScheme, clsDataFileData.ProtectType.Full)
            bRecordMgrInit = Plugin.DataFileData.IsRecordManagerBased(sCurrentScheme, clsDataFileData.ProtectType.Init)
            bRecordMgrTab = Plugin.DataFileData.IsRecordManagerBased(sCurrentScheme, clsDataFileData.ProtectType.Tabs)
        Else
            ' A new scheme starts with empty lists, the menu flag on and the three record manager
            ' flags off; the placeholder name is written with bSkipIt set.
            sCurrentScheme = ""
            btnDelete.Enabled = False 'can't delete it if it's not created yet
            btnDuplicate.Enabled = False
            bSkipIt = True
            txtName.Text = cTypeAName
            bSkipIt = False
            arrFieldsToFullyProtect.Clear()
            arrFieldsToInitProtect.Clear()
            arrFenmelixToFullyProtect.Clear()
            arrFenmelixToHide.Clear()
            arrTabsToHide.Clear()
            bMenuDisable = True
            bRecordMgrFull = False
            bRecordMgrInit = False
            bRecordMgrTab = False
        End If

        ' bAuto makes lst_ItemCheck skip its cross-unchecking while the lists are refilled here
        ' with contact data.
        bAuto = True
        Populate_lstFields(lstFullProtect, arrFieldsToFullyProtect, FieldType.Contact)
        Populate_lstFields(lstInitProtect, arrFieldsToInitProtect, FieldType.Contact)
        Populate_lstTabs(lstTabs, arrTabsToHide, FieldType.Contact)
        If bFenmelix Then
            arrFenmelixControls = FenmelixControl.GetControls(RecordType.Contact)
            If Not arrFenmelixControls Is Nothing Then btnALT.Visible = (arrFenmelixControls.Count > 0)
        End If
        bAuto = False
        ' Assigning a checkbox a different value raises chk_CheckedChanged, which sets isDirty.
        chkMenus.Checked = bMenuDisable
        chkRecordMgrFull.Checked = bRecordMgrFull
        chkRecordManagerInit.Checked = bRecordMgrInit
        chkRecordManagerTabs.Checked = bRecordMgrTab

        txtName.Enabled = True
        lstCategories.Enabled = True
        lstFullProtect.Enabled = True
        lstInitProtect.Enabled = True
        lstTabs.Enabled = True
        ' Cleared last because the refills and checkbox assignments above can set it through the
        ' change handlers, and a freshly loaded scheme has no edits.
        isDirty = False
    End Sub

    Private Sub lstCategories_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCategories.SelectedIndexChanged
        'Here we go, it's like in cboSchemes_SelectedIndexChanged, now we're using this event
        'to handle the current settings.
        ' The edits stay unsaved in the arrays, so the scheme stays dirty.
        If isDirty Then UpdateItemsToProtect() : isDirty = True
        ' The merge above runs before the lists are refilled, so check marks made on the old
        ' category reach the arrays. Indices 0 and 1 are contact and company and go through the
        ' FieldType cast; index 2 is group.
        If lstCategories.SelectedIndex < 2 Then
            'This is a contact or a company.
            Populate_lstFields(lstFullProtect, arrFieldsToFullyProtect, CType(lstCategories.SelectedIndex, FieldType))
            Populate_lstFields(lstInitProtect, arrFieldsToInitProtect, CType(lstCategories.SelectedIndex, FieldType))
            Populate_lstTabs(lstTabs, arrTabsToHide, CType(lstCategories.SelectedIndex, FieldType))
            If bFenmelix Then
                arrFenmelixControls = FenmelixControl.GetControls(CType(lstCategories.SelectedIndex, RecordType))
                If Not arrFenmelixControls Is Nothing Then btnALT.Visible = (arrFenmelixControls.Count > 0)
            End If
        Else
            'This is a group.
            Populate_lstFields(lstFullProtect, arrFieldsToFullyProtect, RecordType.Group)
            Populate_lstFields(lstInitProtect, arrFieldsToInitProtect, RecordType.Group)
            Populate_lstTabs(lstTabs, arrTabsToHide, RecordType.Group)
            If bFenmelix Then
                arrFenmelixControls = FenmelixControl.GetControls(RecordType.Group)
                If Not arrFenmelixControls Is Nothing Then btnALT.Visible = (arrFenmelixControls.Count > 0)
            End If
        End If
    End Sub

#End Region

#Region " Place fields in ArrayLists "

    ''' <summary>
    ''' Used to update the ArrayLists containing
    ''' the controls and tabs that the user wants to
    ''' hide with the selected ini file when he clicks
    ''' on the Save button.
    ''' </summary>
    Private Sub UpdateItemsToProtect()
        ' Merges the check marks of the three lists back into the arrays: a checked item's key is
        ' added if absent, an unchecked item's key is removed if present, and keys not on screen
        ' are left alone. With a company key in arrFieldsToFullyProtect while contact fields are
        ' shown, unchecking a contact field removes only that field's key. The Count tests just
        ' skip lookups on an empty array.
        Dim i As Integer

        'Loop through the items of lstFullProtect
        For i = 0 To lstFullProtect.Items.Count - 1
            ' FieldDesc is late-bound, so both framework fields and VirtualField items give their
            ' key here.
            FieldDesc = lstFullProtect.Items.Item(i)
            If lstFullProtect.CheckedItems.Contains(FieldDesc) Then
                'Item is checked.
                If arrFieldsToFullyProtect.Count Then
                    'Path: HideType->List->Hide 
                    If Not arrFieldsToFullyProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                        arrFieldsToFullyProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                Else
                    arrFieldsToFullyProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                End If
            Else
                'Item is not checked.
                If arrFieldsToFullyProtect.Count Then
                    'Path: HideType->List->Hide 
                    If arrFieldsToFullyProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                        arrFieldsToFullyProtect.Remove(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                End If
            End If
        Next

        'Loop through the items of lstInitProtect
        For i = 0 To lstInitProtect.Items.Count - 1
            FieldDesc = lstInitProtect.Items.Item(i)
            If lstInitProtect.CheckedItems.Contains(FieldDesc) Then
                'Item is checked.
                If arrFieldsToInitProtect.Count Then
                    'Path: HideType->List->Hide 
                    If Not arrFieldsToInitProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                        arrFieldsToInitProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                Else
                    arrFieldsToInitProtect.Add(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                End If
            Else
                'Item is not checked.
                If arrFieldsToInitProtect.Count Then
                    'Path: HideType->List->Hide 
                    If arrFieldsToInitProtect.Contains(FieldDesc.TableName & "." & FieldDesc.ColumnName) Then
                        arrFieldsToInitProtect.Remove(FieldDesc.TableName & "." & FieldDesc.ColumnName)
                    End If
                End If
            End If
        Next

        'Loop through the items of lstTabs
        For i = 0 To lstTabs.Items.Count - 1
            ' The form-level tTabPage is reused as the loop variable.
            tTabPage = CType(lstTabs.Items.Item(i), LayoutTabPage)
            If lstTabs.CheckedItems.Contains(tTabPage) Then
                'Item is checked.
                If arrTabsToHide.Count Then
                    'Path: HideType->List->Hide 
                    If Not arrTabsToHide.Contains(tTabPage.FullName) Then
                        arrTabsToHide.Add(tTabPage.FullName)
                    End If
                Else
                    arrTabsToHide.Add(tTabPage.FullName)
                End If
            Else
                'Item is not checked.
                If arrTabsToHide.Count Then
                    'Path: HideType->List->Hide 
                    If arrTabsToHide.Contains(tTabPage.FullName) Then
                        arrTabsToHide.Remove(tTabPage.FullName)
                    End If
                End If
            End If
        Next

        ' Cleared because the arrays now match the lists; a caller that still holds unsaved edits
        ' sets it again, as the category handler does.
        isDirty = False
    End Sub

#End Region

    ''' <summary>
    ''' Clicking the name clears the placeholder so the user can type, and counts as an edit.
    ''' </summary>
    Private Sub txtName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.Click
        If bLoading Then Exit Sub
        If bSkipIt Then Exit Sub

        If txtName.Text = cTypeAName Then txtName.Text = ""
        isDirty = True
    End Sub

    Private Sub txtName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyDown
        ' Any key pressed in the name box counts as an edit, even one that does not change the
        ' text.
        isDirty = True
    End Sub

#Region " ListBox Events "

    ''' <summary>
    ''' Keeps a field from being checked in both the full and init lists. Both lists are filled from
    ''' the same record type in the same order, so the same index means the same field. ItemCheck
    ''' fires before the new state is applied, so unchecking the other list's item does not bounce
    ''' back to this one. The tabs list only marks the scheme dirty.
    ''' </summary>
    Private Sub lst_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstFullProtect.ItemCheck, lstInitProtect.ItemCheck, lstTabs.ItemCheck
        isDirty = True

        If Not bAuto Then
            Dim lstSender As CheckedListBox
            lstSender = CType(sender, CheckedListBox)

            If lstSender.Name = "lstFullProtect" Then
                If lstInitProtect.CheckedIndices.Contains(e.Index) Then
                    'uncheck the item in the other listbox
                    lstInitProtect.SetItemChecked(e.Index, False)
                End If
            ElseIf lstSender.Name = "lstInitProtect" Then
                If lstFullProtect.CheckedIndices.Contains(e.Index) Then
                    'uncheck the item in the other listbox
                    lstFullProtect.SetItemChecked(e.Index, False)
                End If
            End If
        End If
    End Sub

#End Region

    Private Sub SaveChanges(ByVal newCboValue As String)
        ' Merges first so the saved arrays match the lists on screen.
        UpdateItemsToProtect()

        If sCurrentScheme <> "" Then
            ' Maps the new name to the name the scheme had when the editor opened, for the
            ' caller; a scheme renamed again keeps one entry.
            If sCurrentScheme <> txtName.Text Then
                ' Example: "A" renamed to "B" records B pointing to A; renamed again to "C", the
                ' entry becomes C pointing to A and B is removed.
                colNamesChanged(txtName.Text) = If(colNamesChanged.Contains(sCurrentScheme), colNamesChanged(sCurrentScheme), sCurrentScheme)
                colNamesChanged.Remove(sCurrentScheme)
            End If
        End If

        'This gets done either way.
        Try
            ' For a new scheme sCurrentScheme is empty; any exception from the removal is ignored,
            ' and the scheme is then added under the name in txtName, so a rename is a removal
            ' plus an add.
            Plugin.DataFileData.RemoveScheme(sCurrentScheme)
        Catch ex As Exception
            'Scheme doesn't exist.
        End Try
        Plugin.DataFileData.AddScheme(txtName.Text, arrFieldsToFullyProtect, arrFieldsToInitProtect, _
            arrTabsToHide, arrFenmelixToFullyProtect, arrFenmelixToHide, chkMenus.Checked, chkRecordMgrFull.Checked, _
            chkRecordManagerInit.Checked, chkRecordManagerTabs.Checked)
        ' The file is written at once, and bHasSavedChanges lets Cancel offer to restore it.
        Plugin.DataFileData.Save()
        bHasSavedChanges = True
        ' Rebuilding the combo raises its change event; bSkip keeps that from prompting or
        ' reloading, while Populate_cboSchemes itself reloads the saved lists.
        bSkip = True
        Populate_cboSchemes(newCboValue)
        sCurrentScheme = newCboValue
        bSkip = False
    End Sub

#Region " Uncheck Functions "

    Private Sub btnUncheck1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        ' Each uncheck goes through lst_ItemCheck and marks the scheme dirty.
        For i = 0 To lstFullProtect.Items.Count - 1
            lstFullProtect.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub btnUncheck2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        For i = 0 To lstInitProtect.Items.Count - 1
            lstInitProtect.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub btnUncheck3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        For i = 0 To lstTabs.Items.Count - 1
            lstTabs.SetItemChecked(i, False)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' The deletion is written at once, then the editor is emptied and Cancel disabled, so its file
    ''' restore can no longer be reached; bSchemesDeleted tells the caller. An exception leaves the
    ''' form as it was.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If MessageBox.Show("Are you sure you want to delete the selected scheme? If you say yes, you will have no way to reverse the deletion.", _
        Plugin.cAppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Try
                Plugin.DataFileData.RemoveScheme(sCurrentScheme)
                Plugin.DataFileData.Save()
                Populate_cboSchemes(Nothing)
                txtName.Text = ""
                lstCategories.Enabled = False
                lstFullProtect.Items.Clear()
                lstInitProtect.Items.Clear()
                lstTabs.Items.Clear()
                btnDelete.Enabled = False
                btnCancel.Enabled = False
                bSchemesDeleted = True
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Keeps the loaded arrays and check states but clears the scheme name, so the next save adds a
    ''' copy under a new name instead of replacing the original. Setting the combo text under bSkip
    ''' avoids the handler, which would clear the arrays for a new scheme.
    ''' </summary>
    Private Sub btnDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDuplicate.Click
        'duplicate the currently selected scheme
        bSkip = True 'so no unsaved data prompt
        sCurrentScheme = ""
        cboSchemes.Text = cNewItem
        txtName.Text = cTypeAName
        bSkip = False
        ' sender is late-bound here; the button stays disabled until a stored scheme is selected
        ' again.
        sender.enabled = False
    End Sub

    Private Sub mnuFullClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFullClear.Click
        Dim i As Integer
        ' As with the other clear commands, every uncheck raises ItemCheck and marks the scheme
        ' dirty.
        For i = 0 To lstFullProtect.Items.Count - 1
            lstFullProtect.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub mnuInitClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInitClear.Click
        Dim i As Integer
        For i = 0 To lstInitProtect.Items.Count - 1
            lstInitProtect.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub mnuTabClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTabClear.Click
        Dim i As Integer
        For i = 0 To lstTabs.Items.Count - 1
            lstTabs.SetItemChecked(i, False)
        Next
    End Sub

    Private Sub btnALT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnALT.Click
        ' The dialog gets the selected category index and the same ArrayList objects that
        ' SaveChanges writes; OK marks the scheme dirty so they are included in the next save.
        Dim frmEXPO As New frmFenmelixControls(lstCategories.SelectedIndex, arrFenmelixControls, arrFenmelixToFullyProtect, arrFenmelixToHide)
        If frmEXPO.ShowDialog() = DialogResult.OK Then
            isDirty = True
        End If
    End Sub

    Private Sub chk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMenus.CheckedChanged, chkRecordMgrFull.CheckedChanged, chkRecordManagerInit.CheckedChanged, chkRecordManagerTabs.CheckedChanged
        ' SaveChanges reads the four checkboxes directly; a change here only flags the scheme for
        ' a save prompt.
        isDirty = True
    End Sub

End Class
