' Stand-in for Microsoft SQL Server, used because SQL Server cannot run on this machine.
' The TDS side: packets, the tokens that System.Data.SqlClient reads, and one Session per client.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>Column and parameter types as they go over the wire.</summary>
Public Enum CT
    Int
    BigInt
    Bit
    Money
    Float
    DateTime
    Text
End Enum

Public Class ResultSet
    Public Names As New List(Of String)
    Public Types As New List(Of CT)
    Public Rows As New List(Of Object())
End Class

''' <summary>An error that reaches the client as an ERROR token (SqlException there).</summary>
Public Class SqlError
    Inherits Exception
    Public Number As Integer
    Public Severity As Integer
    Public Sub New(number As Integer, message As String, Optional severity As Integer = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

''' <summary>Writes a token stream: little-endian numbers, UTF-16 text.</summary>
Public Class Tok
    Private ReadOnly Ms As New MemoryStream
    Private ReadOnly W As New BinaryWriter(Ms)
    ''' <summary>Polish_CI_AS: LCID 0x415, ignore case, kana and width. Varchar parameters come in its code page, 1250.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H15, &H4, &HD0, 0, 0}
    Public Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1250)

    Public Sub B(v As Integer)
        W.Write(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        W.Write(CUShort(v And &HFFFF))
    End Sub
    Public Sub I32(v As Integer)
        W.Write(v)
    End Sub
    Public Sub I64(v As Long)
        W.Write(v)
    End Sub
    Public Sub Raw(bytes As Byte())
        W.Write(bytes)
    End Sub
    Public Sub BVarChar(s As String)
        B(s.Length)
        Raw(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Function ToArray() As Byte()
        W.Flush()
        Return Ms.ToArray()
    End Function

    Private Sub WithLength(token As Integer, body As Tok)
        Dim bytes = body.ToArray()
        B(token)
        U16(bytes.Length)
        Raw(bytes)
    End Sub
    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Dim t As New Tok
        t.B(type)
        t.BVarChar(newValue)
        t.BVarChar(oldValue)
        WithLength(&HE3, t)
    End Sub
    Public Sub EnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim t As New Tok
        t.B(type)
        t.B(newValue.Length)
        t.Raw(newValue)
        t.B(oldValue.Length)
        t.Raw(oldValue)
        WithLength(&HE3, t)
    End Sub
    Public Sub ErrorToken(number As Integer, severity As Integer, text As String)
        Dim t As New Tok
        t.I32(number)
        t.B(1)
        t.B(severity)
        t.U16(text.Length)
        t.Raw(Encoding.Unicode.GetBytes(text))
        t.BVarChar("MSSQL-STANDIN")
        t.BVarChar("")
        t.I32(1)
        WithLength(&HAA, t)
    End Sub
    Public Sub LoginAck()
        Dim t As New Tok
        t.B(1)
        t.Raw(New Byte() {&H74, 0, 0, 4}) ' TDS 7.4, high byte first
        t.BVarChar("Microsoft SQL Server")
        t.Raw(New Byte() {16, 0, 3, &HE8}) ' 16.0.1000
        WithLength(&HAD, t)
    End Sub
    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF). Status: 1 more, 2 error, 0x10 count, 0x20 attention.</summary>
    Public Sub Done(token As Integer, status As Integer, count As Long)
        B(token)
        U16(status)
        ' The current-command field is always 0, where SQL Server puts the kind of statement that
        ' the DONE token ends.
        U16(0)
        I64(count)
    End Sub
    Public Sub ReturnStatus(v As Integer)
        B(&H79)
        I32(v)
    End Sub
    Public Sub ReturnValue(ordinal As Integer, name As String, type As CT, v As Object)
        B(&HAC)
        U16(ordinal)
        BVarChar(name)
        B(1)
        I32(0)
        U16(1)
        TypeInfo(type)
        Value(type, v)
    End Sub
    Public Sub Result(rs As ResultSet)
        B(&H81)
        U16(rs.Names.Count)
        For i = 0 To rs.Names.Count - 1
            I32(0)
            U16(1) ' nullable
            TypeInfo(rs.Types(i))
            BVarChar(rs.Names(i))
        Next
        For Each row In rs.Rows
            B(&HD1)
            For i = 0 To row.Length - 1
                Value(rs.Types(i), row(i))
            Next
        Next
    End Sub

    Private Sub TypeInfo(t As CT)
        Select Case t
            Case CT.Int : B(&H26) : B(4)
            Case CT.BigInt : B(&H26) : B(8)
            Case CT.Bit : B(&H68) : B(1)
            Case CT.Money : B(&H6E) : B(8)
            Case CT.Float : B(&H6D) : B(8)
            Case CT.DateTime : B(&H6F) : B(8)
            ' Every text type goes out as nvarchar(max) in Polish_CI_AS, whatever its declared
            ' length, while SQL Server reports each column's own type, length and collation.
            Case Else : B(&HE7) : U16(&HFFFF) : Raw(Collation) ' nvarchar(max)
        End Select
    End Sub

    Private Sub Value(t As CT, v As Object)
        If v Is Nothing OrElse IsDBNull(v) Then
            If t = CT.Text Then I64(-1) Else B(0)
            Return
        End If
        Select Case t
            Case CT.Int : B(4) : I32(CInt(v))
            Case CT.BigInt : B(8) : I64(CLng(v))
            Case CT.Bit : B(1) : B(If(CBool(v), 1, 0))
            Case CT.Money
                Dim m = CLng(Math.Round(CDec(v) * 10000D))
                B(8) : I32(CInt(m >> 32)) : W.Write(CUInt(m And &HFFFFFFFFL))
            Case CT.Float : B(8) : W.Write(CDbl(v))
            Case CT.DateTime
                Dim d = CDate(v)
                B(8) : I32((d.Date - #1/1/1900#).Days) : I32(CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
            Case Else ' PLP: total length, one chunk, terminator
                Dim bytes = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
                I64(bytes.Length)
                If bytes.Length > 0 Then I32(bytes.Length) : Raw(bytes)
                I32(0)
        End Select
    End Sub
End Class

''' <summary>A parameter of an RPC request.</summary>
Public Class RpcParam
    Public Name As String
    Public Output As Boolean
    Public Type As CT
    Public Value As Object

    Public Shared Function Read(m As Byte(), ByRef p As Integer) As RpcParam
        Dim r As New RpcParam
        Dim nameLen = m(p)
        r.Name = Encoding.Unicode.GetString(m, p + 1, nameLen * 2)
        p += 1 + nameLen * 2
        r.Output = (m(p) And 1) <> 0
        Dim t = m(p + 1)
        p += 2
        Select Case t
            Case &H26, &H68, &H6D, &H6E, &H6F ' INTN, BITN, FLTN, MONEYN, DATETIMN
                Dim max = m(p), n = m(p + 1)
                p += 2
                r.Type = If(t = &H26, If(max = 8, CT.BigInt, CT.Int), If(t = &H68, CT.Bit, If(t = &H6D, CT.Float, If(t = &H6E, CT.Money, CT.DateTime))))
                If n > 0 Then r.Value = Fixed(t, m, p, n)
                p += n
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                Dim scale = m(p + 2), n = m(p + 3)
                p += 4
                ' Decimal and numeric parameters are kept as money, so an output value goes back
                ' as money with four decimals, while SQL Server returns it in its declared
                ' precision and scale.
                r.Type = CT.Money
                If n > 0 Then
                    Dim mag As Decimal = 0
                    For i = n - 1 To 1 Step -1
                        mag = mag * 256D + m(p + i)
                    Next
                    r.Value = If(m(p) = 1, 1D, -1D) * mag / CDec(Math.Pow(10, scale))
                End If
                p += n
            Case &HE7, &HEF, &HA7, &HAF ' nvarchar, nchar, varchar, char
                Dim max = BitConverter.ToUInt16(m, p)
                p += 7
                r.Type = CT.Text
                Dim bytes As Byte() = Nothing
                If max = &HFFFF Then
                    bytes = Plp(m, p)
                Else
                    Dim n = BitConverter.ToUInt16(m, p)
                    p += 2
                    If n <> &HFFFF Then bytes = Slice(m, p, n) : p += n
                End If
                If bytes IsNot Nothing Then r.Value = If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Tok.Ansi).GetString(bytes)
            Case &H63, &H23 ' ntext, text
                p += 9
                Dim n = BitConverter.ToInt32(m, p)
                p += 4
                r.Type = CT.Text
                If n >= 0 Then r.Value = If(t = &H63, Encoding.Unicode, Tok.Ansi).GetString(m, p, n) : p += n
            Case Else
                ' Types such as uniqueidentifier, varbinary, date or table-valued parameters stop
                ' here with this error, while SQL Server accepts them.
                Throw New SqlError(8016, "The SQL Server stand-in does not take parameters of TDS type 0x" & Hex(t) & ".")
        End Select
        Return r
    End Function

    Private Shared Function Fixed(t As Byte, m As Byte(), p As Integer, n As Integer) As Object
        Select Case t
            Case &H26 : Return If(n = 1, CObj(m(p)), If(n = 2, BitConverter.ToInt16(m, p), If(n = 4, CObj(BitConverter.ToInt32(m, p)), BitConverter.ToInt64(m, p))))
            Case &H68 : Return m(p) <> 0
            Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(m, p)), BitConverter.ToDouble(m, p))
            Case &H6E : Return If(n = 4, BitConverter.ToInt32(m, p), (CLng(BitConverter.ToInt32(m, p)) << 32) Or BitConverter.ToUInt32(m, p + 4)) / 10000D
            Case Else
                If n = 4 Then Return #1/1/1900#.AddDays(BitConverter.ToUInt16(m, p)).AddMinutes(BitConverter.ToUInt16(m, p + 2))
                Return #1/1/1900#.AddDays(BitConverter.ToInt32(m, p)).AddMilliseconds(BitConverter.ToUInt32(m, p + 4) / 0.3)
        End Select
    End Function

    Private Shared Function Plp(m As Byte(), ByRef p As Integer) As Byte()
        Dim total = BitConverter.ToUInt64(m, p)
        p += 8
        If total = UInt64.MaxValue Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = BitConverter.ToInt32(m, p)
            p += 4
            If n = 0 Then Return ms.ToArray()
            ms.Write(m, p, n)
            p += n
        Loop
    End Function

    Private Shared Function Slice(m As Byte(), p As Integer, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(m, p, b, 0, n)
        Return b
    End Function
End Class

''' <summary>One client connection: PRELOGIN, LOGIN7, then batches, RPCs, transaction requests, attention.</summary>
Public Class Session
    Private ReadOnly Client As TcpClient
    Private ReadOnly Net As NetworkStream
    Private PacketSize As Integer = 4096
    Private Db As Engine
    Private TranId As Long

    Public Sub New(client As TcpClient)
        Me.Client = client
        Net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type, status As Byte
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ' RESETCONNECTION (a pooled connection taken again): an open transaction is rolled back.
                If (status And 8) <> 0 AndAlso Db IsNot Nothing AndAlso Db.InTran Then Db.Exec("ROLLBACK") : Db.InTran = False
                Dim out As New Tok
                Select Case type
                    Case &H12 : Send(PreloginReply()) : Continue Do
                    Case &H10 : If Not Login(msg, out) Then Send(out.ToArray()) : Exit Do
                    Case 1 : Batch(msg, out)
                    Case 3 : Rpc(msg, out)
                    Case &HE : Transaction(msg, out)
                    Case 6 : out.Done(&HFD, &H20, 0) ' attention (the client sends it after the reply came): acknowledged
                    Case Else
                        out.ErrorToken(50000, 16, "The SQL Server stand-in does not take TDS messages of type " & type & ".")
                        out.Done(&HFD, 2, 0)
                End Select
                Send(out.ToArray())
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If Db IsNot Nothing Then Db.Close()
            Client.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream, header(7) As Byte
        Do
            If Not ReadFull(header) Then Return Nothing
            If ms.Length = 0 Then type = header(0) : status = header(1)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFull(body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte()) As Boolean
        Dim got = 0
        While got < buf.Length
            Dim n = Net.Read(buf, got, buf.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (type 4) cut into packets of the negotiated size.</summary>
    Private Sub Send(data As Byte())
        Dim pos = 0, id = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            ' Bytes 4 and 5 hold the SPID and are always 0 here, where SQL Server sends the
            ' session's id.
            Dim header() As Byte = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(id And &HFF), 0}
            Net.Write(header, 0, 8)
            Net.Write(data, pos, n)
            pos += n
            id += 1
            If last Then Exit Do
        Loop
    End Sub

    ''' <summary>VERSION, ENCRYPTION = not supported, INSTOPT, THREADID, MARS off.</summary>
    Private Shared Function PreloginReply() As Byte()
        Dim options As Byte()() = {New Byte() {16, 0, 3, &HE8, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim head As New List(Of Byte), data As New List(Of Byte)
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            head.AddRange(New Byte() {CByte(i), CByte(offset >> 8), CByte(offset And &HFF), 0, CByte(options(i).Length)})
            data.AddRange(options(i))
            offset += options(i).Length
        Next
        head.Add(&HFF)
        head.AddRange(data)
        Return head.ToArray()
    End Function

    Private Function Login(m As Byte(), out As Tok) As Boolean
        Dim field = Function(at As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2)
        ' The password is never read and any user name gets in, while SQL Server checks both and
        ' answers error 18456 when they do not match.
        Dim user = field(40), dbName = field(68), file As String = Nothing
        If dbName <> "" Then
            file = Databases.Find(dbName)
            If file Is Nothing Then
                out.ErrorToken(4060, 11, "Cannot open database """ & dbName & """ requested by the login. The login failed.")
                out.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
                out.Done(&HFD, 2, 0)
                Return False
            End If
        End If
        Db = New Engine(file)
        Dim size = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(m, 8)))
        out.EnvChange(1, Db.Name, "master")
        out.EnvChangeBytes(7, Tok.Collation, New Byte() {})
        out.LoginAck()
        out.EnvChange(4, size.ToString(), PacketSize.ToString())
        out.Done(&HFD, 0, 0)
        PacketSize = size
        Return True
    End Function

    ''' <summary>Skips ALL_HEADERS (its first 4 bytes hold its length).</summary>
    Private Shared Function AfterHeaders(m As Byte()) As Integer
        Return BitConverter.ToInt32(m, 0)
    End Function

    Private Sub Batch(m As Byte(), out As Tok)
        Dim p = AfterHeaders(m)
        Dim ok = Db.RunBatch(Encoding.Unicode.GetString(m, p, m.Length - p), Nothing, out, &HFD)
        out.Done(&HFD, If(ok, 0, 2), 0)
    End Sub

    Private Sub Rpc(m As Byte(), out As Tok)
        Dim p = AfterHeaders(m), name As String
        Dim nameLen As Integer = BitConverter.ToUInt16(m, p)
        If nameLen = &HFFFF Then
            name = If(BitConverter.ToUInt16(m, p + 2) = 10, "sp_executesql", "procid " & BitConverter.ToUInt16(m, p + 2))
            p += 4
        Else
            name = Encoding.Unicode.GetString(m, p + 2, nameLen * 2)
            p += 2 + nameLen * 2
        End If
        p += 2 ' option flags
        Dim ok = True
        Try
            Dim pars As New List(Of RpcParam)
            While p < m.Length AndAlso m(p) <> &HFF AndAlso m(p) <> &H80
                pars.Add(RpcParam.Read(m, p))
            End While
            Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            If name = "sp_executesql" Then
                For i = 2 To pars.Count - 1
                    args(pars(i).Name) = pars(i).Value
                Next
                ' Output parameters of sp_executesql are not sent back, while SQL Server returns a
                ' RETURNVALUE for each, and the declaration string in the second parameter is not
                ' read either.
                ok = Db.RunBatch(CStr(pars(0).Value), args, out, &HFF)
                out.ReturnStatus(If(ok, 0, 1))
            Else
                For Each par In pars
                    args(par.Name) = par.Value
                Next
                Dim res = Db.CallProc(name, args)
                Db.WriteSets(res, out)
                out.ReturnStatus(res.Status)
                For i = 0 To pars.Count - 1
                    If pars(i).Output Then out.ReturnValue(i, pars(i).Name, pars(i).Type, If(res.Outputs.ContainsKey(pars(i).Name), res.Outputs(pars(i).Name), pars(i).Value))
                Next
            End If
        Catch ex As Exception
            Dim e = Engine.AsSqlError(ex)
            out.ErrorToken(e.Number, e.Severity, e.Message)
            ok = False
        End Try
        out.Done(&HFE, If(ok, 0, 2), 0)
    End Sub

    ''' <summary>Transaction manager request: 5 begin, 7 commit, 8 rollback; the descriptor goes back in ENVCHANGE 8/9/10.</summary>
    Private Sub Transaction(m As Byte(), out As Tok)
        Dim request = BitConverter.ToUInt16(m, AfterHeaders(m))
        Try
            Select Case request
                Case 5
                    ' The isolation level and the name in the begin request are ignored, and every
                    ' transaction starts with SQLite's BEGIN IMMEDIATE.
                    Db.Exec("BEGIN IMMEDIATE")
                    Db.InTran = True
                    TranId += 1
                    out.EnvChangeBytes(8, BitConverter.GetBytes(TranId), New Byte() {})
                Case 7, 8
                    Db.Exec(If(request = 7, "COMMIT", "ROLLBACK"))
                    Db.InTran = False
                    out.EnvChangeBytes(If(request = 7, 9, 10), New Byte() {}, BitConverter.GetBytes(TranId))
                Case Else
                    ' Save-transaction and the other request types end here, while SQL Server
                    ' handles them.
                    Throw New SqlError(50000, "The SQL Server stand-in does not take transaction requests of type " & request & ".")
            End Select
            out.Done(&HFD, 0, 0)
        Catch ex As Exception
            Dim e = Engine.AsSqlError(ex)
            out.ErrorToken(e.Number, e.Severity, e.Message)
            out.Done(&HFD, 2, 0)
        End Try
    End Sub
End Class
