Imports System.Security.Cryptography
Imports System.IO

''' <summary>
''' Every file and string method builds its own encryptor or decryptor from the one shared TripleDES
''' provider, so all of them use the key and IV set in the shared constructor.
''' </summary>
Public Class Crypto
    ''' <summary>
    ''' The provider keeps its default CBC mode and PKCS7 padding, so ciphertext is always a whole
    ''' number of 8-byte blocks.
    ''' </summary>
    Private Shared mProvider As New TripleDESCryptoServiceProvider

    Shared Sub New()
        mProvider.Key = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}
        mProvider.IV = New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
    End Sub

    ''' <summary>
    ''' Copies the plain file byte by byte through an encrypting stream into a new file, replacing
    ''' any existing one. With padding, a 10-byte file becomes 16 bytes, and an empty file still
    ''' gives one 8-byte block.
    ''' </summary>
    Public Sub EncryptFile(ByVal PlainFilePath As String, ByVal EncryptedFilePath As String)
        Dim Encryptor As ICryptoTransform = mProvider.CreateEncryptor()
        Dim ByteReaded As Byte
        ' The files are closed whatever happens; the crypto stream holds nothing else, and closing
        ' it after an error would throw again.
        Using BinReader As New BinaryReader(System.IO.File.OpenRead(PlainFilePath))
            Using Stream As IO.FileStream = System.IO.File.Create(EncryptedFilePath)
                Dim CryptoStream As New CryptoStream(Stream, Encryptor, CryptoStreamMode.Write)

                ' Only EndOfStreamException is caught, and only there is the padded last block
                ' written, before the file stream is disposed.
                Try
                    ' The loop has no exit condition: ReadByte throwing EndOfStreamException at
                    ' the end of the file is what ends it.
                    While True
                        ByteReaded = BinReader.ReadByte()
                        CryptoStream.WriteByte(ByteReaded)
                    End While
                Catch ex As EndOfStreamException
                    'End of the plain file
                    CryptoStream.FlushFinalBlock()
                    CryptoStream.Flush()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reverses EncryptFile, and the decrypting stream strips the padding, so the output has the
    ''' original length. The output file is created before any byte is read, so it exists even when
    ''' decryption throws.
    ''' </summary>
    Public Sub DecryptFile(ByVal EncryptedFilePath As String, ByVal DecryptedFilePath As String)
        Dim Decryptor As ICryptoTransform = mProvider.CreateDecryptor()
        ' As in EncryptFile, only the files are closed.
        Using Stream As IO.FileStream = System.IO.File.OpenRead(EncryptedFilePath)
            Dim CryptoStream As New CryptoStream(Stream, Decryptor, CryptoStreamMode.Read)
            Dim ByteReaded As Byte, BinReader As New BinaryReader(CryptoStream)
            Using BinWriter As New BinaryWriter(System.IO.File.Create(DecryptedFilePath))

                Try
                    ' Ends the same way as in EncryptFile: reading past the last decrypted byte
                    ' raises EndOfStreamException.
                    While True
                        ByteReaded = BinReader.ReadByte
                        BinWriter.Write(ByteReaded)
                    End While
                Catch ex As EndOfStreamException
                    BinWriter.Flush()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns empty input unchanged. Otherwise it passes the text through Reformat, encrypts it
    ''' and returns Base64.
    ''' </summary>
    Public Shared Function EncryptString(ByVal AString As String) As String
        Dim ms As MemoryStream, result() As Byte
        Dim Encryptor As ICryptoTransform
        Dim CryptoStream As CryptoStream, sw As StreamWriter

        If AString = String.Empty Then Return AString
        AString = Reformat(AString)
        Encryptor = mProvider.CreateEncryptor()

        Try
            ms = New MemoryStream
            Try
                CryptoStream = New CryptoStream(ms, Encryptor, CryptoStreamMode.Write)
                Try
                    sw = New StreamWriter(CryptoStream)
                    sw.Write(AString)
                    sw.Flush()
                    CryptoStream.FlushFinalBlock()
                    ms.Position = 0
                    ' ReDim takes an upper bound, so the array is one byte longer than the
                    ' ciphertext and ends in a zero byte. For 16 cipher bytes it holds 17, which
                    ' Base64 gives as 24 characters. DecryptString drops that byte again.
                    ReDim result(CInt(ms.Length))
                    ms.Read(result, 0, CInt(ms.Length))
                    Return Convert.ToBase64String(result, 0, result.Length)
                Finally
                    sw.Close()
                End Try
            Finally
                CryptoStream.Close()
            End Try
        Finally
            ms.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns empty input unchanged. Input that isn't Base64 throws FormatException before any
    ''' stream is opened.
    ''' </summary>
    Public Shared Function DecryptString(ByVal AString As String) As String
        Dim ms As MemoryStream, result() As Byte
        Dim CryptoStream As CryptoStream, iSize As Integer
        Dim Decryptor As ICryptoTransform, EncodedString As String
        If AString = String.Empty Then Return AString
        result = Convert.FromBase64String(AString)
        Try
            ms = New MemoryStream
            Try
                Decryptor = mProvider.CreateDecryptor()
                CryptoStream = New CryptoStream(ms, Decryptor, CryptoStreamMode.Write)
                ' Leaves out the final byte, the zero that EncryptString's ReDim added. For
                ' example, 17 decoded bytes leave 16; if what remains is not whole blocks,
                ' FlushFinalBlock throws.
                CryptoStream.Write(result, 0, result.Length - 1)
                CryptoStream.FlushFinalBlock()
                ms.Position = 0
                iSize = CInt(ms.Length)
                ' Here the upper bound is iSize - 1, so the array is exactly the plaintext length.
                ReDim result(iSize - 1)
                ms.Read(result, 0, iSize)
                ' EncryptString writes the text as UTF-8.
                EncodedString = System.Text.Encoding.UTF8.GetString(result, 0, iSize)
                EncodedString = Deformat(EncodedString)
                Return EncodedString
            Finally
                CryptoStream.Close()
            End Try
        Finally
            ms.Close()
        End Try
    End Function

    ''' <summary>
    ''' Shifts A–Z and a–z 13 places within their case and copies every other character, so two
    ''' calls return the input. For example, "N" is 78; adding 13 gives 91, which wraps by 26 to 65,
    ''' "A".
    ''' </summary>
    Public Function EncryptDecryptRot13(ByVal sInputText As String) As String
        Dim i As Integer, strEncoded As String = vbNullString, sTempChr As String
        For i = 1 To sInputText.Length
            sTempChr = Asc(Mid$(sInputText, i, 1))
            If sTempChr >= 65 And sTempChr < 91 Then
                sTempChr = sTempChr + 13
                If sTempChr >= 91 Then sTempChr = sTempChr - 26
                strEncoded = strEncoded & Chr(sTempChr)
            ElseIf sTempChr >= 97 And sTempChr < 123 Then
                sTempChr = sTempChr + 13
                If sTempChr >= 123 Then sTempChr = sTempChr - 26
                strEncoded = strEncoded & Chr(sTempChr)
            Else
                strEncoded = strEncoded & Chr(sTempChr)
            End If
        Next i
        Return strEncoded
    End Function

    ''' <summary>
    ''' Replaces each listed accented letter with a letter and mark between backslashes, such as "é"
    ''' to "\e|\". á, ú, í and ó have no upper-case entry.
    ''' </summary>
    Private Shared Function Reformat(ByVal str As String) As String
        If str <> String.Empty Then
            str = str.Replace("à", "\a`\").Replace("À", "\A`\")
            str = str.Replace("è", "\e`\").Replace("È", "\E`\")
            str = str.Replace("á", "\a|\")
            str = str.Replace("é", "\e|\").Replace("É", "\E|\")
            str = str.Replace("ê", "\e^\").Replace("Ê", "\E^\")
            str = str.Replace("ë", "\e*\").Replace("Ë", "\E*\")
            str = str.Replace("ä", "\a*\").Replace("Ä", "\A*\")
            str = str.Replace("ü", "\u*\").Replace("Ü", "\U*\")
            str = str.Replace("ú", "\u|\")
            str = str.Replace("ï", "\i*\").Replace("Ï", "\I*\")
            str = str.Replace("í", "\i|\")
            str = str.Replace("ö", "\o*\").Replace("Ö", "\O*\")
            str = str.Replace("ó", "\o|\")
            str = str.Replace("ß", "\B*\")
            str = str.Replace("ç", "\c*\").Replace("Ç", "\C*\")
            str = str.Replace("ñ", "\n*\").Replace("Ñ", "\N*\")
        End If
        Return str
    End Function

    ''' <summary>
    ''' Inverse of Reformat. Text that already held such a sequence before encryption also comes
    ''' back accented: "\e|\" returns as "é".
    ''' </summary>
    Private Shared Function Deformat(ByVal str As String) As String
        If str <> String.Empty Then
            str = str.Replace("\a`\", "à").Replace("\A`\", "À")
            str = str.Replace("\e`\", "è").Replace("\E`\", "È")
            str = str.Replace("\a|\", "á")
            str = str.Replace("\e|\", "é").Replace("\E|\", "É")
            str = str.Replace("\e^\", "ê").Replace("\E^\", "Ê")
            str = str.Replace("\e*\", "ë").Replace("\E*\", "Ë")
            str = str.Replace("\a*\", "ä").Replace("\A*\", "Ä")
            str = str.Replace("\u*\", "ü").Replace("\U*\", "Ü")
            str = str.Replace("\u|\", "ú")
            str = str.Replace("\i*\", "ï").Replace("\I*\", "Ï")
            str = str.Replace("\i|\", "í")
            str = str.Replace("\o*\", "ö").Replace("\O*\", "Ö")
            str = str.Replace("\o|\", "ó")
            str = str.Replace("\B*\", "ß")
            str = str.Replace("\c*\", "ç").Replace("\C*\", "Ç")
            str = str.Replace("\n*\", "ñ").Replace("\N*\", "Ñ")
        End If
        Return str
    End Function

End Class
