Imports System.IO
Imports Microsoft.Win32


Module modReadSettingsFiles


	''' <summary>
	''' The registry value and both files all receive the same encrypted string, which keeps
	''' them in step.
	''' </summary>
	Public Sub SavePassword(ByVal NewPassword As String, ByVal SchemeFileLocation As String, ByVal UserFileLocation As String)
		Dim s As String = Crypto.EncryptString(NewPassword)
		Key = Registry.CurrentUser.CreateSubKey("Software\ACT")
		Key.SetValue(Plugin.cKeyPassword, s)
		' Each file holds two length-prefixed strings. Only the first is replaced; the second
		' is read and written back unchanged.
		Dim fs As New FileStream(SchemeFileLocation, FileMode.Open)
		Dim r As New BinaryReader(fs)

		Dim FilePassword As String = Crypto.DecryptString(r.ReadString)
		Dim rest1 As String = r.ReadString
		r.Close()

		' The reader is closed before the file is reopened for writing.
		Dim fs2 As New FileStream(SchemeFileLocation, FileMode.Open)
		Dim w As New BinaryWriter(fs2)
		w.Write(s)
		w.Write(rest1)
		w.Flush()
		w.Close()

		fs = New FileStream(UserFileLocation, FileMode.Open)
		r = New BinaryReader(fs)
		FilePassword = Crypto.DecryptString(r.ReadString)
		rest1 = r.ReadString
		r.Close()

		fs2 = New FileStream(UserFileLocation, FileMode.Open)
		w = New BinaryWriter(fs2)
		w.Write(s)
		w.Write(rest1)
		w.Flush()
		w.Close()

	End Sub


End Module 'modReadSettingsFiles
