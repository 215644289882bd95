' Stand-in for Microsoft SQL Server, used because SQL Server cannot run on this machine.
' Start: mono MssqlStandIn.exe [--port 1433] [--data DIR]. Listens on 127.0.0.1 only; one SQLite
' file (NAME.db) per database in DIR; an empty DIR gets GT_DEMO.db made from seed.sql.
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Mono.Data.Sqlite

Module Program
    Sub Main(args As String())
        Dim port = 1433
        For i = 0 To args.Length - 2
            If args(i) = "--port" Then port = CInt(args(i + 1))
            If args(i) = "--data" Then Databases.DataDir = args(i + 1)
        Next
        SqliteFunction.RegisterFunction(GetType(NoCase))
        Directory.CreateDirectory(Databases.DataDir)
        Databases.EnsureDemo()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & port & ", data in " & Path.GetFullPath(Databases.DataDir))
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(AddressOf New Session(client).Run)
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module

Module Databases
    Public DataDir As String = "data"

    Public Function Files() As List(Of String)
        Return Directory.GetFiles(DataDir).Where(Function(f) Path.GetExtension(f).ToLowerInvariant() = ".db").OrderBy(Function(f) f).ToList()
    End Function

    ''' <summary>The file of a database, by name without case; Nothing when there is none.</summary>
    Public Function Find(name As String) As String
        Return Files().FirstOrDefault(Function(f) String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>A data folder without any database gets GT_DEMO from seed.sql (run through the same translation).</summary>
    Public Sub EnsureDemo()
        If Files().Count > 0 Then Return
        Dim seed = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.sql"))
        Dim tmp = Path.Combine(DataDir, "GT_DEMO.new")
        File.Delete(tmp)
        Dim db As New Engine(tmp)
        Try
            db.Exec("BEGIN")
            If Not db.RunBatch(seed, Nothing, New Tok(), &HFD) Then Throw New Exception("seed.sql: " & db.LastError)
            db.Exec("COMMIT")
        Finally
            db.Close()
        End Try
        File.Move(tmp, Path.Combine(DataDir, "GT_DEMO.db"))
    End Sub
End Module

''' <summary>Text compares ignore case (and trailing spaces) as the server's CI collation does, Polish letters too.</summary>
<SqliteFunction(Name:="NOCASE", FuncType:=FunctionType.Collation)>
Public Class NoCase
    Inherits SqliteFunction
    Public Overrides Function Compare(a As String, b As String) As Integer
        Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.InvariantCultureIgnoreCase)
    End Function
End Class
