Imports Microsoft.Win32

''' <summary>
''' The administrator's plug-in. OnLoad adds its command to the host's Tools menu. The command
''' checks the registration, loads the password and both data files afresh, asks the password and
''' shows frmMain. The Shared members below are what the forms share.
''' </summary>
Public Class Plugin
    Implements Act.UI.IPlugin

    Public Shared cAppName As String = Interop.SHReader.Plugin.cAppName
    Public Shared cAppVersion As String = Interop.SHReader.Plugin.cAppVersion
    Public Shared cAppKey As String = Interop.SHReader.Plugin.cAppKey
    ''' <summary>Product number handed to the about screen.</summary>
    Public Shared cAppCode As Integer
    ''' <summary>The first choice of frmMain's scheme combo; it stands for no scheme.</summary>
    Public Shared cNone As String = "(None)"
    Public Shared cSchemesFile As String = Interop.SHReader.Plugin.cSchemesFile
    Public Shared cUsersFile As String = Interop.SHReader.Plugin.cUsersFile
    Public Shared cUsersManualPath As String = Interop.SHReader.Plugin.cAppPath & "\User's Manual.pdf"
    Public Shared ExpReg As New FenmelixRegistrationInfo(3, 11, 3, "1,?,5,8,4,?,2,6,7,3,?", "FIELDPROTECTION")

    Public Shared sPassword As String
    ''' <summary>The name under which this database's schemes and users are stored.</summary>
    Public Shared sDBName As String
    ''' <summary>The open database's core file name.</summary>
    Public Shared sActualDBName As String
    Public Shared UserFileData As clsUserFileData
    Public Shared DataFileData As clsDataFileData

    ''' <summary>The reader plug-in's host application, which 002's classes read too.</summary>
    Public Shared Property ACTAPP As Act.UI.ActApplication
        Get
            Return Interop.SHReader.Plugin.ACTAPP
        End Get
        Set(ByVal value As Act.UI.ActApplication)
            Interop.SHReader.Plugin.ACTAPP = value
        End Set
    End Property

    ''' <summary>Always the table of the current UserFileData.</summary>
    Public Shared ReadOnly Property UsersData As Hashtable
        Get
            Return UserFileData.UsersData
        End Get
    End Property

    ''' <summary>Always the table of the current DataFileData, which frmSchemes may replace.</summary>
    Public Shared ReadOnly Property Schemes As Hashtable
        Get
            Return DataFileData.SchemesData
        End Get
    End Property

    Public Sub OnLoad(ByVal App As Act.UI.ActApplication) Implements Act.UI.IPlugin.OnLoad
        ACTAPP = App
        For Each item As ToolStripItem In App.MenuToolbarManager.Items
            If item.Name = "act-ui://com.act/application/menu/tools" Then
                CType(item, ToolStripMenuItem).DropDownItems.Add(cAppName & "...", Nothing, AddressOf ShowAdministration)
            End If
        Next
    End Sub

    Public Sub OnUnLoad() Implements Act.UI.IPlugin.OnUnLoad

    End Sub

    ''' <summary>
    ''' The Tools command. Nothing opens when the registration check refuses or the password is
    ''' not given.
    ''' </summary>
    Public Shared Sub ShowAdministration(ByVal sender As Object, ByVal e As EventArgs)
        If Not FenmelixRegistrationInfo.RegistrationCheckingProcess(ExpReg, ACTAPP, cAppName, cAppVersion, cAppKey, Interop.SHReader.Plugin.cSoftwareCode, Interop.SHReader.Plugin.cTrialDays) Then Exit Sub

        ' The same registry value and database name that the reader plug-in reads.
        sPassword = Crypto.DecryptString(CStr(Registry.CurrentUser.CreateSubKey("Software\ACT").GetValue(Interop.SHReader.Plugin.cKeyPassword, "")))
        sActualDBName = New FileInfoExt(ACTAPP.ActFramework.ActDatabase.DatabasePath).CoreFileName
        sDBName = CStr(Registry.CurrentUser.CreateSubKey(cAppKey & "\Application").GetValue(sActualDBName, ""))
        If sDBName = "" Then sDBName = sActualDBName
        UserFileData = New clsUserFileData(cUsersFile, sDBName)
        DataFileData = New clsDataFileData(cSchemesFile, sDBName)

        If sPassword <> "" AndAlso New frmLogin(sPassword).ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim main As New frmMain
        main.ShowDialog()
    End Sub

    ''' <summary>
    ''' Writes the new password to the registry and both files, and into the loaded file data, so
    ''' that later saves keep all three in step.
    ''' </summary>
    Public Shared Sub ChangePassword(ByVal NewPassword As String)
        sPassword = NewPassword
        SavePassword(NewPassword, cSchemesFile, cUsersFile)
        UserFileData.Password = NewPassword
        DataFileData.Password = NewPassword
    End Sub

End Class
