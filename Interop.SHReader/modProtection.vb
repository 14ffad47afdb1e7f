' Loads the current user's field-protection settings for the open ACT! database and applies them
' to the contact, company and group detail views. LaunchIt runs first. It checks registration,
' reads the stored password and loads the users and schemes files. It then fills the shared
' protection lists and flags for the scheme tied to the current user, or sets bLockIt with a
' reason when the setup is inconsistent. The other routines are given such lists and an Action,
' find the current detail view by a substring of ACTAPP.CurrentViewName, and enable, disable, show
' or hide the matching layout controls. Hidden tab pages are taken out of their TabControl and
' remembered in three parallel lists per record type, so that Enable can put them back at their
' original indexes.
Option Explicit On
Imports Microsoft.Win32
Imports System.IO

Module modProtection
    ''' <summary>
    ''' Registry handle reused for each subkey that LaunchIt reads; the registration handle is
    ''' closed only when the Application subkey is opened.
    ''' </summary>
    Public Key As RegistryKey
    ''' <summary>
    ''' Decrypted from HKCU Software\ACT; when it is empty, LaunchIt loads nothing and ends
    ''' returning False.
    ''' </summary>
    Private sPassword As String
    ''' <summary>
    ''' Starts as the database's core file name and may be replaced by a mapping under the
    ''' Application subkey; both data-file loaders are keyed on it.
    ''' </summary>
    Private sDBName As String
    ''' <summary>
    ''' Kept after LaunchIt; the schemes loader is also handed to the Selderio object.
    ''' </summary>
    Private UserFileData As clsUserFileData
    Private DataFileData As clsDataFileData


    ''' <summary>
    ''' Win32 redraw lock for one window; passing a zero handle releases it, so HideTab and
    ''' AddTabInPosition bracket their tab rebuilding with a lock and an unlock.
    ''' </summary>
    Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As IntPtr) As Integer
    Private Schemes As New Hashtable
    ''' <summary>
    ''' Maps a user ID string to a scheme name; LaunchIt replaces it with the users loader's table.
    ''' </summary>
    Private UsersData As New Hashtable
    ''' <summary>
    ''' These eight wrappers are created once by ProtectMyRecordFields and reused on every later
    ''' call.
    ''' </summary>
    Private ccContact As ContactComboBox
    Private ccCompany As ContactComboBox
    Private ccAddress1 As ContactComboBox
    Private ccAddress2 As ContactComboBox
    Private ccAddress3 As ContactComboBox
    Private ccCity As ContactComboBox
    Private ccState As ContactComboBox
    Private ccZip As ContactComboBox
    Private tc As TabControl
    ''' <summary>
    ''' Same object as ACTAPP but typed Object, so HideMenuItems can reach MenuToolbarManager
    ''' through late binding.
    ''' </summary>
    Private ACTAPPLateBound As Object
    Private bTracingOn As Boolean = True
    Private bRedo As Boolean

    ''' <summary>
    ''' The three lists for each record type are parallel: index i in each refers to one hidden
    ''' page, its TabControl and its index there before removal.
    ''' </summary>
    Friend HiddenTabsContact As New ArrayList
    Friend HiddenTabsContactParent As New ArrayList
    Friend HiddenTabsContactPosition As New ArrayList
    ''' <summary>
    ''' Set after the first Disable pass of HideTabs so that later passes do not record the same
    ''' pages again; HideTabs clears it when Reset is passed.
    ''' </summary>
    Friend bAlreadyDoneContact As Boolean

    Friend HiddenTabsCompany As New ArrayList
    Friend HiddenTabsCompanyParent As New ArrayList
    Friend HiddenTabsCompanyPosition As New ArrayList
    Friend bAlreadyDoneCompany As Boolean

    Friend HiddenTabsGroup As New ArrayList
    Friend HiddenTabsGroupParent As New ArrayList
    Friend HiddenTabsGroupPosition As New ArrayList
    Friend bAlreadyDoneGroup As Boolean

    ''' <summary>
    ''' Returns True when the caller should go on to protect, and the caller must also check
    ''' bLockIt, because missing files and mismatched passwords return True with the lock set. It
    ''' returns False (the default) when no password is stored, when the trial check or the Selderio
    ''' setup throws, when the tables are empty, and when the user has no scheme.
    ''' </summary>
    Public Function LaunchIt(ByVal ACTAPPL As Act.UI.ActApplication) As Boolean
        Dim UsersDataFile As FileInfo 'so we can check to see if it exists
        Dim MasterDB As FileInfoExt 'so we can get the CoreFileName
        Dim DatabaseFromRegistry As String

        ' Stored module-wide; every other routine here reads the current view and the menus
        ' through these two references.
        ACTAPP = ACTAPPL
        ACTAPPLateBound = ACTAPPL

        Log.Write("-------------------------------------")
        Log.Write("ACTAPP:OK")
        Log.Write("Database:" & ACTAPP.PADFileToOpen)

        ' ID of the logged-on user's own contact record, taken from GetMyRecord.
        cMyRecordID = ACTAPP.ActFramework.Contacts.GetMyRecord.ID.ToString
        Log.Write("cMyRecordID:" & cMyRecordID)

        ' Serial-number registration is tried first; when it succeeds, the per-user registration
        ' code and trial days are not checked at all.
        Dim bRegBySerialNumber As Boolean = False
        If (isRegBySerial()) Then
            bRegBySerialNumber = Registered()
            Log.Write("Registered with Serial Number: " & bRegBySerialNumber.ToString)
        End If

        'check if registered or still used days available
        sCurrentUserName = ACTAPP.ActFramework.CurrentUser.DisplayName
        Log.Write("Contactname: " & sCurrentUserName)

        If Not bRegBySerialNumber Then

            ExpReg.Username = ACTAPP.ActFramework.CurrentUser.UserLogOn
            ' CreateSubKey opens the key, or creates it if it is missing; the stored registration
            ' code is the value named after the user's logon name.
            Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Registration")
            ExpReg.RegCode = CStr(Key.GetValue(ExpReg.Username))

            Log.Write("Username: " & ExpReg.Username)

            If Not ExpReg.Registered Then

                Try
                    Dim l As New clsLock(cAppName, cSoftwareCode)
                    ' The days left are cTrialDays minus UsedDays; with 30 trial days and 31 used,
                    ' 30 - 31 = -1 is logged as expired, while 30 used gives 0 and logs nothing.
                    ' Either way the launch continues.
                    If cTrialDays - l.UsedDays < 0 Then
                        Log.Write("Trial Expired")
                    End If

                Catch ex As Exception
                    Log.Write("Error Trial")
                    ' If building the lock object throws, LaunchIt stops here and returns False
                    ' before any protection is loaded.
                    Exit Function
                End Try
            End If
        End If




        ' The database path is wrapped so that its CoreFileName can serve as the default lookup
        ' name for both data files.
        MasterDB = New FileInfoExt(ACTAPP.ActFramework.ActDatabase.DatabasePath)
        sDBName = MasterDB.CoreFileName

        ' Releases the registration handle before Key is reused for the Application subkey.
        If Key IsNot Nothing Then Key.Close()
        Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Application")
        ' Any value stored under the core file name redirects which database entry the data files
        ' are read for.
        DatabaseFromRegistry = CStr(Key.GetValue(sDBName))
        Key.Close()

        Log.Write("sDBName:" & sDBName)
        Log.Write("MasterDB:" & DatabaseFromRegistry)

        ' VB string comparison treats Nothing as equal to "", so a missing registry value keeps
        ' the core file name.
        If DatabaseFromRegistry <> "" Then
            sDBName = DatabaseFromRegistry
        End If

        Key = Registry.CurrentUser.CreateSubKey("Software\ACT")
        ' The stored password value defaults to "" when absent; whatever DecryptString returns
        ' becomes sPassword.
        sPassword = Crypto.DecryptString(CStr(Key.GetValue(cKeyPassword, "")))
        Key.Close()
        ' Only whether a password exists is logged, masked as ****.
        Log.Write("sPassword:" & If(sPassword <> "", "****", ""))
        ' Without a stored password the whole load is skipped and the function falls through to
        ' its end, returning False.
        If sPassword <> "" Then

            UsersDataFile = New FileInfo(Application.StartupPath & "\Plugins\Fenmelix\Advanced Field Protection\Users.dat")
            ' A missing users file locks the application; returning True with bLockIt set lets the
            ' caller act on bLockItReason.
            If UsersDataFile.Exists = False Then
                bLockIt = True
                bLockItReason = "Users file has been removed. Please contact your database administrator for more details."
                Return True
            Else

                UsersDataFile = New FileInfo(Application.StartupPath & "\Plugins\Fenmelix\Advanced Field Protection\Data.dat")
                ' The same check for the schemes data file; UsersDataFile is reused only as a
                ' FileInfo holder here.
                If UsersDataFile.Exists = False Then
                    bLockIt = True
                    bLockItReason = "Data file has been removed. Please contact your database administrator for more details."
                    Log.Write("DataFile.Exists=" & UsersDataFile.Exists)
                    Return True
                End If

                'reset "permissions" and re-load them every time
                UsersData.Clear()
                ' Each list and flag is reset before reloading, so a user without a scheme, or a
                ' failed load, does not keep the previous user's settings from this session.
                Schemes.Clear()
                arrFieldsToFullyProtect.Clear()
                arrFieldsToInitProtect.Clear()
                arrTabsToHide.Clear()
                arrFenmelixToFullyProtect.Clear()
                arrFenmelixToHide.Clear()
                bHideMenuItems = False
                bRecordMgrFull = False
                bRecordMgrInit = False
                bRecordMgrTab = False

                'LOAD USER AND SCHEMES ASSOCIATIONS
                UserFileData = New clsUserFileData(cUsersFile, sDBName)
                UsersData = UserFileData.UsersData

                'LOAD SCHEMES DESCRIPTION
                DataFileData = New clsDataFileData(cSchemesFile, sDBName)
                Schemes = DataFileData.SchemesData
                'Compare password
                If sPassword <> DataFileData.Password OrElse sPassword <> UserFileData.Password OrElse DataFileData.Password <> UserFileData.Password Then
                    bLockIt = True
                    bLockItReason = "Passwords don't match. Please contact your database administrator for more details."

                    Log.Write("Passwords don't match")
                    ' Only the two match results are logged, never the password values.
                    Log.Write("Reg: ****- Data match: " & (sPassword = DataFileData.Password).ToString & "- User match: " & (sPassword = UserFileData.Password).ToString)
                    Return True
                End If


                ' ''SELDERIO
                Try
                    ' The Selderio object is built from ACTAPP, a text file in cAppPath, the
                    ' user's display name and the loaded schemes; if it throws, LaunchIt returns
                    ' False.
                    Selderio = New clsSelderio(ACTAPP, cAppPath & "\Selderio.txt", sCurrentUserName, Schemes, DataFileData)
                Catch ex As Exception
                    Log.Write(ex.Message)
                    ' something bad happenned
                    Exit Function
                End Try

                ' Selderio rule is checked before all others
                If Selderio.IsOn Then
                    ' With Selderio on, an empty users table is accepted; only an empty schemes
                    ' table stops the launch.
                    If (Schemes.Count = 0) Then
                        ' Logging the counts shows which table was empty when the launch stops
                        ' here.
                        Log.Write("UsersData.Count=" & UsersData.Count)
                        Log.Write("Schemes.Count=" & Schemes.Count)
                        Exit Function
                    End If
                Else
                    If UsersData.Count = 0 OrElse Schemes.Count = 0 Then
                        Log.Write("UsersData.Count=" & UsersData.Count)
                        Log.Write("Schemes.Count=" & Schemes.Count)
                        Exit Function
                    End If
                End If

                ' bLockIt is never reset, so a lock from an earlier logon in this session is acted
                ' on here, after the password and count checks, with the protection lists empty.
                If bLockIt Then
                    Return True
                End If


                'Sheme are here!
                'So, get the scheme associated to the current user
                Dim sScheme As String = CStr(UsersData(ACTAPP.ActFramework.CurrentUser.ID.ToString))

                ' IsActivated only gates the logging and the name lookup; when Selderio is on, the
                ' display name replaces any scheme found by ID.
                If Selderio.IsActivated Then
                    Log.Write("Selderio is activated.")
                    Log.Write("Selderio is on: " & Selderio.IsOn)
                    If Selderio.IsOn Then
                        ' With Selderio on, the scheme is looked up by the user's display name
                        ' instead of the user ID.
                        sScheme = sCurrentUserName
                    End If
                End If
                If sScheme <> "" Then

                    Log.Write("Scheme of current user: " & sScheme)

                    'Array for fully protection
                    arrFieldsToFullyProtect = DataFileData.GetItemsToProtect(sScheme, clsDataFileData.ProtectType.Full)
                    'Array for "initial data only" protection
                    arrFieldsToInitProtect = DataFileData.GetItemsToProtect(sScheme, clsDataFileData.ProtectType.Init)
                    'Array for tabs to hide
                    arrTabsToHide = DataFileData.GetItemsToProtect(sScheme, clsDataFileData.ProtectType.Tabs)

                    'Array for fully protection
                    arrFenmelixToFullyProtect = DataFileData.GetItemsToProtect(sScheme, clsDataFileData.ProtectType.ExpoCtrlFull)
                    'Array for tabs to hide
                    arrFenmelixToHide = DataFileData.GetItemsToProtect(sScheme, clsDataFileData.ProtectType.ExpoCtrlInit)

                    bHideMenuItems = DataFileData.IsMenuHide(sScheme)
                    ' IsRecordManagerBased is converted with CBool; these three flags are reset to
                    ' False at the start of each load.
                    bRecordMgrFull = CBool(DataFileData.IsRecordManagerBased(sScheme, clsDataFileData.ProtectType.Full))
                    bRecordMgrInit = CBool(DataFileData.IsRecordManagerBased(sScheme, clsDataFileData.ProtectType.Init))
                    bRecordMgrTab = CBool(DataFileData.IsRecordManagerBased(sScheme, clsDataFileData.ProtectType.Tabs))

                    Return True
                Else
                    Log.Write("No scheme is associated to the current user.")
                    Call ContactComboBox.DisableAll()
                    ' False tells the caller that no scheme applies; the protection lists were
                    ' cleared earlier and stay empty.
                    Return False
                    'The current user has no scheme associated. 

                End If
            End If

        End If



    End Function

    ''' <summary>
    ''' For Action.Enable every matching control is turned back on; any other Action turns it off.
    ''' Only the first of the three view names found in CurrentViewName is handled. The Fenmelix
    ''' lists are only processed when FieldsToFullyProtect has entries, because they sit inside its
    ''' Else branch.
    ''' </summary>
    Public Sub ProtectFullFields(ByVal Action As Action, ByVal FieldsToFullyProtect As ArrayList, ByVal FenmelixFullyProtect As ArrayList, ByVal FenmelixToHide As ArrayList)

        'Protect Fields
        Try
            Log.Write("FieldsToFullyProtect.Count: " & FieldsToFullyProtect.Count)
        Catch
        End Try

        ' An empty field list leaves both Fenmelix lists untouched as well.
        If FieldsToFullyProtect.Count = 0 Then
        Else
            Dim enumItems As IEnumerator
            Dim sCurrentViewName As String = ACTAPP.CurrentViewName

            Try
                Log.Write("sCurrentViewName: " & sCurrentViewName)
            Catch
            End Try
            ' With no current view there is nothing to protect.
            If sCurrentViewName Is Nothing Then
                Exit Sub
            End If

            '1 - determine which ACT "display" we are on
            '2 - loop through entire list for that type
            If sCurrentViewName.IndexOf("ContactDetail") > -1 Then

                enumItems = FieldsToFullyProtect.GetEnumerator
                While enumItems.MoveNext
                    Try
                        ' Entries are full field names such as TBL_CONTACT.RECORDMANAGER; empty
                        ' entries are skipped, and a failing entry is logged without stopping the
                        ' loop.
                        If enumItems.Current.ToString <> String.Empty Then
                            Dim contactCbo As New ContactComboBox(enumItems.Current.ToString, True)
                            ' The record-manager and access fields are hidden rather than
                            ' disabled; every other field stays visible but disabled.
                            If enumItems.Current.ToString = "TBL_CONTACT.RECORDMANAGER" _
                            Or enumItems.Current.ToString = "TBL_CONTACT.ACCESS" Then
                                ' The second = is a comparison, so Visible becomes True only for
                                ' Action.Enable.
                                contactCbo.Visible = Action = Action.Enable
                            Else
                                contactCbo.Enabled = Action = Action.Enable
                            End If
                            Log.Write("contactCbo.Name: " & contactCbo.Name)
                        End If
                    Catch ex As Exception
                        Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                    End Try


                End While

                If FenmelixFullyProtect.Count > 0 Then
                    enumItems = FenmelixFullyProtect.GetEnumerator
                    While enumItems.MoveNext
                        Try
                            Dim arrEntry As String()
                            ' Each Fenmelix entry is a comma list that must split into exactly
                            ' three parts (upper bound 2). The first part picks the record type
                            ' ("0" contact, "1" company, "2" group), and the other two are handed
                            ' to FenmelixControl. "0,a,b" is handled here, while "0,a" or "1,a,b"
                            ' is skipped in this view.
                            arrEntry = enumItems.Current.ToString.Split(New Char() {CChar(",")})

                            If arrEntry.GetUpperBound(0) = 2 Then
                                If arrEntry(0) = "0" Then 'Contact

                                    Dim FenmelixControl As New FenmelixControl(arrEntry(1), arrEntry(2))
                                    FenmelixControl.Enabled = Action = Action.Enable
                                End If
                            End If
                        Catch ex As Exception
                            Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                        End Try
                    End While
                End If

                If FenmelixToHide.Count > 0 Then
                    enumItems = FenmelixToHide.GetEnumerator
                    While enumItems.MoveNext
                        Try
                            Dim arrEntry As String()
                            arrEntry = enumItems.Current.ToString.Split(New Char() {CChar(",")})

                            If arrEntry.GetUpperBound(0) = 2 Then
                                If arrEntry(0) = "0" Then 'Contact Control

                                    Dim FenmelixControl As New FenmelixControl(arrEntry(1), arrEntry(2))
                                    ' Items in the hide list change Visible, while the full list
                                    ' above changes Enabled.
                                    FenmelixControl.Visible = Action = Action.Enable
                                End If
                            End If
                        Catch ex As Exception
                            Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                        End Try
                    End While
                End If

            ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then
                enumItems = FieldsToFullyProtect.GetEnumerator
                While enumItems.MoveNext
                    Try
                        ' Unlike the contact loop, empty entries are not skipped here, and a
                        ' failing entry is passed over without logging.
                        Dim comp As New CompanyComboBox(enumItems.Current.ToString, True)
                        If enumItems.Current.ToString = "TBL_COMPANY.RECORDMANAGER" _
                        Or enumItems.Current.ToString = "TBL_COMPANY.ACCESS" Then
                            comp.Visible = Action = Action.Enable
                        Else
                            comp.Enabled = Action = Action.Enable
                        End If
                    Catch
                    End Try
                End While

                If FenmelixFullyProtect.Count > 0 Then
                    enumItems = FenmelixFullyProtect.GetEnumerator
                    While enumItems.MoveNext
                        Try
                            Dim arrEntry As String()
                            arrEntry = enumItems.Current.ToString.Split(New Char() {CChar(",")})

                            If arrEntry.GetUpperBound(0) = 2 Then
                                If arrEntry(0) = "1" Then 'Company

                                    Dim FenmelixControl As New FenmelixControl(arrEntry(1), arrEntry(2))
                                    FenmelixControl.Enabled = Action = Action.Enable
                                End If
                            End If
                        Catch ex As Exception
                            Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                        End Try
                    End While
                End If

                If FenmelixToHide.Count > 0 Then
                    enumItems = FenmelixToHide.GetEnumerator
                    While enumItems.MoveNext
                        Try
                            Dim arrEntry As String()
                            arrEntry = enumItems.Current.ToString.Split(New Char() {CChar(",")})

                            If arrEntry.GetUpperBound(0) = 2 Then
                                If arrEntry(0) = "1" Then 'Company

                                    Dim FenmelixControl As New FenmelixControl(arrEntry(1), arrEntry(2))
                                    FenmelixControl.Visible = Action = Action.Enable
                                End If
                            End If
                        Catch ex As Exception
                            Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                        End Try
                    End While
                End If
            ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then
                enumItems = FieldsToFullyProtect.GetEnumerator
                While enumItems.MoveNext
                    Try
                        Dim grp As New GroupComboBox(enumItems.Current.ToString, True)

                        If enumItems.Current.ToString = "TBL_GROUP.RECORDMANAGER" _
                        Or enumItems.Current.ToString = "TBL_GROUP.ACCESS" Then
                            grp.Visible = Action = Action.Enable
                        Else
                            grp.Enabled = Action = Action.Enable
                        End If
                    Catch ex As Exception
                        Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                    End Try
                End While

                If FenmelixFullyProtect.Count > 0 Then
                    enumItems = FenmelixFullyProtect.GetEnumerator
                    While enumItems.MoveNext
                        Try
                            Dim arrEntry As String()
                            arrEntry = enumItems.Current.ToString.Split(New Char() {CChar(",")})

                            If arrEntry.GetUpperBound(0) = 2 Then
                                If arrEntry(0) = "2" Then 'Group

                                    Dim FenmelixControl As New FenmelixControl(arrEntry(1), arrEntry(2))
                                    FenmelixControl.Enabled = Action = Action.Enable
                                End If
                            End If
                        Catch ex As Exception
                            Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                        End Try
                    End While
                End If

                If FenmelixToHide.Count > 0 Then
                    enumItems = FenmelixToHide.GetEnumerator
                    While enumItems.MoveNext
                        Try
                            Dim arrEntry As String()
                            arrEntry = enumItems.Current.ToString.Split(New Char() {CChar(",")})

                            If arrEntry.GetUpperBound(0) = 2 Then
                                If arrEntry(0) = "2" Then 'Group

                                    Dim FenmelixControl As New FenmelixControl(arrEntry(1), arrEntry(2))
                                    FenmelixControl.Visible = Action = Action.Enable
                                End If
                            End If
                        Catch ex As Exception
                            Log.Write(enumItems.Current.ToString & ": " & ex.Message)
                        End Try
                    End While
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' "Initial data only" protection: on Enable every listed control is enabled. Otherwise a
    ''' control stays enabled only while it holds no data yet, so an empty field can still be filled
    ''' once. Comparisons bind tighter than Or, so a text field holding "abc" gets False Or False
    ''' and is disabled, while one whose Value is Nothing stays enabled.
    ''' </summary>
    Public Sub ProtectInitFields(ByVal Action As Action, ByVal FieldsToInitProtect As ArrayList)

        If FieldsToInitProtect.Count = 0 Then

        Else
            Dim enumItems As IEnumerator
            Dim sCurrentViewName As String = ACTAPP.CurrentViewName
            If sCurrentViewName Is Nothing Then
                Exit Sub
            End If

            If sCurrentViewName.IndexOf("ContactDetail") > -1 Then


                enumItems = FieldsToInitProtect.GetEnumerator

                While enumItems.MoveNext
                    Try
                        Dim contactCbo As New ContactComboBox(enumItems.Current.ToString, False)
                        ' Check boxes are recognised by their full layout-control type name; an
                        ' unchecked box reports the string "False" rather than Nothing, so it
                        ' counts as empty.
                        If contactCbo.LayoutControl.GetType.ToString = "Act.Framework.ComponentModel.ContactCheckBox" Then
                            contactCbo.Enabled = Action = Action.Enable Or contactCbo.Value = "False"
                        Else
                            contactCbo.Enabled = Action = Action.Enable Or contactCbo.Value Is Nothing
                            Log.Write(contactCbo.Name & " enabled= " & contactCbo.Enabled)
                        End If
                    Catch ex As Exception

                    End Try
                End While
            ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then

                enumItems = FieldsToInitProtect.GetEnumerator
                While enumItems.MoveNext
                    Try
                        Dim comp As New CompanyComboBox(enumItems.Current.ToString, False)
                        If comp.LayoutControl.GetType.ToString = "Act.Framework.ComponentModel.CompanyCheckBox" Then
                            comp.Enabled = Action = Action.Enable Or comp.Value = "False"
                        Else
                            comp.Enabled = Action = Action.Enable Or comp.Value Is Nothing
                        End If

                    Catch ex As Exception

                    End Try
                End While

            ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then

                enumItems = FieldsToInitProtect.GetEnumerator
                While enumItems.MoveNext
                    Try
                        Dim grp As New GroupComboBox(enumItems.Current.ToString, False)
                        If grp.LayoutControl.GetType.ToString = "Act.Framework.ComponentModel.GroupCheckBox" Then
                            grp.Enabled = Action = Action.Enable Or grp.Value = "False"
                        Else
                            grp.Enabled = Action = Action.Enable Or grp.Value Is Nothing
                        End If

                    Catch ex As Exception

                    End Try
                End While

            End If
        End If
    End Sub

    Public Sub RefreshFakeControls(ByVal FieldsToInitProtect As ArrayList)

        'refresh "fake" controls
        'spin through each control in this ACT form.

        Dim sCurrentViewName As String = ACTAPP.CurrentViewName
        If sCurrentViewName Is Nothing Then Exit Sub

        If sCurrentViewName.IndexOf("ContactDetail") > -1 Then
            'loop through all of the "true/false" controls

            Dim iCtrl As Integer
            Dim contactCbo As ContactComboBox

            Try
                ' The Try wraps the whole For, so one failing box ends the refresh for every box
                ' after it.
                For iCtrl = 0 To arrContactCheckBoxes.Count - 1
                    contactCbo = CType(arrContactCheckBoxes(iCtrl).Tag, ContactComboBox)
                    If contactCbo.Value = True Then
                        arrContactCheckBoxes(iCtrl).Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.checked.gif"))
                        arrContactCheckBoxes(iCtrl).visible = True
                        contactCbo.Visible = False
                    Else
                        If Not contactCbo.FullProtect Then
                            contactCbo.Visible = True
                            arrContactCheckBoxes(iCtrl).visible = False
                        Else
                            arrContactCheckBoxes(iCtrl).visible = True
                            arrContactCheckBoxes(iCtrl).Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Interop.SHReader.unchecked.gif"))
                        End If
                    End If
                Next
            Catch
            End Try

            Try

                Dim ccNew As ContactComboBox
                Dim iImage As Image
                For iCtrl = 0 To arrContactPictureBoxes.Count - 1

                    ccNew = CType(arrContactPictureBoxes(iCtrl).Tag, ContactComboBox)
                    ' The field value is cast to Image; a field without a picture gives Nothing
                    ' and takes the else branch.
                    iImage = CType(ccNew.Value, Image)

                    If Not iImage Is Nothing Then
                        arrContactPictureBoxes(iCtrl).Image = iImage
                        arrContactPictureBoxes(iCtrl).Visible = True
                        ccNew.Visible = False
                    Else
                        If Not ccNew.FullProtect Then
                            ccNew.Visible = True
                            arrContactPictureBoxes(iCtrl).Visible = False
                        Else
                            arrContactPictureBoxes(iCtrl).Image = Nothing
                        End If
                    End If
                Next
            Catch
                'this is likely that there are no picture boxes or picture boxes were not
                'stored in the arraylist properly
            End Try

        ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then

            Dim iCtrl As Integer
            Dim companyCbo As CompanyComboBox
            Try
                For iCtrl = 0 To arrCompanyCheckBoxes.Count - 1
                    companyCbo = CType(arrCompanyCheckBoxes(iCtrl).Tag, CompanyComboBox)
                    If companyCbo.Value = True Then
                        arrCompanyCheckBoxes(iCtrl).CheckState = CheckState.Checked
                        arrCompanyCheckBoxes(iCtrl).Visible = True
                        companyCbo.Visible = False
                    Else
                        If Not companyCbo.FullProtect Then
                            companyCbo.Visible = True
                            arrCompanyCheckBoxes(iCtrl).visible = False
                        Else
                            ' For fully protected company fields only the state is cleared; the
                            ' box's visibility is left as it was.
                            arrCompanyCheckBoxes(iCtrl).CheckState = CheckState.Unchecked
                        End If
                    End If
                Next

            Catch
            End Try

            Try

                Dim ccNew As CompanyComboBox
                Dim iImage As Image

                For iCtrl = 0 To arrCompanyPictureBoxes.Count - 1

                    ccNew = CType(arrCompanyPictureBoxes(iCtrl).Tag, CompanyComboBox)
                    iImage = CType(ccNew.Value, Image)

                    If Not iImage Is Nothing Then
                        arrCompanyPictureBoxes(iCtrl).Image = ccNew.Value
                        arrCompanyPictureBoxes(iCtrl).Visible = True
                        ccNew.Visible = False
                    Else
                        If Not ccNew.FullProtect Then
                            ccNew.Visible = True
                            arrCompanyPictureBoxes(iCtrl).Visible = False
                        Else
                            arrCompanyPictureBoxes(iCtrl).Image = Nothing
                        End If
                    End If
                Next
            Catch
                'this is likely that there are no picture boxes or picture boxes were not
                'stored in the arraylist properly
            End Try

        ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then

            Dim iCtrl As Integer
            Dim groupCbo As GroupComboBox

            Try
                For iCtrl = 0 To arrGroupCheckBoxes.Count - 1
                    groupCbo = CType(arrGroupCheckBoxes(iCtrl).Tag, GroupComboBox)
                    If groupCbo.Value = True Then
                        arrGroupCheckBoxes(iCtrl).CheckState = CheckState.Checked
                        arrGroupCheckBoxes(iCtrl).Visible = True
                        groupCbo.Visible = False
                    Else
                        If Not groupCbo.FullProtect Then
                            groupCbo.Visible = True
                            arrGroupCheckBoxes(iCtrl).visible = False
                        Else
                            arrGroupCheckBoxes(iCtrl).CheckState = CheckState.Unchecked
                        End If
                    End If
                Next

            Catch
            End Try

            Try

                Dim ccNew As GroupComboBox
                Dim iImage As Image

                For iCtrl = 0 To arrGroupPictureBoxes.Count - 1

                    ccNew = CType(arrGroupPictureBoxes(iCtrl).Tag, GroupComboBox)
                    iImage = CType(ccNew.Value, Image)

                    If Not iImage Is Nothing Then
                        arrGroupPictureBoxes(iCtrl).Image = ccNew.Value
                        arrGroupPictureBoxes(iCtrl).Visible = True
                        ccNew.Visible = False
                    Else
                        If Not ccNew.FullProtect Then
                            ccNew.Visible = True
                            arrGroupPictureBoxes(iCtrl).Visible = False
                        Else
                            arrGroupPictureBoxes(iCtrl).Image = Nothing
                        End If
                    End If

                Next
            Catch
                'this is likely that there are no picture boxes or picture boxes were not
                'stored in the arraylist properly
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Disable removes the named tab pages of the current record type, and Enable re-inserts every
    ''' recorded page at its original index. Reset clears only the done flags, not the recorded
    ''' lists.
    ''' </summary>
    Public Sub HideTabs(ByVal Action As Action, ByVal TabsToHide As ArrayList, ByVal Reset As Boolean)

        '------------------------------------------------------------
        'Variables

        Dim i As Integer 'Loop variable
        Dim enumArrTabsToHide As IEnumerator
        Dim sCurrentViewName As String
        '------------------------------------------------------------

        If Reset Then
            bAlreadyDoneContact = False
            bAlreadyDoneCompany = False
            bAlreadyDoneGroup = False
        End If

        'Exit if the collection of tabs to hide is empty.
        If TabsToHide.Count = 0 Then Exit Sub

        'Exit if there is no current view.
        sCurrentViewName = ACTAPP.CurrentViewName

        If sCurrentViewName Is Nothing = True Then Exit Sub

        Select Case Action
            Case Action.Disable
                If sCurrentViewName.IndexOf("ContactDetail") > -1 Then

                    enumArrTabsToHide = TabsToHide.GetEnumerator
                    While enumArrTabsToHide.MoveNext
                        Try
                            ' The page is found by name for the contact record type; a name that
                            ' cannot be resolved throws and is skipped.
                            Dim lt As New LayoutTabPage(enumArrTabsToHide.Current.ToString, Act.Framework.RecordType.Contact)

                            Dim tb As TabControl = lt.Parent

                            ' Pages are recorded in this loop and removed only in the loop below,
                            ' so each stored position is the page's index in the unmodified
                            ' TabControl.
                            If bAlreadyDoneContact = False Then
                                HiddenTabsContact.Add(lt.TabPage)
                                HiddenTabsContactParent.Add(tb)
                                HiddenTabsContactPosition.Add(GetTabPosition(tb, lt.TabPage))
                            End If

                            ' The names hidden from each TabControl are kept in its Tag.
                            Update_TabCtrlTag(tb, lt)
                        Catch ex As Exception
                        End Try
                    End While

                    ' Every recorded page is removed, not only those named in this call, so later
                    ' passes repeat the first pass's set.
                    For i = 0 To HiddenTabsContact.Count - 1
                        HideTab(CType(HiddenTabsContactParent(i), TabControl), CType(HiddenTabsContact(i), TabPage))
                    Next

                    bAlreadyDoneContact = True

                ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then

                    enumArrTabsToHide = TabsToHide.GetEnumerator

                    While enumArrTabsToHide.MoveNext
                        Try
                            Dim lt As New LayoutTabPage(enumArrTabsToHide.Current.ToString, Act.Framework.RecordType.Company)
                            lt.TabPage.Hide()
                            Dim tb As TabControl = lt.Parent

                            If bAlreadyDoneCompany = False Then
                                HiddenTabsCompany.Add(lt.TabPage)
                                HiddenTabsCompanyParent.Add(tb)
                                HiddenTabsCompanyPosition.Add(GetTabPosition(tb, lt.TabPage))
                            End If

                            Update_TabCtrlTag(tb, lt)
                        Catch ex As Exception
                        End Try
                    End While

                    For i = 0 To HiddenTabsCompany.Count - 1
                        HideTab(CType(HiddenTabsCompanyParent(i), TabControl), CType(HiddenTabsCompany(i), TabPage))
                    Next

                    bAlreadyDoneCompany = True

                ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then

                    enumArrTabsToHide = TabsToHide.GetEnumerator

                    While enumArrTabsToHide.MoveNext
                        Try
                            Dim lt As New LayoutTabPage(enumArrTabsToHide.Current.ToString, Act.Framework.RecordType.Group)
                            lt.TabPage.Hide()
                            Dim tb As TabControl = lt.Parent

                            If bAlreadyDoneGroup = False Then
                                HiddenTabsGroup.Add(lt.TabPage)
                                HiddenTabsGroupParent.Add(tb)
                                HiddenTabsGroupPosition.Add(GetTabPosition(tb, lt.TabPage))
                            End If

                            Update_TabCtrlTag(tb, lt)
                        Catch ex As Exception
                        End Try
                    End While

                    For i = 0 To HiddenTabsGroup.Count - 1
                        HideTab(CType(HiddenTabsGroupParent(i), TabControl), CType(HiddenTabsGroup(i), TabPage))
                    Next

                    bAlreadyDoneGroup = True
                End If
            Case Action.Enable

                If sCurrentViewName.IndexOf("ContactDetail") > -1 Then
                    ' Pages are restored in ascending original position, so each one is inserted
                    ' after the lower-index pages are already back. For stored positions [3, 1],
                    ' the page from index 1 goes in first and then the one from index 3, which
                    ' rebuilds the original order.
                    Dim iIndexes() As Integer = GetPositionSortedByIndex(HiddenTabsContactPosition)
                    Dim TabPage As TabPage
                    Dim TabControl As TabControl
                    Dim position As Integer
                    For i = 0 To iIndexes.GetUpperBound(0)
                        TabPage = CType(HiddenTabsContact(iIndexes(i)), TabPage)
                        TabControl = CType(HiddenTabsContactParent(iIndexes(i)), TabControl)
                        position = CInt(HiddenTabsContactPosition(iIndexes(i)))
                        ' AddTabInPosition ignores a page that is already present, so calling
                        ' Enable twice does no harm; the lists are kept for the next Disable.
                        AddTabInPosition(TabControl, TabPage, position)
                        ' Clears the "|name|" list built by Update_TabCtrlTag once the pages are
                        ' back.
                        TabControl.Tag = ""
                    Next


                ElseIf sCurrentViewName.IndexOf("CompanyDetail") > -1 Then

                    Dim iIndexes() As Integer = GetPositionSortedByIndex(HiddenTabsCompanyPosition)
                    Dim TabPage As TabPage
                    Dim TabControl As TabControl
                    Dim position As Integer
                    For i = 0 To iIndexes.GetUpperBound(0)
                        TabPage = CType(HiddenTabsCompany(iIndexes(i)), TabPage)
                        TabControl = CType(HiddenTabsCompanyParent(iIndexes(i)), TabControl)
                        position = CInt(HiddenTabsCompanyPosition(iIndexes(i)))
                        AddTabInPosition(TabControl, TabPage, position)
                        TabControl.Tag = ""
                    Next


                ElseIf sCurrentViewName.IndexOf("GroupDetail") > -1 Then

                    Dim iIndexes() As Integer = GetPositionSortedByIndex(HiddenTabsGroupPosition)
                    Dim TabPage As TabPage
                    Dim TabControl As TabControl
                    Dim position As Integer
                    For i = 0 To iIndexes.GetUpperBound(0)
                        TabPage = CType(HiddenTabsGroup(iIndexes(i)), TabPage)
                        TabControl = CType(HiddenTabsGroupParent(iIndexes(i)), TabControl)
                        position = CInt(HiddenTabsGroupPosition(iIndexes(i)))
                        AddTabInPosition(TabControl, TabPage, position)
                        TabControl.Tag = ""
                    Next

                End If
        End Select
    End Sub


    ''' <summary>
    ''' Builds a comma list of pipe-wrapped tab names in the TabControl's Tag and skips names
    ''' already present. From Nothing, "Notes" gives "|Notes|", then "Web" gives "|Notes|,|Web|",
    ''' and "Notes" again changes nothing. After Enable sets the Tag to "", the next name gives
    ''' ",|Name|".
    ''' </summary>
    Private Sub Update_TabCtrlTag(ByVal tabctrl As TabControl, ByVal tab As LayoutTabPage)
        If tabctrl.Tag Is Nothing Then
            tabctrl.Tag = "|" & tab.Text & "|"
        Else
            ' Tag is an Object, so IndexOf and &= are resolved at run time on the string it holds.
            If tabctrl.Tag.IndexOf("|" & tab.Text & "|") = -1 Then
                tabctrl.Tag &= "," & ("|" & tab.Text & "|")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns indexes into arrPosition ordered by position, with ties by ascending index. For [3,
    ''' 1, 3], the steps pick index 1 (value 1), then index 0 (first 3), then index 2 (the 3 after
    ''' index 0), giving [1, 0, 2]. An empty list gives an empty array, and Nothing ends without a
    ''' Return, giving Nothing.
    ''' </summary>
    Private Function GetPositionSortedByIndex(ByVal arrPosition As ArrayList) As Integer()
        If (Not arrPosition Is Nothing) Then
            Dim i As Integer
            Dim iIndexes(0 To arrPosition.Count - 1) As Integer
            Dim SuperiorTo As Integer = -1

            For i = 0 To arrPosition.Count - 1
                iIndexes(i) = GetSmallestPosition(arrPosition, SuperiorTo, If(i = 0, -1, iIndexes(i - 1)))
                ' The value just chosen becomes the floor for the next search, and its index
                ' (passed through iIndexes(i - 1)) lets an equal value at a later index be chosen
                ' next.
                SuperiorTo = CInt(arrPosition(iIndexes(i)))
            Next
            Return iIndexes
        End If
    End Function

    ''' <summary>
    ''' Finds the index of the smallest value greater than SuperiorTo, or equal to it at an index
    ''' past AfterIndex, so that equal positions (pages of different tab controls) each get their
    ''' turn. If no value is left, index 0 is returned.
    ''' </summary>
    Private Function GetSmallestPosition(ByVal arr As ArrayList, ByRef SuperiorTo As Integer, ByVal AfterIndex As Integer) As Integer
        If (Not arr Is Nothing) Then
            Dim i As Integer
            Dim Smallest As Integer = -1
            Dim iIndex As Integer

            For i = 0 To arr.Count - 1
                ' The list holds Objects, so these comparisons are late bound; -1 in Smallest
                ' means that no candidate has been found yet.
                If arr(i) > SuperiorTo OrElse (arr(i) = SuperiorTo AndAlso i > AfterIndex) Then
                    If Smallest = -1 Then
                        Smallest = CInt(arr(i))
                        iIndex = i
                    Else
                        'there is something smaller than the smallest
                        If arr(i) < Smallest Then
                            Smallest = CInt(arr(i))
                            iIndex = i
                        End If
                    End If
                End If

            Next

            Return iIndex
        End If
    End Function

    ''' <summary>
    ''' Removes one page while keeping the previously selected page selected when it still exists;
    ''' if the removed page was the selected one and no selection remains, the first page is
    ''' selected.
    ''' </summary>
    Private Sub HideTab(ByVal tabctrl As TabControl, ByVal tabPage As TabPage)
        LockWindowUpdate(tabctrl.Handle)

        Dim index As Integer = GetTabPosition(tabctrl, tabPage)
        Dim currentIndex As Integer = tabctrl.SelectedIndex
        Dim CurrentTabPage As Object = tabctrl.SelectedTab
        tabctrl.Controls.Remove(tabPage)
        Try
            tabctrl.SelectedTab = CType(CurrentTabPage, TabPage)
        Catch ex As Exception
        End Try

        If (tabctrl.SelectedTab Is Nothing) Then
            tabctrl.SelectedIndex = 0
        End If
        LockWindowUpdate(New IntPtr(0))
    End Sub

    ''' <summary>
    ''' Uses reference identity, so a page with the same text in another control does not match; -1
    ''' means the page is not in this control.
    ''' </summary>
    Private Function GetTabPosition(ByVal TabControl As TabControl, ByVal TabPage As TabPage) As Integer
        Dim i As Integer
        For i = 0 To TabControl.TabPages.Count - 1
            If TabControl.TabPages.Item(i) Is TabPage Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Re-inserts a page by rebuilding the whole page collection. Pos beyond the end is clamped, so
    ''' the page is appended. With pages [A, C] and B at Pos 1, the array of three gets B at 1, A at
    ''' 0 and C shifted to 2, giving [A, B, C].
    ''' </summary>
    Private Sub AddTabInPosition(ByVal TabControl As TabControl, ByVal TabPage As TabPage, ByVal Pos As Integer)
        'If tab is already there, returns
        If (GetTabPosition(TabControl, TabPage) <> -1) Then Exit Sub

        If Pos > TabControl.TabPages.Count Then Pos = TabControl.TabPages.Count
        LockWindowUpdate(TabControl.Handle)

        Dim tabs() As TabPage
        ReDim tabs(0 To TabControl.TabPages.Count)
        Dim i As Integer
        tabs(Pos) = TabPage
        Dim iCurrentIndex As Integer = TabControl.SelectedIndex
        For i = 0 To TabControl.TabPages.Count - 1
            If i < Pos Then
                tabs(i) = TabControl.TabPages(i)
            Else
                ' Pages from Pos onward move up one slot to leave room for the inserted page.
                tabs(i + 1) = TabControl.TabPages(i)
            End If
        Next

        ' Clearing and re-adding all pages is what places the page at an exact index.
        TabControl.TabPages.Clear()
        TabControl.TabPages.AddRange(tabs)

        If Pos <= iCurrentIndex Then
            iCurrentIndex += 1
        End If

        TabControl.TabPages.Item(Pos).Show()

        ' Any directly contained control left disabled is re-enabled when its page comes back.
        For Each ctrl As Control In TabControl.TabPages.Item(Pos).Controls
            If ctrl.Enabled = False Then
                ctrl.Enabled = True
            End If
        Next


        Try
            ' After the rebuild the first page is always selected.
            TabControl.SelectedTab = TabControl.TabPages.Item(0)
        Catch ex As Exception
        End Try


        LockWindowUpdate(New IntPtr(0))
    End Sub

    ''' <summary>
    ''' Called with Nothing, it finds the three edit-menu commands by name, disables them and
    ''' returns the matching items. Called with that returned list, it disables the same items again
    ''' without searching. A failure partway through the list is ignored and the list is returned
    ''' unchanged.
    ''' </summary>
    Public Function HideMenuItems(ByVal arr As ArrayList) As ArrayList

        Dim i As Integer

        If arr Is Nothing Then
            Dim menuToHide As String() = {"act-ui://com.act/application/menu/edit/replacedata", _
                                          "act-ui://com.act/application/menu/edit/swapdata", _
                                          "act-ui://com.act/application/menu/edit/copydata"}
            Dim menuToHideCol As New ArrayList

            Dim ReturnedArraylist As New ArrayList

            menuToHideCol.AddRange(menuToHide)

            ' ACTAPPLateBound is declared as Object, so these members are resolved at run time.
            For i = 0 To CInt(ACTAPPLateBound.MenuToolbarManager.Items.Count - 1)
                If menuToHideCol.Contains(ACTAPPLateBound.MenuToolbarManager.Items(i).Name) Then
                    ACTAPPLateBound.MenuToolbarManager.Items(i).Enabled = False
                    ReturnedArraylist.Add(ACTAPPLateBound.MenuToolbarManager.Items(i))
                End If
            Next

            Return ReturnedArraylist

        Else
            Try
                For i = 0 To arr.Count - 1
                    arr(i).Enabled = False
                Next
            Catch ex As Exception
            End Try

            Return arr
        End If


    End Function


    ''' <summary>
    ''' Protect True disables the name, company and business-address fields of the current contact
    ''' view; False enables them again.
    ''' </summary>
    Public Sub ProtectMyRecordFields(ByVal Protect As Boolean)

        'Contact Name
        'Contact Address
        Try
            ' Wrappers are built only while ccContact is Nothing, so later calls reuse the same
            ' objects.
            If ccContact Is Nothing Then
                ccContact = New ContactComboBox("TBL_CONTACT.FULLNAME")
                ccCompany = New ContactComboBox("TBL_CONTACT.COMPANYNAME")
                ccAddress1 = New ContactComboBox("TBL_CONTACT.BUSINESS_LINE1")
                ccAddress2 = New ContactComboBox("TBL_CONTACT.BUSINESS_LINE2")
                ccAddress3 = New ContactComboBox("TBL_CONTACT.BUSINESS_LINE3")
                ccCity = New ContactComboBox("TBL_CONTACT.BUSINESS_CITY")
                ccState = New ContactComboBox("TBL_CONTACT.BUSINESS_STATE")
                ccZip = New ContactComboBox("TBL_CONTACT.BUSINESS_POSTALCODE")
            End If
        Catch ex As Exception
        End Try

        Try


            ' Any failure while setting these is ignored, and the fields after it keep their
            ' previous state.
            ccContact.Enabled = Not Protect
            ccCompany.Enabled = Not Protect
            ccAddress1.Enabled = Not Protect
            ccAddress2.Enabled = Not Protect
            ccAddress3.Enabled = Not Protect
            ccCity.Enabled = Not Protect
            ccState.Enabled = Not Protect
            ccZip.Enabled = Not Protect


        Catch ex As Exception
        End Try


    End Sub

End Module
