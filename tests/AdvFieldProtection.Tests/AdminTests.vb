Imports Act.UI
Imports Interop.SHReader
Imports Xunit
Imports AFP = Fenmelix.AdvFieldProtection

''' <summary>
''' The administrator's plug-in as the administrator meets it: the Tools command of the host, the
''' dialogs it opens, and the reader plug-in applying the result at the next logon.
''' </summary>
Public Class AdminTests

    ''' <summary>The forms and message texts met, in order.</summary>
    Private ReadOnly Seen As New List(Of String)

    ''' <summary>
    ''' Runs Action (which opens modal dialogs) while a timer hands the topmost dialog to Handle;
    ''' Mono's message boxes are closed here after their text is noted. Bounded at 20 s.
    ''' </summary>
    Private Sub Drive(ByVal Action As System.Action, ByVal Handle As Action(Of Form))
        ' Message boxes are told apart by MessageText returning a value: their text is noted and
        ' they are closed here, so Handle only ever receives real forms. Each dialog, message or
        ' form, adds exactly one entry to Seen, and the tests compare that ordered list.
        WithDialogs(Action, Sub(f)
                                If MessageText(f) IsNot Nothing Then
                                    Seen.Add(MessageText(f))
                                    f.Close()
                                Else
                                    Seen.Add(f.GetType.Name)
                                    Handle(f)
                                End If
                            End Sub)
    End Sub

    ''' <summary>Runs the Tools command, passing the trial and the login with "pw", and hands frmMain to Handle, any other dialog to Other.</summary>
    Private Sub WithMain(ByVal App As ActApplication, ByVal Handle As Action(Of AFP.frmMain), Optional ByVal Other As Action(Of Form) = Nothing)
        Drive(Sub() ClickTools(App),
              Sub(f)
                  If TypeOf f Is AFP.FormTrial Then
                      CType(f, AFP.FormTrial).btnContinue.PerformClick()
                  ElseIf TypeOf f Is AFP.frmLogin Then
                      CType(f, AFP.frmLogin).txtPassword.Text = "pw"
                      CType(f, AFP.frmLogin).btnOK.PerformClick()
                  ElseIf TypeOf f Is AFP.frmMain Then
                      Handle(CType(f, AFP.frmMain))
                  Else
                      Other(f)
                  End If
              End Sub)
    End Sub

    <Fact>
    Public Sub ToolsCommandRunsTrialThenLoginThenMain()
        ' An empty scheme is enough, because only the order of dialogs is checked, not protection.
        PrepareAddOn("pw", New Scheme, Anna)
        Dim app As ActApplication = StartAdmin()
        Dim tries As Integer = 0
        ' Separate If tests are used, not ElseIf; since the form types differ, at most one branch
        ' runs for each dialog.
        Drive(Sub() ClickTools(app),
              Sub(f)
                  If TypeOf f Is AFP.FormTrial Then CType(f, AFP.FormTrial).btnContinue.PerformClick()
                  If TypeOf f Is AFP.frmLogin Then
                      ' tries counts login dialogs. The first one gets "wrong", which brings up a
                      ' message box and then a fresh login. The second gets "pw" and opens
                      ' frmMain.
                      tries += 1
                      CType(f, AFP.frmLogin).txtPassword.Text = If(tries = 1, "wrong", "pw")
                      CType(f, AFP.frmLogin).btnOK.PerformClick()
                  End If
                  ' Cancel closes frmMain without saving, and no further dialog follows.
                  If TypeOf f Is AFP.frmMain Then CType(f, AFP.frmMain).btnCancel.PerformClick()
              End Sub)
        ' Trace of the two tries: trial, login ("wrong"), the invalid-password message, login
        ' again ("pw"), then main.
        Assert.Equal({"FormTrial", "frmLogin", "The password is invalid!", "frmLogin", "frmMain"}, Seen)
    End Sub

    <Fact>
    Public Sub SchemeChosenInMainAppliesToThatUserAtLogon()
        Dim s As New Scheme
        s.Full.Add("TBL_CONTACT.PHONE")
        ' Admin is passed here, unlike the other tests, so anna's locked phone after logon has to
        ' come from the choice made in frmMain.
        PrepareAddOn("pw", s, Admin)
        Dim app As ActApplication = StartAdmin()
        WithMain(app, Sub(m)
                          ' The administrator clicks anna's scheme cell, picks the scheme, widens a column and presses OK.
                          Dim row As ListViewItem = m.lvwUsers.Items.Cast(Of ListViewItem).First(Function(i) i.Text = Anna)
                          ' The click goes 5 pixels past the end of column 1, which is inside the
                          ' third column. For example, widths of 100 and 80 give x = 185.
                          Dim x As Integer = m.lvwUsers.Columns(0).Width + m.lvwUsers.Columns(1).Width + 5
                          ' OnMouseUp is Protected on Control, so it is invoked through reflection
                          ' with NonPublic Or Instance. The synthetic left click 2 pixels below
                          ' the row's top edge falls inside anna's row.
                          GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m.lvwUsers, {New MouseEventArgs(MouseButtons.Left, 1, x, row.Bounds.Y + 2, 0)})
                          m.cboFloating.SelectedItem = "Sales"
                          ' The width is changed before OK, so the registry check below shows that
                          ' column widths are saved on OK.
                          m.lvwUsers.Columns(1).Width = 150
                          m.btnOK.PerformClick()
                      End Sub)
        Assert.Contains("You need to re-start ACT! for any changes to take effect!", Seen)
        ' CreateSubKey opens the key, or creates it if absent. A missing value then reads as
        ' Nothing and fails the Equal instead of throwing.
        Assert.Equal(150, Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Plugin.cAppKey & "\Application").GetValue("ColWidth1"))

        ' The reader applies the saved choice only at logon; here anna logs on in the same host
        ' after the dialog has closed.
        app.Logon("anna")
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Assert.True(Find(app, "TBL_CONTACT.COMPANYNAME").Enabled)
    End Sub

    <Fact>
    Public Sub ChangedPasswordAndLaterSaveKeepTheReaderApplyingTheScheme()
        Dim s As New Scheme
        s.Full.Add("TBL_CONTACT.PHONE")
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartAdmin()
        Dim tries As Integer
        WithMain(app, Sub(m)
                          ' mnuPassword opens frmPassword, which WithMain passes to Other. btnOK
                          ' on frmMain runs only after that dialog has finished.
                          m.mnuPassword.PerformClick()
                          m.btnOK.PerformClick()
                      End Sub,
                 Sub(f)
                     ' A wrong current password, then a confirmation that differs, then the right entries.
                     Dim p = CType(f, AFP.frmPassword)
                     ' tries counts frmPassword openings. The first has a wrong current password,
                     ' the second a confirmation of "other", and the third correct entries
                     ' throughout.
                     tries += 1
                     p.txtCurrent.Text = If(tries = 1, "wrong", "pw")
                     p.txtNew.Text = "new"
                     p.txtConfirm.Text = If(tries = 2, "other", "new")
                     p.btnOK.PerformClick()
                 End Sub)
        ' Each refused OK shows its message and reopens frmPassword, so three frmPassword entries
        ' appear.
        Assert.Equal({"FormTrial", "frmLogin", "frmMain", "frmPassword", "The password is invalid!", "frmPassword", "The passwords do not match.", "frmPassword"}, Seen)

        app.Logon("anna")
        ' The reason text is the assertion message, so a failure shows why the reader went into
        ' locked mode.
        Assert.False(Plugin.bLockIt, Plugin.bLockItReason)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
    End Sub

    <Fact>
    Public Sub WithNoPasswordSetOkAsksForOneAndTheReaderAppliesTheScheme()
        Dim s As New Scheme
        s.Full.Add("TBL_CONTACT.PHONE")
        ' With an empty password no frmLogin appears (see the expected list below), and OK itself
        ' asks for a new password.
        PrepareAddOn("", s, Anna)
        Dim app As ActApplication = StartAdmin()
        WithMain(app, Sub(m) m.btnOK.PerformClick(),
                 Sub(f)
                     Dim p = CType(f, AFP.frmPassword)
                     p.txtNew.Text = "new"
                     p.txtConfirm.Text = "new"
                     p.btnOK.PerformClick()
                 End Sub)
        Assert.Equal({"FormTrial", "frmMain", "frmPassword"}, Seen)

        app.Logon("anna")
        Assert.False(Plugin.bLockIt, Plugin.bLockItReason)
        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
    End Sub

    <Fact>
    Public Sub SyncEnvironmentIsStoredOnOkOnlyAndAsksForRestart()
        PrepareAddOn("pw", New Scheme, Anna)
        Dim app As ActApplication = StartAdmin()
        Dim opened As Integer
        WithMain(app, Sub(m)
                          m.mnuSyncOptions.PerformClick()
                          m.mnuSyncOptions.PerformClick()
                      End Sub,
                 Sub(f)
                     Dim o = CType(f, AFP.frmSyncOptions)
                     ' The first opening is cancelled and the second confirmed, each time with the
                     ' same name typed in.
                     opened += 1
                     o.txtDBName.Text = "otherdb"
                     If opened = 1 Then o.btnCancel.PerformClick() Else o.btnOK.PerformClick()
                 End Sub)
        ' The close-for-changes message follows only the second frmSyncOptions, the one confirmed
        ' with OK.
        Assert.Equal({"FormTrial", "frmLogin", "frmMain", "frmSyncOptions", "frmSyncOptions", "Please close ACT! for the changes to take effect."}, Seen)
        ' "otherdb" is found under DBName, so the OK on the second opening stored the value.
        Assert.Equal("otherdb", Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Plugin.cAppKey & "\Application").GetValue(DBName))
    End Sub

    <Fact>
    Public Sub AboutOpensAndAbsentManualGetsItsMessage()
        PrepareAddOn("pw", New Scheme, Anna)
        Dim app As ActApplication = StartAdmin()
        WithMain(app, Sub(m)
                          m.mnuAbout.PerformClick()
                          ' The manual command shows its message box in place of a dialog; Drive
                          ' records the text and closes it.
                          m.mnuManual.PerformClick()
                          m.btnCancel.PerformClick()
                      End Sub,
                 Sub(f) CType(f, AFP.FormAboutReg).btnCancel.PerformClick())
        Assert.Equal({"FormTrial", "frmLogin", "frmMain", "FormAboutReg",
                      "Unable to locate the User's manual or Adobe Reader is not installed on this machine."}, Seen)
    End Sub

End Class
