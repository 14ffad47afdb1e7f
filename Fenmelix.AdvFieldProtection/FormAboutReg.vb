''' <summary>
''' About box with registration status and a box for a registration code. The code entered is
''' only handed back in ExpReg.RegCode; the caller judges and stores it.
''' </summary>
Public Class FormAboutReg
    Inherits System.Windows.Forms.Form
    Private m_ExpReg As FenmelixRegistrationInfo

    Public Sub New(ByVal AppName As String, ByVal appVersion As String, ByRef ExpReg As FenmelixRegistrationInfo)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_ExpReg = ExpReg

        Me.Text = "About " & AppName
        lblAppName.Text = AppName
        lblVersion.Text = "Version " & appVersion
        lblUser.Text = "User: " & ExpReg.Username
        If ExpReg.Registered Then
            lblStatus.Text = "Registered"
        Else
            lblStatus.Text = "Unregistered copy"
        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        m_ExpReg.RegCode = txtRegCode.Text.Trim
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub
End Class
