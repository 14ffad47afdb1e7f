' Wraps an Act contact, company or group together with two level-field descriptors and a
' clsSelderioUser. Callers can then ask whether the user manages the record, whether either level
' field holds "all", and whether the record's level values equal the user's. Values are read
' through the descriptors on every property access. A missing record, descriptor or user makes a
' property answer False or Nothing rather than throw, although the match properties need a user to
' be set. FileInfoExt wraps a FileInfo and exposes name, extension, folder and drive-letter pieces
' of its path.
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Forms
Imports Interop
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Act.Framework.Contacts
Imports Act.Framework.Groups
Imports Act.Framework.Companies
Imports Act.Framework.Activities
Imports Act.Framework.MutableEntities
Imports Act.Framework.ComponentModel
Imports Act.Framework
Imports Act.Shared.Collections

''' <summary>
''' Holds a contact, the descriptors of its two level fields and the user to compare against. The
''' constructor only stores its arguments, and each property does its own null checks.
''' </summary>
Public Class clsSelderioContact

    Private _Contact As Contact
    Private _cfFirmenLevel As ContactFieldDescriptor
    Private _cfVertriebsLevel As ContactFieldDescriptor
    Private _User As clsSelderioUser

    Public Sub New(ByVal Contact As Contact, ByVal FirmenLevelField As ContactFieldDescriptor, ByVal VertriebslevelField As ContactFieldDescriptor, ByVal User As clsSelderioUser)
        _Contact = Contact
        _cfFirmenLevel = FirmenLevelField
        _cfVertriebsLevel = VertriebslevelField
        _User = User
    End Sub

    ''' <summary>
    ''' True only when both the contact and the user are present and the contact's RecordManagerID
    ''' equals the user's UserID. Otherwise the getter ends without a Return and yields False.
    ''' </summary>
    Public ReadOnly Property isUserRecordManager() As Boolean
        Get
            If _Contact Is Nothing Then
            Else
                If _User Is Nothing Then
                Else
                    Return _Contact.RecordManagerID.Equals(_User.UserID)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' False when the descriptor or the contact is missing. FirmenLevelValue can return Nothing,
    ''' and VB's &lt;&gt; treats Nothing like an empty string, so a missing value also gives False.
    ''' The test against "all" ignores case, so "ALL" gives True.
    ''' </summary>
    Public ReadOnly Property isFirmenLevelValueAll() As Boolean
        Get
            If _cfFirmenLevel Is Nothing Then
            Else
                If _Contact Is Nothing Then
                Else
                    Dim sValue As String = FirmenLevelValue
                    If sValue <> String.Empty Then
                        Return (sValue.ToLower = "all")
                    Else
                        Return False
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same result as isFirmenLevelValueAll by another route: a Nothing value is caught by Is
    ''' Nothing, and an empty string lowers to "", which does not equal "all".
    ''' </summary>
    Public ReadOnly Property isVertriebsLevelValueAll() As Boolean
        Get
            If _cfVertriebsLevel Is Nothing Then
            Else
                If _Contact Is Nothing Then
                Else
                    Dim sValue As String = VertriebsLevelValue
                    If sValue Is Nothing Then
                        Return False
                    Else
                        Return (sValue.ToLower = "all")
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the field through its descriptor on each call, so it reflects the contact's current
    ''' value. With no descriptor or no contact the getter yields Nothing.
    ''' </summary>
    Public ReadOnly Property FirmenLevelValue() As String
        Get
            If _cfFirmenLevel Is Nothing Then
            Else
                If _Contact Is Nothing Then
                Else
                    Return _cfFirmenLevel.GetValue(_Contact)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property VertriebsLevelValue() As String
        Get
            If _cfVertriebsLevel Is Nothing Then
            Else
                If _Contact Is Nothing Then
                Else
                    Return _cfVertriebsLevel.GetValue(_Contact)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses VB string equality, where Nothing and "" are equal, so a contact with an empty level
    ''' field and a user whose value is Nothing count as matching. A user object must be set, since
    ''' _User is read directly.
    ''' </summary>
    Public ReadOnly Property doesContactAndUserFirmenLevelMatch() As Boolean
        Get
            Return (FirmenLevelValue = _User.FirmenLevelValue)
        End Get
    End Property

    Public ReadOnly Property doesContactAndUserVertriebsLevelMatch() As Boolean
        Get
            Return (VertriebsLevelValue = _User.VertriebsLevelValue)
        End Get
    End Property

