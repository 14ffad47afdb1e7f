''' <summary>
''' Lets the user choose, for one view, which controls are fully protected and which are hidden,
''' using two checked lists filled from the caller's control list. On load, each control's key of
''' the form view,type name,control name is looked up in the two caller-owned lists to set its
''' initial ticks. OK replaces this view's keys in those same ArrayList objects with the ticked
''' items, while Cancel leaves them untouched. The ItemCheck handler keeps a control from staying
''' ticked in both lists, and the bAuto flag stops it from reacting while the load pass fills the
''' lists.
''' </summary>
Public Class frmFenmelixControls
    Inherits System.Windows.Forms.Form

    Private _arrControls As New ArrayList
    Private _arrFullProtect As New ArrayList
    Private _arrHide As New ArrayList
    ''' <summary>
    ''' Prefix of every key, so one pair of lists can hold settings for several views.
    ''' </summary>
    Private _iView As Integer

    Public Sub New(ByVal IndexView As Integer, ByVal arrControls As ArrayList, ByRef arrFullProtect As ArrayList, ByRef arrHide As ArrayList)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _arrControls = arrControls
        _arrFullProtect = arrFullProtect
        _arrHide = arrHide
        _iView = IndexView

    End Sub

    ''' <summary>
    ''' Type names left out of the full-protect list; controls of these types still appear in the
    ''' hide list.
    ''' </summary>
    Private TypeToNotList As New ArrayList
    Private bAuto As Boolean

    Private Sub frmFenmelixControls_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TypeToNotList.Add("Line")
        TypeToNotList.Add("MonthCalendar")
        TypeToNotList.Add("Tabs")

        TypeToNotList.Add("ContactAgeField")
        TypeToNotList.Add("CompanyAgeField")
        TypeToNotList.Add("GroupAgeField")

        TypeToNotList.Add("ContactInformationBar")
        TypeToNotList.Add("CompanyInformationBar")
        TypeToNotList.Add("GroupinformationBar")

        TypeToNotList.Add("ContactUserRestrictedMemoFieldInfoBar")
        TypeToNotList.Add("CompanyUserRestrictedMemoFieldInfoBar")
        TypeToNotList.Add("GroupUserRestrictedMemoFieldInfoBar")

        TypeToNotList.Add("ContactNotifier")
        TypeToNotList.Add("CompanyNotifier")
        TypeToNotList.Add("GroupNotifier")

        ' Adding items with a checked state can raise ItemCheck; the flag keeps lst_ItemCheck from
        ' acting until every initial tick is set.
        bAuto = True

        For i As Integer = 0 To _arrControls.Count - 1

            ' Key example: view 2 and a TextBox named txtCity give "2,TextBox,txtCity". A key
            ' found in both lists is treated as full protection, because this branch is tested
            ' first.
            If _arrFullProtect.Contains(CStr(_iView) & "," & _arrControls(i).GetType.Name & "," & _arrControls(i).Name) Then

                If Not TypeToNotList.Contains(_arrControls(i).GetType.Name) Then _
                lstFullProtect.Items.Add(_arrControls(i), True)

                lstHide.Items.Add(_arrControls(i), False)


            ElseIf _arrHide.Contains(CStr(_iView) & "," & _arrControls(i).GetType.Name & "," & _arrControls(i).Name) Then

                If Not TypeToNotList.Contains(_arrControls(i).GetType.Name) Then _
                lstFullProtect.Items.Add(_arrControls(i), False)

                lstHide.Items.Add(_arrControls(i), True)

            Else

                If Not TypeToNotList.Contains(_arrControls(i).GetType.Name) Then _
                lstFullProtect.Items.Add(_arrControls(i), False)

                lstHide.Items.Add(_arrControls(i), False)

            End If

        Next

        bAuto = False

        ' Both lists show each control by its Name property.
        lstFullProtect.DisplayMember = "Name"
        lstHide.DisplayMember = "Name"

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim ctrl As Object

        ' This view's entries are rebuilt from ticked items alone, so anything unticked drops
        ' out; the entries of the other views stay.
        For Each arr As ArrayList In {_arrFullProtect, _arrHide}
            ' Walking backwards keeps RemoveAt from shifting entries that have not been checked
            ' yet.
            For j As Integer = arr.Count - 1 To 0 Step -1
                If CStr(arr(j)).StartsWith(CStr(_iView) & ",") Then arr.RemoveAt(j)
            Next
        Next

        For i As Integer = 0 To lstFullProtect.CheckedItems.Count - 1

            ctrl = lstFullProtect.CheckedItems(i)
            _arrFullProtect.Add(CStr(_iView) & "," & ctrl.GetType.Name & "," & ctrl.Name)

        Next


        For i As Integer = 0 To lstHide.CheckedItems.Count - 1

            ctrl = lstHide.CheckedItems(i)
            _arrHide.Add(CStr(_iView) & "," & ctrl.GetType.Name & "," & ctrl.Name)

        Next

        Me.DialogResult = DialogResult.OK

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel

    End Sub

    Private Sub lst_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstFullProtect.ItemCheck, lstHide.ItemCheck

        If bAuto = False Then

            Dim lst As CheckedListBox
            Dim iOther As Integer

            lst = sender

            ' ItemCheck fires before the new state is applied, so this clears the same control in
            ' the other list whether it is being ticked or unticked. IndexOf gives -1 when the
            ' control is absent, as for excluded types in lstFullProtect.
            If lst.Name = "lstFullProtect" Then

                iOther = lstHide.Items.IndexOf(lst.Items(e.Index))
                If iOther >= 0 AndAlso lstHide.CheckedIndices.Contains(iOther) Then _
                lstHide.SetItemChecked(iOther, False)

            ElseIf lst.Name = "lstHide" Then

                iOther = lstFullProtect.Items.IndexOf(lst.Items(e.Index))
                If iOther >= 0 AndAlso lstFullProtect.CheckedIndices.Contains(iOther) Then _
                lstFullProtect.SetItemChecked(iOther, False)

            End If

        End If

    End Sub
End Class
