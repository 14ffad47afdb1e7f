Imports Microsoft.Win32

''' <summary>
''' Edits the synchronization environment: the registry value named after the open database's
''' core file name holds the name of the database whose add-on data this database uses.
''' </summary>
Public Class frmSyncOptions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' A missing value shows as an empty box.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(Plugin.cAppKey & "\Application")
            txtDBName.Text = CStr(key.GetValue(Plugin.sActualDBName, String.Empty))
        End Using

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim sValue As String = txtDBName.Text.Trim

        ' An empty name removes the value, so the database uses its own data again.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(Plugin.cAppKey & "\Application")
            If sValue = "" Then
                key.DeleteValue(Plugin.sActualDBName, False)
            Else
                key.SetValue(Plugin.sActualDBName, sValue)
            End If
        End Using

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub
End Class
