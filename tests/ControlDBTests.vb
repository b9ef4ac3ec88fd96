''' <summary>
''' Drives clsControlDB end to end on a database from TestDb.Open and asserts on the Boolean that
''' each call returns. Results are read back either through CreateRecordSet, Read and CloseReader or
''' through GetData. The tests cover refused files and passwords together with their logged message,
''' free SQL that runs only while the database is open, and a Hospital round trip that ends in an
''' update of every row.
''' </summary>
Public Class ControlDBTests

    <Fact>
    Sub OpenDBRefusesAMissingFileAndAWrongPasswordThenOpensWithTheRightOne()
        Dim folder As String = ""
        Dim db As clsControlDB = TestDb.Open(folder)
        Assert.True(db.LoginUser.InsertRecord("admin", "pass", 20))
        Assert.True(db.CloseDB())

        Assert.False(db.SetMDBFile(Path.Combine(folder, "missing.mdb")))
        Dim sErr As String = ""
        ' OpenDB(TestDb.Password) succeeds later, so the refused SetMDBFile must keep the earlier
        ' file, and this failure is the wrong password on that file.
        Assert.False(db.OpenDB("wrong", sErr))
        Assert.NotEqual("", sErr)
        ' Single fails unless exactly one ControlDB_*.log is in the folder, and the log must carry
        ' the same text that OpenDB returned in sErr.
        Dim log As String = File.ReadAllText(Directory.GetFiles(folder, "ControlDB_*.log").Single(), Encoding.GetEncoding(932))
        Assert.Contains("Err:clsControlDB:OpenDB:" & sErr, log)

        Assert.True(db.OpenDB(TestDb.Password))
        Assert.True(db.LoginUser.CreateRecordSet())
        Assert.True(db.LoginUser.Read())
        Assert.Equal("admin", db.LoginUser.UserName)
        db.LoginUser.CloseReader()
    End Sub

    <Fact>
    Sub ExecuteFreeSQLRunsOnlyOnAnOpenDatabase()
        Dim db As clsControlDB = TestDb.Open()
        Assert.True(db.ExecuteFreeSQL("INSERT INTO SetLang (LangKind, AreaKind) VALUES ('ja', 'JP')"))
        Assert.True(db.SetLang.CreateRecordSet())
        Assert.True(db.SetLang.Read())
        Assert.Equal("ja", db.SetLang.LangKind)
        db.SetLang.CloseReader()

        db.CloseDB()
        Dim sErr As String = ""
        Assert.False(db.ExecuteFreeSQL("DELETE FROM SetLang", sErr))
        ' On a closed database, ExecuteFreeSQL returns False without an error text.
        Assert.Equal("", sErr)
    End Sub

    <Fact>
    Sub HospitalRoundTripsThroughParametersAdapterAndCommandBuilder()
        Dim db As clsControlDB = TestDb.Open()
        Dim hospital As New clsHospital.tHospital With {.LastName = "Sato", .FirstName = "Ken", .Address = "Tokyo",
            .Phone = "03-1234", .Email = "sato@example.org", .CompanyName = "Sato Clinic"}
        Assert.True(db.Hospital.InsertRecord(hospital))
        hospital.LastName = "Ito"
        Assert.True(db.Hospital.PutData(hospital))

        Dim rows() As clsHospital.tHospital = Nothing
        Dim count As Long
        Assert.True(db.Hospital.GetData(rows, count))
        Assert.Equal(2, count)
        Assert.Equal({"Sato", "Ito"}, rows.Select(Function(r) r.LastName))
        Assert.Equal("03-1234", rows(1).Phone)
        Assert.InRange(rows(1).CreateDateTime, Now.AddMinutes(-1), Now.AddSeconds(1))

        hospital = New clsHospital.tHospital With {.LastName = "Mori", .FirstName = "Aki", .Address = "Osaka",
            .Phone = "06-5678", .Email = "mori@example.org", .CompanyName = "Central"}
        Assert.True(db.Hospital.UpdateRecord2(hospital))

        Assert.True(db.Hospital.CreateRecordSet("WHERE CompanyName = 'Central' ORDER BY ID"))
        Dim ids As New List(Of Long)
        While db.Hospital.Read()
            Assert.Equal("Mori", db.Hospital.LastName)
            Assert.Equal("Osaka", db.Hospital.Address)
            ids.Add(db.Hospital.ID)
        End While
        db.Hospital.CloseReader()
        ' UpdateRecord2 was given no key, and the IDs it changed are all the rows' IDs, so every
        ' row was rewritten.
        Assert.Equal(rows.Select(Function(r) r.ID), ids)
    End Sub
End Class
