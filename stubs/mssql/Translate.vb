' Stand-in for Microsoft SQL Server, used because SQL Server cannot run on this machine.
' T-SQL to SQLite, only as far as the program's statements need: a batch is cut into statements,
' and each statement's tokens are written out again in SQLite's dialect.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A token: Kind w(hite space), s(tring literal, N dropped), i(dentifier), v(ariable @x), n(umber), p(unctuation).</summary>
Public Class Tk
    Public Kind As Char
    Public Text As String
    Public Quoted As Boolean ' [name] or "name"
    Public ReadOnly Property Upper As String
        Get
            Return If(Kind = "i"c, Text.ToUpperInvariant(), Text)
        End Get
    End Property
End Class

Public Class Statement
    Public Toks As New List(Of Tk)
    Public Kind As String = "" ' first keyword, upper case
    ''' <summary>The tokens that are not white space.</summary>
    Public ReadOnly Property Sig As List(Of Tk)
        Get
            Return Toks.Where(Function(t) t.Kind <> "w"c).ToList()
        End Get
    End Property
End Class

Public Module Translate
    ' if exists (select * from sysobjects where id = object_id('T') and xtype = 'U') drop table T, and
    ' if not exists (…) create table T
    Private ReadOnly DropIfExists As New Regex("if\s+(not\s+)?exists\s*\(\s*select\s+\*\s+from\s+(\[?dbo\]?\.)?\[?sysobjects\]?\s+where\s+id\s*=\s*object_id\s*\(\s*N?'[^']*'\s*\)\s+and\s+\[?xtype\]?\s*=\s*N?'U'\s*\)\s*(drop|create)\s+table\s+", RegexOptions.IgnoreCase)
    Private ReadOnly AddPrimaryKey As New Regex("^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+CONSTRAINT\s+(\S+)\s+(?:PRIMARY\s+KEY|UNIQUE)\s*(?:NONCLUSTERED|CLUSTERED)?\s*\(([^)]*)\)", RegexOptions.IgnoreCase)
    Private ReadOnly OnPrimary As New Regex("\bON\s+PRIMARY\b", RegexOptions.IgnoreCase)
    Private ReadOnly TextType As New Regex("\b(n?varchar|n?char|n?text)\b(\s*\(\s*(\d+|max)\s*\))?", RegexOptions.IgnoreCase)
    Private ReadOnly SimpleName As New Regex("^[A-Za-z_][A-Za-z0-9_]*$")
    Private ReadOnly Procedural As String() = {"DECLARE", "IF", "BEGIN", "END", "WHILE", "PRINT", "RETURN", "GOTO", "USE", "BREAK", "CONTINUE"}
    Private ReadOnly Starters As String() = {"INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "EXEC", "EXECUTE", "COMMIT", "ROLLBACK"}

    Public Function Lex(sql As String) As List(Of Tk)
        Dim r As New List(Of Tk), i = 0, n = sql.Length
        Dim add = Sub(kind As Char, text As String, quoted As Boolean) r.Add(New Tk With {.Kind = kind, .Text = text, .Quoted = quoted})
        Dim wordChar = Function(c As Char) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c
        While i < n
            Dim c = sql(i), nx = If(i + 1 < n, sql(i + 1), ChrW(0)), j = i + 1
            If Char.IsWhiteSpace(c) Then
                While j < n AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
                add("w"c, sql.Substring(i, j - i), False)
            ElseIf c = "-"c AndAlso nx = "-"c Then
                j = sql.IndexOf(ChrW(10), i) : If j < 0 Then j = n
                add("w"c, " ", False)
            ElseIf c = "/"c AndAlso nx = "*"c Then
                j = sql.IndexOf("*/", i + 2) : j = If(j < 0, n, j + 2)
                add("w"c, " ", False)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso nx = "'"c AndAlso (i = 0 OrElse Not wordChar(sql(i - 1)))) Then
                Dim start = If(c = "'"c, i, i + 1)
                j = start + 1
                Do While j < n
                    If sql(j) = "'"c Then
                        If j + 1 < n AndAlso sql(j + 1) = "'"c Then j += 1 Else Exit Do
                    End If
                    j += 1
                Loop
                j = Math.Min(j + 1, n)
                add("s"c, sql.Substring(start, j - start), False)
            ElseIf c = "["c OrElse c = """"c Then
                j = sql.IndexOf(If(c = "["c, "]"c, """"c), i + 1) : If j < 0 Then j = n - 1
                add("i"c, sql.Substring(i + 1, j - i - 1), True)
                j += 1
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While j < n AndAlso wordChar(sql(j)) : j += 1 : End While
                add(If(c = "@"c, "v"c, "i"c), sql.Substring(i, j - i), False)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nx)) Then
                While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                add("n"c, sql.Substring(i, j - i), False)
            ElseIf {"<=", ">=", "<>", "!=", "!<", "!>", "||"}.Contains(c & nx) Then
                add("p"c, c & nx, False)
                j += 1
            Else
                add("p"c, c.ToString(), False)
            End If
            i = j
        End While
        Return r
    End Function

    ''' <summary>Cuts a batch into statements: at ';' or at a keyword that starts a statement outside parentheses.</summary>
    Public Function Split(sql As String) As List(Of Statement)
        Dim list As New List(Of Statement), cur As New Statement
        Dim depth = 0, caseDepth = 0, prev = ""
        Dim flush = Sub()
                        If cur.Sig.Count > 0 Then list.Add(cur)
                        cur = New Statement
                    End Sub
        For Each t In Lex(DropIfExists.Replace(sql, Function(m) m.Groups(3).Value.ToUpper() & " TABLE IF " & m.Groups(1).Value.ToUpper() & "EXISTS "))
            If t.Kind = "p"c AndAlso t.Text = ";" AndAlso depth = 0 Then flush() : Continue For
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            Dim u = t.Upper
            If t.Kind = "i"c AndAlso Not t.Quoted Then
                If u = "CASE" Then caseDepth += 1
                If depth = 0 AndAlso cur.Kind <> "" AndAlso StartsStatement(u, cur.Kind, prev, caseDepth) Then flush()
                If u = "END" AndAlso caseDepth > 0 Then caseDepth -= 1
            End If
            If cur.Kind = "" AndAlso t.Kind <> "w"c Then cur.Kind = u
            cur.Toks.Add(t)
            If t.Kind <> "w"c Then prev = u
        Next
        flush()
        Return list
    End Function

    Private Function StartsStatement(u As String, kind As String, prev As String, caseDepth As Integer) As Boolean
        Select Case u
            Case "SELECT" : Return Not {"UNION", "ALL", "EXCEPT", "INTERSECT"}.Contains(prev) AndAlso kind <> "INSERT" AndAlso kind <> "CREATE" AndAlso kind <> "WITH"
            Case "SET" : Return kind <> "UPDATE"
            Case "IF" : Return prev <> "TABLE" AndAlso prev <> "INDEX"
            Case "END" : Return caseDepth = 0
            Case Else : Return Starters.Contains(u) OrElse Procedural.Contains(u)
        End Select
    End Function

    ''' <summary>Procedural T-SQL is not translated: the whole batch is refused before anything runs.</summary>
    Public Sub CheckSupported(list As List(Of Statement))
        For Each st In list
            Dim what = If(Procedural.Contains(st.Kind), st.Kind, Nothing)
            If what Is Nothing AndAlso {"INSERT", "UPDATE", "DELETE"}.Contains(st.Kind) AndAlso st.Sig.Any(Function(t) t.Upper = "OUTPUT") Then what = "OUTPUT"
            If what IsNot Nothing Then Throw New SqlError(50000, "The SQL Server stand-in does not translate procedural T-SQL (" & what & ").")
        Next
    End Sub

    ''' <summary>One statement in SQLite's dialect; the @variables it uses are added to vars.</summary>
    Public Function Render(st As Statement, pars As IDictionary(Of String, Object), db As Engine, vars As List(Of String)) As String
        Dim t = st.Sig, sb As New StringBuilder, limit As String = Nothing
        Dim ddl = st.Kind = "CREATE" OrElse st.Kind = "ALTER"
        Dim isText = Function(k As Integer) As Boolean
                         If k < 0 OrElse k >= t.Count Then Return False
                         If t(k).Kind = "s"c Then Return True
                         If t(k).Kind = "v"c Then Return pars IsNot Nothing AndAlso pars.ContainsKey(t(k).Text) AndAlso TypeOf pars(t(k).Text) Is String
                         If t(k).Kind = "i"c AndAlso k + 2 < t.Count AndAlso t(k + 1).Text = "." Then k += 2 ' alias.column
                         Return t(k).Kind = "i"c AndAlso db.TextColumns.Contains(t(k).Text.ToLowerInvariant())
                     End Function
        Dim i = 0
        While i < t.Count
            Dim k = t(i), u = k.Upper, nextText = If(i + 1 < t.Count, t(i + 1).Text, "")
            Dim text = k.Text
            Select Case k.Kind
                Case "i"c
                    If u = "DBO" AndAlso nextText = "." Then
                        i += 2 : Continue While
                    ElseIf u = "SYS" AndAlso nextText = "." AndAlso i + 2 < t.Count AndAlso t(i + 2).Upper = "DATABASES" Then
                        text = "sys_databases" : i += 2
                    ElseIf u = "ISNULL" Then
                        text = "IFNULL"
                    ElseIf u = "LEN" Then
                        ' SQL Server's LEN ignores trailing spaces but SQLite's LENGTH counts
                        ' them, so for 'ab ' LEN gives 2 and this translation gives 3.
                        text = "LENGTH"
                    ElseIf u = "GETDATE" AndAlso nextText = "(" AndAlso i + 2 < t.Count AndAlso t(i + 2).Text = ")" Then
                        ' The result is local time as text to the whole second, while GETDATE
                        ' returns a datetime with milliseconds.
                        text = "datetime('now','localtime')" : i += 2
                    ElseIf u = "TOP" AndAlso Not k.Quoted Then
                        Dim paren = nextText = "("
                        ' Only one token is taken as the count, so TOP (@n + 1), TOP 10 PERCENT or
                        ' WITH TIES lose their SQL Server meaning.
                        limit = t(i + If(paren, 2, 1)).Text
                        i += If(paren, 4, 2) : Continue While
                    ElseIf k.Quoted AndAlso Not SimpleName.IsMatch(text) Then
                        text = """" & text & """"
                    End If
                Case "s"c
                    ' An explicit collation on the literal makes any compare with it ignore case, also
                    ' when the other side is an expression such as REPLACE(LTRIM(RTRIM(col)),' ','').
                    If Not ddl AndAlso (i = 0 OrElse t(i - 1).Upper <> "AS") Then text &= " COLLATE NOCASE"
                Case "v"c
                    If Not vars.Contains(text) Then vars.Add(text)
                    If isText(i) Then text &= " COLLATE NOCASE"
                Case "p"c
                    If text = "+" AndAlso (isText(i - 1) OrElse isText(i + 1)) Then text = "||"
            End Select
            sb.Append(text).Append(" ")
            i += 1
        End While
        Dim s = sb.ToString()
        If limit IsNot Nothing Then s &= "LIMIT " & limit
        If ddl Then
            ' A primary key becomes a plain unique index, so unlike SQL Server its columns still
            ' take NULL, and SQLite lets several rows hold NULL there.
            s = OnPrimary.Replace(AddPrimaryKey.Replace(s, "CREATE UNIQUE INDEX $2 ON $1 ($3)"), "")
            If st.Kind = "CREATE" Then s = TextType.Replace(s, "$0 COLLATE NOCASE")
        End If
        Return s
    End Function

    ''' <summary>EXEC [dbo.]proc @a = value, @b = value: the name and the arguments (by name, with @).</summary>
    Public Function ParseExec(st As Statement, pars As IDictionary(Of String, Object), ByRef name As String) As Dictionary(Of String, Object)
        Dim t = st.Sig, i = 1
        name = ""
        While i < t.Count AndAlso (t(i).Kind = "i"c OrElse t(i).Text = ".")
            name &= t(i).Text
            i += 1
        End While
        Dim args As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        While i < t.Count
            If t(i).Kind <> "v"c OrElse i + 2 >= t.Count OrElse t(i + 1).Text <> "=" Then Throw New SqlError(102, "Incorrect syntax near '" & t(i).Text & "' (the stand-in takes EXEC with named arguments).", 15)
            Dim argName = t(i).Text, v = t(i + 2), value As Object
            i += 3
            Dim negative = v.Text = "-"
            If negative Then v = t(i) : i += 1
            Select Case v.Kind
                Case "s"c : value = v.Text.Substring(1, v.Text.Length - 2).Replace("''", "'")
                ' A literal with a decimal point becomes a Double, while SQL Server reads it as an
                ' exact numeric.
                Case "n"c : value = If(v.Text.Contains("."), CObj(Double.Parse(v.Text, CultureInfo.InvariantCulture)), Long.Parse(v.Text))
                Case "v"c : value = If(pars IsNot Nothing AndAlso pars.ContainsKey(v.Text), pars(v.Text), Nothing)
                ' Any other token, DEFAULT included, passes NULL, while SQL Server uses the
                ' parameter's own default for DEFAULT.
                Case Else : value = Nothing ' NULL
            End Select
            If negative Then value = -value
            args(argName) = value
            If i < t.Count AndAlso t(i).Upper = "OUTPUT" Then i += 1
            If i < t.Count AndAlso t(i).Text = "," Then i += 1
        End While
        Return args
    End Function
End Module
