''' <summary>
''' Reads and rewrites a one-line file holding protection schemes per database, and keeps those of
''' one database name, matched ignoring case. The line is ":"-separated: the encrypted password,
''' then one encrypted "name;schemes" field per database. The constructor decrypts the fields and
''' loads the matching database's "&lt;"-separated "name?data" schemes into a hashtable; it keeps
''' the other fields still encrypted. Scheme data is "="-separated: five "&gt;"-separated item lists
''' indexed by ProtectType, a menu flag at index 5 and ","-separated record-manager flags at index
''' 6. The query methods split this data on demand, and Save re-encrypts the table and rewrites the
''' whole file.
''' </summary>
Public Class clsDataFileData

    Public Sub New(ByVal FileLocation As String, ByVal DBName As String)
        _FileLocation = FileLocation
        _DBName = DBName

        TreatData(_FileLocation, _DBName)
    End Sub

#Region " Fields "
    Private _Password, _DBName As String
    Private _SchemeHashTable As New Hashtable
    Private _SepBetweenDataDBs As String = ":"
    Private _SepBetweenDBNameSchemes As String = ";"
    Private _SepBetweenSchemes As String = "<"
    Private _SepBetweenSchemeNameData As String = "?"
    Private _SepBetweenCategories As String = "="
    Private _SepBetweenValues As String = ">"
    Private _SepBetweenRecordMgrSettings As String = ","
    Private _FileLocation As String
    ''' <summary>
    ''' Holds other databases' fields as read, still encrypted, with the last slot left empty for
    ''' this database. With two other databases, the upper bound ends at 2.
    ''' </summary>
    Private _OtherDBsData(0) As String
#End Region

#Region " Properties "

    Public ReadOnly Property FileLocation() As String
        Get
            Return _FileLocation
        End Get
    End Property

    Private Sub TreatData(ByVal FileLocation As String, ByVal DBName As String)
        Dim sr As IO.StreamReader = IO.File.OpenText(FileLocation), i As Integer
        Dim _dataDBsData As String, _dataDBsDataArray() As String, _thisDBData As String, _schemesDataArray() As String, _schemeNameDataArray() As String
        _dataDBsData = sr.ReadLine

        sr.Close()
        ' An empty file or a blank first line leaves the password unset and the table empty.
        If _dataDBsData = "" Then Exit Sub
        _dataDBsDataArray = _dataDBsData.Split(_SepBetweenDataDBs.ToCharArray)
        _Password = Crypto.DecryptString(_dataDBsDataArray(0))
        For i = 1 To _dataDBsDataArray.GetUpperBound(0)
            Dim DBDataString As String = Crypto.DecryptString(_dataDBsDataArray(i))
            Dim DBData() As String = DBDataString.Split(_SepBetweenDBNameSchemes.ToCharArray)
            If DBData(0).ToLower = DBName.ToLower Then
                _thisDBData = DBData(1)
            Else
                _OtherDBsData(_OtherDBsData.GetUpperBound(0)) = _dataDBsDataArray(i)
                ReDim Preserve _OtherDBsData(_OtherDBsData.GetUpperBound(0) + 1)
            End If
        Next
        If _thisDBData <> "" Then
            _schemesDataArray = _thisDBData.Split(_SepBetweenSchemes.ToCharArray)
            For i = 0 To _schemesDataArray.GetUpperBound(0)
                _schemeNameDataArray = _schemesDataArray(i).Split(_SepBetweenSchemeNameData.ToCharArray)
                ' Entries without exactly one "?" are skipped. This drops the empty first piece
                ' that Save's leading "<" produces: "<A?x" splits into "" and "A?x".
                If _schemeNameDataArray.GetUpperBound(0) = 1 Then
                    _SchemeHashTable.Add(_schemeNameDataArray(0), _schemeNameDataArray(1))
                End If
            Next
        End If
    End Sub

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property
    Public ReadOnly Property SchemesData() As Hashtable
        Get
            Return _SchemeHashTable
        End Get
    End Property

#End Region

#Region " Enums "
    ''' <summary>
    ''' Each value is the index of an item list in a scheme's data. Full, Init and Tabs also index
    ''' the three record-manager flags.
    ''' </summary>
    Public Enum ProtectType
        Full = 0
        Init = 1
        Tabs = 2
        ExpoCtrlFull = 3
        ExpoCtrlInit = 4
    End Enum
#End Region