End Class

''' <summary>
''' Company counterpart of clsSelderioContact, with the same null handling and "all" checks, reading
''' its levels through CompanyFieldDescriptor.
''' </summary>
Public Class clsSelderioCompany
    Private _Company As Company
    Private _cpyFirmenLevel As CompanyFieldDescriptor
    Private _cpyVertriebsLevel As CompanyFieldDescriptor
    Private _User As clsSelderioUser

    Public Sub New(ByVal Company As Company, ByVal FirmenLevelField As CompanyFieldDescriptor, ByVal VertriebslevelField As CompanyFieldDescriptor, ByVal User As clsSelderioUser)
        _Company = Company
        _cpyFirmenLevel = FirmenLevelField
        _cpyVertriebsLevel = VertriebslevelField
        _User = User
    End Sub

    ''' <summary>
    ''' Yields False unless both the company and the user are present. When both are, it compares
    ''' the company's RecordManagerID with the user's UserID.
    ''' </summary>
    Public ReadOnly Property isUserRecordManager() As Boolean
        Get
            If _Company Is Nothing Then
            Else
                If _User Is Nothing Then
                Else
                    Return _Company.RecordManagerID.Equals(_User.UserID)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property isFirmenLevelValueAll() As Boolean
        Get
            If _cpyFirmenLevel Is Nothing Then
            Else
                If _Company Is Nothing Then
                Else
                    Dim sValue As String = FirmenLevelValue
                    ' A Nothing value compares equal to String.Empty here and takes the False
                    ' branch.
                    If sValue <> String.Empty Then
                        Return (sValue.ToLower = "all")
                    Else
                        Return False
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property isVertriebsLevelValueAll() As Boolean
        Get
            If _cpyVertriebsLevel Is Nothing Then
            Else
                If _Company Is Nothing Then
                Else
                    Dim sValue As String = VertriebsLevelValue
                    If sValue Is Nothing Then
                        Return False
                    Else
                        Return (sValue.ToLower = "all")
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property FirmenLevelValue() As String
        Get
            If _cpyFirmenLevel Is Nothing Then
            Else
                If _Company Is Nothing Then
                Else
                    Return _cpyFirmenLevel.GetValue(_Company)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property VertriebsLevelValue() As String
        Get
            If _cpyVertriebsLevel Is Nothing Then
            Else
                If _Company Is Nothing Then
                Else
                    Return _cpyVertriebsLevel.GetValue(_Company)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Nothing and an empty string count as equal, so two unset values match. _User must not be
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property doesCompanyAndUserFirmenLevelMatch() As Boolean
        Get
            Return (FirmenLevelValue = _User.FirmenLevelValue)
        End Get
    End Property

    Public ReadOnly Property doesCompanyAndUserVertriebsLevelMatch() As Boolean
        Get
            Return (VertriebsLevelValue = _User.VertriebsLevelValue)
        End Get
    End Property

End Class

