' Stand-in for the host program's SDK (framework side): records, fields, users and the small
' database file of the stand-in host. Only what the add-on calls, written from its callers.
Imports System.IO

Namespace Act.Framework

    Public Enum RecordType
        Contact = 0
        Company = 1
        Opportunity = 2
        Group = 3
    End Enum

    Public Class LicenseManager
        Public Property SerialNumber As String = ""
    End Class

    ''' <summary>
    ''' Opens the stand-in database: a text file, one entry a line, parts separated by "|":
    ''' serial|number, user|id|logon|display name|role|active, field|type|TABLE.COLUMN|display
    ''' name|Text, Pick, Check, Memo or Picture|tab, control|type|class|name|tab, and
    ''' contact, company or group|id|record manager id|TABLE.COLUMN=value|...
    ''' </summary>
    Public Class ActFramework
        Public Property CurrentUser As Users.User
        Public ReadOnly Property Users As New Users.UserManager
        Public ReadOnly Property Contacts As Contacts.ContactManager
        Public ReadOnly Property Companies As Companies.CompanyManager
        Public ReadOnly Property Groups As Groups.GroupManager
        Public ReadOnly Property Fields As New Database.FieldManager
        Public ReadOnly Property ActDatabase As New Database.ActDatabase
        Public ReadOnly Property LicenseManager As New LicenseManager
        ''' <summary>Layout controls of other add-ons: record type, class name, control name, tab.</summary>
        Public ReadOnly Property LayoutControls As New List(Of String())

        ''' <summary>
        ''' Unlike the real framework, this stub takes a database path in its constructor and reads
        ''' every user, field, layout control and record from one pipe-separated text file at that
        ''' moment.
        ''' </summary>
        Public Sub New(ByVal DatabasePath As String)
            ActDatabase.DatabasePath = Path.GetFullPath(DatabasePath)
            Contacts = New Contacts.ContactManager(Me)
            Companies = New Companies.CompanyManager(Me)
            Groups = New Groups.GroupManager(Me)
            For Each line As String In File.ReadAllLines(DatabasePath)
                Dim p() As String = line.Split("|"c)
                Select Case p(0).Trim.ToLower
                    Case "serial"
                        LicenseManager.SerialNumber = p(1)
                    Case "user"
                        Users.List.Add(New Users.User(New Guid(p(1)), p(2), p(3), CType([Enum].Parse(GetType(Users.Role), p(4)), Users.Role), p(5).ToLower <> "inactive"))
                    Case "field"
                        Dim rt As RecordType = CType([Enum].Parse(GetType(RecordType), p(1)), RecordType)
                        Fields.Add(rt, p(2), p(3), p(4), If(p.Length > 5, p(5), ""))
                    Case "control"
                        LayoutControls.Add(p)
                    Case "contact", "company", "group"
                        Dim entity As MutableEntities.MutableEntity = NewEntity(p(0).Trim.ToLower)
                        entity.ID = New Guid(p(1))
                        If p(2) <> "" Then entity.RecordManagerID = New Guid(p(2))
                        For i As Integer = 3 To p.Length - 1
                            Dim kv() As String = p(i).Split(New Char() {"="c}, 2)
                            entity.Values(kv(0).ToUpper) = kv(1)
                        Next
                        entity.isNew = False
                        GetRecords(entity.RecordType).Add(entity)
                End Select
            Next
        End Sub

        ''' <summary>A new, empty record of one kind, managed by the current user.</summary>
        Public Function NewEntity(ByVal Kind As String) As MutableEntities.MutableEntity
            Dim e As MutableEntities.MutableEntity
            Select Case Kind
                Case "company" : e = New Companies.Company
                Case "group" : e = New Groups.Group
                Case Else : e = New Contacts.Contact
            End Select
            e.Fw = Me
            e.ID = Guid.NewGuid
            e.isNew = True
            If CurrentUser IsNot Nothing Then e.RecordManagerID = CurrentUser.ID
            Return e
        End Function

        Public Function GetRecords(ByVal Type As RecordType) As List(Of MutableEntities.MutableEntity)
            Select Case Type
                Case RecordType.Company : Return Companies.Records
                Case RecordType.Group : Return Groups.Records
                Case Else : Return Contacts.Records
            End Select
        End Function
    End Class

End Namespace

Namespace Act.Framework.Users

    Public Enum Role
        Administrator
        Manager
        Standard
        Restricted
        Browse
    End Enum

    Public Class User
        Public ReadOnly Property ID As Guid
        Public ReadOnly Property UserLogOn As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Role As Role
        Public ReadOnly Property Active As Boolean

        Public Sub New(ByVal ID As Guid, ByVal LogOn As String, ByVal DisplayName As String, ByVal Role As Role, ByVal Active As Boolean)
            Me.ID = ID : UserLogOn = LogOn : Me.DisplayName = DisplayName : Me.Role = Role : Me.Active = Active
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    Public Class UserManager
        Friend ReadOnly List As New List(Of User)

        Public ReadOnly Property Users As User()
            Get
                Return List.ToArray
            End Get
        End Property
    End Class

End Namespace

Namespace Act.Framework.Database

    Public Class ActDatabase
        Public Property DatabasePath As String
    End Class

    Public Class DatabaseLockInformation
    End Class

    Public Enum FieldKind
        Text
        Pick
        Check
        Memo
        Picture
    End Enum

    Public Class FieldDescriptor
        ''' <summary>"TABLE.COLUMN"</summary>
        Public Property Name As String
        Public Property DisplayName As String
        Public Property Kind As FieldKind
        ''' <summary>The tab page of the detail view that holds the field; empty for the top panel.</summary>
        Public Property TabName As String
        Public Property RecordType As RecordType

        Public ReadOnly Property TableName As String
            Get
                Return Name.Split("."c)(0)
            End Get
        End Property

        Public ReadOnly Property ColumnName As String
            Get
                Return Name.Split("."c)(1)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    Public Class FieldDescriptorCollection
        Inherits List(Of FieldDescriptor)
    End Class

    Public Class FieldManager
        Private ReadOnly _All As New List(Of FieldDescriptor)

        Friend Sub Add(ByVal Type As RecordType, ByVal Name As String, ByVal DisplayName As String, ByVal Kind As String, ByVal TabName As String)
            Dim f As FieldDescriptor
            Select Case Type
                Case RecordType.Company : f = New Companies.CompanyFieldDescriptor
                Case RecordType.Group : f = New Groups.GroupFieldDescriptor
                Case Else : f = New Contacts.ContactFieldDescriptor
            End Select
            f.RecordType = Type : f.Name = Name.ToUpper : f.DisplayName = DisplayName : f.TabName = TabName
            f.Kind = CType([Enum].Parse(GetType(FieldKind), Kind, True), FieldKind)
            _All.Add(f)
        End Sub

        Public Function GetFields(ByVal Type As RecordType) As FieldDescriptorCollection
            Dim c As New FieldDescriptorCollection
            c.AddRange(_All.FindAll(Function(f) f.RecordType = Type))
            Return c
        End Function

        ''' <summary>By "TABLE.COLUMN" name, or by display name; both ignore case. Throws when none fits.</summary>
        Public Function Find(ByVal Type As RecordType, ByVal Name As String, ByVal ByDisplayName As Boolean) As FieldDescriptor
            Dim f As FieldDescriptor = _All.Find(Function(d) d.RecordType = Type AndAlso String.Equals(If(ByDisplayName, d.DisplayName, d.Name), Name, StringComparison.OrdinalIgnoreCase))
            If f Is Nothing Then Throw New ArgumentException("Field not found: " & Name)
            Return f
        End Function
    End Class

