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

	''' <summary>
	''' Lowercases the host's current view name so the match ignores case. An unmatched name
	''' yields the enum default, ContactDetailView, so that member must stay first.
	''' </summary>
	Public Function GetCurrentView() As View


		Dim strTag As String = Plugin.ACTAPP.CurrentViewName.ToLower

		If strTag = "act.ui.icontactdetailview" Then : Return View.ContactDetailView
		ElseIf strTag = "act.ui.igroupdetailview" Then : Return View.GroupDetailView
		ElseIf strTag = "act.ui.icompanydetailview" Then : Return View.CompanyDetailView
		ElseIf strTag = "act.ui.icontactlistview" Then : Return View.ContactListView
		ElseIf strTag = "act.ui.igrouplistview" Then : Return View.GroupListView
		ElseIf strTag = "act.ui.icompanylistview" Then : Return View.CompanyListView
		ElseIf strTag = "act.ui.icalendarview" Then : Return View.CalendarView
		ElseIf strTag = "act.ui.itaskview" Then : Return View.TaskView
		ElseIf strTag = "act.ui.iopportunityview" Then : Return View.OpportunityView
		End If

	End Function

End Module
