Imports Interop.SHReader
Imports Xunit

Public Class DataFileTests

    <Fact>
    Public Sub SavedSchemeReadsBackPerProtectType()
        Dim path As String = IO.Path.GetTempFileName()
        Dim data As New clsDataFileData(path, "demo")
        data.Password = "secret"
        data.AddScheme("Sales", New ArrayList({"TBL_CONTACT.PHONE", "TBL_CONTACT.VIP"}), New ArrayList({"TBL_CONTACT.TITLE"}), New ArrayList({"Contact.Personal Info"}),
                       New ArrayList({"0,WebButton,btnWebsite"}), New ArrayList({"0,NoteBox,noteInfo"}), True, True, False, True)
        data.Save()

        Dim back As New clsDataFileData(path, "DEMO")
        Assert.Equal("secret", back.Password)
        Assert.Equal({"TBL_CONTACT.PHONE", "TBL_CONTACT.VIP"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Full).ToArray)
        Assert.Equal({"TBL_CONTACT.TITLE"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Init).ToArray)
        Assert.Equal({"Contact.Personal Info"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Tabs).ToArray)
        Assert.Equal({"0,WebButton,btnWebsite"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.ExpoCtrlFull).ToArray)
        Assert.Equal({"0,NoteBox,noteInfo"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.ExpoCtrlInit).ToArray)
        Assert.True(back.IsMenuHide("Sales"))
        Assert.Equal({True, False, True}, {back.IsRecordManagerBased("Sales", clsDataFileData.ProtectType.Full), back.IsRecordManagerBased("Sales", clsDataFileData.ProtectType.Init), back.IsRecordManagerBased("Sales", clsDataFileData.ProtectType.Tabs)})
        ' Another database's schemes in the same file are not read.
        Assert.Equal(0, New clsDataFileData(path, "other").SchemesData.Count)
    End Sub

End Class
