' The caller's part: make a database file, open it with a password, create the tables from
' Optimize.sql, add a login user and a patient, read them back, and close.
Module Program
    Sub Main(args As String())
        ' The first argument, if given, names the folder; otherwise a new uniquely named subfolder
        ' of the temp directory is made for this run.
        Dim folder As String = If(args.Length > 0, args(0), Directory.CreateTempSubdirectory("ControlDB").FullName)
        Dim mdbFile As String = Path.Combine(folder, "Optimize.mdb")
        ' WriteAllBytes replaces any file already at this path, so every run opens an empty file.
        File.WriteAllBytes(mdbFile, New Byte() {})

        Dim db As New clsControlDB(folder)
        Dim sErr As String = ""
        ' OrElse skips OpenDB when SetMDBFile refuses the path, and sErr is then still empty in
        ' the message.
        If Not db.SetMDBFile(mdbFile) OrElse Not db.OpenDB("secret", sErr) Then
            Console.WriteLine("Cannot open " & mdbFile & ": " & sErr)
            Return
        End If
        ' The table script comes from the program's own folder; its result is not checked, and
        ' neither are the inserts after it.
        db.ExecuteFreeSQL(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Optimize.sql")), sErr)

        db.LoginUser.InsertRecord("admin", "pass", 20, sErr)
        Dim patient As New clsPatient.tPatient With {
            .KarteNO = "K-001", .LastName = "Yamada", .FirstName = "Taro",
            .Birthday = #4/1/1960#, .BpLo = 80, .BpHi = 135}
        db.Patient.InsertRecord(patient, sErr)

        db.LoginUser.CreateRecordSet("", sErr)
        While db.LoginUser.Read()
            Console.WriteLine("Login user {0}: {1}, authority {2}", db.LoginUser.ID, db.LoginUser.UserName, db.LoginUser.Authority)
        End While
        db.LoginUser.CloseReader()

        Dim patients() As clsPatient.tPatient = Nothing
        Dim count As Long
        db.Patient.GetData("", patients, count, sErr)
        For i As Integer = 0 To CInt(count) - 1
            Console.WriteLine("Patient {0}: {1} {2} {3}, born {4:yyyy-MM-dd}, BP {5}-{6}", patients(i).ID, patients(i).KarteNO,
                              patients(i).LastName, patients(i).FirstName, patients(i).Birthday, patients(i).BpLo, patients(i).BpHi)
        Next

        db.CloseDB(sErr)
        db.Dispose()
        Console.WriteLine("Database: " & mdbFile)
    End Sub
End Module
