Public Class frmWarning

    ''' <summary>
    ''' The passed message replaces the designer's default tamper warning in Label1.
    ''' </summary>
    Public Sub New(ByVal Message As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Label1.Text = Message
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Closing the form is the only response, and no result is returned.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub frmWarning_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
