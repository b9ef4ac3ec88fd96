' Gives access to the Folder table over one OLE DB connection. Rows can be streamed through a
' single forward-only reader or copied into an array of tFolder, and rows can be inserted, updated
' or deleted with one-shot commands. The connection arrives through sqlCn and is never opened
' here, so the ExecuteReader and ExecuteNonQuery paths need it opened by the caller.
' CreateRecordSet must succeed before Read or any row property is used, since those all read the
' current row of the shared reader. Every operation reports failure by returning False, putting
' the exception text in sErr and logging it instead of throwing.
Option Explicit On 
Imports System.Data.OleDb
Imports ControlDB.modCommon
Public Class clsFolder

#Region "Property"
	Public ReadOnly Property ID() As Long
		Get
			' Concatenating with vbNullString turns a DBNull column into "", and CLng("") throws,
			' so a null ID surfaces as an exception from this getter rather than as 0.
			ID = CLng(vbNullString & sqlDr.Item("ID"))
		End Get
	End Property

	Public ReadOnly Property ParentID() As Long
		Get
			ParentID = CLng(vbNullString & sqlDr.Item("ParentID"))
		End Get
	End Property

	Public ReadOnly Property Name() As String
		Get
			' Here a DBNull Name simply becomes an empty string.
			Name = vbNullString & sqlDr.Item("Name")
		End Get
	End Property

	Public ReadOnly Property MeasMode() As Long
		Get
			MeasMode = CLng(vbNullString & sqlDr.Item("MeasMode"))
		End Get
	End Property

	Public ReadOnly Property Exempt() As Boolean
		Get
			Exempt = CBool(vbNullString & sqlDr.Item("Exempt"))
		End Get
	End Property

	Public ReadOnly Property CreateDateTime() As Date
		Get
			CreateDateTime = CDate(vbNullString & sqlDr.Item("CreateDateTime"))
		End Get
	End Property

	''' <summary>
	''' Replaces the empty connection built in New; every later command and adapter uses whatever
	''' connection was set last.
	''' </summary>
	Friend WriteOnly Property sqlCn() As OleDbConnection
		Set(ByVal Value As OleDbConnection)
			sqlConn = Value

		End Set
	End Property

	Public ReadOnly Property FieldCount() As Integer
		Get
			FieldCount = sqlDr.FieldCount()
		End Get
	End Property

	Public ReadOnly Property HasRows() As Boolean
		Get
			' The IsClosed check lets HasRows answer False after CloseReader instead of throwing;
			' it still needs CreateRecordSet to have run once.
			If sqlDr.IsClosed Then HasRows = False : Exit Property
			HasRows = sqlDr.HasRows()
		End Get
	End Property
#End Region

#Region "Function"
#Region "CreateRecordSet"
    Public Function CreateRecordSet(Optional ByVal sCondition As String = "", Optional ByRef sErr As String = "") As Boolean
        Dim sqlCmd As OleDbCommand = Nothing
        Try
            ' sCondition is appended after one space, so "WHERE ParentID = 3" yields "SELECT *
            ' FROM Folder WHERE ParentID = 3"; an empty condition selects every row.
            sqlCmd = New OleDbCommand(SelectSQL & " " & sCondition, sqlConn)
            ' The new reader is stored over sqlDr, so call CloseReader on any previous one first.
            sqlDr = sqlCmd.ExecuteReader()
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:CreateRecordSet:" & Exp.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try
        Return True
    End Function
#End Region

#Region "CloseReader"
    Public Function CloseReader(Optional ByRef sErr As String = "") As Boolean
        Try
            sqlDr.Close()
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:CloseReader:" & Exp.Message)
            Return False
        End Try
        Return True
    End Function
#End Region

#Region "Read"
    Public Function Read(Optional ByRef sErr As String = "") As Boolean
        Try
            ' False means either the end of the rows or a failure; only a failure fills sErr.
            Read = sqlDr.Read()
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:Read:" & Exp.Message)
            Read = False
        End Try
    End Function
#End Region