''' <summary>
''' Group counterpart of the contact and company wrappers. Each property follows the same rules for
''' a missing record or descriptor.
''' </summary>
Public Class clsSelderioGroup
    Private _Group As Group
    Private _gpFirmenLevel As GroupFieldDescriptor
    Private _gpVertriebsLevel As GroupFieldDescriptor
    Private _User As clsSelderioUser

    Public Sub New(ByVal Group As Group, ByVal FirmenLevelField As GroupFieldDescriptor, _
                                                     ByVal VertriebslevelField As GroupFieldDescriptor, ByVal User As clsSelderioUser)
        _Group = Group
        _gpFirmenLevel = FirmenLevelField
        _gpVertriebsLevel = VertriebslevelField
        _User = User
    End Sub

    Public ReadOnly Property isUserRecordManager() As Boolean
        Get
            If _Group Is Nothing Then
            Else
                If _User Is Nothing Then
                Else
                    Return _Group.RecordManagerID.Equals(_User.UserID)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property isFirmenLevelValueAll() As Boolean
        Get
            If _gpFirmenLevel Is Nothing Then
            Else
                If _Group Is Nothing Then
                Else
                    Dim sValue As String = FirmenLevelValue
                    If sValue <> String.Empty Then
                        Return (sValue.ToLower = "all")
                    Else
                        Return False
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property isVertriebsLevelValueAll() As Boolean
        Get
            If _gpVertriebsLevel Is Nothing Then
            Else
                If _Group Is Nothing Then
                Else
                    Dim sValue As String = VertriebsLevelValue
                    If sValue Is Nothing Then
                        Return False
                    Else
                        Return (sValue.ToLower = "all")
                    End If
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property FirmenLevelValue() As String
        Get
            If _gpFirmenLevel Is Nothing Then
            Else
                If _Group Is Nothing Then
                Else
                    Return _gpFirmenLevel.GetValue(_Group)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property VertriebsLevelValue() As String
        Get
            If _gpVertriebsLevel Is Nothing Then
            Else
                If _Group Is Nothing Then
                Else
                    ' Returns Nothing when either the descriptor or the group is missing. The
                    ' "all" checks and the match properties then treat that as empty.
                    Return _gpVertriebsLevel.GetValue(_Group)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property doesGroupAndUserFirmenLevelMatch() As Boolean
        Get
            Return (FirmenLevelValue = _User.FirmenLevelValue)
        End Get
    End Property

    Public ReadOnly Property doesGroupAndUserVertriebsLevelMatch() As Boolean
        Get
            Return (VertriebsLevelValue = _User.VertriebsLevelValue)
        End Get
    End Property

End Class

''' <summary>
''' Wraps a FileInfo for one path. Constructing it does not require the file to exist.
''' </summary>
Public Class FileInfoExt
    Private m_fFile As FileInfo

    Public Sub New(ByVal File As String)
        m_fFile = New FileInfo(File)
    End Sub

    ''' <summary>
    ''' File name with neither folder nor extension: "C:\data\report.txt" gives "report".
    ''' </summary>
    Public ReadOnly Property CoreFileName() As String
        Get
            Return Path.GetFileNameWithoutExtension(m_fFile.FullName)
        End Get
    End Property

    Public Sub Delete()
        m_fFile.Delete()
    End Sub

    Public ReadOnly Property Exists() As Boolean
        Get
            Return m_fFile.Exists
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_fFile.Name
        End Get
    End Property

    ''' <summary>
    ''' Read through this type, ToString gives CoreFileName, the name without folder or extension.
    ''' </summary>
    Public ReadOnly Property ToString() As String
        Get
            Return CoreFileName
        End Get
    End Property

    Public ReadOnly Property Extension() As String
        Get
            Return m_fFile.Extension
        End Get
    End Property

    Public ReadOnly Property Fullname() As String
        Get
            Return m_fFile.FullName
        End Get
    End Property

    Public ReadOnly Property DirectoryName() As String
        Get
            Return m_fFile.DirectoryName
        End Get
    End Property

    ''' <summary>
    ''' First character of the full path when it contains a colon, such as "C" for "C:\data\a.txt".
    ''' A path without a colon, such as a UNC path, yields Nothing.
    ''' </summary>
    Public ReadOnly Property GetDriveLetter() As String
        Get
            If m_fFile.FullName.IndexOf(":") > -1 Then
                Return m_fFile.FullName.Substring(0, 1)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Works on the string passed in, not on the wrapped file. InStr is 1-based and returns 0 when
    ''' "/" is absent, so any forward slash selects "/" and every other path gets "\".
    ''' </summary>
    Public Function GetFolderSeparator(ByVal Path As String) As Char

        If InStr(Path, "/") > 0 Then
            Return "/"
        Else
            Return "\"
        End If

    End Function

    ''' <summary>
    ''' Drops the first two characters whenever the path has a colon anywhere, which removes an "X:"
    ''' prefix: "C:\data\a.txt" becomes "\data\a.txt".
    ''' </summary>
    Public ReadOnly Property FullNameWithoutDriveLetter() As String
        Get
            If m_fFile.FullName.IndexOf(":") > -1 Then
                Return m_fFile.FullName.Substring(2)
            Else
                Return m_fFile.FullName
            End If
        End Get
    End Property

End Class
