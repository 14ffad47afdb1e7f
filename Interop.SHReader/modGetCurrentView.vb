' Turns the host application's current view name into a View value by lowercasing
' Plugin.ACTAPP.CurrentViewName and matching it against one lowercase interface name per member.
Imports Act.UI
Imports Act.UI.InfoCenter

Module modGetCurrentView

	Public Enum View
		ContactDetailView
		GroupDetailView
		CompanyDetailView
		ContactListView
		GroupListView
		CompanyListView
		CalendarView
		TaskView
		OpportunityView
	End Enum

	Public Function GetCurrentView() As View


		Dim sViewName As String = Plugin.ACTAPP.CurrentViewName.ToLower

		' The casing of the reported name does not matter. A name that matches no branch falls
		' through and returns the default View, ContactDetailView.
		If sViewName = "act.ui.icontactdetailview" Then : Return View.ContactDetailView
		ElseIf sViewName = "act.ui.igroupdetailview" Then : Return View.GroupDetailView
		ElseIf sViewName = "act.ui.icompanydetailview" Then : Return View.CompanyDetailView
		ElseIf sViewName = "act.ui.icontactlistview" Then : Return View.ContactListView
		ElseIf sViewName = "act.ui.igrouplistview" Then : Return View.GroupListView
		ElseIf sViewName = "act.ui.icompanylistview" Then : Return View.CompanyListView
		ElseIf sViewName = "act.ui.icalendarview" Then : Return View.CalendarView
		ElseIf sViewName = "act.ui.itaskview" Then : Return View.TaskView
		ElseIf sViewName = "act.ui.iopportunityview" Then : Return View.OpportunityView
		End If

	End Function

End Module
