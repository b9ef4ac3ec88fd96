' The four statements that once failed on every input.
Public Class StatementTests

    <Fact>
    Sub MeasSubInsertRecordStoresTheValuesItComputes()
        Dim db As clsControlDB = TestDb.Open()
        Dim measure As New clsMeasSub.tMeasSub With {.MeasureID = 3, .MeasDateTime = #12/15/2026 10:00:00 AM#,
            .Sleep = True, .DataID = "D1", .KPp = 40, .KDia = 80, .KPul = 72, .KSys = 1, .KMap = 1, .KDP = 1}
        ' KSys, KMap and KDP go in as 1 but come back as 120, 93 and 8.6, so InsertRecord computes
        ' them. The expected values agree with 80 + 40 = 120, with 80 + 40 / 3 = 93.3 kept as 93,
        ' and with 120 × 72 / 1000 = 8.64 kept as 8.6.
        Assert.True(db.MeasSub.InsertRecord(measure))

        Assert.True(db.MeasSub.CreateRecordSet())
        Assert.True(db.MeasSub.Read())
        Assert.Equal(3, db.MeasSub.MeasureID)
        Assert.Equal(#12/15/2026 10:00:00 AM#, db.MeasSub.MeasDateTime)
        Assert.True(db.MeasSub.Sleep)
        Assert.Equal(120, db.MeasSub.KSys)
        Assert.Equal(93, db.MeasSub.KMap)
        Assert.Equal(8.6F, db.MeasSub.KDP)
        Assert.False(db.MeasSub.Read())
        db.MeasSub.CloseReader()
    End Sub

    <Fact>
    Sub MeasModeSubUpdateRecordChangesOnlyTheRowOfThatIDAndStartTime()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.MeasModeSub.InsertRecord(1, #8:00:00 AM#, 30))
        Assert.True(db.MeasModeSub.InsertRecord(1, #12:00:00 PM#, 30))
        Assert.True(db.MeasModeSub.InsertRecord(2, #12:00:00 PM#, 30))

        ' Of the two noon rows and the two ID 1 rows, only the row that is both gets 60. Ordered
        ' by ID and TimeStart, that is the middle row, giving {30, 60, 30}.
        Assert.True(db.MeasModeSub.UpdateRecord(1, #12:00:00 PM#, 60))

        Dim rows() As clsMeasModeSub.tMeasModeSub = Nothing
        Dim count As Long
        Assert.True(db.MeasModeSub.GetData("ORDER BY ID, TimeStart", rows, count))
        Assert.Equal(3, count)
        Assert.Equal({30, 60, 30}, rows.Select(Function(r) r.TimeInterval))
        ' The start time is part of the key and must itself stay noon.
        Assert.Equal(#12:00:00 PM#, rows(1).TimeStart)
    End Sub

    <Fact>
    Sub MeasMainDeleteAndUpdateRecord2WithADateTouchOnlyTheRowOfThatDate()
        Dim db As clsControlDB = TestDb.Open()
        For Each day As Date In {#12/14/2026 10:00:00 AM#, #12/15/2026 10:00:00 AM#, #12/16/2026 10:00:00 AM#}
            Assert.True(db.MeasMain.InsertRecord(New clsMeasMain.tMeasMain With {.PatientID = 5, .MeasDateTime = day, .Comment = "new"}))
        Next

        Dim changed As New clsMeasMain.tMeasMain With {.PatientID = 5, .MeasDateTime = #12/15/2026 10:00:00 AM#,
            .MeasMach = "TM", .ModeCSV = "", .RiseTime = "", .BedTime = "", .FirstPrs = "", .CuffSize = "",
            .RecorderID = "", .UpdateUserName = "", .Comment = "changed"}
        ' The date key is given as text in the yyyy/MM/dd HH:mm:ss form, and only the 15 December
        ' row may change.
        Assert.True(db.MeasMain.UpdateRecord2(changed, sPatientID:="5", sMeasDateTime:="2026/12/15 10:00:00"))
        Dim rows() As clsMeasMain.tMeasMain = Nothing
        Dim count As Long
        Assert.True(db.MeasMain.GetData("ORDER BY MeasDateTime", rows, count))
        Assert.Equal({"new", "changed", "new"}, rows.Select(Function(r) r.Comment))

        ' Deleting by date alone, with no patient, removes only the 14 December row, as the two
        ' remaining dates show.
        Assert.True(db.MeasMain.DeleteRecord(sMeasDateTime:="2026/12/14 10:00:00"))
        rows = Nothing
        Assert.True(db.MeasMain.GetData("ORDER BY MeasDateTime", rows, count))
        Assert.Equal({#12/15/2026 10:00:00 AM#, #12/16/2026 10:00:00 AM#}, rows.Select(Function(r) r.MeasDateTime))
    End Sub
End Class
