''' <summary>
''' Asks for a password, compares it with the string given to the constructor, and closes with OK on
''' a match.
''' </summary>
Public Class frmLogin
    Inherits System.Windows.Forms.Form
    Private _password As String
    Private Count As Integer = 0

    Public Sub New(ByVal password As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _password = password

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Count += 1

        If txtPassword.Text <> _password Then

            MessageBox.Show("The password is invalid!", Plugin.cAppName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            ' Count is raised before the check, so the first three wrong entries clear the box for
            ' another try and the fourth closes the form as Cancel.
            If Count > 3 Then

                btnCancel_Click(Nothing, Nothing)

            Else

                txtPassword.Text = ""
                txtPassword.Focus()

            End If

        Else

            Me.DialogResult = DialogResult.OK
            Me.Close()

        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub
End Class