End Namespace

Namespace Act.Framework.ComponentModel

    Public Class DBFieldDescriptor
        Inherits Database.FieldDescriptor
    End Class

End Namespace

Namespace Act.Framework.MutableEntities

    Public Class MutableEntityFieldDescriptor
        Inherits ComponentModel.DBFieldDescriptor

        ''' <summary>Nothing for an empty field; a Boolean for a check box; an Image for a picture.</summary>
        Public Function GetValue(ByVal Entity As MutableEntity) As Object
            Dim s As String = Nothing
            Entity.Values.TryGetValue(Name, s)
            Select Case Kind
                Case Database.FieldKind.Check
                    Return String.Equals(s, "True", StringComparison.OrdinalIgnoreCase)
                Case Database.FieldKind.Picture
                    If String.IsNullOrEmpty(s) Then Return Nothing
                    ' Stored pictures are not read in this stub. It paints a 48 by 48 square in
                    ' the color named by the field's text, where the real framework would return
                    ' the stored picture.
                    Dim b As New Bitmap(48, 48)
                    Using g As Graphics = Graphics.FromImage(b)
                        g.Clear(Color.FromName(s))
                    End Using
                    Return b
                Case Else
                    If String.IsNullOrEmpty(s) Then Return Nothing
                    Return s
            End Select
        End Function
    End Class

    Public MustInherit Class MutableEntity
        Friend Fw As ActFramework
        ''' <summary>Field values by "TABLE.COLUMN" name.</summary>
        Public ReadOnly Values As New Dictionary(Of String, String)
        Public Property ID As Guid
        Public Property RecordManagerID As Guid
        Public Property isNew As Boolean
        Public MustOverride ReadOnly Property RecordType As Global.Act.Framework.RecordType

        ''' <summary>The display name of the user who manages the record.</summary>
        Public ReadOnly Property RecordManager As String
            Get
                Dim u As Users.User = Fw.Users.List.Find(Function(x) x.ID = RecordManagerID)
                Return If(u Is Nothing, "", u.DisplayName)
            End Get
        End Property

        Protected Function Value(ByVal Name As String) As String
            Dim s As String = ""
            Values.TryGetValue(Name, s)
            Return s
        End Function
    End Class

    ''' <summary>The records of one kind and their field descriptors.</summary>
    Public MustInherit Class EntityManager(Of TField As Database.FieldDescriptor)
        Protected ReadOnly Fw As ActFramework
        Private ReadOnly _Type As RecordType
        Friend ReadOnly Records As New List(Of MutableEntity)

        Friend Sub New(ByVal Fw As ActFramework, ByVal Type As RecordType)
            Me.Fw = Fw : _Type = Type
        End Sub

        Public Function GetFieldDescriptor(ByVal Name As String, ByVal ByDisplayName As Boolean) As TField
            Return CType(CObj(Fw.Fields.Find(_Type, Name, ByDisplayName)), TField)
        End Function

        Protected Function FieldDescriptors() As TField()
            Return Fw.Fields.GetFields(_Type).Cast(Of TField).ToArray
        End Function
    End Class