#Region " Methods "
    Public Sub Save()
        Save(_SchemeHashTable)
    End Sub

    Public Sub Save(ByVal hSchemes As Hashtable)
        Dim i As Integer
        Dim ThisSchemeDataAsString As String, ThisScheme As DictionaryEntry, ThisDBData As String
        Dim sw As IO.StreamWriter
        Dim DataOfDBs As String

        ' Every scheme gets a leading "<", so two schemes give "<A?a<B?b", in hashtable order.
        For Each ThisScheme In hSchemes
            ThisSchemeDataAsString &= _SepBetweenSchemes & ThisScheme.Key.ToString & _SepBetweenSchemeNameData & ThisScheme.Value.ToString
        Next

        ThisDBData = _DBName & _SepBetweenDBNameSchemes & ThisSchemeDataAsString

        ' The last slot is this database's: empty after reading, and replaced on each save.
        _OtherDBsData(_OtherDBsData.GetUpperBound(0)) = Crypto.EncryptString(ThisDBData)

        ' Truncates the file and writes one line: the password, then every non-empty stored field,
        ' with this database's field last.
        sw = IO.File.CreateText(_FileLocation)
        DataOfDBs = Crypto.EncryptString(_Password)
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
    ''' SchemeName must be in the table, because the split runs before the Try. Tabs, for example,
    ''' reads the third field and splits it on "&gt;", and an empty field yields one empty string.
    ''' An error inside the Try returns Nothing.
    ''' </summary>
    Public Function GetItemsToProtect(ByVal SchemeName As String, ByVal ProtectType As ProtectType) As ArrayList
        Dim SchemeData As String = _SchemeHashTable(SchemeName)
        Dim iSchemeData As Object = SchemeData.Split(_SepBetweenCategories.ToCharArray)
        Dim theArrList As New ArrayList

        Try
            theArrList.AddRange(CType(iSchemeData(ProtectType).split(_SepBetweenValues), String()))
            Return theArrList
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' AddScheme writes index 5 with CStr, which gives "True" or "False". A missing field returns
    ''' False.
    ''' </summary>
    Public Function IsMenuHide(ByVal SchemeName As String) As Boolean
        Dim SchemeData As String = _SchemeHashTable(SchemeName)
        Dim iSchemeData As Object = SchemeData.Split(_SepBetweenCategories.ToCharArray)

        Try
            Return CBool(iSchemeData(5) = "True")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' The flags follow AddScheme's order: full, init, tab. So ExpoCtrlFull and ExpoCtrlInit fall
    ''' outside the list and return False, as does any error.
    ''' </summary>
    Public Function IsRecordManagerBased(ByVal SchemeName As String, ByVal ProtectType As ProtectType) As Object
        Dim SchemeData As String = _SchemeHashTable(SchemeName)
        Dim iSchemeData As Object = SchemeData.Split(_SepBetweenCategories.ToCharArray)
        Dim RecMgrSettings As String

        Try
            RecMgrSettings = iSchemeData(6)
            iSchemeData = RecMgrSettings.Split(_SepBetweenRecordMgrSettings.ToCharArray)
            Return CBool(iSchemeData(ProtectType) = "True")
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A name that isn't present changes nothing. The file changes only on Save.
    ''' </summary>
    Public Sub RemoveScheme(ByVal SchemeName As String)
        Try
            _SchemeHashTable.Remove(SchemeName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hashtable.Add throws if the name is already present, so replacing a scheme needs
    ''' RemoveScheme first. Items must not contain separator characters, or reading splits them
    ''' apart.
    ''' </summary>
    Public Sub AddScheme(ByVal SchemeName As String, ByVal FullProtect As ArrayList, ByVal InitProtect As ArrayList, ByVal TabsToHide As ArrayList, ByVal ExpoCtrlFullProtect As ArrayList, ByVal ExpoCtrlInitProtect As ArrayList, ByVal DisableMenu As Boolean, ByVal RecordMgrFull As Boolean, ByVal RecordMgrInit As Boolean, ByVal RecordMgrTab As Boolean)
        _SchemeHashTable.Add(SchemeName, ConvertArrListToEnumString(FullProtect) & _SepBetweenCategories & ConvertArrListToEnumString(InitProtect) & _SepBetweenCategories & ConvertArrListToEnumString(TabsToHide) & _SepBetweenCategories & ConvertArrListToEnumString(ExpoCtrlFullProtect) & _SepBetweenCategories & ConvertArrListToEnumString(ExpoCtrlInitProtect) & _SepBetweenCategories & CStr(DisableMenu) & _SepBetweenCategories & CStr(RecordMgrFull) & _SepBetweenRecordMgrSettings & CStr(RecordMgrInit) & _SepBetweenRecordMgrSettings & CStr(RecordMgrTab))
    End Sub

    ''' <summary>
    ''' Each item must be a String, or ToArray throws InvalidCastException. An empty list gives "".
    ''' </summary>
    Private Function ConvertArrListToEnumString(ByVal arr As ArrayList) As String
        Dim Items As String()
        Items = arr.ToArray(GetType(String))
        Return Join(Items, _SepBetweenValues)
    End Function

#End Region

End Class
