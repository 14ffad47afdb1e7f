' Writes a timestamped trace log for the plugin. The five-argument constructor turns tracing on
' and creates the file, writing a header of ACT install details read from the registry followed by
' the application name and version. The two-argument constructor leaves tracing off and opens no
' file. Write adds a line only while TracingOn is True, and it swallows any write error.
Imports Act.UI

Imports System
Imports System.IO

Imports Microsoft.Win32


Public Class clsTraceLog
	Private _sw As StreamWriter
       Private _TracingOn As Boolean
       Private _ACTAPP As ActApplication
       Private _FileName As String
       '-------------------
       'Constructors
	Public Sub New ( ByVal ACTAPP as actApplication, ByVal FileName As String ) 
		MyBase.New()
           _ACTAPP = ACTAPP
           _FileName = FileName
           _TracingOn = False 'By default tracing is off

	End Sub

       Public Sub New(ByVal ACTAPP As ActApplication, ByVal FileName As String, ByVal AppName As String, ByVal Version As String, ByVal TracingOn As Boolean)
           MyBase.New()
           _ACTAPP = ACTAPP
           _FileName = FileName
           _TracingOn = True
           InitializeLogFile(AppName, Version)
       End Sub
       
       Private Sub InitializeLogFile(ByVal AppName As String, ByVal Version As String)
           Try
               ' This overwrites any existing log with the same name. The log of an earlier logon
               ' in the same session is never closed, so the file is shared with it.
               _sw = New StreamWriter(New FileStream(_FileName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
               ' The header lines go through Write, which needs _TracingOn to be True already, so
               ' the flag is set before this method runs.
               Write("ACT Version: " & GetInfoFromACTReg("Act7Updater", "LastAppliedUpdateVersion"))
               Write("ACT Path: " & GetInfoFromACTReg("Install", "InstallPath"))
               Write("Product: " & GetInfoFromACTReg("Install", "ProductID"))
               Write("Product type: " & GetInfoFromACTReg("Install", "Type"))
               Write("Language: " & GetInfoFromACTReg("Install", "Language"))
               Write(AppName & " " & Version)
               ' The separator is written directly, so it carries no timestamp.
               _sw.WriteLine("-------------------------------------")
               _sw.Flush()
           Catch ex As Exception
               'Log file could not be created - logging will not take place
           End Try
       End Sub

       Public Property TracingOn() As Boolean
           Get
               Return _TracingOn
           End Get
           Set(ByVal Value As Boolean)
               ' Turning this on for an instance made with the two-argument constructor lets Write
               ' run without a writer; the resulting exceptions are caught in Write.
               _TracingOn = Value
           End Set
       End Property

       Public Sub Write(ByVal Text as String)
           If TracingOn Then
               Try
                   ' Each line is prefixed with the current time in the current culture's format
                   ' and flushed at once, so the file stays current if the host exits.
                   _sw.WriteLine("(" & Now() & "): " & Text)
                    _sw.Flush()
               Catch ex As Exception
                   ' just ignore if unable to write to log file
               End Try
           End If
       End Sub

       ''' <summary>
       ''' The machine-wide and per-user values for the same key and name are joined; if only one
       ''' exists, only that one appears, and a registry error returns whatever was read before it.
       ''' </summary>
       Private Function GetInfoFromACTReg(ByVal KeyName As String, ByVal ValueName As String) As String
           Dim InfoFromACTReg As String
           Try
               ' CreateSubKey opens the key, creating it if it is absent, and asks for write
               ' access.
               Using sub_HKLM As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\ACT\" & KeyName)
                   InfoFromACTReg = sub_HKLM.GetValue(ValueName)
               End Using

               Using sub_HKCU As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\ACT\" & KeyName)
                   InfoFromACTReg = InfoFromACTReg & sub_HKCU.GetValue(ValueName)
               End Using
           Catch ex As Exception

           End Try

           Return InfoFromACTReg
       End Function

End Class
