Imports System.IO

''' <summary>
''' Reads a classic INI file: "[Section]" lines, then "Key=Value" lines. Section and key names
''' ignore case; lines starting with ";" are comments.
''' </summary>
Public Class IniReaderOld

    Private _FileName As String

    Public Sub New(ByVal FileName As String)
        _FileName = FileName
    End Sub

    ''' <summary>
    ''' The trimmed value of Key in Section, or DefaultValue when the file, the section or the key
    ''' is missing.
    ''' </summary>
    Public Function ReadString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Dim sCurrentSection As String = ""
        If Not File.Exists(_FileName) Then Return DefaultValue
        For Each sLine As String In File.ReadAllLines(_FileName)
            sLine = sLine.Trim
            If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                sCurrentSection = sLine.Substring(1, sLine.Length - 2).Trim
            ElseIf sLine.IndexOf("=") > 0 AndAlso Not sLine.StartsWith(";") Then
                If String.Equals(sCurrentSection, Section, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(sLine.Substring(0, sLine.IndexOf("=")).Trim, Key, StringComparison.OrdinalIgnoreCase) Then
                    Return sLine.Substring(sLine.IndexOf("=") + 1).Trim
                End If
            End If
        Next
        Return DefaultValue
    End Function

End Class
