Imports System.IO
Imports Act.UI
Imports Act.Framework
Imports Interop.SHReader
Imports Xunit

''' <summary>The reader plug-in's jobs, each in the host stand-in after a user with a scheme logs on.</summary>
Public Class ReaderTests

    ''' <summary>
    ''' Builds a scheme that only has fully protected fields.
    ''' </summary>
    Private Shared Function NewScheme(ByVal ParamArray Full As String()) As Scheme
        Dim s As New Scheme
        s.Full.AddRange(Full)
        Return s
    End Function

    ''' <summary>
    ''' Page captions of TabControl1, in their current order.
    ''' </summary>
    Private Shared Function Tabs(ByVal App As ActApplication) As String()
        Return CType(Find(App, "TabControl1"), TabControl).TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray
    End Function

    <Fact>
    Public Sub FullyProtectedContactFieldIsDisabledAndOthersStayEnabled()
        PrepareAddOn("pw", NewScheme("TBL_CONTACT.PHONE", "TBL_CONTACT.NOTES", "TBL_CONTACT.VIP", "TBL_CONTACT.RECORDMANAGER"), Anna)
        ' The extra spec gives Admin a contact record of his own, which the last step of this test
        ' relies on.
        Dim app As ActApplication = StartHost({"contact|" & Admin & "|" & Admin & "|TBL_CONTACT.FULLNAME=Ada Admin"})
        app.Logon("anna")

        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Assert.True(Find(app, "TBL_CONTACT.COMPANYNAME").Enabled)
        ' The notes box is made read-only rather than disabled.
        Assert.True(CType(Find(app, "TBL_CONTACT.NOTES"), TextBox).ReadOnly)
        ' The check box is hidden under a picture of its state.
        Assert.False(Find(app, "TBL_CONTACT.VIP").Visible)
        ' The picture box standing in for the hidden VIP check box is shown in its place.
        Assert.True(CType(Plugin.arrContactCheckBoxes(0), PictureBox).Visible)
        ' A RECORDMANAGER entry hides the control named "Record Manager", not a field of that
        ' name.
        Assert.False(Find(app, "Record Manager").Visible)
        ' The trace names no failure for the hidden record manager.
        Assert.DoesNotContain("TBL_CONTACT.RECORDMANAGER: ", File.ReadAllText(AddOnFile("TraceReader.log")))

        ' The next user (with a record of his own, but no scheme) gets the layout afresh.
        app.Logon("admin")
        ' Admin has no scheme, so the notes box being editable again shows that protection is
        ' applied anew at each logon and not carried over from the previous user.
        Assert.False(CType(Find(app, "TBL_CONTACT.NOTES"), TextBox).ReadOnly)
    End Sub

    <Fact>
    Public Sub FullProtectionCoversCompanyAndGroupViews()
        PrepareAddOn("pw", NewScheme("TBL_COMPANY.NAME", "TBL_COMPANY.KEYACCOUNT", "TBL_COMPANY.NOTES", "TBL_COMPANY.RECORDMANAGER",
                                     "TBL_GROUP.NAME", "TBL_GROUP.ACTIVE", "TBL_GROUP.DESCRIPTION", "TBL_GROUP.ACCESS"), Anna)
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        app.UICompanyManager.ShowDetailView()
        Assert.False(Find(app, "TBL_COMPANY.NAME").Enabled)
        ' Company check boxes are hidden and replaced by a picture, as contact ones are; the
        ' picture must have an image.
        Assert.False(Find(app, "TBL_COMPANY.KEYACCOUNT").Visible)
        Assert.NotNull(CType(Plugin.arrCompanyCheckBoxes(0), PictureBox).Image)
        Assert.True(CType(Find(app, "TBL_COMPANY.NOTES"), TextBox).ReadOnly)
        Assert.False(Find(app, "Record Manager").Visible)

        app.UIGroupManager.ShowDetailView()
        Assert.False(Find(app, "TBL_GROUP.NAME").Enabled)
        Assert.False(Find(app, "TBL_GROUP.ACTIVE").Visible)
        Assert.NotNull(CType(Plugin.arrGroupCheckBoxes(0), PictureBox).Image)
        Assert.True(CType(Find(app, "TBL_GROUP.DESCRIPTION"), TextBox).ReadOnly)
        ' The group scheme lists ACCESS but no RECORDMANAGER, so "Access" is hidden and "Record
        ' Manager" stays visible.
        Assert.False(Find(app, "Access").Visible)
        Assert.True(Find(app, "Record Manager").Visible)
    End Sub

    <Fact>
    Public Sub InitProtectedFieldsLockOnceTheyHoldData()
        Dim s As New Scheme
        s.Init.AddRange({"TBL_CONTACT.PHONE", "TBL_CONTACT.BUSINESS_LINE1", "TBL_CONTACT.VIP", "TBL_GROUP.DESCRIPTION"})
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        ShowRecord(app, RecordType.Contact, John)
        ' Init protection locks a field only once it holds data. So John's phone must have a
        ' value, and his first business line must be empty, since it stays enabled.
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Assert.True(Find(app, "TBL_CONTACT.BUSINESS_LINE1").Enabled)
        Assert.False(Find(app, "TBL_CONTACT.VIP").Visible)

        ' A new record is editable throughout; what it was given locks once it is saved.
        app.NewRecord()
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Find(app, "TBL_CONTACT.PHONE").Text = "555-0199"
        ' Moving away and back saves the new record and shows it again, so its fields are judged
        ' afresh and the phone typed in now locks.
        app.MoveRecord(-1)
        app.MoveRecord(1)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Assert.True(Find(app, "TBL_CONTACT.BUSINESS_LINE1").Enabled)

        ' On the contact list there is no field to judge; back on the detail view the record is.
        app.ShowView(ActApplication.ContactListView)
        ShowRecord(app, RecordType.Contact, John)
        app.UIContactManager.ShowDetailView()
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)

        ' Group fields are judged by the group's own values.
        app.UIGroupManager.ShowDetailView()
        ' The group shown first has a description and is read-only; Newsletter's is empty and
        ' stays editable.
        Assert.True(CType(Find(app, "TBL_GROUP.DESCRIPTION"), TextBox).ReadOnly)
        ShowRecord(app, RecordType.Group, Newsletter)
        Assert.False(CType(Find(app, "TBL_GROUP.DESCRIPTION"), TextBox).ReadOnly)
    End Sub

    <Fact>
    Public Sub HiddenTabsComeBackInPlaceWhenProtectionLifts()
        ' RecordMgrTab makes tab protection depend on the record manager, so tabs hide on John and
        ' come back on Eva.
        Dim s As New Scheme With {.RecordMgrTab = True}
        s.Tabs.AddRange({"Contact.User", "Contact.Business", "Contact.Personal", "Contact.Extra", "Contact.Second"})
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartHost()
        ' A second tab control of the layout, whose pages have the same positions as Business and Personal.
        Dim more As New TabControl With {.Name = "TabControl2"}
        more.TabPages.AddRange({New TabPage("Extra"), New TabPage("Second")})
        ' The handler adds the second tab control each time the view loads, so it is part of the
        ' layout when anna logs on.
        AddHandler app.ViewLoaded, Sub() Find(app, "PanelDetail").Controls.Add(more)
        app.Logon("anna")

        ShowRecord(app, RecordType.Contact, John)
        ' Every listed tab is gone from both controls on John's record.
        Assert.Empty(Tabs(app))
        Assert.Empty(more.TabPages)
        ' A tab name the view does not have is refused; with no page left, the view lists none.
        Assert.Throws(Of clsLayoutControlsException)(Function() New LayoutTabPage("Contact.Nowhere", RecordType.Contact))
        ' LayoutTabPage.GetTabPages lists nothing while every page is removed.
        Assert.Empty(LayoutTabPage.GetTabPages(RecordType.Contact))
        ShowRecord(app, RecordType.Contact, Eva)
        ' The pages come back in their layout positions, not in the order the scheme lists them.
        Assert.Equal({"Business", "Personal", "User"}, Tabs(app))
        Assert.Equal({"Extra", "Second"}, more.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray)
    End Sub

    <Fact>
    Public Sub EditMenuDataCommandsStayDisabledOnTheContactList()
        Dim s As Scheme = NewScheme("TBL_CONTACT.PHONE")
        s.Menu = True
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartHost()
        app.Logon("anna")
        ' The data commands are the items whose names start with the edit-menu prefix.
        Dim dataCommands = app.MenuToolbarManager.Items.Where(Function(i) i.Name.StartsWith("act-ui://com.act/application/menu/edit/")).ToList
        Assert.All(dataCommands, Sub(i) Assert.False(i.Enabled))

        app.ShowView(ActApplication.ContactListView)
        ' On the contact list there is no field to judge, so a timer keeps the commands disabled
        ' instead.
        Assert.True(Plugin.ContactListTimer.Enabled)
        ' The commands are re-enabled by hand; the loop then pumps messages for up to 2 seconds so
        ' the timer can run.
        dataCommands.ForEach(Sub(i) i.Enabled = True)
        Dim until As Date = Now.AddSeconds(2)
        While dataCommands(0).Enabled AndAlso Now < until
            Application.DoEvents()
        End While
        Assert.All(dataCommands, Sub(i) Assert.False(i.Enabled))
    End Sub

    <Fact>
    Public Sub RecordManagerBasedProtectionLiftsForTheUsersOwnRecords()
        Dim s As Scheme = NewScheme("TBL_CONTACT.PHONE", "TBL_COMPANY.NAME")
        s.RecordMgrFull = True
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        ShowRecord(app, RecordType.Contact, John)
        ' RecordMgrFull lifts protection on records anna manages. John's stays locked and Eva's
        ' opens; on the company view the first record stays locked and Novak opens.
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ShowRecord(app, RecordType.Contact, Eva)
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
        app.UICompanyManager.ShowDetailView()
        Assert.False(Find(app, "TBL_COMPANY.NAME").Enabled)
        ShowRecord(app, RecordType.Company, Novak)
        Assert.True(Find(app, "TBL_COMPANY.NAME").Enabled)
    End Sub

    <Fact>
    Public Sub LogonMatchFieldReplacesTheRecordManager()
        Dim s As Scheme = NewScheme("TBL_CONTACT.PHONE")
        s.RecordMgrFull = True
        PrepareAddOn("pw", s, Anna)
        ' The match key is written in lowercase, with spaces around "=", and still takes effect
        ' for contacts.
        File.WriteAllLines(AddOnFile("LogonMatch.txt"), {"[Other]", "Contact=Phone", "[Fields]", "contact = Sales rep"})
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        ' Bert manages John, Anna manages Eva; the sales rep field decides instead.
        Record(app, RecordType.Contact, John).Values("TBL_CONTACT.SALESREP") = "Team ANNA"
        Record(app, RecordType.Contact, Eva).Values("TBL_CONTACT.SALESREP") = "bert"
        ShowRecord(app, RecordType.Contact, John)
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ShowRecord(app, RecordType.Contact, Eva)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ' An empty value counts as a match.
        app.NewRecord()
        ' The new record's sales rep field is empty, and that is enough to unlock it.
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
    End Sub

    <Fact>
    Public Sub LogonMatchOnCompaniesAndGroupsLetsAnEmptyFieldEdit()
        Dim s As Scheme = NewScheme("TBL_CONTACT.PHONE", "TBL_COMPANY.NAME", "TBL_GROUP.NAME")
        s.RecordMgrFull = True
        PrepareAddOn("pw", s, Anna)
        File.WriteAllLines(AddOnFile("LogonMatch.txt"), {"[Fields]", "Company=Sales rep", "Group=Sales rep"})
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        ' With no contact match field, the record manager decides for contacts.
        ShowRecord(app, RecordType.Contact, John)
        ' No Contact key is under [Fields], so John, managed by someone else, stays locked, and
        ' Eva opens.
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ShowRecord(app, RecordType.Contact, Eva)
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)

        ' Miller Tools and the Fair name bert; Novak Foods' field is emptied, the Newsletter's is empty.
        Record(app, RecordType.Company, Novak).Values.Remove("TBL_COMPANY.SALESREP")
        app.UICompanyManager.ShowDetailView()
        ShowRecord(app, RecordType.Company, Miller)
        Assert.False(Find(app, "TBL_COMPANY.NAME").Enabled)
        ShowRecord(app, RecordType.Company, Novak)
        Assert.True(Find(app, "TBL_COMPANY.NAME").Enabled)
        app.UIGroupManager.ShowDetailView()
        ShowRecord(app, RecordType.Group, Fair)
        Assert.False(Find(app, "TBL_GROUP.NAME").Enabled)
        ShowRecord(app, RecordType.Group, Newsletter)
        Assert.True(Find(app, "TBL_GROUP.NAME").Enabled)
    End Sub

    <Fact>
    Public Sub SelderioLevelsDecideTheProtection()
        Dim s As Scheme = NewScheme("TBL_CONTACT.PHONE")
        s.Name = "Anna Sales"
        PrepareAddOn("pw", s, Anna)
        File.WriteAllText(AddOnFile("Selderio.txt"), "")
        Dim levels As New List(Of String)
        For Each t As String In {"Contact", "Company", "Group"}
            ' Adds text fields FL and VL to each record type; contacts also get FL1 and VL1.
            levels.Add("field|" & t & "|TBL_" & t.ToUpper & ".FL|Firmenlevel|Text|")
            levels.Add("field|" & t & "|TBL_" & t.ToUpper & ".VL|Vertriebslevel|Text|")
        Next
        levels.Add("field|Contact|TBL_CONTACT.FL1|Firmenlevel1|Text|")
        levels.Add("field|Contact|TBL_CONTACT.VL1|Vertriebslevel1|Text|")
        Dim app As ActApplication = StartHost(levels.ToArray)
        ' Anna's own FL1 and VL1 are what a record's FL and VL are compared with. John's "A"
        ' differs from "B", while Eva matches on both.
        Record(app, RecordType.Contact, Anna).Values("TBL_CONTACT.FL1") = "B"
        Record(app, RecordType.Contact, Anna).Values("TBL_CONTACT.VL1") = "North"
        Record(app, RecordType.Contact, John).Values("TBL_CONTACT.FL") = "A"
        Record(app, RecordType.Contact, Eva).Values("TBL_CONTACT.FL") = "B"
        Record(app, RecordType.Contact, Eva).Values("TBL_CONTACT.VL") = "North"
        app.Logon("anna")

        ShowRecord(app, RecordType.Contact, John)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ShowRecord(app, RecordType.Contact, Eva)
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ' A firm level of "all" does not unlock on its own: the sales levels must match.
        Record(app, RecordType.Contact, John).Values("TBL_CONTACT.FL") = "ALL"
        ShowRecord(app, RecordType.Contact, John)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Record(app, RecordType.Contact, John).Values("TBL_CONTACT.VL") = "all"
        ' Eva is shown first so that John's record is loaded and judged again, not left as the
        ' current record.
        ShowRecord(app, RecordType.Contact, Eva)
        ShowRecord(app, RecordType.Contact, John)
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
    End Sub

    <Fact>
    Public Sub MyRecordNameAndAddressAreLocked()
        Dim s As New Scheme
        s.Init.Add("TBL_CONTACT.PHONE")
        PrepareAddOn("pw", s, Anna)
        ' MyRecord.txt is created before the host starts; the locks on anna's own record below
        ' depend on it.
        File.WriteAllText(AddOnFile("MyRecord.txt"), "")
        Dim app As ActApplication = StartHost()
        ' Anna's phone holds data, so init protection also locks it on her own record.
        Record(app, RecordType.Contact, Anna).Values("TBL_CONTACT.PHONE") = "555-0100"
        app.Logon("anna")

        ' Right after logon anna's own record is shown, so its name and address fields and the
        ' find button beside the name are locked.
        For Each f As String In {"TBL_CONTACT.FULLNAME", "TBL_CONTACT.COMPANYNAME", "TBL_CONTACT.BUSINESS_LINE1", "TBL_CONTACT.BUSINESS_POSTALCODE", "btnFindFULLNAME"}
            Assert.False(Find(app, f).Enabled, f)
        Next
        ShowRecord(app, RecordType.Contact, Eva)
        Assert.True(Find(app, "TBL_CONTACT.FULLNAME").Enabled)
        ' On Eva's record the find button beside the company name is enabled again.
        Assert.True(Find(app, "btnFindCOMPANYNAME").Enabled)
        Assert.True(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ' Back on her own record, it is judged again: locked, and her phone is locked too.
        ShowRecord(app, RecordType.Contact, Anna)
        Assert.False(Find(app, "TBL_CONTACT.FULLNAME").Enabled)
        Assert.False(Find(app, "TBL_CONTACT.BUSINESS_LINE1").Enabled)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        ' A layout without the find button beside the name unlocks and locks the rest all the same.
        Dim findButton As Control = Find(app, "btnFindFULLNAME")
        ' With the find button gone, unlocking on Eva and locking again on Anna must still work
        ' for the other fields.
        findButton.Parent.Controls.Remove(findButton)
        ShowRecord(app, RecordType.Contact, Eva)
        Assert.True(Find(app, "TBL_CONTACT.BUSINESS_LINE1").Enabled)
        ShowRecord(app, RecordType.Contact, Anna)
        Assert.False(Find(app, "TBL_CONTACT.COMPANYNAME").Enabled)
    End Sub

    <Fact>
    Public Sub LayoutToolsControlsAreDisabledOrHidden()
        Dim s As Scheme = NewScheme("TBL_CONTACT.PHONE")
        ' Each entry has a leading number, a control type and a control name. The comment below
        ' ties "1" to the company view.
        s.ControlsFull.Add("0,WebButton,btnWebsite")
        s.ControlsHide.AddRange({"0,NoteBox,noteInfo", "1,WebButton,btnWebsite"})
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        Assert.False(Find(app, "noteInfo").Visible)
        ' The company view's entry leaves the contact view's control of that name alone.
        CType(Find(app, "TabControl1"), TabControl).SelectedIndex = 2
        Assert.True(Find(app, "btnWebsite").Visible)
        Assert.False(Find(app, "btnWebsite").Enabled)
    End Sub

    <Fact>
    Public Sub LockedModeWarnsAndDisablesWhenFilesDisagree()
        ' The data file's password differs from "pw", so the reader's files disagree.
        PrepareAddOn("pw", NewScheme("TBL_CONTACT.PHONE"), Anna, FilePassword:="other")
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        ' The warning is not modal, so it is found among the open forms once Logon returns.
        Dim warning As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is frmWarning)
        Assert.NotNull(warning)
        Assert.Contains("Passwords don't match", warning.Controls("Label1").Text)
        ' Locked mode disables fields outside the scheme as well; COMPANYNAME is not listed in it.
        Assert.False(Find(app, "TBL_CONTACT.COMPANYNAME").Enabled)
        Assert.All(app.MenuToolbarManager.Items.Where(Function(i) i.Name.StartsWith("act-ui://com.act/application/menu/edit/")), Sub(i) Assert.False(i.Enabled))

        ' A removed data file locks the same way.
        File.Delete(AddOnFile("Data.dat"))
        ' A new host is started so the reader checks its files again, now without Data.dat.
        app = StartHost()
        app.Logon("anna")
        warning = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is frmWarning)
        Assert.Contains("Data file has been removed", warning.Controls("Label1").Text)
    End Sub

    <Fact>
    Public Sub UnregisteredCopyRunsItsTrialAndTraces()
        PrepareAddOn("pw", NewScheme("TBL_CONTACT.PHONE"), Anna)
        ' Serial.dat holds a wrong serial, so the copy counts as unregistered and runs as a trial.
        File.WriteAllText(AddOnFile("Serial.dat"), Crypto.EncryptString(Plugin.cAppName & "WRONG-SERIAL"))
        Dim app As ActApplication = StartHost()
        app.Logon("admin")
        ' Each logon starts the trace afresh, the earlier one still open.
        app.Logon("anna")

        Dim log As String = File.ReadAllText(AddOnFile("TraceReader.log"))
        ' The trace, read after both logons, shows the unregistered state and the latest user, and
        ' no expired or failed trial.
        Assert.Contains("Registered with Serial Number: False", log)
        Assert.Contains("Username: anna", log)
        Assert.DoesNotContain("Trial Expired", log)
        Assert.DoesNotContain("Error Trial", log)
        ' The trial still protects.
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
    End Sub

End Class
