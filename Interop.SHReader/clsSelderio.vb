' Loads the field descriptors for level-based protection when the data file exists and the current
' user's name is a key in the schemes table. The constructor finds fields by display name:
' Firmenlevel and Vertriebslevel for contacts, companies and groups, plus Firmenlevel1 and
' Vertriebslevel1 on contacts for the user's own levels. It throws an exception naming whichever
' fields are missing. Only when all are found does it record whether the user's scheme is
' record-manager based and build a clsSelderioUser for the current ACT user. The properties expose
' these descriptors, which stay Nothing while protection is off.
Imports Act.Framework.Contacts
Imports Act.Framework.Companies
Imports Act.Framework.Groups

Imports Act.UI

Imports System
Imports System.Collections


Public Class clsSelderio

	Private _FileExists As Boolean
	Private _fFile As FileInfoExt
	Private _cfFirmenLevel As ContactFieldDescriptor
	Private _cfVertriebsLevel As ContactFieldDescriptor
	Private _cpyFirmenLevel As CompanyFieldDescriptor
	Private _cpyVertriebsLevel As CompanyFieldDescriptor
	Private _gpFirmenLevel As GroupFieldDescriptor
	Private _gpVertriebsLevel As GroupFieldDescriptor
       Private _cfFirmenLevelForUsers As ContactFieldDescriptor
	Private _cfVertriebsLevelForUsers As ContactFieldDescriptor
	''' <summary>
	''' These display names are matched ignoring case; the "1" variants hold the levels assigned to
	''' users rather than to records.
	''' </summary>
	Private sFirmenLevel As String = "Firmenlevel"
	Private sVertriebslevel As String = "Vertriebslevel"
	Private sFirmenLevelForUsers As String = "Firmenlevel1"
	Private sVertriebslevelForUsers As String = "Vertriebslevel1"
	Private _Actapp As ActApplication
	Private _Schemes As Hashtable
	Private _CurrentUserName As String
	Private _isOn As Boolean
	Private _isSchemeRecordManagerBased As Boolean
	Private _user As clsSelderioUser
	
	''' <summary>
	''' clsSelderioUser tests for the same literal "all", so both must change together.
	''' </summary>
	Public Shared AllValue As String = "all"
	
	Public Enum Protection As Integer
		NotInialized = 0
		[On] = 1
		[Off] = 2
	End Enum
	
	Public Sub New(ByVal ACTAPP As ActApplication, ByVal DataFile As String, ByVal CurrentUserName As String, ByVal Schemes As Hashtable, ByVal DataFileData As clsDataFileData)
		_Actapp = ACTAPP
		_fFile = New FileInfoExt(DataFile)
		_CurrentUserName = CurrentUserName
		_Schemes = Schemes
		Dim s As String
		
		If _fFile.Exists Then
			' IsOn is fixed here; if the data file is missing, it stays False whatever the schemes
			' table holds.
			_isOn = Schemes.Contains(CurrentUserName)
			
			If _isOn Then
				_cfFirmenLevel = GetContactField(sFirmenLevel)
				_cfVertriebsLevel = GetContactField(sVertriebslevel)
				
				' s builds a code: "0" if the first field is missing, "1" if the second is, "01"
				' if both are. Example: if only Vertriebslevel is missing, s is "1" and the
				' single-field message is thrown.
				If _cfFirmenLevel Is Nothing Then
					s = "0"
				End If
				If _cfVertriebsLevel Is Nothing Then
					s = s & "1"
				End If
				
				' s starts as Nothing, which VB compares equal to String.Empty, so when no field
				' is missing nothing is thrown.
				If s <> String.Empty Then
					Select Case s
						Case "01"
							Throw New System.Exception("Cannot find Contact Fields '" & sFirmenLevel & "' and '" & sVertriebslevel & "'")
						Case "0"
							Throw New System.Exception("Cannot find Contact Field '" & sFirmenLevel & "'")
						Case "1"
							Throw New System.Exception("Cannot find Contact Field '" & sVertriebslevel & "'")
					End Select
					Exit Sub
				End If
				
				'for users
				
				s = String.Empty
				' This repeats the check for the user-level contact fields; s was reset first so
				' the earlier code does not carry over.
				_cfFirmenLevelForUsers = GetContactField(sFirmenLevelForUsers)
				_cfVertriebsLevelForUsers = GetContactField(sVertriebslevelForUsers)
				If _cfFirmenLevelForUsers Is Nothing Then
					s = "0"
				End If
				If _cfVertriebsLevelForUsers Is Nothing Then
					s = s & "1"
				End If
				
				If s <> String.Empty Then
					Select Case s
						Case "01"
							Throw New System.Exception("Cannot find Contact Fields '" & sFirmenLevelForUsers & "' and '" & sVertriebslevelForUsers & "'")
						Case "0"
							Throw New System.Exception("Cannot find Contact Field '" & sFirmenLevelForUsers & "'")
						Case "1"
							Throw New System.Exception("Cannot find Contact Field '" & sVertriebslevelForUsers & "'")
					End Select
					Exit Sub
				End If
				
				'----------------------------------------
				
				s = String.Empty
				' This is the same check over company fields, which use the record-level names.
				_cpyFirmenLevel = GetCompanyField(sFirmenLevel)
				_cpyVertriebsLevel = GetCompanyField(sVertriebslevel)
				
				If _cpyFirmenLevel Is Nothing Then
					s = "0"
				End If
				If _cpyVertriebsLevel Is Nothing Then
					s = s & "1"
				End If
				
				If s <> String.Empty Then
					Select Case s
						Case "01"
							Throw New System.Exception("Cannot find Company Fields '" & sFirmenLevel & "' and '" & sVertriebslevel & "'")
						Case "0"
							Throw New System.Exception("Cannot find Company Field '" & sFirmenLevel & "'")
						Case "1"
							Throw New System.Exception("Cannot find Company Field '" & sVertriebslevel & "'")
					End Select
					Exit Sub
				End If
				
				s = String.Empty
				' This is the same check over group fields.
				_gpFirmenLevel = GetGroupField(sFirmenLevel)
				_gpVertriebsLevel = GetGroupField(sVertriebslevel)
				
				If _gpFirmenLevel Is Nothing Then
					s = "0"
				End If
				If _gpVertriebsLevel Is Nothing Then
					s = s & "1"
				End If
				
				If s <> String.Empty Then
					Select Case s
						Case "01"
							Throw New System.Exception("Cannot find Group Fields '" & sFirmenLevel & "' and '" & sVertriebslevel & "'")
						Case "0"
							Throw New System.Exception("Cannot find Group Field '" & sFirmenLevel & "'")
						Case "1"
							Throw New System.Exception("Cannot find Group Field '" & sVertriebslevel & "'")
					End Select
					Exit Sub
				End If
				
				' This point is reached only when all eight descriptors were found.
				_isSchemeRecordManagerBased = DataFileData.IsRecordManagerBased(CurrentUserName, clsDataFileData.ProtectType.Full)
				' The user object reads its levels from the user-level fields, not the
				' record-level ones.
				_user = New clsSelderioUser(ACTAPP.ActFramework.CurrentUser, _cfFirmenLevelForUsers, _cfVertriebsLevelForUsers)
			End If
		End If
	End Sub
	
	'-----------
	'Properties
	'-----------
	
	Public ReadOnly Property IsActivated() As Boolean
		Get
			' The file is checked on each call, so this can change after construction, unlike
			' IsOn.
			Return _fFile.Exists
		End Get
	End Property
	
	Public ReadOnly Property IsOn() As Boolean
		Get
			Return _isOn
		End Get
	End Property
	
	Public ReadOnly Property isSchemeRecordManagerBased() As Boolean
		Get
			Return _isSchemeRecordManagerBased
		End Get
	End Property
	
	Public ReadOnly Property ContactVertriebsLevelField() As ContactFieldDescriptor
		Get
			Return _cfVertriebsLevel
		End Get
	End Property
	
	Public ReadOnly Property ContactFirmenLevelField() As ContactFieldDescriptor
		Get
			Return _cfFirmenLevel
		End Get
	End Property
	
	Public ReadOnly Property CompanyVertriebsLevelField() As CompanyFieldDescriptor
		Get
			Return _cpyVertriebsLevel
		End Get
	End Property
	
	Public ReadOnly Property CompanyFirmenLevelField() As CompanyFieldDescriptor
		Get
			Return _cpyFirmenLevel
		End Get
	End Property
	
	Public ReadOnly Property GroupVertriebsLevelField() As GroupFieldDescriptor
		Get
			Return _gpVertriebsLevel
		End Get
	End Property
	
	Public ReadOnly Property GroupFirmenLevelField() As GroupFieldDescriptor
		Get
			Return _gpFirmenLevel
		End Get
	End Property
	
	Public ReadOnly Property User() As clsSelderioUser
		Get
			Return _user
		End Get
	End Property
	
	''' <summary>
	''' Returns the first descriptor whose display name matches ignoring case, or Nothing when none
	''' does.
	''' </summary>
	Private Function GetContactField(ByVal FieldName As String) As ContactFieldDescriptor
		Dim ConFields() As ContactFieldDescriptor = _Actapp.ActFramework.Contacts.GetContactFieldDescriptors
		Dim x As Integer
		
		For x = 0 To ConFields.GetUpperBound(0)
			If Not ConFields Is Nothing Then
				If ConFields(x).DisplayName.ToLower = FieldName.ToLower Then
					GetContactField = ConFields(x)
					Exit For
				End If
			End If
		Next
	End Function
	
	''' <summary>
	''' This is the same lookup as GetContactField, over company field descriptors.
	''' </summary>
	Private Function GetCompanyField(ByVal FieldName As String) As CompanyFieldDescriptor
		Dim CpyFields() As CompanyFieldDescriptor = _Actapp.ActFramework.Companies.GetCompanyFieldDescriptors
		Dim x As Integer
		
		For x = 0 To CpyFields.GetUpperBound(0)
			If Not CpyFields Is Nothing Then
				If CpyFields(x).DisplayName.ToLower = FieldName.ToLower Then
					GetCompanyField = CpyFields(x)
					Exit For
				End If
			End If
		Next
	End Function
	
	''' <summary>
	''' This is the same lookup as GetContactField, over group field descriptors.
	''' </summary>
	Private Function GetGroupField(ByVal FieldName As String) As GroupFieldDescriptor
		Dim GpFields() As GroupFieldDescriptor = _Actapp.ActFramework.Groups.GetGroupFieldDescriptors
		Dim x As Integer
		
		For x = 0 To GpFields.GetUpperBound(0)
			If Not GpFields Is Nothing Then
				If GpFields(x).DisplayName.ToLower = FieldName.ToLower Then
					GetGroupField = GpFields(x)
					Exit For
				End If
			End If
		Next
	End Function
End Class
