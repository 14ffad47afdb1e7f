' Runs as a plugin inside the Act! application and, after each logon, switches field, tab and menu
' protection on or off for the contact, company or group being shown. OnLoad stores the
' application and attaches the logon and logoff handlers. AfterLogon reads marker files from the
' plugin folder and, when LaunchIt returns True, attaches view handlers. The view handlers attach
' the record-change handlers, which choose protection either by the Selderio level rules or
' through Protect. Every handler reads the same shared lists and flags, and the trace log they
' write to is created only in AfterLogon.
Imports Act.Framework
Imports Act.Framework.Contacts
Imports Act.Framework.Base
Imports Act.Framework.Groups
Imports Act.Framework.Companies
Imports Act.Framework.Misc
Imports Act.Framework.Utilities
Imports Act.Framework.MenuItem
Imports Act.Framework.Configuration
Imports Act.Framework.MutableEntities
Imports Act.UI
Imports Act.UI.Core
Imports Act.UI.LayoutDesigner
Imports Act.Shared.Collections
Imports System.ComponentModel
Imports Interop.SHReader.Plugin

''' <summary>
''' Act calls OnLoad once with the running application. All protection state is Shared, so every
''' handler, shared or instance, works on the same lists and flags.
''' </summary>
Public Class Plugin
	Implements Act.UI.IPlugin
	''' <summary>
	''' The name and version are written into the trace log created at logon, and the name also
	''' forms part of the registry key path below.
	''' </summary>
	Public Shared cAppName As String = "Advanced Field Protection"
	Public Shared cAppVersion As String = "5.4.4.3"
	Public Shared cSoftwareCode As String = "AFP"
	Public Shared cTrialDays As Integer = 21

	''' <summary>
	''' WithEvents lets the Handles clause on ACTAPP_CurrentContactListChanged take effect as soon
	''' as OnLoad assigns this field, before any logon.
	''' </summary>
	Public Shared WithEvents ACTAPP As ActApplication
	''' <summary>
	''' Its Tick is handled by ContactListTimer_Tick, and its interval is set to 500 ms each time
	''' the contact list view becomes current.
	''' </summary>
	Public Shared WithEvents ContactListTimer As New Timer
	Public Shared Log As clsTraceLog

	''' <summary>
	''' These six lists are emptied by ClearAllFakeControls on every view change made while the lock
	''' is off.
	''' </summary>
	Public Shared arrContactCheckBoxes As New ArrayList
	Public Shared arrContactPictureBoxes As New ArrayList
	Public Shared arrCompanyCheckBoxes As New ArrayList
	Public Shared arrCompanyPictureBoxes As New ArrayList
	Public Shared arrGroupCheckBoxes As New ArrayList
	Public Shared arrGroupPictureBoxes As New ArrayList

	''' <summary>
	''' These lists are what the protection calls receive: the full-protect and hide lists go to
	''' ProtectFullFields, the init list to ProtectInitFields, and the tab list to HideTabs.
	''' </summary>
	Public Shared arrFenmelixToFullyProtect As New ArrayList
	Public Shared arrFenmelixToHide As New ArrayList
	Public Shared arrFieldsToFullyProtect As New ArrayList
	Public Shared arrFieldsToInitProtect As New ArrayList
	Public Shared arrTabsToHide As New ArrayList

	''' <summary>
	''' Its Username is the text the logon-match branches look for inside the match field of the
	''' current record.
	''' </summary>
	Public Shared ExpReg As New FenmelixRegistrationInfo(3, 11, 3, "1,?,5,8,4,?,2,6,7,3,?", "FIELDPROTECTION")
	''' <summary>
	''' These paths are built once, when the type initializes, from the startup folder and cAppName,
	''' so changing cAppName later does not move them.
	''' </summary>
	Public Shared cAppKey As String = "Software\Fenmelix\" & cAppName
	Public Shared cAppPath As String = Application.StartupPath & "\Plugins\Fenmelix\Advanced Field Protection"
	Public Shared cSchemesFile As String = cAppPath & "\Data.dat"
	Public Shared cUsersFile As String = cAppPath & "\Users.dat"
	Public Shared cKeyPassword As String = "Insfp"

	''' <summary>
	''' When bLockIt is True, a view change disables the combo boxes of the detail view, hides menu
	''' items and shows bLockItReason in a warning form, and applies no record protection.
	''' </summary>
	Public Shared bHideMenuItems As Boolean
	Public Shared bLockIt As Boolean
	Public Shared bLockItReason As String

	''' <summary>
	''' cMyRecordID is compared with the current contact's ID as a string. The three bRecordMgr
	''' flags choose which parts of Protect follow the record-manager result.
	''' </summary>
	Public Shared cMyRecordID As String
	Public Shared bRecordMgrFull As Boolean
	Public Shared bRecordMgrInit As Boolean
	Public Shared bRecordMgrTab As Boolean
	''' <summary>
	''' In the non-Selderio branches this name is compared with the record's RecordManager using
	''' plain string equality.
	''' </summary>
	Public Shared sCurrentUserName As String
	''' <summary>
	''' When IsOn is True, the record handlers use the level rules instead of Protect, and the
	''' record-change handlers are always attached.
	''' </summary>
	Public Shared Selderio As clsSelderio

	Private Shared FileIfExistsBlockMyRecord As IO.FileInfo
	''' <summary>
	''' Set at each logon from whether MyRecord.txt exists in the plugin folder.
	''' </summary>
	Public Shared bMyRecord As Boolean


	Private Shared arrDisabled As ArrayList

	''' <summary>
	''' Logon matching replaces the record manager comparison only in the non-Selderio branches of
	''' the record-change handlers, and only for the record types whose match field was found.
	''' </summary>
	Public Shared logonMatchInsteadOfRecordManager As Boolean
	''' <summary>
	''' Each descriptor is Nothing when its key in LogonMatch.txt is missing or empty.
	''' </summary>
	Public Shared LogonMatchFieldContact As Act.Framework.Contacts.ContactFieldDescriptor
	Public Shared LogonMatchFieldGroup As Act.Framework.Groups.GroupFieldDescriptor
	Public Shared LogonMatchFieldCompany As Act.Framework.Companies.CompanyFieldDescriptor

	Private tmr As New Timer

	''' <summary>
	''' Passed to every protection call: Enable lifts the protection and Disable applies it.
	''' </summary>
	Enum Action
		Enable
		Disable
	End Enum

	''' <summary>
	''' Any exception is caught and dropped, so OnLoad never throws back to the host.
	''' </summary>
	Public Sub OnLoad(ByVal App As ActApplication) Implements Act.UI.IPlugin.OnLoad

		Try


			ACTAPP = App

			AddHandler ACTAPP.AfterLogon, AddressOf ACTAPP_AfterLogon
			AddHandler ACTAPP.BeforeLogoff, AddressOf ACTAPP_BeforeLogoff

		Catch ex As Exception

		End Try


	End Sub

	Public Sub OnUnLoad() Implements Act.UI.IPlugin.OnUnLoad

	End Sub


	''' <summary>
	''' Recreates the per-logon tab bookkeeping and the done flags so nothing from a previous
	''' session carries over. It also creates the trace log that the later handlers write to.
	''' </summary>
	Sub ACTAPP_AfterLogon(ByVal Sender As Object, ByVal e As System.EventArgs)


        Try
			bAlreadyDoneContact = False
			bAlreadyDoneCompany = False
			bAlreadyDoneGroup = False

			HiddenTabsContact = New ArrayList
			HiddenTabsContactParent = New ArrayList
			HiddenTabsContactPosition = New ArrayList

			HiddenTabsCompany = New ArrayList
			HiddenTabsCompanyParent = New ArrayList
			HiddenTabsCompanyPosition = New ArrayList

			HiddenTabsGroup = New ArrayList
			HiddenTabsGroupParent = New ArrayList
			HiddenTabsGroupPosition = New ArrayList

			' Log is assigned only here, and every handler after this point calls Log.Write.
			Log = New clsTraceLog(ACTAPP, cAppPath & "\TraceReader.log", cAppName, cAppVersion, True)


			FileIfExistsBlockMyRecord = New IO.FileInfo(Plugin.cAppPath & "\MyRecord.txt")
			bMyRecord = FileIfExistsBlockMyRecord.Exists


			' The file's presence alone turns logon matching on. Any record type whose field key
			' is missing keeps the record-manager comparison.
			Dim FileIfExistsLogonMatch As New IO.FileInfo(Plugin.cAppPath & "\LogonMatch.txt")
			If FileIfExistsLogonMatch.Exists = True Then
				logonMatchInsteadOfRecordManager = True

                Log.Write("LogonMatch activated")
                LogonMatchFieldContact = GetLogonMatchFieldContact(FileIfExistsLogonMatch.FullName)
                LogonMatchFieldGroup = GetLogonMatchFieldGroup(FileIfExistsLogonMatch.FullName)
                LogonMatchFieldCompany = GetLogonMatchFieldCompany(FileIfExistsLogonMatch.FullName)

                If LogonMatchFieldContact IsNot Nothing Then
                    Log.Write("Contact Logon Match on " & LogonMatchFieldContact.DisplayName)
                End If

                If LogonMatchFieldCompany IsNot Nothing Then
                    Log.Write("Company Logon Match on " & LogonMatchFieldCompany.DisplayName)
                Else
                    Log.Write("Company Logon Match on no field found.")
                End If

                If LogonMatchFieldGroup IsNot Nothing Then
                    Log.Write("Group Logon Match on " & LogonMatchFieldGroup.DisplayName)
                Else
                    Log.Write("Group Logon Match on no field found.")
                End If


			End If


		Catch ex As Exception

		End Try

		' This is a separate Try, so a failure while reading LogonMatch.txt above does not stop
		' the handlers from being attached.
		Try
			If LaunchIt(ACTAPP) Then
				' The view-change handler is attached only when there are init fields or Selderio
				' is on. ACTAPP_LayoutChanged still calls it directly whenever a layout loads.
				If arrFieldsToInitProtect.Count > 0 OrElse (Selderio IsNot Nothing AndAlso Selderio.IsOn) Then
					AddHandler ACTAPP.CurrentViewChanged, AddressOf ACTAPP_CurrentViewChanged
				End If
                AddHandler ACTAPP.ApplicationState.LayoutLoaded, AddressOf ACTAPP_LayoutChanged
				AddHandler ACTAPP.ViewLoaded, AddressOf ACTAPP_ViewLoaded
			End If

		Catch ex As Exception

		End Try


	End Sub

	''' <summary>
	''' With MyRecord on, any loaded view gets ProtectMyRecordFields(True) without an ID check. The
	''' view and contact handlers later pass the actual comparison result.
	''' </summary>
	Sub ACTAPP_ViewLoaded(ByVal sender As Object, ByVal e As ViewEventArgs)

		If bMyRecord Then
			ProtectMyRecordFields(True)
		End If


	End Sub


    ''' <summary>
    ''' Adapts the LayoutLoaded signature. The view handler does not use its arguments, so Nothing
    ''' is passed for both.
    ''' </summary>
    Sub ACTAPP_LayoutChanged(layoutfile As LayoutFileInfo)
        ACTAPP_CurrentViewChanged(Nothing, Nothing)
    End Sub

	''' <summary>
	''' Either applies the lock, or runs the current detail view's record handler once and then
	''' applies the per-view protection. It then reattaches the record-change handlers.
	''' </summary>
	Sub ACTAPP_CurrentViewChanged(ByVal Sender As Object, ByVal e As System.EventArgs)

		Log.Write("Current view changed")
		If bLockIt = True Then
			If ACTAPP.CurrentViewName = "Act.UI.IContactDetailView" Then
				ContactComboBox.DisableAll()
			End If
			If ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
				CompanyComboBox.DisableAll()
			End If
			If ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
				GroupComboBox.DisableAll()
			End If

			HideMenuItems(arrDisabled)

			' Show is not modal, so each view change made while locked opens another warning form.
			Dim frmWarning As New frmWarning(bLockItReason)
			frmWarning.Show()

		Else

			Try
				' The fake-control lists are emptied before the record handler below refills
				' protection for the new view.
				ClearAllFakeControls()
			Catch ex As Exception

			End Try

			If ACTAPP.CurrentViewName = "Act.UI.IContactDetailView" Then
				' The record handlers are called directly with Nothing, so a newly shown detail
				' view is protected without waiting for a record change.
				ACTAPP_CurrentContactRecordChanged(Nothing, Nothing)
			End If

			If ACTAPP.CurrentViewName = "Act.UI.ICompanyDetailView" Then
				ACTAPP_CurrentCompanyRecordChanged(Nothing, Nothing)
			End If

			If ACTAPP.CurrentViewName = "Act.UI.IGroupDetailView" Then
				ACTAPP_CurrentGroupRecordChanged(Nothing, Nothing)
			End If

			' Without Selderio, protection that is not tied to the record manager is applied once
			' per view. The flagged parts are left to Protect on each record change.
			If Selderio.IsOn = False Then

				If bRecordMgrFull = False Then
					ProtectFullFields(Action.Disable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
				End If

				' Menu items are hidden here once per view. In the contact list view the timer
				' hides them again every 500 ms.
				If bHideMenuItems = True Then
					HideMenuItems(arrDisabled)
				End If

				If bRecordMgrTab = False Then
					HideTabs(Action.Disable, arrTabsToHide, True)
				End If

			End If

			' Example: Selderio off, all three flags False and no init fields gives False, so
			' record changes are never handled and only the per-view protection above applies.
			If ((Selderio.IsOn = True) OrElse (bRecordMgrFull = True OrElse bRecordMgrInit = True OrElse bRecordMgrTab = True OrElse arrFieldsToInitProtect.Count > 0)) Then

				' RemoveHandler does nothing when the handler is not attached, so removing before
				' adding keeps exactly one subscription after any number of view changes.
				RemoveHandler ACTAPP.CurrentContactChanged, AddressOf ACTAPP_CurrentContactRecordChanged
				AddHandler ACTAPP.CurrentContactChanged, AddressOf ACTAPP_CurrentContactRecordChanged

				RemoveHandler ACTAPP.CurrentCompanyChanged, AddressOf ACTAPP_CurrentCompanyRecordChanged
				AddHandler ACTAPP.CurrentCompanyChanged, AddressOf ACTAPP_CurrentCompanyRecordChanged

				RemoveHandler ACTAPP.CurrentGroupChanged, AddressOf ACTAPP_CurrentGroupRecordChanged
				AddHandler ACTAPP.CurrentGroupChanged, AddressOf ACTAPP_CurrentGroupRecordChanged

			End If

			If bMyRecord = True Then
				' IndexOf matches any view name containing "ContactDetail", for example
				' "Act.UI.IContactDetailView".
				If ACTAPP.CurrentViewName.IndexOf("ContactDetail") > -1 Then
					ProtectMyRecordFields((ACTAPP.ApplicationState.CurrentContact.ID.ToString = cMyRecordID))
				End If

			End If

		End If

	End Sub

	''' <summary>
	''' Only empties the six lists. The controls they held are not removed or disposed here.
	''' </summary>
	Private Sub ClearAllFakeControls()

		Plugin.arrContactCheckBoxes.Clear()
		Plugin.arrContactPictureBoxes.Clear()

		Plugin.arrCompanyCheckBoxes.Clear()
		Plugin.arrCompanyPictureBoxes.Clear()

		Plugin.arrGroupCheckBoxes.Clear()
		Plugin.arrGroupPictureBoxes.Clear()

	End Sub

	''' <summary>
	''' The MyRecord check runs first. Then either the Selderio level rules decide Enable or
	''' Disable, or the result of the logon-match or record-manager comparison goes to Protect.
	''' </summary>
	Sub ACTAPP_CurrentContactRecordChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		Log.Write("CurrentContactRecordChanged " & bSkip)

			If bMyRecord = True Then

				If ACTAPP.CurrentViewName.IndexOf("ContactDetail") > -1 Then

                    ProtectMyRecordFields((ACTAPP.ApplicationState.CurrentContact.ID.ToString = cMyRecordID))

				End If

			End If

			If Selderio.IsOn Then

				Dim eProtection As clsSelderio.Protection = clsSelderio.Protection.NotInialized

				Log.Write("======================")
				Log.Write("New contact displayed")

				' If the user's FirmenLevel is all, none of the Enable or Disable calls below run,
				' so the controls keep the state set by the previous record.
				If Selderio.User.isFirmenLevelValueAll Then
					Log.Write("User's FirmenLevel set to all. Protection off")
				Else

					Dim waContact As New clsSelderioContact(ACTAPP.ApplicationState.CurrentContact, Selderio.ContactFirmenLevelField, Selderio.ContactVertriebsLevelField, Selderio.User)

					Log.Write("Name: " & ACTAPP.ApplicationState.CurrentContact.FullName)

					' If the scheme is record-manager based and the user manages the contact, the
					' result is Off and both level checks are skipped.
					If Selderio.isSchemeRecordManagerBased = True Then

						Log.Write("Scheme is record manager based")

						If waContact.isUserRecordManager Then
							Log.Write("Current contact is managed by user. Protection off")
							eProtection = clsSelderio.Protection.Off
						Else
							Log.Write("Current contact is NOT managed by user.")
						End If

					Else
						Log.Write("Scheme is NOT record manager based")
					End If

					' A FirmenLevel mismatch sets On, which skips the VertriebsLevel check. A
					' match, or a contact value of all, leaves the result undecided.
					If eProtection = clsSelderio.Protection.NotInialized Then

						If waContact.isFirmenLevelValueAll = False Then
							Log.Write("Current Contact's FirmenLevel not set to all")
							If waContact.doesContactAndUserFirmenLevelMatch = False Then
								Log.Write("Current Contact and User do NOT match FirmenLevel. Protection on")
								eProtection = clsSelderio.Protection.On
							Else
								Log.Write("Current Contact and User match FirmenLevel.")
							End If
						Else
							Log.Write("Current Contact's FirmenLevel is set to all")

						End If

					End If

					' Example: the FirmenLevels match, neither VertriebsLevel is all, and the
					' VertriebsLevels differ, so the result is On and everything is disabled.
					If eProtection = clsSelderio.Protection.NotInialized Then

						If Selderio.User.isVertriebsLevelValueAll Then
							Log.Write("User's VertriebsLevel is set to all. Protection off")
							eProtection = clsSelderio.Protection.Off
						Else
							Log.Write("User's VertriebsLevel is NOT set to all.")
							If waContact.isVertriebsLevelValueAll Then
								Log.Write("Current contact's VertriebsLevel is set to all. Protection off")
								eProtection = clsSelderio.Protection.Off
							Else
								If waContact.doesContactAndUserVertriebsLevelMatch Then
									Log.Write("Current contact and User match VertriebsLevel. Protection off")
									eProtection = clsSelderio.Protection.Off
								Else
									Log.Write("Current contact and User do NOT match VertriebsLevel. Protection on")
									eProtection = clsSelderio.Protection.On
								End If
							End If

						End If

					End If

					If eProtection = clsSelderio.Protection.On Then
						' We do not check bRecordMgrFull OR bRecordMgrInit.
						' Protect everything
						ProtectFullFields(Action.Disable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
						ProtectInitFields(Action.Disable, arrFieldsToInitProtect)

						HideTabs(Action.Disable, arrTabsToHide, False)
					Else
                        ' Off enables everything, including the init fields, even on an existing
                        ' record.
                        ProtectFullFields(Action.Enable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
						ProtectInitFields(Action.Enable, arrFieldsToInitProtect)


                        HideTabs(Action.Enable, arrTabsToHide, False)
					End If

				End If

			Else

				' An empty or Nothing value counts as a match, because Nothing = String.Empty is
				' True in VB. Otherwise the username is searched for case-insensitively as a
				' substring.
				If logonMatchInsteadOfRecordManager AndAlso LogonMatchFieldContact IsNot Nothing Then

					Dim ContactLogonMatchValue = CType(LogonMatchFieldContact.GetValue(ACTAPP.ApplicationState.CurrentContact), String)

					If ContactLogonMatchValue = String.Empty Then
						Protect(True)
					Else
						' Example: the field holds "Sales1; Sales2" and the username is "sales2",
						' so IndexOf returns 10 and Protect(True) enables the fields. A username
						' of "sale" would also match.
						Protect((ContactLogonMatchValue.ToLower.IndexOf(ExpReg.Username.ToLower) > -1))
					End If


				Else
                    ' True means the logged-on user is the record manager, which lets Protect
                    ' enable the sections tied to that flag.
                    Protect(sCurrentUserName = ACTAPP.ApplicationState.CurrentContact.RecordManager)
				End If

			End If

    End Sub

	''' <summary>
	''' Uses the same decision tree as the contact handler, applied to the company's level fields.
	''' </summary>
	Sub ACTAPP_CurrentCompanyRecordChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		If Selderio.IsOn Then

			Dim eProtection As clsSelderio.Protection = clsSelderio.Protection.NotInialized

			Log.Write("======================")
			Log.Write("New company displayed")

			If Selderio.User.isFirmenLevelValueAll Then
				Log.Write("User's FirmenLevel set to all. Protection off")
			Else

				Dim waCompany As New clsSelderioCompany(ACTAPP.ApplicationState.CurrentCompany, Selderio.CompanyFirmenLevelField, Selderio.CompanyVertriebsLevelField, Selderio.User)

				Log.Write("Name: " & ACTAPP.ApplicationState.CurrentContact.FullName)

				If Selderio.isSchemeRecordManagerBased = True Then

					Log.Write("Scheme is record manager based")

					If waCompany.isUserRecordManager Then
						Log.Write("Current Company is managed by user. Protection off")
						eProtection = clsSelderio.Protection.Off
					Else
						Log.Write("Current Company is NOT managed by user.")

					End If

				Else
					Log.Write("Scheme is NOT record manager based")
				End If

				If eProtection = clsSelderio.Protection.NotInialized Then

					If waCompany.isFirmenLevelValueAll = False Then
						Log.Write("Current Company's FirmenLevel not set to all")
						If waCompany.doesCompanyAndUserFirmenLevelMatch = False Then
							Log.Write("Current Company and User do NOT match FirmenLevel. Protection on")
							eProtection = clsSelderio.Protection.On
						Else
							Log.Write("Current Company and User match FirmenLevel.")
						End If
					Else
						Log.Write("Current Company's FirmenLevel is set to all")
					End If


				End If

				If eProtection = clsSelderio.Protection.NotInialized Then

					If Selderio.User.isVertriebsLevelValueAll Then
						Log.Write("User's VertriebsLevel is set to all. Protection off")
						eProtection = clsSelderio.Protection.Off
					Else
						Log.Write("User's VertriebsLevel is NOT set to all.")
						If waCompany.isVertriebsLevelValueAll Then
							Log.Write("Current Company's VertriebsLevel is set to all. Protection off")
							eProtection = clsSelderio.Protection.Off
						Else
							If waCompany.doesCompanyAndUserVertriebsLevelMatch Then
								Log.Write("Current Company and User match VertriebsLevel. Protection off")
								eProtection = clsSelderio.Protection.Off
							Else
								Log.Write("Current Company and User do NOT match VertriebsLevel. Protection on")
								eProtection = clsSelderio.Protection.On
							End If
						End If


					End If

				End If

				If eProtection = clsSelderio.Protection.On Then
					' We do not check bRecordMgrFull OR bRecordMgrInit.
					' Protect everything
                    ProtectFullFields(Action.Disable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
					ProtectInitFields(Action.Disable, arrFieldsToInitProtect)

					HideTabs(Action.Disable, arrTabsToHide, False)
				Else
                    ProtectFullFields(Action.Enable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
					ProtectInitFields(Action.Enable, arrFieldsToInitProtect)


                    HideTabs(Action.Enable, arrTabsToHide, False)
				End If

			End If

		Else
			If logonMatchInsteadOfRecordManager AndAlso LogonMatchFieldCompany IsNot Nothing Then
				Dim CompanylogonMatchValue = CType(LogonMatchFieldCompany.GetValue(ACTAPP.ApplicationState.CurrentCompany), String)

				' OrElse skips ToLower when the value is empty or Nothing, since Nothing = "" is
				' True. Such a record is treated as a match.
				Protect((CompanylogonMatchValue = "") OrElse (CompanylogonMatchValue.ToLower.IndexOf(ExpReg.Username.ToLower) > -1))

			Else
                Protect(sCurrentUserName = ACTAPP.ApplicationState.CurrentCompany.RecordManager)
			End If

		End If

    End Sub

	''' <summary>
	''' Uses the same decision tree as the contact handler, applied to the group's level fields.
	''' </summary>
	Sub ACTAPP_CurrentGroupRecordChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		If Selderio.IsOn Then

			Dim eProtection As clsSelderio.Protection = clsSelderio.Protection.NotInialized

			Log.Write("======================")
			Log.Write("New Group displayed")

			If Selderio.User.isFirmenLevelValueAll Then
				Log.Write("User's FirmenLevel set to all. Protection off")
			Else

				Dim waGroup As New clsSelderioGroup(ACTAPP.ApplicationState.CurrentGroup, Selderio.GroupFirmenLevelField, Selderio.GroupVertriebsLevelField, Selderio.User)
				Log.Write("Name: " & ACTAPP.ApplicationState.CurrentContact.FullName)

				If Selderio.isSchemeRecordManagerBased = True Then

					Log.Write("Scheme is record manager based")

					If waGroup.isUserRecordManager Then
						Log.Write("Current Group is managed by user. Protection off")
						eProtection = clsSelderio.Protection.Off
					Else
						Log.Write("Current Group is NOT managed by user.")

					End If

				Else
					Log.Write("Scheme is NOT record manager based")
				End If

				If eProtection = clsSelderio.Protection.NotInialized Then

					If waGroup.isFirmenLevelValueAll = False Then
						Log.Write("Current Group's FirmenLevel not set to all")
						If waGroup.doesGroupAndUserFirmenLevelMatch = False Then
							Log.Write("Current Group and User do NOT match FirmenLevel. Protection on")
							eProtection = clsSelderio.Protection.On
						Else
							Log.Write("Current Group and User match FirmenLevel.")
						End If
					Else
						Log.Write("Current Group's FirmenLevel is set to all")
					End If


				End If

				If eProtection = clsSelderio.Protection.NotInialized Then

					If Selderio.User.isVertriebsLevelValueAll Then
						Log.Write("User's VertriebsLevel is set to all. Protection off")
						eProtection = clsSelderio.Protection.Off
					Else
						Log.Write("User's VertriebsLevel is NOT set to all.")
						If waGroup.isVertriebsLevelValueAll Then
							Log.Write("Current Group's VertriebsLevel is set to all. Protection off")
							eProtection = clsSelderio.Protection.Off
						Else
							If waGroup.doesGroupAndUserVertriebsLevelMatch Then
								Log.Write("Current Group and User match VertriebsLevel. Protection off")
								eProtection = clsSelderio.Protection.Off
							Else
								Log.Write("Current Group and User do NOT match VertriebsLevel. Protection on")
								eProtection = clsSelderio.Protection.On
							End If
						End If


					End If

				End If

				If eProtection = clsSelderio.Protection.On Then
					' We do not check bRecordMgrFull OR bRecordMgrInit.
					' Protect everything
                    ProtectFullFields(Action.Disable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
					ProtectInitFields(Action.Disable, arrFieldsToInitProtect)

					HideTabs(Action.Disable, arrTabsToHide, False)
				Else
                    ProtectFullFields(Action.Enable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
					ProtectInitFields(Action.Enable, arrFieldsToInitProtect)


                    HideTabs(Action.Enable, arrTabsToHide, False)
				End If

			End If


		Else

			If logonMatchInsteadOfRecordManager AndAlso LogonMatchFieldGroup IsNot Nothing Then

				Dim GrouplogonMatchValue = CType(LogonMatchFieldGroup.GetValue(ACTAPP.ApplicationState.CurrentGroup), String)

				' The same empty-or-substring rule as for companies, applied to the group match
				' field.
				Protect((GrouplogonMatchValue = "") OrElse (GrouplogonMatchValue.ToLower.IndexOf(ExpReg.Username.ToLower) > -1))

			Else
                Protect(sCurrentUserName = ACTAPP.ApplicationState.CurrentGroup.RecordManager)
			End If

		End If

    End Sub

	''' <summary>
	''' RecordManager True means the user may edit. The full-field, init-field and tab sections each
	''' follow it only when their bRecordMgr flag is set.
	''' </summary>
	Private Sub Protect(ByVal RecordManager As Boolean)

		Log.Write("Protect")

		If bRecordMgrFull Then


			If RecordManager = False Then

				ProtectFullFields(Action.Disable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
			Else
				ProtectFullFields(Action.Enable, arrFieldsToFullyProtect, arrFenmelixToFullyProtect, arrFenmelixToHide)
			End If
		End If

		Dim oEntity

		' Without bRecordMgrInit, init fields depend only on whether the record is new. Example:
		' an existing contact with two init fields gets Disable even when the user manages it.
		If bRecordMgrInit Then
			If RecordManager = False Then
				ProtectInitFields(Action.Disable, arrFieldsToInitProtect)
			Else
				ProtectInitFields(Action.Enable, arrFieldsToInitProtect)
			End If
		ElseIf arrFieldsToInitProtect.Count > 0 Then
			Log.Write("Disable " & arrFieldsToInitProtect.Count & " Contact: " & ACTAPP.ApplicationState.CurrentContact.FullName)
			' Any view that is not one of the three detail views leaves oEntity unset.
			Select Case GetCurrentView()
				Case modGetCurrentView.View.ContactDetailView
					oEntity = ACTAPP.ApplicationState.CurrentContact

				Case modGetCurrentView.View.CompanyDetailView
					oEntity = ACTAPP.ApplicationState.CurrentCompany

				Case modGetCurrentView.View.GroupDetailView
					oEntity = ACTAPP.ApplicationState.CurrentGroup

			End Select

			If oEntity Is Nothing Then
				' No detail view (the contact list, for one): no init field to judge.
			ElseIf oEntity.isNew Then
				' A new record keeps its init fields editable so their first values can be
				' entered.
				ProtectInitFields(Action.Enable, arrFieldsToInitProtect)

			Else
				ProtectInitFields(Action.Disable, arrFieldsToInitProtect)

			End If

		End If

		If bRecordMgrTab Then


			If (RecordManager = False) Then
				HideTabs(Action.Disable, arrTabsToHide, False)
			Else
				HideTabs(Action.Enable, arrTabsToHide, False)
			End If

		End If

		' Runs after every Protect call, whichever flags are set.
		RefreshFakeControls(arrFieldsToInitProtect)

    End Sub


	Public Sub ACTAPP_BeforeDatabaseLock(ByVal obj As Object, ByVal LockInfo As Act.Framework.Database.DatabaseLockInformation)

	End Sub


	''' <summary>
	''' Only the three view handlers are removed. The record-change handlers stay attached, and the
	''' Remove-before-Add in the view handler keeps them from doubling later.
	''' </summary>
	Public Sub ACTAPP_BeforeLogoff(ByVal Sender As Object, ByVal e As System.EventArgs)

		' AfterLogon attaches these again for the next user.
		RemoveHandler ACTAPP.CurrentViewChanged, AddressOf ACTAPP_CurrentViewChanged
		RemoveHandler ACTAPP.ApplicationState.LayoutLoaded, AddressOf ACTAPP_LayoutChanged
		RemoveHandler ACTAPP.ViewLoaded, AddressOf ACTAPP_ViewLoaded

	End Sub

	''' <summary>
	''' Shared and wired through Handles on ACTAPP. Entering the contact list view starts the 500 ms
	''' timer and stores what HideMenuItems returns. Leaving it makes one more call, stops the timer
	''' and clears arrDisabled.
	''' </summary>
	Private Shared Sub ACTAPP_CurrentContactListChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ACTAPP.CurrentContactListChanged

		Log.Write("CurrentContactListChanged")

		If bHideMenuItems = True Then

			If GetCurrentView() = View.ContactListView Then
				ContactListTimer.Interval = 500
				ContactListTimer.Enabled = True
				arrDisabled = HideMenuItems(arrDisabled)
			Else
				HideMenuItems(arrDisabled)
				ContactListTimer.Enabled = False
				arrDisabled = Nothing
			End If

		End If

	End Sub

	''' <summary>
	''' Reapplies the stored menu state on each tick, and stops the timer on the first tick after
	''' the contact list view is no longer current.
	''' </summary>
	Private Shared Sub ContactListTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactListTimer.Tick

		HideMenuItems(arrDisabled)
		ContactListTimer.Enabled = (GetCurrentView() = View.ContactListView)

	End Sub


	''' <summary>
	''' Reads key Contact in section [Fields]. If the key is missing or empty, no Return runs and
	''' the function yields Nothing, and the record manager decides for contacts.
	''' </summary>
	Private Function GetLogonMatchFieldContact(ByVal FileName As String) As Act.Framework.Contacts.ContactFieldDescriptor

		Dim MyIniReader As New IniReaderOld(FileName)

        ' The empty default makes a missing key and an empty value take the same path.
        Dim fieldname = MyIniReader.ReadString("Fields", "Contact", "")
		If fieldname = String.Empty Then

		Else
			Return ACTAPP.ActFramework.Contacts.GetFieldDescriptor(fieldname, True)
		End If

	End Function

	''' <summary>
	''' Reads key Group in section [Fields]. An empty key returns Nothing, so groups keep the
	''' record-manager comparison.
	''' </summary>
	Private Function GetLogonMatchFieldGroup(ByVal FileName As String) As Act.Framework.Groups.GroupFieldDescriptor

		Dim MyIniReader As New IniReaderOld(FileName)
		Dim fieldname = MyIniReader.ReadString("Fields", "Group", "")
		If fieldname = String.Empty Then

        Else
            Return ACTAPP.ActFramework.Groups.GetFieldDescriptor(fieldname, True)
        End If

	End Function

	''' <summary>
	''' Reads key Company in section [Fields] by the same rule. Nothing makes companies use the
	''' record-manager comparison.
	''' </summary>
	Private Function GetLogonMatchFieldCompany(ByVal FileName As String) As Act.Framework.Companies.CompanyFieldDescriptor

		Dim MyIniReader As New IniReaderOld(FileName)

		Dim fieldname = MyIniReader.ReadString("Fields", "Company", "")
		If fieldname = String.Empty Then

        Else
            Return ACTAPP.ActFramework.Companies.GetFieldDescriptor(fieldname, True)
        End If

	End Function


	''' <summary>
	''' Friend, so other code in the assembly can set it. Here it is only written to the trace log
	''' by the contact handler.
	''' </summary>
	Friend Shared bSkip As Boolean

End Class
