Imports ACTBO = Act.Framework

''' <summary>
''' Maps users to scheme names for one database, in a file with the same ":"-separated encrypted
''' layout as clsDataFileData. This database's field is "name;user=scheme&lt;user=scheme".
''' </summary>
Public Class clsUserFileData

    Public Sub New(ByVal FileLocation As String, ByVal DBName As String)
        _FileLocation = FileLocation
        _DBName = DBName

        TreatData(_FileLocation, _DBName)
    End Sub

#Region " Fields "
    Private _FileLocation, _Password, _DBName, _UsersString As String
    Private _UsersHashTable As New Hashtable
    Private _SepBetweenDataDBs As String = ":"
    Private _SepBetweenDBNameData As String = ";"
    Private _SepBetweenUsers As String = "<"
    Private _SepBetweenUserScheme As String = "="
    ''' <summary>
    ''' As in clsDataFileData, holds the other databases' encrypted fields, with the last slot kept
    ''' for this one.
    ''' </summary>
    Private _OtherDBsData(0) As String
#End Region

    Private Sub TreatData(ByVal FileLocation As String, ByVal DBName As String)
        Dim sr As IO.StreamReader = IO.File.OpenText(FileLocation), i As Integer
        Dim DataDBsData As String, DataDBsDataArray() As String
        Dim UsersDataArray() As String, UserSchemeArray() As String
        DataDBsData = sr.ReadLine

        sr.Close()
        If DataDBsData = "" Then Exit Sub
        DataDBsDataArray = DataDBsData.Split(_SepBetweenDataDBs.ToCharArray)
        _Password = Crypto.DecryptString(DataDBsDataArray(0))
        For i = 1 To DataDBsDataArray.GetUpperBound(0)
            Dim DBDataString As String = Crypto.DecryptString(DataDBsDataArray(i))
            Dim DBData() As String = DBDataString.Split(_SepBetweenDBNameData.ToCharArray)
            ' The name match ignores case. The user list is kept as raw text for Save().
            If DBData(0).ToLower = DBName.ToLower Then
                _UsersString = DBData(1)
            Else
                _OtherDBsData(_OtherDBsData.GetUpperBound(0)) = DataDBsDataArray(i)
                ReDim Preserve _OtherDBsData(_OtherDBsData.GetUpperBound(0) + 1)
            End If
        Next
        If _UsersString <> "" Then
            UsersDataArray = _UsersString.Split(_SepBetweenUsers.ToCharArray)
            For i = 0 To UsersDataArray.GetUpperBound(0)
                UserSchemeArray = UsersDataArray(i).Split(_SepBetweenUserScheme.ToCharArray)
                ' Entries without exactly one "=" are skipped.
                If UserSchemeArray.GetUpperBound(0) = 1 Then
                    Try
                        Dim uid As Guid
                        Try
                            ' The user may be a GUID or a display name: text that doesn't parse as
                            ' a GUID is looked up by display name. Either way, the table is keyed
                            ' by the GUID string.
                            Dim uuid As Guid = New Guid(UserSchemeArray(0))
                            uid = uuid
                        Catch ex As Exception
                            Dim user As ACTBO.Users.User = GetUser(UserSchemeArray(0))
                            If user IsNot Nothing Then
                                uid = user.ID
                            End If
                        End Try

                        ' uid stays Guid.Empty when no display name matches, so unknown users are
                        ' dropped. A user listed twice makes Add throw, and the outer Catch skips
                        ' that entry.
                        If uid <> Guid.Empty Then _UsersHashTable.Add(uid.ToString, UserSchemeArray(1))
                    Catch ex As Exception

                    End Try
                End If
            Next
        End If
    End Sub

#Region " Properties "
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property
    Public ReadOnly Property UsersData() As Hashtable
        Get
            Return _UsersHashTable
        End Get
    End Property
    Public ReadOnly Property FileLocation() As String
        Get
            Return _FileLocation
        End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Writes back the list as read, not UsersData, so changes to the table are not saved here.
    ''' </summary>
    Public Sub Save()
        Save(_UsersString)
    End Sub

    Public Sub Save(ByVal UsersString As String)
        UsersString = _DBName & _SepBetweenDBNameData & UsersString


        ' The last slot is this database's: empty after reading, and replaced on each save.
        _OtherDBsData(_OtherDBsData.GetUpperBound(0)) = Crypto.EncryptString(UsersString)

        Dim sw As IO.StreamWriter = IO.File.CreateText(_FileLocation), i As Integer
        Dim DataOfDBs As String = Crypto.EncryptString(_Password)
        For i = 0 To _OtherDBsData.GetUpperBound(0)
            If _OtherDBsData(i) <> "" Then
                DataOfDBs &= _SepBetweenDataDBs & _OtherDBsData(i)
            End If
        Next

        sw.WriteLine(DataOfDBs)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Pairs Users(i) with Schemes(i) as "u1=s1&lt;u2=s2", so Schemes needs at least as many items
    ''' as Users. An empty Users array saves an empty list, and later Save() calls reuse the new
    ''' list.
    ''' </summary>
    Public Sub Save(ByVal Users As String(), ByVal Schemes As String())
        _UsersString = ""
        For i As Integer = 0 To Users.GetUpperBound(0)
            If _UsersString = "" Then
                _UsersString = Users(i) & _SepBetweenUserScheme & Schemes(i)
            Else
                _UsersString &= _SepBetweenUsers & Users(i) & _SepBetweenUserScheme & Schemes(i)
            End If

        Next
        Save(_UsersString)
    End Sub

    ''' <summary>
    ''' Returns the first user whose DisplayName matches exactly, or Nothing when none does.
    ''' </summary>
    Private Function GetUser(ByVal DisplayName As String) As ACTBO.Users.User

        For Each u As ACTBO.Users.User In Plugin.ACTAPP.ActFramework.Users.Users
            If u.DisplayName = DisplayName Then
                Return u
            End If
        Next

    End Function

#End Region
End Class
