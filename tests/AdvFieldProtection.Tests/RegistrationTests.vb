Imports System.IO
Imports System.Reflection
Imports Act.UI
Imports Interop.SHReader
Imports Microsoft.Win32
Imports Xunit
Imports AFP = Fenmelix.AdvFieldProtection

''' <summary>
''' The administrator's registration check and trial form as an unregistered copy meets them
''' (Tools > Advanced Field Protection...), and the XML settings reader.
''' </summary>
Public Class RegistrationTests

    ''' <summary>
    ''' The text of the message box that every refused Register click must show. Both wrong codes
    ''' below expect this same text.
    ''' </summary>
    Private Const Refused As String = "The registration number entered is not valid for your current username."

    ''' <summary>
    ''' Runs the Tools command through WithDialogs. Each dialog is recorded through Describe, and
    ''' the trial form comes back after each refusal, so the number of FormTrial entries so far
    ''' tells the handler which round it is in.
    ''' </summary>
    <Fact>
    Public Sub TrialInsideItsDaysRefusesWrongCodesAndOpensTheWindow()
        ' StartAdmin sets the admin plug-in's password to "pw", the same password the login form
        ' below is given.
        PrepareAddOn("pw", New Scheme, Admin)
        Dim app As ActApplication = StartAdmin()
        Dim seen As New List(Of String)
        WithDialogs(Sub() ClickTools(app),
              Sub(f As Form)
                  seen.Add(Describe(f))
                  If TypeOf f Is AFP.FormTrial Then
                      Dim t As AFP.FormTrial = CType(f, AFP.FormTrial)
                      ' The count includes the entry Describe added just above, so it is 1 on the
                      ' first showing and 2 on the second. Those two rounds press Register; the
                      ' third presses Continue.
                      Dim round As Integer = seen.Where(Function(s) s.StartsWith("FormTrial")).Count
                      ' A code of the right length that no name gives (letters), then one too short.
                      If round < 3 Then
                          t.txtRegCode.Text = If(round = 1, "XXXXXXXXXXX", "123")
                          t.btnRegister.PerformClick()
                      Else
                          ' Continue is the step that lets the login form follow.
                          t.btnContinue.PerformClick()
                      End If
                  ElseIf TypeOf f Is AFP.frmLogin Then
                      CType(f, AFP.frmLogin).txtPassword.Text = "pw"
                      CType(f, AFP.frmLogin).btnOK.PerformClick()
                  Else
                      ' Message boxes, frmMain and any other form are closed, so the sequence can
                      ' go on.
                      f.Close()
                  End If
              End Sub)

        ' The number of days left depends on the stamps already on the machine, so only the
        ' message's shape is checked.
        Assert.Matches("^FormTrial: This trial version has \d+ day\(s\) left\.$", seen(0))
        ' Type names starting with "frm" are cut at the colon, because Describe leaves their text
        ' empty. MessageBoxForm and FormTrial entries are compared whole.
        Assert.Equal({seen(0), "MessageBoxForm: " & Refused, seen(0), "MessageBoxForm: " & Refused, seen(0), "frmLogin", "frmMain"},
                     seen.Select(Function(s) If(s.StartsWith("frm"), s.Split(":"c)(0), s)).ToArray)
        ' CreateSubKey opens the key whether or not it exists. Neither refused code may leave a
        ' value for "admin" in it.
        Assert.Null(Registry.CurrentUser.CreateSubKey(AFP.Plugin.cAppKey & "\Registration").GetValue("admin"))
    End Sub

    <Fact>
    Public Sub TrialPastItsDaysKeepsTheWindowClosed()
        PrepareAddOn("pw", New Scheme, Admin)
        Dim app As ActApplication = StartAdmin()
        ' The stamps clsLock keeps: first and last run 40 days back, where the trial has 21.
        Dim first As RegistryKey = Registry.CurrentUser.CreateSubKey("Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion")
        Dim last As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Classes\Software\Microsoft\Windows\CurrentVersion\")
        ' The value names, like the stamp, go through Crypto.EncryptString before they are stored.
        Dim firstName As String = Crypto.EncryptString("FirstRun" & Plugin.cSoftwareCode)
        Dim lastName As String = Crypto.EncryptString("LastRun" & Plugin.cSoftwareCode)
        ' The machine's own stamps are kept so the Finally can put them back, or delete them if
        ' there were none.
        Dim oldFirst As Object = first.GetValue(firstName), oldLast As Object = last.GetValue(lastName)
        Dim stamp As String = Crypto.EncryptString(Now.AddDays(-40).ToString)
        first.SetValue(firstName, stamp)
        last.SetValue(lastName, stamp)
        Dim seen As New List(Of String)
        Try
            WithDialogs(Sub() ClickTools(app),
                  Sub(f As Form)
                      seen.Add(Describe(f))
                      If TypeOf f Is AFP.FormTrial Then
                          Dim t As AFP.FormTrial = CType(f, AFP.FormTrial)
                          ' A disabled button ignores PerformClick, so the form must still be
                          ' visible after the click: "Continue False" and then "Open True".
                          seen.Add("Continue " & t.btnContinue.Enabled)
                          t.btnContinue.PerformClick()
                          seen.Add("Open " & t.Visible)
                          ' Cancel closes the trial form, which lets WithDialogs return.
                          t.btnCancel.PerformClick()
                      Else
                          f.Close()
                      End If
                  End Sub)
        Finally
            ' DeleteValue with False does not throw when the value is missing. Running inside
            ' Finally, the restore happens even when WithDialogs' assertion fails.
            If oldFirst Is Nothing Then first.DeleteValue(firstName, False) Else first.SetValue(firstName, oldFirst)
            If oldLast Is Nothing Then last.DeleteValue(lastName, False) Else last.SetValue(lastName, oldLast)
        End Try

        ' Refused: no login and no frmMain follow.
        Assert.Equal({"FormTrial: The trial period is over.", "Continue False", "Open True"}, seen.ToArray)
    End Sub

    ''' <summary>
    ''' Each new IniReader on the path shows what the earlier instances left in the file.
    ''' </summary>
    <Fact>
    Public Sub IniReaderKeepsKeysAndSectionsInItsXmlFile()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Dim ini As New AFP.IniReader(file)
        ini.SetKeyValue("Sync", "Server", "srv1")
        ini.SetKeyValue("Sync", "Port", "80")
        ' The second set replaces the first, so the checks below find Port once, holding "8080".
        ini.SetKeyValue("Sync", "Port", "8080")
        ini.SetKeyValue("Options", "Mode", "full", True)

        Dim back As New AFP.IniReader(file)
        ' For a missing key, GetKeyValue returns its third argument, "none" here.
        Assert.Equal({"srv1", "8080", "none"}, {back.GetKeyValue("Sync", "Server"), back.GetKeyValue("Sync", "Port"), back.GetKeyValue("Sync", "Host", "none")})
        ' Sections and keys come back in the order they were first set.
        Assert.Equal({"Sync", "Options"}, back.GetSections)
        Assert.Equal({"Server", "Port"}, back.GetKeys("Sync"))
        back.DeleteKey("Options", "Mode")
        back.DeleteSection("Sync", True)

        Dim after As New AFP.IniReader(file)
        Assert.False(after.KeyExists("Options", "Mode") OrElse after.SectionExists("Sync"))
        ' With both sections gone, GetSections gives Nothing rather than an empty array.
        Assert.Null(after.GetSections)
        ' Close writes the changes only when asked to.
        after.SetKeyValue("Sync", "Server", "srv2")
        after.Close(False)
        Dim last As New AFP.IniReader(file)
        Assert.Null(last.GetSections)
        last.SetKeyValue("Sync", "Server", "srv3")
        last.Close(True)
        Assert.Equal("srv3", New AFP.IniReader(file).GetKeyValue("Sync", "Server"))
        IO.File.Delete(file)
    End Sub

    ''' <summary>The form's type and, for the trial form and a message box, the text it shows.</summary>
    Private Function Describe(ByVal f As Form) As String
        Dim shown As String = ""
        If TypeOf f Is AFP.FormTrial Then shown = CType(f, AFP.FormTrial).lblMessage.Text
        If MessageText(f) IsNot Nothing Then shown = MessageText(f)
        Return f.GetType.Name & ": " & shown
    End Function

End Class
