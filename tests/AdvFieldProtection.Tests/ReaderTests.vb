Imports Act.UI
Imports Act.Framework
Imports Interop.SHReader
Imports Xunit

Public Class ReaderTests

    <Fact>
    Public Sub FullyProtectedContactFieldIsDisabledAndOthersStayEnabled()
        Dim s As New Scheme
        s.Full.AddRange({"TBL_CONTACT.PHONE", "TBL_CONTACT.NOTES", "TBL_CONTACT.VIP", "TBL_CONTACT.RECORDMANAGER"})
        PrepareAddOn("pw", s, Anna)
        Dim app As ActApplication = StartHost()
        app.Logon("anna")

        Assert.False(Find(app, "TBL_CONTACT.PHONE").Enabled)
        Assert.True(Find(app, "TBL_CONTACT.COMPANYNAME").Enabled)
        Assert.True(CType(Find(app, "TBL_CONTACT.NOTES"), TextBox).ReadOnly)
        Assert.False(Find(app, "TBL_CONTACT.VIP").Visible)
        Assert.Equal(1, Plugin.arrContactCheckBoxes.Count)
        Assert.False(Find(app, "Record Manager").Visible)
    End Sub

End Class