#Region "InsertRecord"
    Public Function InsertRecord( _
        ByVal lnParentID As Long, _
        ByVal sName As String, _
        ByVal lnMeasMode As Long, _
        Optional ByRef sErr As String = "") As Boolean

        Dim sqlCmd As OleDbCommand = Nothing
        Dim sInsertSQL As String = ""
        Console.WriteLine("InsertRecord()")
        Try
            ' For lnParentID 5 and lnMeasMode 2 this gives "INSERT INTO Folder (ParentID, Name,
            ' MeasMode) VALUES (5,?,2)"; Exempt and CreateDateTime are not supplied by this
            ' insert.
            sInsertSQL = InsertSQL & lnParentID.ToString & "," & "?," & lnMeasMode.ToString & ")"
            sqlCmd = New OleDbCommand(sInsertSQL, sqlConn)
            ' OLE DB binds ? placeholders by position, not by the "@Name" label; If turns a
            ' Nothing name into "" so the parameter always has a value.
            sqlCmd.Parameters.AddWithValue("@Name", If(sName, String.Empty))
            sqlCmd.ExecuteNonQuery()
        Catch Exp As Exception
            sErr = Exp.Message
            WriteLogFile("Err:Folder:InsertRecord:" & Exp.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try
        Return True
    End Function
#End Region

#Region "DeleteRecord"
    Public Function DeleteRecord( _
        Optional ByVal sID As String = "", _
        Optional ByRef sErr As String = "") As Boolean

        Dim sqlCmd As OleDbCommand = Nothing
        Dim sDeleteSQL As String = ""
        Try
            sDeleteSQL = DeleteSQL
            ' With sID left empty no WHERE clause is added and every Folder row is deleted; a
            ' non-numeric sID makes CLng throw, which returns False.
            If sID <> vbNullString Then sDeleteSQL = sDeleteSQL & " WHERE ID = " & CLng(sID.Trim).ToString
            sqlCmd = New OleDbCommand(sDeleteSQL, sqlConn)
            sqlCmd.ExecuteNonQuery()
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:DeleteRecord:" & Exp.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try
        Return True
    End Function
#End Region

#Region "UpdateRecord"
    Public Function UpdateRecord( _
        ByVal sID As String, _
        ByVal sParentID As String, _
        Optional ByVal sName As String = "", _
        Optional ByVal sMeasMode As String = "", _
        Optional ByRef sErr As String = "") As Boolean

        Dim sqlCmd As OleDbCommand = Nothing
        Dim sUpdateSQL As String = ""

        ' These checks return False without setting sErr or writing to the log.
        If Not IsNumeric(sID) Then Return False
        If Not IsNumeric(sParentID) Then Return False
        If (sMeasMode <> vbNullString) Then
            If Not IsNumeric(sMeasMode) Then Return False
        End If

        ' For sID "7", sParentID "3", sName "Logs" and no sMeasMode this builds "UPDATE Folder SET
        ' ParentID = 3,Name = ?," before the trailing comma is handled.
        sUpdateSQL = "UPDATE Folder SET ParentID = " & sParentID.Trim & ","
        If sName <> vbNullString Then
            sUpdateSQL = sUpdateSQL & "Name = ?,"
        End If
        If sMeasMode <> vbNullString Then
            sUpdateSQL = sUpdateSQL & "MeasMode = " & sMeasMode & ","
        End If

        ' ParentID is always written first, so the text always ends in a comma here; the Mid
        ' statement overwrites it in place, giving "...Name = ? WHERE ID = 7".
        If Mid(sUpdateSQL, sUpdateSQL.Length, 1) = "," Then Mid$(sUpdateSQL, sUpdateSQL.Length, 1) = " "

        sUpdateSQL = sUpdateSQL & "WHERE ID = " & sID.Trim

        Try
            sqlCmd = New OleDbCommand(sUpdateSQL, sqlConn)
            ' The parameter is added under the same condition that put "Name = ?" in the SQL,
            ' which keeps placeholders and parameters matched.
            If sName <> vbNullString Then sqlCmd.Parameters.AddWithValue("@Name", sName.Trim)
            sqlCmd.ExecuteNonQuery()
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:UpdateRecord:" & Exp.Message)
            Return False
        Finally
            If Not IsNothing(sqlCmd) Then sqlCmd.Dispose()
        End Try
        Return True
    End Function
    Public Function UpdateRecord2( _
    ByVal sID As String, _
    ByVal sParentID As String, _
    Optional ByVal sName As String = "", _
    Optional ByVal sMeasMode As String = "", _
    Optional ByRef sErr As String = "") As Boolean
        Dim dsFolder As DataSet = New DataSet()
        Dim drFolder As DataRow
        Console.WriteLine("UpdateRecord2()")
        If Not IsNumeric(sID) Then Return False
        If Not IsNumeric(sParentID) Then Return False
        If (sMeasMode <> vbNullString) Then
            If Not IsNumeric(sMeasMode) Then Return False
        End If
        Try
            ' An unknown ID fills no rows, so the loop does nothing and the method still returns
            ' True.
            Dim odaFolder As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM Folder WHERE ID = ?", sqlConn)
            odaFolder.SelectCommand.Parameters.AddWithValue("@ID", CLng(sID.Trim))
            odaFolder.Fill(dsFolder, TBL_NAME)
            ' The builder supplies the UPDATE command that odaFolder.Update needs for modified
            ' rows; the adapter has only a select command of its own.
            Dim ocbFolder As OleDbCommandBuilder = New OleDbCommandBuilder(odaFolder)
            ' As in UpdateRecord, folder sID moves under sParentID, and an empty sName or sMeasMode
            ' leaves that column as it is.
            For Each drFolder In dsFolder.Tables(TBL_NAME).Rows
                drFolder.BeginEdit()
                drFolder("ParentID") = CLng(sParentID.Trim)
                If sName <> vbNullString Then drFolder("Name") = sName.Trim
                ' Val reads the numeric prefix of the text, which IsNumeric has already checked.
                If sMeasMode <> vbNullString Then drFolder("MeasMode") = Val(sMeasMode.Trim)
                drFolder.EndEdit()
            Next
            ' Only rows changed between BeginEdit and EndEdit are written back.
            odaFolder.Update(dsFolder, TBL_NAME)
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:UpdateRecord2:" & Exp.Message)
            Return False
        Finally
            dsFolder.Dispose()
        End Try
        Return True
    End Function
#End Region
    Public Function GetData( _
    ByVal sCondition As String, _
    ByRef tData() As tFolder, _
    Optional ByRef sErr As String = "") As Boolean
        Dim dsFolder As DataSet = New DataSet()
        Dim drFolder As DataRow
        Dim I As Integer
        Try
            ' The whole result is loaded into memory at once, unlike CreateRecordSet, which
            ' streams rows.
            Dim odaFolder As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM Folder " & sCondition, sqlConn)
            odaFolder.Fill(dsFolder, TBL_NAME)
            Dim ocbFolder As OleDbCommandBuilder = New OleDbCommandBuilder(odaFolder)
            For Each drFolder In dsFolder.Tables(TBL_NAME).Rows
                ' The array grows by one element per row; with zero rows tData is left as the
                ' caller passed it and True is still returned.
                ReDim Preserve tData(I)
                With tData(I)
                    ' These conversions match the row properties, so a DBNull ID, ParentID,
                    ' MeasMode, Exempt or CreateDateTime throws and GetData returns False.
                    .ID = CLng(vbNullString & drFolder("ID"))
                    .ParentID = CLng(vbNullString & drFolder("ParentID"))
                    .Name = vbNullString & drFolder("Name")
                    .MeasMode = CLng(vbNullString & drFolder("MeasMode"))
                    .Exempt = CBool(vbNullString & drFolder("Exempt"))
                    .CreateDateTime = CDate(vbNullString & drFolder("CreateDateTime"))
                End With
                I = I + 1
            Next
        Catch Exp As Exception
            sErr = Exp.Message
            Call WriteLogFile("Err:Folder:GetData:" & Exp.Message)
            Return False
        Finally
            dsFolder.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' A detached copy of one Folder row, filled by GetData and usable after the DataSet is
    ''' disposed.
    ''' </summary>
    Public Structure tFolder
        Public ID As Long
        Public ParentID As Long
        Public Name As String
        Public MeasMode As Long
        Public Exempt As Boolean
        Public CreateDateTime As Date
    End Structure
#End Region

#Region "Constant"
	Private Const SelectSQL As String = "SELECT * FROM Folder"
	Private Const DeleteSQL As String = "DELETE FROM Folder"
	''' <summary>
	''' InsertSQL ends at the open parenthesis; InsertRecord appends the values and the closing one.
	''' </summary>
	Private Const InsertSQL As String = "INSERT INTO Folder (ParentID, Name, MeasMode) VALUES ("
	Private Const UpdateSQL As String = "UPDATE Folder SET "
	''' <summary>
	''' TBL_NAME names the DataTable inside the DataSet, so Fill, the Tables lookup and Update must
	''' all use it.
	''' </summary>
	Private Const TBL_NAME As String = "Folder"

#End Region

#Region "Variable"
	Private sqlConn As OleDbConnection
	''' <summary>
	''' sqlDr is the one reader shared by CreateRecordSet, Read, CloseReader and the row properties.
	''' </summary>
	Private sqlDr As OleDbDataReader
#End Region

#Region "Constructor/Destructor"
	Sub New()
		' The new connection has no connection string, so sqlCn must be set before any query.
		Me.sqlConn = New OleDbConnection()
	End Sub
#End Region
End Class
