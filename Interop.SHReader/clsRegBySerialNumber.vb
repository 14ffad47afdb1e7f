' Registration is decided by a Serial.dat file in the plugin's folder. isRegBySerial only checks
' that the file exists, while Registered decrypts the file's first line and compares it, ignoring
' case, with the application name joined to the current serial number.
Imports Act.UI

Imports System


Public Class clsRegBySerialNumber

    Public Shared sPath As String = String.Concat(Plugin.cAppPath, "\Serial.dat")

    Public Shared Function isRegBySerial() As Boolean
        Dim f As FileInfoExt = New FileInfoExt(sPath)

        Try
            If (Not (f) Is Nothing) Then
                Return f.Exists
            End If
        Catch ex As System.Exception
            Return False
        End Try
        
    End Function

    Public Shared Function Registered() As Boolean
        
        Dim SerialNumber As String = Plugin.ACTAPP.ActFramework.LicenseManager.SerialNumber
        Dim f As FileInfoExt = New FileInfoExt(sPath)

        If f.Exists Then
            Dim ssr As System.IO.StreamReader = System.IO.File.OpenText(sPath)
            Dim line As String = ssr.ReadLine
            ssr.Close()
            Dim save As String = Crypto.DecryptString(line)
            ' Example: an application name "Reader" and serial "AB12" match a decrypted line
            ' reading "readerab12".
            Return (save.ToLower = Plugin.cAppName.ToLower & SerialNumber.ToLower)
        Else
            Return False
        End If

    End Function

End Class
