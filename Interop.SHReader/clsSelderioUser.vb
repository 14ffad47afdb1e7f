' Pairs the current ACT user with the contact whose ID equals the user's ID, and reads the two
' user-level field values from that contact. If the contact could not be loaded, or a field
' descriptor is Nothing, the value properties return Nothing and the isAll properties return
' False.
Imports Act.Framework.Contacts
Imports Act.Framework.Users

Imports Act.UI

Imports System


Public Class clsSelderioUser
	
	Private _User As User
	Private _cfFirmenLevel As ContactFieldDescriptor
	Private _cfVertriebsLevel As ContactFieldDescriptor
	Private _userContact As Contact
	''' <summary>
	''' A one-element array is used because GetContactsByID takes an array of IDs.
	''' </summary>
	Private _ID() As Guid = {Nothing}
	
	'---------------
	'Constructors
	'---------------
	Public Sub New(ByVal User As User, ByVal FirmenLevelField As ContactFieldDescriptor, ByVal VertriebslevelField As ContactFieldDescriptor)
		_User = User
		_cfFirmenLevel = FirmenLevelField
		_cfVertriebsLevel = VertriebslevelField
		_ID(0) = User.ID
		
		' If no contact is returned, the (0) index throws; the exception is swallowed and
		' _userContact stays Nothing.
		Try
			_userContact = Plugin.ACTAPP.ActFramework.Contacts.GetContactsByID(Nothing, _ID)(0)
		Catch ex As Exception
			
		End Try
	End Sub
	
	'-----------
	'Properties
	'------------
	Public ReadOnly Property UserID() As Guid
		Get
			Return _ID(0)
		End Get
	End Property
	
	Public ReadOnly Property FirmenLevelValue() As String
		Get
			If Not _cfFirmenLevel Is Nothing Then
				If Not _userContact Is Nothing Then
					Return _cfFirmenLevel.GetValue(_userContact)
				End If
			End If
		End Get
	End Property
	
	Public ReadOnly Property VertriebsLevelValue() As String
		Get
			If Not _cfVertriebsLevel Is Nothing Then
				If Not _userContact Is Nothing Then
					Return _cfVertriebsLevel.GetValue(_userContact)
				End If
			End If
		End Get
	End Property
	
	Public ReadOnly Property isFirmenLevelValueAll() As Boolean
		Get
			If Not _cfFirmenLevel Is Nothing Then
				If Not _userContact Is Nothing Then
					Dim s As String = FirmenLevelValue
					If s <> String.Empty Then
						' The value is compared with "all" ignoring case, so "ALL" also counts.
						Return s.ToLower = "all"
					Else
						Return False
					End If
				End If
			End If
		End Get
	End Property
	
	Public ReadOnly Property isVertriebsLevelValueAll() As Boolean
		Get
			If Not _cfVertriebsLevel Is Nothing Then
				If Not _userContact Is Nothing Then
					Dim s As String = VertriebsLevelValue
					' Only Nothing is ruled out here, so an empty value is compared with "all" and
					' yields False.
					If s IsNot Nothing Then
						Return s.ToLower = "all"
					Else
						Return False
					End If
				End If
			End If
		End Get
	End Property
End Class
