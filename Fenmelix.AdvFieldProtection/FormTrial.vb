''' <summary>
''' Shown to an unregistered copy. Counts the trial with clsLock and lets the user register,
''' continue while days are left, or close. Only Register (with a valid code) and Continue
''' return OK.
''' </summary>
Public Class FormTrial
    Inherits System.Windows.Forms.Form
    Private m_ExpReg As FenmelixRegistrationInfo
    Private m_sAppKey As String
    Private m_iDaysLeft As Integer

    Public Sub New(ByRef ExpReg As FenmelixRegistrationInfo, ByVal AppName As String, ByVal SoftwareCode As String, ByVal TrialDays As Integer, ByVal AppKey As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_ExpReg = ExpReg
        m_sAppKey = AppKey
        Me.Text = AppName

        ' As in the reader plug-in, the trial is over only when TrialDays - UsedDays < 0, so
        ' zero days left is still the last day. A tampered stamp or a clock set back (or any
        ' other failure reading the stamps) ends the trial.
        Try
            Dim l As New clsLock(AppName, SoftwareCode)
            m_iDaysLeft = TrialDays - l.UsedDays
            If m_iDaysLeft >= 0 Then
                lblMessage.Text = "This trial version has " & CStr(m_iDaysLeft) & " day(s) left."
            Else
                lblMessage.Text = "The trial period is over."
            End If
        Catch ex As Exception
            m_iDaysLeft = -1
            lblMessage.Text = ex.Message
        End Try

        btnContinue.Enabled = (m_iDaysLeft >= 0)

    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click

        m_ExpReg.RegCode = txtRegCode.Text.Trim

        ' Judged and stored as the about screen does.
        If FenmelixRegistrationInfo.RegisterCode(m_ExpReg, m_sAppKey) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            txtRegCode.Focus()
        End If

    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click

        If m_iDaysLeft >= 0 Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub
End Class
