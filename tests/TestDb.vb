' The library keeps the log folder and the database file in module variables, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestDb
    Public Const Password As String = "pw"

    ''' <summary>
    ''' A new database file made from Optimize.sql and opened through clsControlDB, as the example does.
    ''' </summary>
    Function Open(Optional ByRef folder As String = "") As clsControlDB
        folder = Directory.CreateTempSubdirectory("ControlDBTests").FullName
        Dim mdbFile As String = Path.Combine(folder, "Optimize.mdb")
        File.WriteAllBytes(mdbFile, New Byte() {})
        Dim db As New clsControlDB(folder)
        Assert.True(db.SetMDBFile(mdbFile))
        Assert.True(db.OpenDB(Password))
        Assert.True(db.ExecuteFreeSQL(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Optimize.sql"))))
        Return db
    End Function
End Module
