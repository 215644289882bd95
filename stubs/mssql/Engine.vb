' Stand-in for Microsoft SQL Server, used because SQL Server cannot run on this machine.
' One database of a connection: runs the translated statements on SQLite and turns what SQLite
' returns into result sets, row counts and errors.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class ProcResult
    Public Sets As New List(Of ResultSet)
    Public Outputs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Status As Integer
End Class

Public Class Engine
    Public ReadOnly Name As String
    Public InTran As Boolean
    Public LastError As String
    Private ReadOnly Conn As SqliteConnection
    Private TextCols As HashSet(Of String)
    Private Shared ReadOnly DateText As New Regex("^\d{4}-\d\d-\d\d[ T]\d\d:\d\d:\d\d(\.\d+)?$")

    ''' <summary>file Nothing: the master context, a database of its own in memory.</summary>
    Public Sub New(file As String)
        Name = If(file Is Nothing, "master", IO.Path.GetFileNameWithoutExtension(file))
        ' WAL is named when opening: Open otherwise sets the journal mode back, which another
        ' session holding the file forbids.
        Conn = New SqliteConnection("Data Source=" & If(file, ":memory:") & If(file Is Nothing, "", ";Journal Mode=Wal"))
        Conn.Open()
        Exec("PRAGMA busy_timeout=10000")
    End Sub

    Public Sub Close()
        Conn.Dispose()
    End Sub

    ''' <summary>Runs SQLite's own SQL with @p1, @p2 … bound to args; returns the changed row count.</summary>
    Public Function Exec(sql As String, ParamArray args As Object()) As Integer
        Using cmd = Command(sql, args)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function Query(sql As String, ParamArray args As Object()) As ResultSet
        Using cmd = Command(sql, args), r = cmd.ExecuteReader()
            Return ReadResult(r)
        End Using
    End Function

    Private Function Command(sql As String, args As Object()) As SqliteCommand
        Dim cmd As New SqliteCommand(sql, Conn)
        For i = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & (i + 1), ToSqlite(args(i)))
        Next
        Return cmd
    End Function

    Private Shared Function ToSqlite(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        Return v
    End Function

    ''' <summary>Lower-case names of the columns that hold text, in any table: "+" next to one of them joins strings.</summary>
    Public ReadOnly Property TextColumns As HashSet(Of String)
        Get
            If TextCols Is Nothing Then
                TextCols = New HashSet(Of String)
                For Each table In Query("SELECT name FROM sqlite_master WHERE type='table'").Rows
                    For Each col In Query("PRAGMA table_info(""" & CStr(table(0)) & """)").Rows
                        If Regex.IsMatch(CStr(col(2)), "char|text", RegexOptions.IgnoreCase) Then TextCols.Add(CStr(col(1)).ToLowerInvariant())
                    Next
                Next
            End If
            Return TextCols
        End Get
    End Property

    ''' <summary>Runs a T-SQL batch. Each statement ends with doneToken (DONE in a batch, DONEINPROC in sp_executesql)
    ''' flagged "more"; the caller writes the closing token. An error is written as an ERROR token and ends the batch.</summary>
    Public Function RunBatch(sql As String, pars As IDictionary(Of String, Object), out As Tok, doneToken As Integer) As Boolean
        Try
            Dim list = Translate.Split(sql)
            Translate.CheckSupported(list)
            For Each st In list
                RunStatement(st, pars, out, doneToken)
            Next
            Return True
        Catch ex As Exception
            Dim e = AsSqlError(ex)
            LastError = e.Message
            out.ErrorToken(e.Number, e.Severity, e.Message)
            Return False
        End Try
    End Function

    Private Sub RunStatement(st As Statement, pars As IDictionary(Of String, Object), out As Tok, doneToken As Integer)
        Select Case st.Kind
            Case "SET" ' SET LANGUAGE, SET NOCOUNT … change nothing here
                out.Done(doneToken, 1, 0)
            Case "EXEC", "EXECUTE"
                Dim procName As String = Nothing
                Dim args = Translate.ParseExec(st, pars, procName)
                Dim res = CallProc(procName, args)
                WriteSets(res, out)
                out.ReturnStatus(res.Status)
                out.Done(&HFE, 1, 0)
            Case Else
                Dim vars As New List(Of String)
                Dim sql = Translate.Render(st, pars, Me, vars)
                If sql.Contains("sys_databases") Then FillDatabaseList()
                Using cmd As New SqliteCommand(sql, Conn)
                    For Each v In vars
                        If pars Is Nothing OrElse Not pars.ContainsKey(v) Then Throw New SqlError(137, "Must declare the scalar variable """ & v & """.", 15)
                        cmd.Parameters.AddWithValue(v, ToSqlite(pars(v)))
                    Next
                    If {"INSERT", "UPDATE", "DELETE"}.Contains(st.Kind) Then
                        out.Done(doneToken, &H11, cmd.ExecuteNonQuery())
                    Else
                        Using r = cmd.ExecuteReader()
                            If r.FieldCount > 0 Then
                                Dim rs = ReadResult(r)
                                out.Result(rs)
                                out.Done(doneToken, &H11, rs.Rows.Count)
                            Else
                                out.Done(doneToken, 1, 0)
                            End If
                        End Using
                    End If
                End Using
                If {"CREATE", "ALTER", "DROP"}.Contains(st.Kind) Then TextCols = Nothing
        End Select
    End Sub

    ''' <summary>sys.databases: master and the databases of the data folder.</summary>
    Private Sub FillDatabaseList()
        Exec("CREATE TEMP TABLE IF NOT EXISTS sys_databases (name nvarchar(128) COLLATE NOCASE, database_id int)")
        Exec("DELETE FROM sys_databases")
        Exec("INSERT INTO sys_databases VALUES ('master', 1)")
        Dim id = 5
        For Each f In Databases.Files()
            Exec("INSERT INTO sys_databases VALUES (@p1, @p2)", IO.Path.GetFileNameWithoutExtension(f), id)
            id += 1
        Next
    End Sub

    Public Sub WriteSets(res As ProcResult, out As Tok)
        For Each rs In res.Sets
            out.Result(rs)
            out.Done(&HFF, &H11, rs.Rows.Count)
        Next
    End Sub

    Public Function CallProc(procName As String, args As Dictionary(Of String, Object)) As ProcResult
        Select Case procName.Split("."c).Last().Trim("["c, "]"c).ToLowerInvariant()
            Case "spidentyfikator" : Return Procedures.Identyfikator(Me, args)
            Case "spsub_cenypoziom_12" : Return Procedures.CenaZakupu(Me, args)
            Case "spxtwewid_select" : Return Procedures.TwEwidSelect(Me, args)
            Case Else : Throw New SqlError(2812, "Could not find stored procedure '" & procName & "'.")
        End Select
    End Function

    ''' <summary>Reads all rows; a column's type comes from its declared type, else from its values.</summary>
    Public Shared Function ReadResult(r As SqliteDataReader) As ResultSet
        Dim rs As New ResultSet, n = r.FieldCount
        For i = 0 To n - 1
            rs.Names.Add(r.GetName(i))
        Next
        While r.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                row(i) = r.GetValue(i)
            Next
            rs.Rows.Add(row)
        End While
        For i = 0 To n - 1
            Dim declared = r.GetDataTypeName(i).ToLowerInvariant().Split("("c)(0).Trim()
            rs.Types.Add(If(declared = "", Infer(rs, i), FromDeclared(declared)))
        Next
        Return rs
    End Function

    Private Shared Function FromDeclared(d As String) As CT
        Select Case d
            Case "int", "integer", "smallint", "tinyint" : Return CT.Int
            Case "bigint" : Return CT.BigInt
            Case "bit" : Return CT.Bit
            Case "money", "smallmoney", "decimal", "numeric" : Return CT.Money
            Case "float", "real", "double" : Return CT.Float
            Case "datetime", "smalldatetime", "date", "datetime2" : Return CT.DateTime
            Case Else : Return CT.Text
        End Select
    End Function

    ''' <summary>An expression column: whole numbers give int (bigint when large), fractions float,
    ''' text that reads as a date and time (GETDATE()) datetime, other text nvarchar; only NULLs give int.</summary>
    Private Shared Function Infer(rs As ResultSet, i As Integer) As CT
        Dim result As CT = CT.Int, seen = False
        For Each row In rs.Rows
            Dim v = row(i), t As CT
            If IsDBNull(v) Then Continue For
            If TypeOf v Is String Then
                t = If(DateText.IsMatch(CStr(v)), CT.DateTime, CT.Text)
                If t = CT.DateTime Then row(i) = DateTime.Parse(CStr(v), CultureInfo.InvariantCulture)
            ElseIf TypeOf v Is Double OrElse TypeOf v Is Single Then
                t = CT.Float
            ElseIf TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then
                t = CT.BigInt
            Else
                t = If(TypeOf v Is DateTime, CT.DateTime, If(TypeOf v Is Boolean, CT.Bit, If(TypeOf v Is Decimal, CT.Money, CT.Int)))
            End If
            If Not seen Then
                result = t
                seen = True
            ElseIf t <> result Then
                Dim numeric = {CT.Int, CT.BigInt, CT.Money, CT.Float}
                result = If(numeric.Contains(t) AndAlso numeric.Contains(result), CType(Math.Max(CInt(t), CInt(result)), CT), CT.Text)
            End If
        Next
        Return result
    End Function

    ''' <summary>SQLite's complaints in SQL Server's numbers, where the code may look at them.</summary>
    Public Shared Function AsSqlError(ex As Exception) As SqlError
        If TypeOf ex Is SqlError Then Return CType(ex, SqlError)
        If TypeOf ex IsNot SqliteException Then Return New SqlError(50000, "SQL Server stand-in: " & ex.Message)
        Dim msg = ex.Message.Split(ChrW(10)).Last().Trim()
        Dim m = Regex.Match(msg, "^no such (table|column): (.*)$")
        If m.Success Then Return New SqlError(If(m.Groups(1).Value = "table", 208, 207), "Invalid " & If(m.Groups(1).Value = "table", "object", "column") & " name '" & m.Groups(2).Value & "'.")
        m = Regex.Match(msg, "^table (\S+) already exists")
        If m.Success Then Return New SqlError(2714, "There is already an object named '" & m.Groups(1).Value & "' in the database.")
        If msg.StartsWith("UNIQUE constraint failed") Then Return New SqlError(2627, "Violation of PRIMARY KEY constraint. Cannot insert duplicate key (" & msg & ").", 14)
        If msg.Contains("syntax error") Then Return New SqlError(102, "Incorrect syntax (SQLite: " & msg & ").", 15)
        Return New SqlError(50000, "SQLite: " & msg)
    End Function
End Class
