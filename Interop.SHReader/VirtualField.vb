' Splits a "Table.Column" field name into its table and column parts, and gives the column in
' display case.
Imports Act.Framework
Imports Act.Framework.Groups
Imports Act.Framework.Database

Public Class VirtualField

    Private _Name As String
    Private _TableName As String
    Private _ColumnName As String

    Public Sub New(ByVal Name As String)
        _Name = Name
        ' A name without a dot makes str(1) raise IndexOutOfRangeException. Anything after a
        ' second dot is dropped.
        Dim str() As String = _Name.Split(New Char() {"."})
        _TableName = str(0)
        _ColumnName = str(1)
    End Sub

    Public ReadOnly Property TableName() As String
        Get
            Return _TableName
        End Get
    End Property

    Public ReadOnly Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            ' The first letter is uppercased and the rest lowercased, so "RECORDMANAGER" gives
            ' "Recordmanager".
            Return Left(_ColumnName, 1).ToUpper & Mid(_ColumnName, 2).ToLower
        End Get
    End Property

End Class
