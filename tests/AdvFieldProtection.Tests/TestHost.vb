Imports System.IO
Imports System.Reflection
Imports Act.UI
Imports Interop.SHReader
Imports Microsoft.Win32
Imports Xunit
Imports AFP = Fenmelix.AdvFieldProtection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-in host on a database of the test's own, with the add-on's files and the
''' registry password prepared by the project's own classes, and the reader plug-in loaded as the
''' host loads it. Tests run one at a time: the plug-ins keep their state in Shared members.
''' </summary>
Public Module TestHost

    Public Const Admin As String = "11111111-1111-1111-1111-111111111111"
    Public Const Anna As String = "22222222-2222-2222-2222-222222222222"
    Public Const Bert As String = "33333333-3333-3333-3333-333333333333"
    Public Const DBName As String = "testdb"
    Public ReadOnly AddOnPath As String = Plugin.cAppPath.Replace("\", "/")

    ''' <summary>Users, fields of every kind on each view, three contacts and two companies and groups.</summary>
    Public ReadOnly BaseDatabase As String() = {
        "serial|TEST-1",
        "user|" & Admin & "|admin|Ada Admin|Administrator|active",
        "user|" & Anna & "|anna|Anna Sales|Standard|active",
        "user|" & Bert & "|bert|Bert Field|Manager|inactive",
        "field|Contact|TBL_CONTACT.FULLNAME|Contact|Text|",
        "field|Contact|TBL_CONTACT.COMPANYNAME|Company|Text|",
        "field|Contact|TBL_CONTACT.PHONE|Phone|Pick|",
        "field|Contact|TBL_CONTACT.VIP|VIP|Check|",
        "field|Contact|TBL_CONTACT.NOTES|Notes|Memo|",
        "field|Contact|TBL_CONTACT.BUSINESS_LINE1|Address 1|Text|Business",
        "field|Contact|TBL_CONTACT.BUSINESS_LINE2|Address 2|Text|Business",
        "field|Contact|TBL_CONTACT.BUSINESS_LINE3|Address 3|Text|Business",
        "field|Contact|TBL_CONTACT.BUSINESS_CITY|City|Text|Business",
        "field|Contact|TBL_CONTACT.BUSINESS_STATE|State|Text|Business",
        "field|Contact|TBL_CONTACT.BUSINESS_POSTALCODE|ZIP|Text|Business",
        "field|Contact|TBL_CONTACT.PHOTO|Photo|Picture|Personal",
        "field|Contact|TBL_CONTACT.SALESREP|Sales rep|Text|User",
        "control|Contact|Fenmelix.AdvancedLayoutControls.WebButton|btnWebsite|User",
        "control|Contact|Fenmelix.AdvancedLayoutControls.NoteBox|noteInfo|",
        "field|Company|TBL_COMPANY.NAME|Company|Text|",
        "field|Company|TBL_COMPANY.KEYACCOUNT|Key account|Check|",
        "field|Company|TBL_COMPANY.NOTES|Notes|Memo|Details",
        "field|Company|TBL_COMPANY.SALESREP|Sales rep|Text|Details",
        "field|Group|TBL_GROUP.NAME|Group|Text|",
        "field|Group|TBL_GROUP.ACTIVE|Active|Check|",
        "field|Group|TBL_GROUP.DESCRIPTION|Description|Memo|Details",
        "field|Group|TBL_GROUP.SALESREP|Sales rep|Text|Details",
        "contact|aaaaaaaa-0000-0000-0000-000000000001|" & Bert & "|TBL_CONTACT.FULLNAME=John Miller|TBL_CONTACT.COMPANYNAME=Miller Tools|TBL_CONTACT.PHONE=555|TBL_CONTACT.VIP=True|TBL_CONTACT.NOTES=Note|TBL_CONTACT.BUSINESS_CITY=Springfield|TBL_CONTACT.SALESREP=bert",
        "contact|aaaaaaaa-0000-0000-0000-000000000002|" & Anna & "|TBL_CONTACT.FULLNAME=Eva Novak|TBL_CONTACT.SALESREP=anna; carl",
        "contact|" & Anna & "|" & Anna & "|TBL_CONTACT.FULLNAME=Anna Sales|TBL_CONTACT.COMPANYNAME=Our Company|TBL_CONTACT.BUSINESS_CITY=Capital",
        "company|bbbbbbbb-0000-0000-0000-000000000001|" & Bert & "|TBL_COMPANY.NAME=Miller Tools|TBL_COMPANY.KEYACCOUNT=True|TBL_COMPANY.NOTES=Since 2001|TBL_COMPANY.SALESREP=bert",
        "company|bbbbbbbb-0000-0000-0000-000000000002|" & Anna & "|TBL_COMPANY.NAME=Novak Foods|TBL_COMPANY.SALESREP=Anna",
        "group|cccccccc-0000-0000-0000-000000000001|" & Bert & "|TBL_GROUP.NAME=Fair|TBL_GROUP.ACTIVE=True|TBL_GROUP.DESCRIPTION=Visitors|TBL_GROUP.SALESREP=bert",
        "group|cccccccc-0000-0000-0000-000000000002|" & Anna & "|TBL_GROUP.NAME=Newsletter"}

    ''' <summary>A scheme as clsDataFileData.AddScheme takes it.</summary>
    Public Class Scheme
        Public Name As String = "Sales"
        Public Full As New ArrayList, Init As New ArrayList, Tabs As New ArrayList
        Public ControlsFull As New ArrayList, ControlsHide As New ArrayList
        Public Menu, RecordMgrFull, RecordMgrInit, RecordMgrTab As Boolean
    End Class

    Public Function AddOnFile(ByVal Name As String) As String
        Directory.CreateDirectory(AddOnPath)
        Return Path.Combine(AddOnPath, Name)
    End Function

    ''' <summary>Writes the registry password, Data.dat with the scheme and Users.dat giving it to UserID.</summary>
    Public Sub PrepareAddOn(ByVal Password As String, ByVal s As Scheme, ByVal UserID As String, Optional ByVal FilePassword As String = Nothing)
        Registry.CurrentUser.CreateSubKey("Software\ACT").SetValue(Plugin.cKeyPassword, Crypto.EncryptString(Password))
        For Each f As String In {"Data.dat", "Users.dat", "LogonMatch.txt", "MyRecord.txt", "Selderio.txt", "Serial.dat"}
            File.Delete(AddOnFile(f))
        Next
        File.WriteAllText(AddOnFile("Data.dat"), "")
        File.WriteAllText(AddOnFile("Users.dat"), "")
        Dim data As New clsDataFileData(AddOnFile("Data.dat"), DBName)
        data.Password = If(FilePassword, Password)
        data.AddScheme(s.Name, s.Full, s.Init, s.Tabs, s.ControlsFull, s.ControlsHide, s.Menu, s.RecordMgrFull, s.RecordMgrInit, s.RecordMgrTab)
        data.Save()
        Dim users As New clsUserFileData(AddOnFile("Users.dat"), DBName)
        users.Password = Password
        users.Save({UserID}, {s.Name})
    End Sub

    ''' <summary>
    ''' A new host window on the test database, shown, with the reader plug-in loaded; the plug-in's
    ''' Shared state from an earlier test is cleared as a fresh start of the host would.
    ''' </summary>
    Public Function StartHost(Optional ByVal ExtraLines As String() = Nothing) As ActApplication
        Dim db As String = Path.Combine(Path.GetTempPath(), DBName & ".pad")
        File.WriteAllLines(db, If(ExtraLines Is Nothing, BaseDatabase, BaseDatabase.Concat(ExtraLines).ToArray))
        Registry.CurrentUser.CreateSubKey(Plugin.cAppKey & "\Application").DeleteValue(DBName, False)
        Plugin.bLockIt = False
        Plugin.logonMatchInsteadOfRecordManager = False
        Dim m As Type = GetType(Plugin).Assembly.GetType("Interop.SHReader.modProtection")
        m.GetField("ccContact", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        GetType(Plugin).GetField("arrDisabled", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            f.Close()
        Next
        Dim app As New ActApplication(db)
        app.Show()
        Dim reader As New Plugin
        reader.OnLoad(app)
        Return app
    End Function

    ''' <summary>
    ''' StartHost with the admin plug-in loaded as the host loads it, the administrator logged on,
    ''' and the admin plug-in's state for the registry password "pw" loaded as its Tools command loads it.
    ''' </summary>
    Public Function StartAdmin(Optional ByVal ExtraLines As String() = Nothing) As ActApplication
        Dim app As ActApplication = StartHost(ExtraLines)
        Call New AFP.Plugin().OnLoad(app)
        app.Logon("admin")
        AFP.Plugin.sPassword = "pw"
        AFP.Plugin.sDBName = DBName
        AFP.Plugin.sActualDBName = DBName
        AFP.Plugin.UserFileData = New clsUserFileData(AFP.Plugin.cUsersFile, DBName)
        AFP.Plugin.DataFileData = New clsDataFileData(AFP.Plugin.cSchemesFile, DBName)
        Return app
    End Function

    ''' <summary>Clicks the admin plug-in's command in the host's Tools menu.</summary>
    Public Sub ClickTools(ByVal App As ActApplication)
        App.MenuToolbarManager.Items.First(Function(i) i.Text = AFP.Plugin.cAppName & "...").PerformClick()
    End Sub

    ''' <summary>The control of the current view named Name (a field's "TABLE.COLUMN", or a control's name).</summary>
    Public Function Find(ByVal App As ActApplication, ByVal Name As String) As Control
        Dim found As Control() = App.CurrentView.Controls.Find(Name, True)
        Return If(found.Length > 0, found(0), Nothing)
    End Function

    Public Function Record(ByVal App As ActApplication, ByVal Type As Act.Framework.RecordType, ByVal ID As String) As Act.Framework.MutableEntities.MutableEntity
        Return App.ActFramework.GetRecords(Type).Find(Function(r) r.ID = New Guid(ID))
    End Function

    ''' <summary>Shows the record of that kind and id, as the host's record navigation does.</summary>
    Public Sub ShowRecord(ByVal App As ActApplication, ByVal Type As Act.Framework.RecordType, ByVal ID As String)
        App.SetCurrentRecord(Record(App, Type, ID))
    End Sub

    Public Const John As String = "aaaaaaaa-0000-0000-0000-000000000001"
    Public Const Eva As String = "aaaaaaaa-0000-0000-0000-000000000002"
    Public Const Miller As String = "bbbbbbbb-0000-0000-0000-000000000001"
    Public Const Fair As String = "cccccccc-0000-0000-0000-000000000001"
    Public Const Novak As String = "bbbbbbbb-0000-0000-0000-000000000002"
    Public Const Newsletter As String = "cccccccc-0000-0000-0000-000000000002"

    ''' <summary>
    ''' Runs Run, which opens modal dialogs, while a timer hands each shown dialog to Handle. The
    ''' call is posted, so that a dialog Handle opens gets its turn too (a busy Tick does not fire
    ''' again); a dialog that Handle leaves open is handed over again. After 20 s the dialogs close.
    ''' </summary>
    Public Sub WithDialogs(ByVal Run As System.Action, ByVal Handle As Action(Of Form))
        Dim deadline As Date = Now.AddSeconds(20)
        Dim busy As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                                   If f Is Nothing Then Return
                                   If Now > deadline Then
                                       f.Close()
                                   ElseIf busy.Add(f) Then
                                       f.BeginInvoke(Sub()
                                                         Handle(f)
                                                         busy.Remove(f)
                                                     End Sub)
                                   End If
                               End Sub
            t.Start()
            Run()
        End Using
        Assert.True(Now <= deadline, "The dialogs did not finish in time.")
    End Sub

    ''' <summary>The text of a message box (a form of Mono's own), Nothing for any other form.</summary>
    Public Function MessageText(ByVal f As Form) As String
        Dim text As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(text Is Nothing, Nothing, CStr(text.GetValue(f)))
    End Function

End Module
