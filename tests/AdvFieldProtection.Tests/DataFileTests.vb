Imports Interop.SHReader
Imports Xunit

Public Class DataFileTests

    <Fact>
    Public Sub SavedSchemeReadsBackPerProtectType()
        Dim path As String = IO.Path.GetTempFileName()
        ' GetTempFileName has already created the file empty, and "demo" is the database whose
        ' schemes are written.
        Dim data As New clsDataFileData(path, "demo")
        data.Password = "secret"
        data.AddScheme("Sales", New ArrayList({"TBL_CONTACT.PHONE", "TBL_CONTACT.VIP"}), New ArrayList({"TBL_CONTACT.TITLE"}), New ArrayList({"Contact.Personal Info"}),
                       New ArrayList({"0,WebButton,btnWebsite"}), New ArrayList({"0,NoteBox,noteInfo"}), True, True, False, True)
        data.Save()

        ' "DEMO" in capitals still reads the "demo" schemes back, so the database name is matched
        ' without regard to case.
        Dim back As New clsDataFileData(path, "DEMO")
        Assert.Equal("secret", back.Password)
        ' Each protect type comes back as its own list, in the order the items were added.
        Assert.Equal({"TBL_CONTACT.PHONE", "TBL_CONTACT.VIP"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Full).ToArray)
        Assert.Equal({"TBL_CONTACT.TITLE"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Init).ToArray)
        Assert.Equal({"Contact.Personal Info"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.Tabs).ToArray)
        Assert.Equal({"0,WebButton,btnWebsite"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.ExpoCtrlFull).ToArray)
        Assert.Equal({"0,NoteBox,noteInfo"}, back.GetItemsToProtect("Sales", clsDataFileData.ProtectType.ExpoCtrlInit).ToArray)
        Assert.True(back.IsMenuHide("Sales"))
        ' Three of the four flags passed to AddScheme read back per protect type, and one through
        ' IsMenuHide.
        Assert.Equal({True, False, True}, {back.IsRecordManagerBased("Sales", clsDataFileData.ProtectType.Full), back.IsRecordManagerBased("Sales", clsDataFileData.ProtectType.Init), back.IsRecordManagerBased("Sales", clsDataFileData.ProtectType.Tabs)})
        ' Another database's schemes in the same file are not read.
        Assert.Equal(0, New clsDataFileData(path, "other").SchemesData.Count)
    End Sub

    <Fact>
    Public Sub SchemeNameWithAccentedCapitalReadsBack()
        Dim path As String = IO.Path.GetTempFileName()
        Dim data As New clsDataFileData(path, "demo")
        data.Password = "secret"
        ' The scheme name holds capitals with accent or stroke; reading back must keep them
        ' exactly, not changed in case.
        data.AddScheme("Órdenes Øst", New ArrayList({"TBL_CONTACT.PHONE"}), New ArrayList, New ArrayList, New ArrayList, New ArrayList, False, False, False, False)
        data.Save()
        Assert.Equal({"Órdenes Øst"}, New clsDataFileData(path, "demo").SchemesData.Keys.Cast(Of String).ToArray)
    End Sub

    <Fact>
    Public Sub FileEncryptedOrDecryptedOverALongerFileHoldsOnlyTheNewData()
        ' Three temp files, each created empty, so every Encrypt and Decrypt call writes over an
        ' existing file.
        Dim plain As String = IO.Path.GetTempFileName(), encrypted As String = IO.Path.GetTempFileName(), decrypted As String = IO.Path.GetTempFileName()
        Dim c As New Crypto
        IO.File.WriteAllText(plain, New String("x"c, 100))
        c.EncryptFile(plain, encrypted)
        c.DecryptFile(encrypted, decrypted)
        ' The second run writes 5 characters over outputs left by 100. Any leftover tail of the
        ' longer file would show up in the text read back.
        IO.File.WriteAllText(plain, "short")
        c.EncryptFile(plain, encrypted)
        c.DecryptFile(encrypted, decrypted)
        Assert.Equal("short", IO.File.ReadAllText(decrypted))
    End Sub

    <Fact>
    Public Sub DatabaseNameIsTheFileNameWithOrWithoutExtension()
        ' CoreFileName is the same with and without the ".pad" extension.
        Assert.Equal("testdb", New FileInfoExt(IO.Path.Combine(IO.Path.GetTempPath(), "testdb")).CoreFileName)
        Assert.Equal("testdb", New FileInfoExt(IO.Path.Combine(IO.Path.GetTempPath(), "testdb.pad")).CoreFileName)
    End Sub

End Class
