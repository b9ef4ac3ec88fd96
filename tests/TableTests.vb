' One job a table helper: keeping that table's records, run through clsControlDB as a caller does.
Public Class TableTests

    <Fact>
    Sub MeasConditionKeepsAPatientsConditions()
        Dim db As clsControlDB = TestDb.Open()
        Dim first As New clsMeasCondition.tMeasCondition With {.PatientID = 7, .RecorderType = "TM-2430",
            .LendDateTime = #12/1/2026 9:00:00 AM#, .RecorderSN = "SN1", .Display = True, .DataID = "A",
            .IntervalMode = 1, .Sleep = 2, .Start1 = #7:00:00 AM#, .Interval1 = 30, .EndTime = #12/2/2026 9:00:00 AM#,
            .Buzzer = True, .FirstRate = "160", .MaxRate = "280"}
        ' The checks below need second and other to be independent of first, with two rows for
        ' patient 7 and one for patient 8.
        Dim second As clsMeasCondition.tMeasCondition = first
        second.RecorderType = "TM-2441"
        second.Display = False
        second.Interval1 = 15
        Dim other As clsMeasCondition.tMeasCondition = first
        other.PatientID = 8
        For Each condition In {first, second, other}
            Assert.True(db.MeasCondition.InsertRecord(condition))
        Next

        ' The argument is a WHERE and ORDER BY clause for the table's query; here it limits the
        ' reading to patient 7 in ID order.
        Assert.True(db.MeasCondition.CreateRecordSet("WHERE PatientID = 7 ORDER BY ID"))
        Assert.True(db.MeasCondition.Read())
        Assert.Equal("TM-2430", db.MeasCondition.RecorderType)
        Assert.Equal(#12/1/2026 9:00:00 AM#, db.MeasCondition.LendDateTime)
        Assert.True(db.MeasCondition.Display)
        Assert.Equal(30, db.MeasCondition.Interval1)
        Assert.Equal("280", db.MeasCondition.MaxRate)
        Assert.True(db.MeasCondition.Read())
        Assert.False(db.MeasCondition.Display)
        ' Patient 8's row is filtered out, so a third Read returns False.
        Assert.False(db.MeasCondition.Read())
        db.MeasCondition.CloseReader()

        Dim rows() As clsMeasCondition.tMeasCondition = Nothing
        Dim count As Long
        Assert.True(db.MeasCondition.GetData("WHERE PatientID = 7 ORDER BY ID", rows, count))
        ' GetData takes the same clause text and returns both the rows and their count.
        Assert.Equal(2, count)
        Assert.Equal(15, rows(1).Interval1)
        ' A time-only value such as Start1 reads back unchanged.
        Assert.Equal(#7:00:00 AM#, rows(1).Start1)

        first.Interval1 = 45
        first.LendDateTime = #12/3/2026 8:00:00 AM#
        ' first carries no ID of its own, so sID, taken from the rows read above, picks the row.
        Assert.True(db.MeasCondition.UpdateRecord(first, sID:=rows(0).ID.ToString()))
        second.Buzzer = False
        second.MaxRate = "300"
        Assert.True(db.MeasCondition.UpdateRecord2(second, sID:=rows(1).ID.ToString()))
        Assert.True(db.MeasCondition.GetData("ORDER BY ID", rows, count))
        ' Worked through: row 1 got first's Interval1 of 45, row 2 kept second's 15, and patient
        ' 8's row was left at 30. Buzzer and MaxRate changed only in row 2.
        Assert.Equal({45, 15, 30}, rows.Select(Function(r) r.Interval1))
        Assert.Equal(#12/3/2026 8:00:00 AM#, rows(0).LendDateTime)
        Assert.Equal({True, False, True}, rows.Select(Function(r) r.Buzzer))
        Assert.Equal({"280", "300", "280"}, rows.Select(Function(r) r.MaxRate))

        ' sPatientID alone removes both rows of patient 7.
        Assert.True(db.MeasCondition.DeleteRecord(sPatientID:="7"))
        ' rows is set to Nothing first, so the Single below sees only what this call put there.
        rows = Nothing
        Assert.True(db.MeasCondition.GetData("", rows, count))
        Assert.Equal(8, rows.Single().PatientID)
    End Sub

    <Fact>
    Sub FolderKeepsTheFolderTree()
        Dim db As clsControlDB = TestDb.Open()
        ' The arguments are parent ID, name and MeasMode, as the values read back below show: Root
        ' has parent 0, and the two wards have parent 1.
        Assert.True(db.Folder.InsertRecord(0, "Root", 1))
        Assert.True(db.Folder.InsertRecord(1, "Ward A", 2))
        Assert.True(db.Folder.InsertRecord(1, "Ward B", 2))

        Assert.True(db.Folder.CreateRecordSet("ORDER BY ID"))
        Assert.True(db.Folder.HasRows)
        Assert.Equal(6, db.Folder.FieldCount)
        Dim names As New List(Of String)
        While db.Folder.Read()
            names.Add(db.Folder.Name)
            ' Exempt was never given, so a new folder reads False, and CreateDateTime is set to
            ' the current time at insert.
            Assert.False(db.Folder.Exempt)
            Assert.InRange(db.Folder.CreateDateTime, Now.AddMinutes(-1), Now.AddSeconds(1))
        End While
        ' CloseReader returns True, and HasRows is False once the reader is closed.
        Assert.True(db.Folder.CloseReader())
        Assert.False(db.Folder.HasRows)
        Assert.Equal({"Root", "Ward A", "Ward B"}, names)

        ' The literal IDs assume that the three folders got IDs 1, 2 and 3 in insert order.
        ' UpdateRecord(ID, parent, name, MeasMode) moves Ward A (ID 2) to parent 0, renames it
        ' Ward C and sets its MeasMode to 3.
        Assert.True(db.Folder.UpdateRecord("2", "0", "Ward C", "3"))
        Dim rows() As clsFolder.tFolder = Nothing
        Assert.True(db.Folder.GetData("ORDER BY ID", rows))
        Assert.Equal({"Root", "Ward C", "Ward B"}, rows.Select(Function(r) r.Name))
        Assert.Equal({1L, 3L, 2L}, rows.Select(Function(r) r.MeasMode))
        Assert.Equal({0L, 0L, 1L}, rows.Select(Function(r) r.ParentID))

        ' UpdateRecord2 with an empty name keeps Ward B's name, while its parent becomes 0 and its
        ' MeasMode 4.
        Assert.True(db.Folder.UpdateRecord2("3", "0", "", "4"))
        Assert.True(db.Folder.GetData("ORDER BY ID", rows))
        Assert.Equal({"Root", "Ward C", "Ward B"}, rows.Select(Function(r) r.Name))
        Assert.Equal({1L, 3L, 4L}, rows.Select(Function(r) r.MeasMode))
        Assert.Equal({0L, 0L, 0L}, rows.Select(Function(r) r.ParentID))

        ' Deleting Root by ID leaves folders 2 and 3, which both have parent 0 by now.
        Assert.True(db.Folder.DeleteRecord("1"))
        rows = Nothing
        Assert.True(db.Folder.GetData("ORDER BY ID", rows))
        Assert.Equal({2L, 3L}, rows.Select(Function(r) r.ID))
        ' DeleteRecord with no ID empties the table; GetData still returns True and leaves rows as
        ' Nothing.
        Assert.True(db.Folder.DeleteRecord())
        rows = Nothing
        Assert.True(db.Folder.GetData("", rows))
        Assert.Null(rows)
    End Sub

    <Fact>
    Sub UserModeKeepsTheSingleUserMode()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.UserMode.InsertRecord(True))
        Assert.True(db.UserMode.InsertRecord(False))
        Assert.Equal({True, False}, ReadUserModes(db))

        ' UpdateRecord takes no key, and both rows become True.
        Assert.True(db.UserMode.UpdateRecord(True))
        Assert.Equal({True, True}, ReadUserModes(db))

        ' With no key, DeleteRecord removes every row.
        Assert.True(db.UserMode.DeleteRecord())
        Assert.Empty(ReadUserModes(db))
    End Sub

    ''' <summary>
    ''' Reads SingleUserMode from each row in ID order and closes the reader before returning, so
    ''' each check starts with a new CreateRecordSet.
    ''' </summary>
    Private Function ReadUserModes(db As clsControlDB) As List(Of Boolean)
        Dim modes As New List(Of Boolean)
        Assert.True(db.UserMode.CreateRecordSet("ORDER BY ID"))
        While db.UserMode.Read()
            modes.Add(db.UserMode.SingleUserMode)
        End While
        db.UserMode.CloseReader()
        Return modes
    End Function

    <Fact>
    Sub LoginUserKeepsTheUsers()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.LoginUser.InsertRecord("admin", "a", 30))
        ' The name is stored with spaces around it, yet UpdateRecord and DeleteRecord below find
        ' it as "nurse".
        Assert.True(db.LoginUser.InsertRecord(" nurse ", "n", 10))

        ' The arguments, in order, are name, password, authority, last login, last logout and
        ' reserve, each as text; the dates use the yyyy/MM/dd HH:mm:ss form.
        Assert.True(db.LoginUser.UpdateRecord("nurse", "n2", "20", "2026/12/15 09:00:00", "2026/12/15 17:30:00", "night"))
        Assert.True(db.LoginUser.CreateRecordSet("ORDER BY ID"))
        Assert.True(db.LoginUser.Read())
        Assert.Equal("admin", db.LoginUser.UserName)
        ' admin never logged in, and its login time reads as Date.MinValue.
        Assert.Equal(Date.MinValue, db.LoginUser.LastLoginDateTime)
        Assert.True(db.LoginUser.Read())
        Assert.Equal("n2", db.LoginUser.UserPassword)
        Assert.Equal(20, db.LoginUser.Authority)
        Assert.Equal(#12/15/2026 5:30:00 PM#, db.LoginUser.LastLogoutDateTime)
        db.LoginUser.CloseReader()

        Dim users() As clsLoginUser.tLoginUser = Nothing
        Dim count As Long
        Assert.True(db.LoginUser.GetData("ORDER BY ID", users, count))
        Assert.Equal(2, count)
        Assert.Equal({Date.MinValue, #12/15/2026 9:00:00 AM#}, users.Select(Function(u) u.LastLoginDateTime))
        Assert.Equal({"a", "n2"}, users.Select(Function(u) u.UserPassword))
        Assert.Equal("night", users(1).Reserve)

        ' This removes only nurse; the DeleteRecord with no arguments after it removes the rest.
        Assert.True(db.LoginUser.DeleteRecord("nurse"))
        users = Nothing
        Assert.True(db.LoginUser.GetData("", users, count))
        Assert.Equal("admin", users.Single().UserName)
        Assert.True(db.LoginUser.DeleteRecord())
        ' Only count is checked here, so users is not reset first.
        Assert.True(db.LoginUser.GetData("", users, count))
        Assert.Equal(0, count)
    End Sub

    <Fact>
    Sub PatientKeepsThePatients()
        Dim db As clsControlDB = TestDb.Open()
        ' Sex is set to 1 and is read through the recordset as True; the second and third patients
        ' get 0.
        Dim patient As New clsPatient.tPatient With {.KarteNO = "K1", .FolderID = 2, .LastName = "Yamada", .FirstName = "Taro",
            .Sex = 1, .Birthday = #4/1/1960#, .Height = "170", .Pastillnesses3 = 1, .BpHi = 135, .Exclude = True}
        Assert.True(db.Patient.InsertRecord(patient))
        patient.KarteNO = "K2"
        ' The apostrophe in the name must survive the insert, the read below and the delete by
        ' name at the end.
        patient.LastName = "O'Hara"
        patient.Sex = 0
        Assert.True(db.Patient.InsertRecord(patient))
        patient.KarteNO = "K3"
        patient.LastName = "Suzuki"
        Assert.True(db.Patient.InsertRecord(patient))

        Assert.True(db.Patient.CreateRecordSet("ORDER BY ID"))
        Assert.True(db.Patient.Read())
        Assert.Equal("Yamada", db.Patient.LastName)
        Assert.True(db.Patient.Sex)
        Assert.Equal(#4/1/1960#, db.Patient.Birthday)
        Assert.Equal(135, db.Patient.BpHi)
        Assert.True(db.Patient.Exclude)
        Assert.True(db.Patient.Read())
        Assert.Equal("O'Hara", db.Patient.LastName)
        db.Patient.CloseReader()

        Dim rows() As clsPatient.tPatient = Nothing
        Dim count As Long
        Assert.True(db.Patient.GetData("ORDER BY ID", rows, count))
        Assert.Equal(3, count)
        Dim changed As clsPatient.tPatient = rows(0)
        changed.Doctor = "Dr. Ito"
        changed.BpLo = 85
        ' UpdateRecord gets no separate key, and only the first row changes, which is the one
        ' whose ID changed carries.
        Assert.True(db.Patient.UpdateRecord(changed))
        changed = rows(1)
        changed.Comments1 = "by ID"
        ' The same kind of change can be keyed by ID through sID or, below, by chart number
        ' through sKarteNo.
        Assert.True(db.Patient.UpdateRecord2(changed, sID:=changed.ID.ToString()))
        changed = rows(2)
        changed.Comments1 = "by chart"
        Assert.True(db.Patient.UpdateRecord2(changed, sKarteNo:="K3"))
        ' UpdateFolderID(ID, folder) moves only the third patient, to folder 9.
        Assert.True(db.Patient.UpdateFolderID(rows(2).ID.ToString(), "9"))
        Assert.True(db.Patient.GetData("ORDER BY ID", rows, count))
        ' Doctor was never set for the other two patients and reads back as "", not Nothing.
        Assert.Equal({"Dr. Ito", "", ""}, rows.Select(Function(r) r.Doctor))
        Assert.Equal({85, 0, 0}, rows.Select(Function(r) r.BpLo))
        Assert.Equal({"", "by ID", "by chart"}, rows.Select(Function(r) r.Comments1))
        Assert.Equal({2L, 2L, 9L}, rows.Select(Function(r) r.FolderID))
        ' UpdateRecord2 and UpdateFolderID keep the birthday of the row they change.
        Assert.Equal(#4/1/1960#, rows(2).Birthday)

        Assert.True(db.Patient.DeleteRecord(sID:=rows(0).ID.ToString()))
        ' Rows can be removed by ID or by KarteNO; after these two only K2 is left, and the delete
        ' by last and first name then removes it.
        Assert.True(db.Patient.DeleteRecord(sKarteNO:="K3"))
        Assert.True(db.Patient.GetData("", rows, count))
        Assert.Equal(1, count)
        Assert.True(db.Patient.DeleteRecord(sLastName:="O'Hara", sFirstName:="Taro"))
        Assert.True(db.Patient.GetData("", rows, count))
        Assert.Equal(0, count)
    End Sub

    <Fact>
    Sub GraphStdValKeepsTheGraphStandards()
        Dim db As clsControlDB = TestDb.Open()
        Dim standard As New clsGraphStdVal.tGraphStdVal With {.BpLo = 85, .BpHi = 135, .HoSID = 75,
            .PrnDatalist = True, .PrTmHi = 4, .PrnPersonal1 = True, .PrnPersonal3 = True}
        Assert.True(db.GraphStdVal.InsertRecord(standard))
        standard.BpHi = 140
        standard.PrnPersonal1 = False
        ' PutData appends a second row rather than changing the first: two rows are read back,
        ' with BpHi 135 and then 140.
        Assert.True(db.GraphStdVal.PutData(standard))

        Assert.True(db.GraphStdVal.CreateRecordSet())
        Assert.True(db.GraphStdVal.Read())
        Assert.Equal(135, db.GraphStdVal.BpHi)
        ' The recordset's PrnPerson1 returns what the record's PrnPersonal1 held.
        Assert.True(db.GraphStdVal.PrnPerson1)
        Assert.True(db.GraphStdVal.Read())
        Assert.Equal(140, db.GraphStdVal.BpHi)
        ' HoSID was not changed before PutData, so the second row keeps 75.
        Assert.Equal(75, db.GraphStdVal.HoSID)
        Assert.False(db.GraphStdVal.PrnPerson1)
        Assert.False(db.GraphStdVal.Read())
        db.GraphStdVal.CloseReader()

        standard.BpLo = 90
        standard.PrnMini = True
        Assert.True(db.GraphStdVal.UpdateRecord(standard))
        Dim last As clsGraphStdVal.tGraphStdVal
        Dim count As Long
        ' GetData fills one record, named last here, while count reports both rows; that record
        ' shows the update, with PrnPersonal3 kept from the insert.
        Assert.True(db.GraphStdVal.GetData(last, count))
        Assert.Equal(2, count)
        Assert.Equal(90, last.BpLo)
        Assert.True(last.PrnMini)
        Assert.True(last.PrnPersonal3)

        Assert.True(db.GraphStdVal.DeleteRecord())
        Assert.True(db.GraphStdVal.GetData(last, count))
        Assert.Equal(0, count)
    End Sub

    <Fact>
    Sub MeasModeMainKeepsTheModes()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.MeasModeMain.InsertRecord("24h"))
        Assert.True(db.MeasModeMain.InsertRecord("Night"))

        Assert.True(db.MeasModeMain.CreateRecordSet("ORDER BY ID"))
        Assert.True(db.MeasModeMain.Read())
        Assert.Equal("24h", db.MeasModeMain.ModeName)
        ' The ID is read back rather than assumed, and it is passed as text to UpdateRecord and
        ' DeleteRecord.
        Dim firstID As Long = db.MeasModeMain.ID
        db.MeasModeMain.CloseReader()

        Assert.True(db.MeasModeMain.UpdateRecord(firstID.ToString(), "Day"))
        Dim rows() As clsMeasModeMain.tMeasModeMain = Nothing
        Assert.True(db.MeasModeMain.GetData("ORDER BY ID", rows))
        Assert.Equal({"Day", "Night"}, rows.Select(Function(r) r.ModeName))

        Assert.True(db.MeasModeMain.DeleteRecord(firstID.ToString()))
        rows = Nothing
        Assert.True(db.MeasModeMain.GetData("", rows))
        Assert.Equal("Night", rows.Single().ModeName)
    End Sub

    <Fact>
    Sub MeasModeSubKeepsTheTimeTable()
        Dim db As clsControlDB = TestDb.Open()
        ' ID is not unique in this table: two rows share ID 1 and differ by TimeStart.
        Assert.True(db.MeasModeSub.InsertRecord(1, #8:00:00 AM#, 30))
        Assert.True(db.MeasModeSub.InsertRecord(1, #10:00:00 PM#, 60))
        Assert.True(db.MeasModeSub.InsertRecord(2, #8:00:00 AM#, 15))

        Assert.True(db.MeasModeSub.CreateRecordSet("WHERE ID = 1 ORDER BY TimeStart"))
        Assert.True(db.MeasModeSub.Read())
        Assert.Equal(#8:00:00 AM#, db.MeasModeSub.TimeStart)
        Assert.True(db.MeasModeSub.Read())
        ' Ordered by TimeStart, 10 PM comes after 8 AM, so the second row has interval 60.
        Assert.Equal(60, db.MeasModeSub.TimeInterval)
        Assert.False(db.MeasModeSub.Read())
        db.MeasModeSub.CloseReader()

        ' DeleteRecord("1") removes both rows with ID 1 and leaves the ID 2 row with interval 15.
        Assert.True(db.MeasModeSub.DeleteRecord("1"))
        Dim rows() As clsMeasModeSub.tMeasModeSub = Nothing
        Dim count As Long
        Assert.True(db.MeasModeSub.GetData("", rows, count))
        Assert.Equal(1, count)
        Assert.Equal(15, rows(0).TimeInterval)
    End Sub

    <Fact>
    Sub MeasMainKeepsTheMeasurements()
        Dim db As clsControlDB = TestDb.Open()
        Dim measurement As New clsMeasMain.tMeasMain With {.PatientID = 5, .MeasDateTime = #12/1/2026 10:00:00 AM#,
            .MeasMach = "TM", .StartAll = #12/1/2026 11:00:00 AM#, .PeriodAll = 24, .RecorderID = "R1", .Comment = "first"}
        Assert.True(db.MeasMain.InsertRecord(measurement))
        ' appended(1) declares two elements, indexes 0 and 1; PutData adds both after the row from
        ' InsertRecord, for three rows in all.
        Dim appended(1) As clsMeasMain.tMeasMain
        appended(0) = New clsMeasMain.tMeasMain With {.PatientID = 5, .MeasDateTime = #12/2/2026 9:30:00 AM#, .MeasMach = "TM", .ModeCSV = "", .RiseTime = "6:00",
            .BedTime = "22:00", .FirstPrs = "", .CuffSize = "M", .RecorderID = "R2", .CreateUserName = "admin",
            .UpdateUserName = "", .Comment = "second", .H1Amin = 3}
        ' appended(1) is built from appended(0) and then given PatientID 6 and its own comment.
        appended(1) = appended(0)
        appended(1).PatientID = 6
        appended(1).Comment = "third"
        Assert.True(db.MeasMain.PutData(appended))

        Assert.True(db.MeasMain.CreateRecordSet("ORDER BY ID"))
        Assert.True(db.MeasMain.Read())
        Assert.Equal(#12/1/2026 10:00:00 AM#, db.MeasMain.MeasDateTime)
        Assert.Equal(#12/1/2026 11:00:00 AM#, db.MeasMain.StartAll)
        ' LastSelected was never set, yet the inserted row reads True.
        Assert.True(db.MeasMain.LastSelected)
        Assert.True(db.MeasMain.Read())
        Assert.Equal(#12/2/2026 9:30:00 AM#, db.MeasMain.MeasDateTime)
        Assert.Equal("M", db.MeasMain.CuffSize)
        Assert.Equal(3, db.MeasMain.H1Amin)
        db.MeasMain.CloseReader()

        Dim rows() As clsMeasMain.tMeasMain = Nothing
        Dim count As Long
        Assert.True(db.MeasMain.GetData("ORDER BY ID", rows, count))
        Assert.Equal(3, count)
        Dim changed As clsMeasMain.tMeasMain = rows(0)
        changed.AnalyzeMode = 2
        changed.Comment = "updated"
        Assert.True(db.MeasMain.UpdateRecord(changed, sID:=rows(0).ID.ToString()))
        changed = rows(1)
        changed.BuzzerMode = True
        changed.Comment = "updated 2"
        Assert.True(db.MeasMain.UpdateRecord2(changed, sID:=rows(1).ID.ToString()))
        Assert.True(db.MeasMain.GetData("ORDER BY ID", rows, count))
        Assert.Equal({"updated", "updated 2", "third"}, rows.Select(Function(r) r.Comment))
        ' AnalyzeMode 2 reached only row 1 and BuzzerMode only row 2, while the third row keeps
        ' its defaults.
        Assert.Equal({2, 0, 0}, rows.Select(Function(r) r.AnalyzeMode))
        Assert.Equal({False, True, False}, rows.Select(Function(r) r.BuzzerMode))

        Assert.True(db.MeasMain.DeleteRecord(sID:=rows(0).ID.ToString()))
        ' The first row was already deleted by ID, so deleting by patient 5 removes the second,
        ' and the one left is patient 6's.
        Assert.True(db.MeasMain.DeleteRecord(sPatientID:="5"))
        rows = Nothing
        Assert.True(db.MeasMain.GetData("", rows, count))
        Assert.Equal(6, rows.Single().PatientID)
    End Sub

    <Fact>
    Sub MeasSubKeepsTheReadings()
        Dim db As clsControlDB = TestDb.Open()
        Dim readings(1) As clsMeasSub.tMeasSub
        readings(0) = New clsMeasSub.tMeasSub With {.MeasureID = 1, .MeasDateTime = #12/1/2026 10:00:00 AM#,
            .KPp = 40, .KDia = 80, .KPul = 72, .OPp = 50, .ODia = 70, .OPul = 60}
        readings(1) = readings(0)
        readings(1).MeasureID = 2
        readings(1).KPp = 30
        ' PutData stores both readings, and the computed KSys differs: 80 + 40 = 120 and 80 + 30 =
        ' 110.
        Assert.True(db.MeasSub.PutData(readings))

        Assert.True(db.MeasSub.CreateRecordSet("ORDER BY ID"))
        Assert.True(db.MeasSub.Read())
        Assert.Equal(120, db.MeasSub.KSys)
        Assert.Equal(8.6F, db.MeasSub.KDP)
        ' OMap 86 agrees with ODia 70 + OPp 50 / 3 = 86.7 with the fraction dropped.
        Assert.Equal(86, db.MeasSub.OMap)
        Assert.True(db.MeasSub.Read())
        Assert.Equal(110, db.MeasSub.KSys)
        db.MeasSub.CloseReader()

        Dim rows() As clsMeasSub.tMeasSub = Nothing
        Dim count As Long
        Assert.True(db.MeasSub.GetData("ORDER BY ID", rows, count))
        Dim changed As clsMeasSub.tMeasSub = rows(0)
        changed.KDia = 90
        changed.Comment = "by UpdateRecord"
        ' Raising KDia to 90 gives KSys 130 and KDP 9.3, which agrees with 130 × 72 / 1000 = 9.36
        ' cut, not rounded, to one decimal.
        Assert.True(db.MeasSub.UpdateRecord(changed, sID:=rows(0).ID.ToString()))
        changed = rows(1)
        changed.Exclude = True
        changed.KPul = 100
        ' KPul 100 on the second row gives KDP 110 × 100 / 1000 = 11.0; its Comment was never set
        ' and reads as "".
        Assert.True(db.MeasSub.UpdateRecord2(changed, sID:=rows(1).ID.ToString()))
        Assert.True(db.MeasSub.GetData("ORDER BY ID", rows, count))
        Assert.Equal({130, 110}, rows.Select(Function(r) r.KSys))
        Assert.Equal({9.3F, 11.0F}, rows.Select(Function(r) r.KDP))
        Assert.Equal({"by UpdateRecord", ""}, rows.Select(Function(r) r.Comment))
        Assert.Equal({False, True}, rows.Select(Function(r) r.Exclude))

        ' Only the first reading goes, and the row left has MeasureID 2.
        Assert.True(db.MeasSub.DeleteRecord("1"))
        rows = Nothing
        Assert.True(db.MeasSub.GetData("", rows, count))
        Assert.Equal(2, rows.Single().MeasureID)
    End Sub

    <Fact>
    Sub SetLangKeepsTheLanguage()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.SetLang.InsertRecord("ja", "JP"))
        Assert.True(db.SetLang.InsertRecord("en", "US"))

        ' Ordered by LangKind, "en" sorts before "ja", so US is read first.
        Assert.True(db.SetLang.CreateRecordSet("ORDER BY LangKind"))
        Assert.True(db.SetLang.Read())
        Assert.Equal("US", db.SetLang.AreaKind)
        Assert.True(db.SetLang.Read())
        Assert.Equal("ja", db.SetLang.LangKind)
        db.SetLang.CloseReader()

        Assert.True(db.SetLang.DeleteRecord())
        ' After DeleteRecord the recordset still opens, with HasRows False.
        Assert.True(db.SetLang.CreateRecordSet())
        Assert.False(db.SetLang.HasRows)
        db.SetLang.CloseReader()
    End Sub

    <Fact>
    Sub DBVersionKeepsTheVersion()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.DBVersion.InsertRecord(New clsDBVersion.tDBVersion With {.DBVer = "1.0"}))
        ' PutData adds a second version row rather than replacing the first.
        Assert.True(db.DBVersion.PutData(New clsDBVersion.tDBVersion With {.DBVer = "1.1"}))
        Assert.Equal({"1.0", "1.1"}, ReadVersions(db))

        ' UpdateRecord, with no key, sets every row, and the padded " 2.0 " is stored trimmed.
        Assert.True(db.DBVersion.UpdateRecord(New clsDBVersion.tDBVersion With {.DBVer = " 2.0 "}))
        Assert.Equal({"2.0", "2.0"}, ReadVersions(db))
        ' UpdateRecord2 likewise changes both rows, to 2.1.
        Assert.True(db.DBVersion.UpdateRecord2(New clsDBVersion.tDBVersion With {.DBVer = "2.1"}))

        Dim rows() As clsDBVersion.tDBVersion = Nothing
        Dim count As Long
        Assert.True(db.DBVersion.GetData(rows, count))
        Assert.Equal({"2.1", "2.1"}, rows.Select(Function(r) r.DBVer))
        ' CreateDateTime of the appended row is set to the current time.
        Assert.InRange(rows(1).CreateDateTime, Now.AddMinutes(-1), Now.AddSeconds(1))

        Assert.True(db.DBVersion.DeleteRecord())
        Assert.Empty(ReadVersions(db))
    End Sub

    Private Function ReadVersions(db As clsControlDB) As List(Of String)
        Dim versions As New List(Of String)
        Assert.True(db.DBVersion.CreateRecordSet())
        While db.DBVersion.Read()
            versions.Add(db.DBVersion.DBVer)
        End While
        db.DBVersion.CloseReader()
        Return versions
    End Function
End Class