End Namespace

Namespace Act.Framework.Contacts

    Public Class ContactFieldDescriptor
        Inherits MutableEntities.MutableEntityFieldDescriptor
    End Class

    Public Class Contact
        Inherits MutableEntities.MutableEntity
        Public Overrides ReadOnly Property RecordType As Global.Act.Framework.RecordType
            Get
                Return Global.Act.Framework.RecordType.Contact
            End Get
        End Property
        Public ReadOnly Property FullName As String
            Get
                Return Value("TBL_CONTACT.FULLNAME")
            End Get
        End Property
    End Class

    Public Class ContactManager
        Inherits MutableEntities.EntityManager(Of ContactFieldDescriptor)

        Friend Sub New(ByVal Fw As ActFramework)
            MyBase.New(Fw, RecordType.Contact)
        End Sub

        ''' <summary>The current user's own contact record, which carries the user's ID.</summary>
        Public Function GetMyRecord() As Contact
            Return CType(Records.Find(Function(c) c.ID = Fw.CurrentUser.ID), Contact)
        End Function

        Public Function GetContactsByID(ByVal SortCriteria As Object, ByVal IDs As Guid()) As Contact()
            ' SortCriteria is ignored in this stub, so contacts come back in the order they were
            ' loaded or added, not sorted.
            Return Records.FindAll(Function(c) Array.IndexOf(IDs, c.ID) > -1).ConvertAll(Function(c) CType(c, Contact)).ToArray
        End Function

        Public Function GetContactFieldDescriptor(ByVal Name As String) As ContactFieldDescriptor
            Return GetFieldDescriptor(Name, False)
        End Function

        Public Function GetContactFieldDescriptors() As ContactFieldDescriptor()
            Return FieldDescriptors()
        End Function
    End Class

End Namespace

Namespace Act.Framework.Companies

    Public Class CompanyFieldDescriptor
        Inherits MutableEntities.MutableEntityFieldDescriptor
    End Class

    Public Class Company
        Inherits MutableEntities.MutableEntity
        Public Overrides ReadOnly Property RecordType As Global.Act.Framework.RecordType
            Get
                Return Global.Act.Framework.RecordType.Company
            End Get
        End Property
    End Class

    Public Class CompanyManager
        Inherits MutableEntities.EntityManager(Of CompanyFieldDescriptor)

        Friend Sub New(ByVal Fw As ActFramework)
            MyBase.New(Fw, RecordType.Company)
        End Sub

        Public Function GetCompanyFieldDescriptor(ByVal Name As String) As CompanyFieldDescriptor
            Return GetFieldDescriptor(Name, False)
        End Function

        Public Function GetCompanyFieldDescriptors() As CompanyFieldDescriptor()
            Return FieldDescriptors()
        End Function
    End Class

End Namespace

Namespace Act.Framework.Groups

    Public Class GroupFieldDescriptor
        Inherits MutableEntities.MutableEntityFieldDescriptor
    End Class

    Public Class Group
        Inherits MutableEntities.MutableEntity
        Public Overrides ReadOnly Property RecordType As Global.Act.Framework.RecordType
            Get
                Return Global.Act.Framework.RecordType.Group
            End Get
        End Property
    End Class

    Public Class GroupManager
        Inherits MutableEntities.EntityManager(Of GroupFieldDescriptor)

        Friend Sub New(ByVal Fw As ActFramework)
            MyBase.New(Fw, RecordType.Group)
        End Sub

        Public Function GetGroupFieldDescriptor(ByVal Name As String) As GroupFieldDescriptor
            Return GetFieldDescriptor(Name, False)
        End Function

        Public Function GetGroupFieldDescriptors() As GroupFieldDescriptor()
            Return FieldDescriptors()
        End Function
    End Class

End Namespace
