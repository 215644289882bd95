' Wspolne_RALSAZA's public helpers: those on the demo company first, then the pure ones.
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml
Imports KonwerterASInsertGT.Wspolne_RALSAZA

''' <summary>
''' Every test in this class gets the connection from one shared BazaKlasy fixture. Rows a test
''' inserts stay in the demo company, so the asserts inside a test depend on the calls made before
''' them.
''' </summary>
Public Class WspolneTests
    Implements IClassFixture(Of BazaKlasy)
    Private ReadOnly Conn As SqlClient.SqlConnection

    Public Sub New(ByVal b As BazaKlasy)
        Conn = b.Conn
    End Sub

    <Fact>
    Public Sub PolaWlasne_ZalozenieIWyszukanie()
        ' The same one-element array goes to every call on the text, number, amount, date and flag
        ' fields, so all the lookups and inserts work on the same set.
        Dim fs = {1003}
        Assert.Equal("pwd_Tekst02", ZnajdzWolnePoleWlasne(Conn, PolaWlasneTypEnum.Tekst, fs)) ' 01 is seeded
        ' The name is absent before the insert. Afterwards it is found as a text field but not as
        ' a number field, so the existence check compares the type as well as the name.
        Assert.False(CzyIstniejePoleWlase(Conn, PolaWlasneTypEnum.Tekst, "Nr rejestracyjny", fs))
        Dim id = ZalozPoleWlasne(Conn, PolaWlasneTypEnum.Tekst, "Nr rejestracyjny", "faktur sprzedaży", fs, False, PominacPytanie:=True)
        ' Only a lower bound is asserted, because the exact id depends on the database's counter.
        Assert.True(id >= 100, "an id from ins_ident")
        Assert.True(CzyIstniejePoleWlase(Conn, PolaWlasneTypEnum.Tekst, "Nr rejestracyjny", fs))
        Assert.False(CzyIstniejePoleWlase(Conn, PolaWlasneTypEnum.Liczba, "Nr rejestracyjny", fs))
        ' The insert above took field 02, so the next free text field moves on to 03.
        Assert.Equal("pwd_Tekst03", ZnajdzWolnePoleWlasne(Conn, PolaWlasneTypEnum.Tekst, fs))
        ' Defaults of an amount, a date and a flag are written as SQL values; False is kept, not NULL.
        Dim wartosc As Object = Nothing
        ' The messages gathered by o while the block runs must stay empty, so none of the three
        ' inserts with defaults may raise one.
        Using o As New Okna()
            Assert.True(ZalozPoleWlasne(Conn, PolaWlasneTypEnum.Kwota, "Rabat", "", fs, False, PominacPytanie:=True, WartoscDomyslna:=12.5D) > 0)
            Assert.True(ZalozPoleWlasne(Conn, PolaWlasneTypEnum.Data, "Przegląd", "", fs, False, PominacPytanie:=True, WartoscDomyslna:=#3/5/2024#) > 0)
            Assert.True(ZalozPoleWlasne(Conn, PolaWlasneTypEnum.Flaga, "Gotówka", "", fs, False, PominacPytanie:=True, WartoscDomyslna:=False) > 0)
            Assert.Empty(o.Komunikaty)
        End Using
        ' sql_Select_Value returns True on success and fills wartosc by reference; here it should
        ' give back the decimal default 12.5.
        Assert.True(sql_Select_Value(Conn, True, wartosc, "SELECT pwp_DefKwota FROM pw_Pole WHERE pwp_Nazwa='Rabat'", "pwp_DefKwota"))
        Assert.Equal(12.5D, CDec(wartosc))
        Assert.True(sql_Select_Value(Conn, True, wartosc, "SELECT pwp_DefFlaga FROM pw_Pole WHERE pwp_Nazwa='Gotówka'", "pwp_DefFlaga"))
        ' The read succeeds and the stored flag converts to False.
        Assert.False(CBool(wartosc))
        Using o As New Okna()
            ' Reusing a name already taken by a text field returns -2 and raises exactly one
            ' message, which contains "istnieje".
            Assert.Equal(-2, ZalozPoleWlasne(Conn, PolaWlasneTypEnum.Tekst, "Nr rejestracyjny", "", fs, False, PominacPytanie:=True))
            Assert.Contains("istnieje", o.Komunikaty.Single())
        End Using

        ' The contractors' eight standard fields: Nazwa1 holds "Opiekun", Nazwa2 is empty.
        Assert.Equal("khp_Nazwa2", ZnajdzWolnePoleWlasne(Conn, PolaWlasneTypEnum.StandardoweKontrahenci, Nothing))
        ' For the standard contractor fields the return value is the field's number: 2, the same
        ' slot that khp_Nazwa2 was reported free at just before. No id array is passed here.
        Assert.Equal(2, ZalozPoleWlasne(Conn, PolaWlasneTypEnum.StandardoweKontrahenci, "Region", "", Nothing, False, PominacPytanie:=True))
        ' The field was created as "Region", so the name comparison ignores case.
        Assert.True(CzyIstniejePoleWlase(Conn, PolaWlasneTypEnum.StandardoweKontrahenci, "REGION"))
        ' Once Nazwa2 is filled, the next free standard field is Nazwa3.
        Assert.Equal("khp_Nazwa3", ZnajdzWolnePoleWlasne(Conn, PolaWlasneTypEnum.StandardoweKontrahenci, Nothing))
    End Sub

    <Fact>
    Public Sub SlownikMagazynINip()
        ' The entry with ID 2 is found, and r.Nazwa returns the stored spelling rather than the
        ' text that was searched for.
        Dim r = PodajGTSlownik(" płatnik TERMINOWY", EnumSlownikGT.CechaKh, Conn) ' spaces and case do not count
        Assert.Equal(2, r.ID)
        Assert.Equal("Płatnik terminowy", r.Nazwa)
        Assert.Equal(1, PodajGTSlownik("Kowalski Jan", EnumSlownikGT.Personel, Conn).ID)
        ' A name that is not in the dictionary gives ID -1 rather than an exception.
        Assert.Equal(-1, PodajGTSlownik("Brak takiej", EnumSlownikGT.GrupaTw, Conn).ID)

        ' UstawComboBoxGTMagazyn fills both dt and cb; each item reads "symbol - name".
        Dim dt As New DataTable, cb As New ComboBox
        ' The argument 2 is not used as a list index, since the selection ends on index 1, the
        ' second listed warehouse.
        Assert.True(UstawComboBoxGTMagazyn(Conn, dt, 2, cb))
        Assert.Equal({"MAG - Magazyn główny", "MP - Magazyn pomocniczy"}, cb.Items.Cast(Of String)()) ' ARC is inactive
        Assert.Equal(1, cb.SelectedIndex)
        ' With -1 and the last argument True, the selection falls on index 0.
        Assert.True(UstawComboBoxGTMagazyn(Conn, dt, -1, cb, Nothing, True))
        Assert.Equal(0, cb.SelectedIndex) ' the main warehouse

        ' 951-234-56-75 has a valid checksum (see Nip_SumaKontrolna) yet fails below, so this
        ' check compares against the database and not only the checksum. The list passes with the
        ' company's NIP, written with spaces, among other entries.
        Assert.True(SprawdzNip(Conn, "111-11-11-111, 774 123 45 68"))
        Assert.False(SprawdzNip(Conn, "951-234-56-75"))
        Assert.True(SprawdzNip(Conn, "7741234568", True)) ' the licence NIP of pd__Podmiot
    End Sub

    <Fact>
    Public Sub SendEmail_DoSerweraSmtp()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint and
        ' passed to SendEmail.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        Dim sesja As New Text.StringBuilder
        ' This is a minimal SMTP server on a background task. It greets with 220, records each
        ' command line and answers 250, answers 354 to DATA and records the body up to the lone
        ' "." line, and answers 221 to QUIT, which ends the session.
        Dim serwer = Threading.Tasks.Task.Run(
            Sub()
                Using k = l.AcceptTcpClient(), s = k.GetStream(), r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                    w.WriteLine("220 localhost ESMTP")
                    Do
                        Dim linia = r.ReadLine()
                        ' The loop stops if the client closes the connection.
                        If linia Is Nothing Then Exit Do
                        sesja.AppendLine(linia)
                        If linia.StartsWith("DATA") Then
                            w.WriteLine("354 dalej")
                            Do
                                linia = r.ReadLine()
                                If linia Is Nothing OrElse linia = "." Then Exit Do
                                sesja.AppendLine(linia)
                            Loop
                        End If
                        ' After a DATA block linia holds the closing ".", so the end of the body
                        ' is answered with 250 like any other command.
                        w.WriteLine(If(linia.StartsWith("QUIT"), "221 koniec", "250 OK"))
                        If linia.StartsWith("QUIT") Then Exit Do
                    Loop
                End Using
            End Sub)
        ' The sender's name goes in the angle brackets, after the address.
        Dim wynik = SendEmail("konwerter@example.com <Konwerter AS>", "a@example.com, b@example.com", "login", "haslo", "127.0.0.1", "Raport AS", "Tresc raportu", port)
        ' The listener is stopped right after the send, so the second call further down finds
        ' nothing on the port.
        l.Stop()
        ' An empty string means success; a failure returns text that starts with "Błąd wysłania
        ' Emaila".
        Assert.Equal("", wynik)
        ' The test waits for the server task to finish its QUIT exchange before reading sesja,
        ' which is written from that task.
        Assert.True(serwer.Wait(10000))
        Dim tekst = sesja.ToString()
        Assert.Contains("MAIL FROM:<konwerter@example.com>", tekst)
        Assert.Contains("RCPT TO:<a@example.com>", tekst)
        Assert.Contains("RCPT TO:<b@example.com>", tekst)
        Assert.Contains("Subject: Raport AS", tekst)
        Assert.Contains("Tresc raportu", tekst)
        ' IndexOf here is case-sensitive, so "From:" finds the header line and not "MAIL FROM:".
        ' The display name must appear from that header onward.
        Assert.Contains("Konwerter AS", tekst.Substring(tekst.IndexOf("From:")))

        ' Nothing listens on the port now.
        Assert.StartsWith("Błąd wysłania Emaila. Opis błędu: ", SendEmail("x@example.com", "a@example.com", "", "", "127.0.0.1", "t", "b", port))
    End Sub
End Class

''' <summary>
''' These tests need no database, only the helpers' own logic.
''' </summary>
Public Class WspolneCzysteTests
    <Fact>
    Public Sub Str2Date_Formaty()
        ' A dash or a dot as separator gives the same date, and any time part is dropped.
        Assert.Equal(#3/5/2024#, Str2Date("2024-03-05"))
        Assert.Equal(#3/5/2024#, Str2Date("2024.03.05 14:30:00"))
        Assert.Equal(#3/5/2024#, Str2Date("05.03.2024")) ' d-m-y recognised
        ' The two-digit year 85 is above 30, so it lands in 1985.
        Assert.Equal(#3/5/1985#, Str2Date("85/03/05")) ' yy-m-d, years past 30 in the 1900s
        Assert.Equal(#3/5/1985#, Str2Date("05-03-85")) ' d-m-yy
        ' 25 cannot be a month, so the string is read as month-day-year.
        Assert.Equal(#12/25/2023#, Str2Date("12-25-2023")) ' m-d-y recognised by the day above 12
        Assert.Equal(#3/5/2024#, Str2Date("03/05/2024", Str2DateEnum.mmddyyyy)) ' a given format wins
        ' An impossible day, or digits with no separators, give Date's default value (1 January
        ' 0001) rather than an exception.
        Assert.Equal(New Date(), Str2Date("2024-02-30")) ' no such day
        Assert.Equal(New Date(), Str2Date("20240305"))
    End Sub

    <Fact>
    Public Sub Dt2Str_IPodajOkresy()
        Dim d = #3/5/2024 3:04:05 PM#
        ' The EPP form keeps the date and writes the time as 000000, even though d has 15:04:05.
        Assert.Equal("20240305000000", dt2str(d, Daty2StrEnum.Dt2StrEPP))
        Assert.Equal("'2024/03/05'", dt2str(d, Daty2StrEnum.Dt2StrSQL))
        Assert.Equal("'2024/03/05 15:04:05'", dt2str(d, Daty2StrEnum.Dt2StrSQLCzas))
        Assert.Equal("2024.03.05 15:04:05", dt2str(d, Daty2StrEnum.DT2StrPolskaCzas))
        ' The day-first short form uses a two-digit year, 24.
        Assert.Equal("05.03.24", dt2str(d, Daty2StrEnum.Dt2StrNimiecki))
        Assert.Equal("24.03.05", dt2str(d, Daty2StrEnum.yyMMdd_kropka))
        ' DBNull, a string (even one that looks like a date) and 1 January 1900 all give "".
        Assert.Equal("", dt2str(DBNull.Value))
        Assert.Equal("", dt2str("2024-03-05"))
        Assert.Equal("", dt2str(#1/1/1900#))

        ' From 15 Jan to 10 Mar with the summary first, the summary row gets Id 0. The first and
        ' last months are clipped to 15 Jan and 10 Mar, and February ends on the 29th of leap year
        ' 2024.
        Dim m = PodajOkresy(#1/15/2024#, #3/10/2024#, OkresyEnum.Miesiac, OkresyPodsumowanie.PodsumowanieNaPoczatku)
        Assert.Equal({"Razem okres", "2024.01", "2024.02", "2024.03"}, m.Select(Function(o) o.Nazwa))
        Assert.Equal({0, 1, 2, 3}, m.Select(Function(o) o.Id))
        Assert.Equal({#1/15/2024#, #2/1/2024#, #3/1/2024#}, m.Skip(1).Select(Function(o) o.DataOd))
        Assert.Equal({#1/31/2024#, #2/29/2024#, #3/10/2024#}, m.Skip(1).Select(Function(o) o.DataDo))
        Dim kw = PodajOkresy(#2/1/2024#, #8/15/2024#, OkresyEnum.Kwartal, OkresyPodsumowanie.PodsumowanieNaKoncu)
        Assert.Equal({"I kw. 2024", "II kw. 2024", "III kw. 2024", "Razem okres"}, kw.Select(Function(o) o.Nazwa))
        Assert.Equal(#8/15/2024#, kw(2).DataDo)
        Assert.Equal(#2/1/2024#, kw(3).DataOd)
        ' 6 March 2024 is a Wednesday, so the first week ends on Sunday 10 March and the second is
        ' cut at 12 March.
        Dim t = PodajOkresy(#3/6/2024#, #3/12/2024#, OkresyEnum.Tydzien) ' a week ends on Sunday
        Assert.Equal({#3/10/2024#, #3/12/2024#}, t.Select(Function(o) o.DataDo))
        ' Four days across New Year give two year rows and, with no summary argument, no "Razem
        ' okres" row.
        Dim r = PodajOkresy(#12/30/2023#, #1/2/2024#, OkresyEnum.Rok)
        Assert.Equal({"Rok 2023", "Rok 2024"}, r.Select(Function(o) o.Nazwa))
        ' 30 and 31 December plus 1 and 2 January make 4 day rows.
        Assert.Equal(4, PodajOkresy(#12/30/2023#, #1/2/2024#, OkresyEnum.Dzien).Length)
        ' An end before the start gives Nothing, not an empty array.
        Assert.Null(PodajOkresy(#3/2/2024#, #3/1/2024#, OkresyEnum.Dzien))
    End Sub

    <Fact>
    Public Sub Nip_SumaKontrolna()
        ' Both entries have valid checksums; separators of spaces, dashes and ", " are all
        ' accepted.
        Assert.True(SprawdzNipyPoprawne("774 123 45 68, 951-234-56-75"))
        Assert.True(SprawdzNipyPoprawne(" ")) ' nothing to check
        ' Changing only the last digit from 8 to 9 breaks the checksum.
        Assert.False(SprawdzNipyPoprawne("774-123-45-69"))
        Assert.False(SprawdzNipyPoprawne("774-123-45-68, 123")) ' one bad number fails the list
    End Sub

    <Fact>
    Public Sub Hasla_KodowanieHexLosowe()
        ' The code for a 5-character password is 42 characters long.
        Dim k1 = PassCode("tajne")
        Assert.Equal(42, k1.Length) ' padded to 20 characters
        Assert.Equal("tajne", PassDeCode(k1))
        Dim dlugie = "Haslo-Bardzo.Dlugie 1234567890"
        ' A 30-character password, longer than the 20 characters of padding, still decodes back
        ' unchanged.
        Assert.Equal(dlugie, PassDeCode(PassCode(dlugie)))
        Assert.Equal("tajne", PassDeCode("DINf4m3w8v1tBV3R0Q3S0X2OBNBOFMTA;R4RQB0U3O")) ' Kowalski's in the demo company
        ' Codes that are too short or truncated decode to "" rather than throwing.
        Assert.Equal("", PassDeCode("AB"))
        Assert.Equal("", PassDeCode(k1.Substring(0, 8))) ' cut short

        ' Each character becomes two upper-case hex digits of its ASCII code: K=4B, a=61, w=77,
        ' space=20, 1=31.
        Assert.Equal("4B6177612031", Str2Hex("Kawa 1"))
        Assert.Equal("Kawa 1", Hex2Str("4B6177612031"))
        ' Lower-case hex digits are accepted too.
        Assert.Equal("ka", Hex2Str("6b61"))
        Assert.Equal("ab", Hex2Str("61626")) ' an odd last digit is dropped
        ' A single non-hex character (G) makes the whole result "".
        Assert.Equal("", Hex2Str("61G2"))

        ' The result holds only ASCII letters and digits at exactly the requested length, two
        ' calls differ, and a length of 0 gives "".
        Dim h = LosoweHaslo(16)
        Assert.Matches("^[0-9a-zA-Z]{16}$", h)
        Assert.NotEqual(h, LosoweHaslo(16))
        Assert.Equal("", LosoweHaslo(0))
    End Sub

    <Fact>
    Public Sub Teksty_WersjaOpcjeSlowa()
        ' WersjaGT returns the second dot-separated number, so "1.45.2" gives 45. Input with no
        ' dot, or with a non-number there, gives -1.
        Assert.Equal(45, WersjaGT("1.45.2"))
        Assert.Equal(-1, WersjaGT("145"))
        Assert.Equal(-1, WersjaGT("1.x"))
        ' The key is matched regardless of case ("database=" finds "Database="), the value is
        ' trimmed, and a missing key gives "".
        Assert.Equal("GT_DEMO", InitStringValue("server=srv;Database= GT_DEMO ;uid=sa", "database="))
        Assert.Equal("sa", InitStringValue("server=srv;uid=sa", "UID="))
        Assert.Equal("", InitStringValue("server=srv", "pwd="))
        ' Splitting happens at runs of spaces and tabs, and also after a comma, a hyphen or a dot,
        ' which stay on the left part. A leading space produces no empty entry.
        Assert.Equal({"Kawa,", "mielona", "500g-", "paczka", "a.", "b"}, StrSplitWhiteCharacters(" Kawa,mielona  500g-paczka" & vbTab & "a.b"))
        ' A string of spaces alone gives one empty entry, not an empty array.
        Assert.Equal({""}, StrSplitWhiteCharacters("   "))
        ' ';' counts as a white character here, a letter does not, and an empty string gives
        ' False.
        Assert.True(StrIsLastCharWhite("ul. Polna;"))
        Assert.False(StrIsLastCharWhite("ul. Polna"))
        Assert.False(StrIsLastCharWhite(""))
    End Sub

    <Fact>
    Public Sub FindDataXml_TypyIPrzecinek()
        Dim x As New XmlDocument
        ' The element KWOTA and the attribute kwota hold different values, so these asserts also
        ' show that element lookups and attribute lookups stay apart.
        x.LoadXml("<dok nr='12' kwota='1.5' zaplacono='N'><KWOTA>12.34</KWOTA><Data>05.03.2024</Data><Zaplacono>T</Zaplacono><Ilosc>x</Ilosc><Pozycje><p>1</p></Pozycje></dok>")
        Dim n = x.DocumentElement
        ' The element name matches regardless of case, and a missing element gives "".
        Assert.Equal("12.34", FindDataXml(n, "kwota"))
        Assert.Equal("", FindDataXml(n, "brak"))
        Assert.Equal("12", FindDataXmlAttribute(n, "NR"))
        ' FindDataSubXml returns the Pozycje node itself, whose first child is p.
        Assert.Equal("p", FindDataSubXml(n, "pozycje").FirstChild.Name)
        ' The typed lookups pick their parse by the type of the ByRef argument.
        Dim dec As Decimal, i As Integer, b As Boolean, d As Date, s As String = Nothing
        Assert.True(FindDataXmlType(n, "Kwota", dec))
        Assert.Equal(12.34D, dec) ' the dot becomes the pl-PL decimal comma
        Assert.True(FindDataXmlAttributeType(n, "kwota", dec))
        Assert.Equal(1.5D, dec)
        ' "x" is not a number, so the call returns False and sets i to -1.
        Assert.False(FindDataXmlType(n, "Ilosc", i))
        Assert.Equal(-1, i)
        Assert.True(FindDataXmlAttributeType(n, "nr", i))
        Assert.Equal(12, i)
        ' "T" reads as True and the attribute's "N" as False; "x" fails for a Boolean.
        Assert.True(FindDataXmlType(n, "Zaplacono", b))
        Assert.True(b)
        Assert.True(FindDataXmlAttributeType(n, "zaplacono", b))
        Assert.False(b)
        Assert.False(FindDataXmlType(n, "Ilosc", b))
        ' "05.03.2024" is read day-first, as Str2Date does.
        Assert.True(FindDataXmlType(n, "Data", d))
        Assert.Equal(#3/5/2024#, d)
        Assert.False(FindDataXmlType(n, "Brak", d))
        ' A string target succeeds whenever the element exists and returns its raw text; a missing
        ' attribute returns False.
        Assert.True(FindDataXmlType(n, "Ilosc", s))
        Assert.Equal("x", s)
        Assert.False(FindDataXmlAttributeType(n, "brak", s))
    End Sub

    <Fact>
    Public Sub Okno_SchowekKonfigCheckIp()
        ' The grid is put on a form that is shown before its column format and current cell are
        ' set, so it has its bound columns and rows.
        Using fm As New Form, grid As New DataGridView, tx As New TextBox, cb As New ComboBox, tip As New ToolTip
            Dim dt As New DataTable
            dt.Columns.Add("Symbol", GetType(String))
            dt.Columns.Add("Cena", GetType(Decimal))
            dt.Rows.Add("KAWA-500", 18.5D)
            dt.Rows.Add("HERB-100", 6.2D)
            fm.Controls.AddRange({grid, tx, cb})
            grid.DataSource = dt
            fm.Show()
            ' N4 and CellSelect are set before the copy so the asserts after it can show both are
            ' restored.
            grid.Columns("Cena").DefaultCellStyle.Format = "N4"
            grid.SelectionMode = DataGridViewSelectionMode.CellSelect
            grid.CurrentCell = grid(0, 1)

            ' The copy uses tabs between cells and prints amounts with two decimals and a decimal
            ' comma, ignoring the grid's N4 format. Afterwards the format, selection mode and
            ' current cell are all back as they were.
            Assert.True(kopiuj_grid_do_schowka(grid))
            Dim schowek = Clipboard.GetText() ' header and rows, amounts at two decimals
            Assert.Contains("Symbol" & vbTab & "Cena", schowek)
            Assert.Contains("KAWA-500" & vbTab & "18,50", schowek)
            Assert.Contains("HERB-100" & vbTab & "6,20", schowek)
            Assert.Equal("N4", grid.Columns("Cena").DefaultCellStyle.Format) ' put back
            Assert.Equal(DataGridViewSelectionMode.CellSelect, grid.SelectionMode)
            Assert.Same(grid(0, 1), grid.CurrentCell)

            ' With the box empty the check fails, and the given hint comes back with its run of
            ' spaces reduced to single ones.
            Assert.False(konfig_check(tx, tip, "Podaj   symbol"))
            Assert.Equal("Podaj symbol", TekstPodpowiedzi(tip)) ' split into words, one a line
            tx.Text = "DETAL"
            Assert.True(konfig_check(tx, tip))
            ' A combo box with no selection fails and shows the default message.
            Assert.False(konfig_check(cb, tip))
            Assert.Equal("Parametr musi być wybrany", TekstPodpowiedzi(tip))
            cb.Items.Add("MAG")
            cb.SelectedIndex = 0
            Assert.True(konfig_check(cb, tip))
            ' TipShowUni shows the text exactly as passed, spaces included, unlike konfig_check.
            TipShowUni(tx, tip, "Brak   symbolu", 5, 5)
            Assert.Equal("Brak   symbolu", TekstPodpowiedzi(tip)) ' as given
        End Using

        ' ip_adress_return gives a ", "-separated list in which every entry must parse as an
        ' address and none may be 127.0.0.1.
        Dim ip = ip_adress_return()
        For Each a In ip.Split({", "}, StringSplitOptions.RemoveEmptyEntries)
            Assert.True(IPAddress.TryParse(a, Nothing), a)
            Assert.NotEqual("127.0.0.1", a)
        Next
    End Sub
End Class
