' Stand-in for Microsoft SQL Server, used because SQL Server cannot run on this machine.
' The host's stored procedures that the program calls, doing their work on the data.
' Arguments come by name with their @ (from RPC parameters or from EXEC text).
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq

Public Module Procedures
    Private Function Arg(a As Dictionary(Of String, Object), name As String) As Object
        If Not a.ContainsKey(name) Then Throw New SqlError(201, "Procedure expects parameter '" & name & "', which was not supplied.")
        Return a(name)
    End Function

    ''' <summary>spIdentyfikator @nazwa, @liczba, @wynik OUTPUT: hands out @liczba identifiers for table @nazwa;
    ''' @wynik is the first of them and ins_ident.ido_wartosc moves on by @liczba.</summary>
    Public Function Identyfikator(db As Engine, a As Dictionary(Of String, Object)) As ProcResult
        Dim table = CStr(Arg(a, "@nazwa")), count = CInt(Arg(a, "@liczba"))
        Dim res As New ProcResult
        db.Exec("SAVEPOINT ident") ' the update takes the write lock before the read, so no two callers get the same ids
        Try
            If db.Exec("UPDATE ins_ident SET ido_wartosc = ido_wartosc + @p2 WHERE ido_nazwa = @p1", table, count) = 0 Then
                db.Exec("INSERT INTO ins_ident (ido_nazwa, ido_wartosc, ido_minIdValue) VALUES (@p1, 1 + @p2, 0)", table, count)
            End If
            res.Outputs("@wynik") = CInt(db.Query("SELECT ido_wartosc - @p2 FROM ins_ident WHERE ido_nazwa = @p1", table, count).Rows(0)(0))
            db.Exec("RELEASE ident")
        Catch
            db.Exec("ROLLBACK TO ident")
            db.Exec("RELEASE ident")
            Throw
        End Try
        Return res
    End Function

    ''' <summary>spSub_CenyPoziom_12 @TowId, @Cena OUTPUT: the product's purchase price (tw_Cena.tc_CenaNetto0), NULL without one.</summary>
    Public Function CenaZakupu(db As Engine, a As Dictionary(Of String, Object)) As ProcResult
        Dim res As New ProcResult
        Dim rows = db.Query("SELECT tc_CenaNetto0 FROM tw_Cena WHERE tc_IdTowar = @p1", Arg(a, "@TowId")).Rows
        res.Outputs("@Cena") = If(rows.Count > 0, rows(0)(0), DBNull.Value)
        Return res
    End Function

    ''' <summary>spxTwEwid_Select @search, @count, @magid, @stzero, @rezerw, @warand: the product search.
    ''' Unblocked products whose symbol or name holds all (@warand=1) or any of the words of @search,
    ''' best first (symbol starting with the text, then symbol holding it, then name starting with it),
    ''' at most @count (0: all). @stzero=0 leaves out goods (tw_Rodzaj=1) without stock in warehouse
    ''' @magid, less reservations when @rezerw=1.</summary>
    Public Function TwEwidSelect(db As Engine, a As Dictionary(Of String, Object)) As ProcResult
        Dim search = If(Arg(a, "@search"), "").ToString().Trim()
        Dim words = search.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim count = CInt(Arg(a, "@count")), allWords = CInt(Arg(a, "@warand")) = 1, zeroToo = CInt(Arg(a, "@stzero")) <> 0
        Dim rows = db.Query("SELECT tw_Id, tw_Symbol, tw_Nazwa, tw_Rodzaj, " &
                            "IFNULL((SELECT SUM(st_Stan - CASE WHEN @p2 = 1 THEN st_StanRez ELSE 0 END) FROM tw_Stan WHERE st_TowId = tw_Id AND st_MagId = @p1), 0) " &
                            "FROM tw__Towar WHERE tw_Zablokowany = 0", Arg(a, "@magid"), Arg(a, "@rezerw")).Rows
        Dim has = Function(text As String, word As String) CultureInfo.InvariantCulture.CompareInfo.IndexOf(text, word, CompareOptions.IgnoreCase) >= 0
        Dim starts = Function(text As String) CultureInfo.InvariantCulture.CompareInfo.IsPrefix(text, search, CompareOptions.IgnoreCase)
        Dim found = rows.Where(Function(r)
                                   Dim text = r(1).ToString() & " " & r(2).ToString()
                                   Dim hits = words.Where(Function(w) has(text, w)).Count()
                                   If Not If(allWords, hits = words.Length, hits > 0) Then Return False
                                   Return zeroToo OrElse CInt(r(3)) <> 1 OrElse CDbl(r(4)) > 0
                               End Function).
                         OrderBy(Function(r) If(starts(r(1).ToString()), 1, If(has(r(1).ToString(), search), 2, If(starts(r(2).ToString()), 3, 4)))).
                         ThenBy(Function(r) r(1).ToString(), StringComparer.InvariantCultureIgnoreCase).ToList()
        If count > 0 Then found = found.Take(count).ToList()
        Dim rs As New ResultSet
        rs.Names.AddRange({"tw_Id", "tw_Symbol", "tw_Nazwa", "tw_Desc", "Stan", "Rank"})
        rs.Types.AddRange({CT.Int, CT.Text, CT.Text, CT.Text, CT.Money, CT.Int})
        For i = 0 To found.Count - 1
            Dim r = found(i)
            rs.Rows.Add(New Object() {r(0), r(1), r(2), r(1).ToString() & " - " & r(2).ToString(), CDec(r(4)), i + 1})
        Next
        Dim res As New ProcResult
        res.Sets.Add(rs)
        Return res
    End Function
End Module
