''' <summary>
''' Collects a new password, typed twice, and when asked first checks the current one; the caller
''' reads ReturnedValue after an OK result. The constructor stores the flag and the current password
''' and hides that row when it is not asked for. Load then focuses the first visible box. OK runs
''' its checks in order and closes with OK only when every check passes.
''' </summary>
Public Class frmPassword
    Inherits System.Windows.Forms.Form
    Private _askCurrent As Boolean
    Private _current As String
    Private _returnedValue As String

    ''' <summary>
    ''' With askCurrent the current password must be entered first and must equal current.
    ''' </summary>
    Public Sub New(ByVal askCurrent As Boolean, ByVal current As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _askCurrent = askCurrent
        _current = current

        lblCurrent.Visible = askCurrent
        txtCurrent.Visible = askCurrent

    End Sub

    ''' <summary>
    ''' The new password, set only when the dialog returns OK.
    ''' </summary>
    Public ReadOnly Property ReturnedValue() As String
        Get
            Return _returnedValue
        End Get
    End Property

    Private Sub frmPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If _askCurrent Then
            Me.ActiveControl = txtCurrent
        Else
            Me.ActiveControl = txtNew
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' The comparison is exact and case-sensitive; a mismatch clears only that box and keeps
        ' the dialog open.
        If _askCurrent AndAlso txtCurrent.Text <> _current Then
            MessageBox.Show("The password is invalid!", Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtCurrent.Text = ""
            txtCurrent.Focus()
            Exit Sub
        End If

        ' An empty new password is refused, so an OK result never carries an empty value.
        If txtNew.Text = "" Then
            MessageBox.Show("Please enter a new password.", Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtNew.Focus()
            Exit Sub
        End If

        ' On a mismatch only the confirm box is cleared; the new password stays typed.
        If txtNew.Text <> txtConfirm.Text Then
            MessageBox.Show("The passwords do not match.", Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtConfirm.Text = ""
            txtConfirm.Focus()
            Exit Sub
        End If

        ' Stored before DialogResult is set, so the value is in place when ShowDialog returns OK.
        _returnedValue = txtNew.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub
End Class
