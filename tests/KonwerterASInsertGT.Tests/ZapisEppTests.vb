' Zapis_EPP's section writers on the demo company, and its field helpers.
Public Class ZapisEppTests
    Implements IClassFixture(Of BazaKlasy)
    Private ReadOnly Conn As SqlClient.SqlConnection

    Public Sub New(ByVal b As BazaKlasy)
        Conn = b.Conn
    End Sub

    ''' <summary>Runs a writer into a code page 1250 file, as the EPP export opens it, and returns the lines.</summary>
    Private Shared Function Zapisz(ByVal zapis As Func(Of StreamWriter, Boolean), ByRef wynik As Boolean) As String()
        ' The file is written and read back with code page 1250, so Polish letters round-trip, and
        ' the writer is closed before reading. The writer's result comes out through wynik.
        Dim plik = Path.GetTempFileName()
        Using sw As New StreamWriter(plik, False, Text.Encoding.GetEncoding(1250))
            wynik = zapis(sw)
        End Using
        Dim linie = File.ReadAllLines(plik, Text.Encoding.GetEncoding(1250))
        File.Delete(plik)
        Return linie
    End Function

    ''' <summary>The lines of one section, from its [ZAWARTOSC] to the next empty line.</summary>
    Private Shared Function Sekcja(ByVal linie As String(), ByVal nazwa As String) As String()
        ' A section name sits on a quoted line with [ZAWARTOSC] two lines below it. The data
        ' starts on the next line and runs to the first empty line.
        Dim i = Array.IndexOf(linie, """" & nazwa & """") + 3
        Assert.Equal("[ZAWARTOSC]", linie(i - 1))
        Return linie.Skip(i).TakeWhile(Function(l) l <> "").ToArray()
    End Function

    ''' <summary>
    ''' A one-column table of ids stands for the selection the writers take.
    ''' </summary>
    Private Shared Function Wybrane(ByVal kolumna As String, ByVal ParamArray id As Integer()) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add(kolumna, GetType(Integer))
        For Each i In id
            dt.Rows.Add(i)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub Towary_CzterySekcjeDlaWybranych()
        Dim ok As Boolean
        Dim linie = Zapisz(Function(sw) Zapis_EPP.zapisz_towary_epp(sw, Wybrane("tw_id", 1, 2), Conn, 0, New ProgressBar()), ok)
        Assert.True(ok)

        Dim towary = Sekcja(linie, "TOWARY")
        Assert.Equal(2, towary.Length)
        ' Quantities and prices are written with four decimals and a dot.
        Assert.StartsWith("1,""KAWA-500"",""SM-KAWA-05"",""5901234123457"",""Kawa mielona 500 g"",""Kawa mielona, palona"",""Kawa mielona"",,""10.83.11"",""szt."",""23"",23.0000,""23"",23.0000,18.5000,7.0000,""szt."",4.2850,""EUR"",""KARTON"",""szt."",10.0000,3.0000,""SMAK"",,365.0000,", towary(0))
        Assert.EndsWith(",""LAV-500"",""Włochy"",,,,,,", towary(0))
        Assert.Contains(",""5"",5.0000,""5"",5.0000,6.2000,0.0000,""szt."",0.0000,,,", towary(1))

        Dim cennik = Sekcja(linie, "CENNIK")
        ' Three levels times two products gives 6 lines, KAWA-500's first and HERB-100's last.
        Assert.Equal(6, cennik.Length) ' the three named price levels of each product
        Assert.Equal("""KAWA-500"",""Detaliczna"",29.9900,36.8900,62.1100,38.3100,11.4900", cennik(0))
        Assert.Equal("""HERB-100"",""Specjalna"",8.0000,8.4000,29.0300,22.5000,1.8000", cennik(5))

        Assert.Equal({"""KAWA-500"",""Promocja""", """KAWA-500"",""Nowość""", """HERB-100"",""Bez glutenu"""}, Sekcja(linie, "CECHYTOWAROW"))
        ' One group line per product with a group: its product group's name, quoted, with a trailing comma.
        Assert.Equal({"""KAWA-500"",""Artykuły spożywcze"",", """HERB-100"",""Artykuły spożywcze"","}, Sekcja(linie, "GRUPYTOWAROW"))
    End Sub

    <Fact>
    Public Sub Towary_NieznanyTowarDajeFalse()
        Using o As New Okna()
            Dim ok = True
            ' An unknown id, 999, makes the writer return False and raise one message naming that
            ' id.
            Zapisz(Function(sw) Zapis_EPP.zapisz_towary_epp(sw, Wybrane("tw_id", 1, 999), Conn, 0, New ProgressBar()), ok)
            Assert.False(ok)
            Assert.Contains("999", o.Komunikaty.Single())
        End Using
    End Sub

    <Fact>
    Public Sub Kontrahenci_BezJednorazowego()
        Dim ok As Boolean
        ' Three ids go in but only two contractors come out, and no line holds JEDNORAZOWY.
        Dim linie = Zapisz(Function(sw) Zapis_EPP.zapisz_kontrahenci_epp(sw, Wybrane("kh_id", 2, 6, 8), Conn, 0, New ProgressBar()), ok)
        Assert.True(ok)

        Dim kh = Sekcja(linie, "KONTRAHENCI")
        Assert.Equal(2, kh.Length)
        Assert.Equal("0,""HURTEX"",""Hurtex Sp. z o.o."",""Hurtex Spółka z ograniczoną odpowiedzialnością"",""Warszawa"",""02-495"",""ul. Hurtowa 5"",""951-234-56-75"",""012345678"",""22 555 10 20"",,,""biuro@hurtex.example"",""www.hurtex.example"",""Piotr Zieliński"",""201"",""202"",""Jan Kowalski"",,,,,,,,""PKO BP S.A."",""12 1020 1026 0000 1102 0123 4567"",""Polska"",,0", kh(0))
        Assert.StartsWith("0,""MULLER"",""Müller Handel GmbH"",", kh(1))
        ' The foreign contractor ends with its country code and flag 1; the domestic one ends with
        ' an empty code and 0.
        Assert.EndsWith(",""Deutsche Bank AG"",""DE89 3704 0044 0532 0130 00"",""Niemcy"",""DE"",1", kh(1))
        Assert.Equal({"""HURTEX"",""Odbiorcy hurtowi""", """MULLER"",""Klienci zagraniczni"""}, Sekcja(linie, "GRUPYKONTRAHENTOW"))
        Assert.Equal({"""HURTEX"",""VIP""", """HURTEX"",""Płatnik terminowy""", """MULLER"",""Eksport"""}, Sekcja(linie, "CECHYKONTRAHENTOW"))
        Assert.DoesNotContain(linie, Function(l) l.Contains("JEDNORAZOWY"))
    End Sub

    <Fact>
    Public Sub Naglowek_ZFirmyIMagazynu()
        Dim firma As New DataTable, mag As New DataTable
        ' The company row is the type-8 address joined with pd_NIPUE from pd__Podmiot; the
        ' warehouse is mag_Id 1.
        Assert.True(Wspolne_RALSAZA.sql_Select(Conn, True, firma, "SELECT A.*, pd_NIPUE FROM adr__Ewid A, pd__Podmiot WHERE adr_TypAdresu=8"))
        Assert.True(Wspolne_RALSAZA.sql_Select(Conn, True, mag, "SELECT * FROM sl_Magazyn WHERE mag_Id=1"))
        Dim rwp = firma.Rows(0), ok As Boolean
        Dim linie = Zapisz(Function(sw) Zapis_EPP.zapisz_naglowek_epp(sw, rwp, mag.Rows(0), #3/1/2024#, #3/31/2024#, "Konwerter AS"), ok)
        Assert.True(ok)
        ' The header is [INFO], one data line and an empty line. Dates are written as
        ' yyyyMMdd000000, and today's date fills the creation field.
        Assert.Equal({"[INFO]", """1.05"",3,1250,""Konwerter AS"",""PLIK"",""Firma Demonstracyjna Sp. z o.o."",""Firma Demonstracyjna Spółka z ograniczoną odpowiedzialnością"",""Warszawa"",""00-001"",""ul. Przykładowa 1"",""774-123-45-68"",""MAG"",""Magazyn główny"",""Magazyn główny firmy"",""001"",1,20240301000000,20240331000000,""Konwerter AS""," & Date.Today.ToString("yyyyMMdd") & "000000,""Polska"",,""PL7741234568"",1", ""}, linie)

        ' An empty string and DBNull give the same tail: an empty field and flag 0.
        rwp("pd_NIPUE") = "" ' no EU VAT number: empty field, flag 0
        Assert.EndsWith(",""Polska"",,,0", Zapisz(Function(sw) Zapis_EPP.zapisz_naglowek_epp(sw, rwp, mag.Rows(0), #3/1/2024#, #3/31/2024#, "Konwerter AS"), ok)(1))
        rwp("pd_NIPUE") = DBNull.Value ' none stored
        Assert.EndsWith(",""Polska"",,,0", Zapisz(Function(sw) Zapis_EPP.zapisz_naglowek_epp(sw, rwp, mag.Rows(0), #3/1/2024#, #3/31/2024#, "Konwerter AS"), ok)(1))
    End Sub

    <Fact>
    Public Sub PolaEpp_CytowanieIPrzyciecie()
        ' "  ab\"cd " is trimmed to ab"cd, cut to ab", then its quote is doubled and the whole is
        ' wrapped in quotes.
        Assert.Equal("""ab""""""", Zapis_EPP.StringsLeftEPP("  ab""cd ", 3)) ' trimmed, cut, then quotes doubled
        Assert.Equal("", Zapis_EPP.StringsLeftEPP("   ", 5))
        ' Quotes are doubled, and the CR LF comes out with an extra CR before it.
        Assert.Equal("""a""""b" & vbCr & vbCrLf & "c""", Zapis_EPP.ch34("a""b" & vbCrLf & "c"))
        Assert.Equal("", Zapis_EPP.ch34("  "))
        ' Non-strings, blank text and Nothing all give "".
        Assert.Equal("", Zapis_EPP.ch34(5))
        Assert.Equal("", Zapis_EPP.ch34(Nothing))
        Assert.Equal("ABC", Zapis_EPP.lewo("ABCDEFG", 3))
        ' lewo returns "" for DBNull and for any non-string.
        Assert.Equal("", Zapis_EPP.lewo(DBNull.Value, 3))
        Assert.Equal("", Zapis_EPP.lewo(12, 3))
        ' wart turns DBNull into Nothing and passes other values through.
        Assert.Null(Zapis_EPP.wart(DBNull.Value))
        Assert.Equal(7, Zapis_EPP.wart(7))
        ' With the same code page on both sides the text is only trimmed.
        Assert.Equal("Zażółć gęślą", Zapis_EPP.TxtConvert("WIN", "WIN", "  Zażółć gęślą "))
    End Sub

    <Fact>
    Public Sub PolaEpp_LiczbyIDaty()
        ' NFormat writes four decimals with a dot. A Long, a type it does not handle, and Nothing
        ' both give 0.0000.
        Assert.Equal("23.0000", Zapis_EPP.NFormat(23))
        Assert.Equal("1234.5678", Zapis_EPP.NFormat(1234.5678D)) ' a dot under pl-PL too
        Assert.Equal("0.0000", Zapis_EPP.NFormat(5L)) ' a type not listed
        Assert.Equal("0.0000", Zapis_EPP.NFormat(Nothing))
        ' dateconv drops the time part, and DBNull or the default Date give an empty field.
        Assert.Equal("20240305000000", Zapis_EPP.dateconv(#3/5/2024 3:04:05 PM#))
        Assert.Equal("", Zapis_EPP.dateconv(DBNull.Value))
        Assert.Equal("", Zapis_EPP.dateconv(New Date())) ' no date: empty field
    End Sub
End Class
