' The argument rules that the table jobs rest on: a refused call returns False and changes nothing.
Public Class RuleTests

    <Fact>
    Sub LoginUserUpdateRecordRefusesAnAuthorityOutOfRangeAndALoginTimeThatIsNoDate()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.LoginUser.InsertRecord("nurse", "n", 20))

        ' Authority 9 and 40 are refused, and 39 is accepted below, so the allowed range admits 39
        ' but neither 9 nor 40.
        Assert.False(db.LoginUser.UpdateRecord("nurse", "x", sAuthority:="9"))
        Assert.False(db.LoginUser.UpdateRecord("nurse", "x", sAuthority:="40"))
        Assert.False(db.LoginUser.UpdateRecord("nurse", "x", sLastLoginDateTime:="yesterday-ish"))
        ' No password is given here, and the check below still finds "n", so neither the refused
        ' calls' "x" nor this call changed it.
        Assert.True(db.LoginUser.UpdateRecord("nurse", sAuthority:="39"))

        Dim users() As clsLoginUser.tLoginUser = Nothing
        Dim count As Long
        Assert.True(db.LoginUser.GetData("", users, count))
        Assert.Equal("n", users(0).UserPassword)
        Assert.Equal(39, users(0).Authority)
    End Sub

    <Fact>
    Sub FolderAndMeasModeSubRefuseANonNumericID()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.Folder.InsertRecord(0, "Root", 1))
        Assert.True(db.MeasModeSub.InsertRecord(1, #8:00:00 AM#, 30))

        Dim sErr As String = ""
        ' Each refused call leaves the Root folder and the one MeasModeSub row in place, as the
        ' checks below show.
        Assert.False(db.Folder.UpdateRecord("one", "0", "Renamed"))
        Assert.False(db.Folder.DeleteRecord("one", sErr))
        ' Only DeleteRecord is given sErr here, and it must fill it when refusing the ID.
        Assert.NotEqual("", sErr)
        Assert.False(db.MeasModeSub.DeleteRecord("one"))

        Dim folders() As clsFolder.tFolder = Nothing
        Assert.True(db.Folder.GetData("", folders))
        Assert.Equal("Root", folders.Single().Name)
        Dim modes() As clsMeasModeSub.tMeasModeSub = Nothing
        Dim count As Long
        Assert.True(db.MeasModeSub.GetData("", modes, count))
        Assert.Equal(1, count)
    End Sub

    <Fact>
    Sub PatientUpdateRecord2AndMeasMainDeleteRecordRefuseAnIDOrDateOfTheWrongKind()
        Dim db As clsControlDB = TestDb.Open()
        Dim patient As New clsPatient.tPatient With {.KarteNO = "K1", .LastName = "Yamada"}
        Assert.True(db.Patient.InsertRecord(patient))
        Assert.True(db.MeasMain.InsertRecord(New clsMeasMain.tMeasMain With {.PatientID = 1, .MeasDateTime = #12/1/2026#}))

        Dim sErr As String = ""
        ' "K1" is the second argument, the ID, hence the "ID is not numeric" message.
        Assert.False(db.Patient.UpdateRecord2(patient, "K1", "", sErr))
        Assert.Equal("ID is not numeric", sErr)
        ' A date that cannot be parsed is refused, and the one measurement stays.
        Assert.False(db.MeasMain.DeleteRecord(sPatientID:="1", sMeasDateTime:="not a date"))

        Dim measurements() As clsMeasMain.tMeasMain = Nothing
        Dim count As Long
        Assert.True(db.MeasMain.GetData("", measurements, count))
        Assert.Equal(1, count)
    End Sub
End Class
