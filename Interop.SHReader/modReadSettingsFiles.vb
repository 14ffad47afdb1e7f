Imports System.IO
Imports Microsoft.Win32


Public Module modReadSettingsFiles


	''' <summary>
	''' The registry value and both files all receive the same encrypted string, which keeps
	''' them in step.
	''' </summary>
	Public Sub SavePassword(ByVal NewPassword As String, ByVal SchemeFileLocation As String, ByVal UserFileLocation As String)
		Dim s As String = Crypto.EncryptString(NewPassword)
		Key = Registry.CurrentUser.CreateSubKey("Software\ACT")
		Key.SetValue(Plugin.cKeyPassword, s)
		' Each file holds one line of encrypted tokens separated by ":", the password first. Only
		' the password token is replaced; the other tokens are written back unchanged.
		For Each FileLocation As String In New String() {SchemeFileLocation, UserFileLocation}
			Dim FirstLine As String
			Using r As New StreamReader(FileLocation)
				FirstLine = r.ReadLine
			End Using

			' The reader is closed before the file is reopened for writing.
			Using w As StreamWriter = File.CreateText(FileLocation)
				If FirstLine <> "" AndAlso FirstLine.IndexOf(":") > -1 Then
					w.WriteLine(s & FirstLine.Substring(FirstLine.IndexOf(":")))
				Else
					w.WriteLine(s)
				End If
				w.Flush()
			End Using
		Next

	End Sub


End Module 'modReadSettingsFiles
