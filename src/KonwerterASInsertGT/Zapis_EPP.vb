' Writes goods, price lists, groups, features, contractors and a file header as comma-separated
' sections of an EPP text file through a caller-supplied StreamWriter. Each export function first
' loads whole tables from SQL Server into DataTables and sets a primary key so that rows can be
' found by id. It then walks the caller's selection once per section, so the caller's DataTable
' order sets the record order. The header writer is meant to run before the section writers, and
' the section writers share the small formatting helpers lewo, ch34, NFormat, wart and dateconv.
' TxtConvert is a separate byte-remapping routine built on the CharToOem Win32 call.
Option Explicit On
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Public Class Zapis_EPP
    ''' <summary>
    ''' Win32 CharToOemA from user32, marshalled as ANSI; it writes the converted text of lpszSrc
    ''' into the buffer passed as lpszDst.
    ''' </summary>
    Public Declare Ansi Function CharToOem Lib "user32" Alias "CharToOemA" (ByVal lpszSrc As String, ByVal lpszDst As String) As Integer

    ''' <summary>
    ''' Emits four sections in a fixed order: TOWARY, CENNIK, GRUPYTOWAROW and CECHYTOWAROW. Only
    ''' products whose tw_id appears in towary_wybrane are written. pg1 is late-bound and must
    ''' expose a Value property; it moves from pg_start to pg_start+40 in total. Returns False,
    ''' after writing nothing, when any query fails. Returns False part way through, with the file
    ''' partly written, when a selected id is not found.
    ''' </summary>
    Public Shared Function zapisz_towary_epp(ByVal SW As StreamWriter, ByVal towary_wybrane As DataTable, ByVal myconn As SqlConnection, ByVal pg_start As Byte, ByVal pg1 As Object) As Boolean

        Dim wynik As Boolean = True

        Dim sd_tw As New DataTable
        Dim sd_kh As New DataTable
        Dim sd_twp As New DataTable
        Dim sd_cht As New DataTable

        Dim rzad As DataRow
        Dim rz_tw As DataRow
        Dim rz_Opakowania As DataRow
        Dim rz_kh As DataRow
        Dim rz_cechy As DataRow()

        Dim rodzaj_tw As Byte
        Dim tctw As Byte

        Dim pytanie As String
        pytanie = "SELECT t.*, grt_Nazwa, " &
            "S.vat_Stawka as vat_StawkaSp, S.vat_Symbol as vat_SymbolSp, " &
            "Z.vat_Stawka as vat_StawkaZk, Z.vat_Symbol as vat_SymbolZk, " &
            "tc.* "
        pytanie &= "FROM dbo.tw__Towar t " &
            "INNER JOIN dbo.sl_StawkaVAT S ON S.vat_id=tw_IdVatSp " &
            "INNER JOIN dbo.sl_StawkaVAT Z ON Z.vat_id=tw_IdVatZak " &
            "LEFT JOIN dbo.tw_Cena tc ON tw_id=tc.tc_IdTowar " &
            "LEFT JOIN dbo.sl_GrupaTw G ON tw_IdGrupa=grt_Id " &
        "ORDER BY tw_symbol"
        ' wynik is passed into and returned from each sql_Select call, and it is checked only
        ' once, after all four queries, before anything is written.
        wynik = sql_Select(myconn, wynik, sd_tw, pytanie, "Błąd odczytu danych z bazy SQL.", Nothing, 1500)
        wynik = sql_Select(myconn, wynik, sd_kh, "SELECT kh_id, kh_symbol from kh__kontrahent", "Błąd odczytu danych z bazy SQL.", Nothing, 1500)
        wynik = sql_Select(myconn, wynik, sd_twp, "SELECT * from dbo.tw_Parametr", "Błąd odczytu danych z bazy SQL.", Nothing, 1500)
        wynik = sql_Select(myconn, wynik, sd_cht, "SELECT tw_id, tw_symbol, ctw_Nazwa " &
                                                    "FROM dbo.tw__towar " &
                                                    "LEFT JOIN dbo.tw_CechaTw ON tw_id=cht_IdTowar " &
                                                    "INNER JOIN sl_cechaTw ON cht_IdCecha=ctw_Id " &
                                                    "ORDER BY tw_symbol", "Błąd odczytu danych z bazy SQL.", Nothing, 1500)

        If wynik = False Then
            sd_tw.Dispose()
            sd_kh.Dispose()
            sd_twp.Dispose()
            sd_cht.Dispose()
            Return False
        End If

        ' Both keys are needed for Rows.Find below. Setting the key on tw_id needs tw_id to be
        ' unique in the result, so the LEFT JOIN to tw_Cena must yield at most one price row per
        ' product.
        sd_tw.PrimaryKey = New DataColumn() {sd_tw.Columns("tw_id")}
        sd_kh.PrimaryKey = New DataColumn() {sd_kh.Columns("kh_id")}


        ' Each section is a [NAGLOWEK] block naming the section, a blank line, then [ZAWARTOSC]
        ' followed by one record per line.
        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("TOWARY"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")


        Dim licz_rzedow As Integer = 0
        Dim liczba_wybranych As Integer = towary_wybrane.Rows.Count
        ' This first pass also checks that every selected id exists in sd_tw. The later passes
        ' rely on that and call Find without a null check.
        For Each rzad In towary_wybrane.Rows
            licz_rzedow = licz_rzedow + 1
            ' Progress uses the 0–20 band of this export. Example: with 50 selected rows, row 25
            ' gives Int(25/50*20)=10, so pg_start+10. The division cannot run with zero rows
            ' because the loop body is never entered.
            pg1.Value = pg_start + Int(licz_rzedow / liczba_wybranych * 20)
            rz_tw = sd_tw.Rows.Find(rzad("tw_id"))
            If rz_tw Is Nothing Then
                blad("Błąd dla towaru o id tw=" & rzad("tw_id"), Nothing, Nothing, Nothing)
                Return False
            End If

            rodzaj_tw = CType(rz_tw("tw_rodzaj"), Byte)

            ' lewo truncates each text to the column width and turns DBNull into an empty string,
            ' so ch34 later writes an empty field.
            Dim tw_symbol As String = lewo(rz_tw("tw_symbol"), 20)
            Dim tw_DostSymbol As String = lewo(rz_tw("tw_DostSymbol"), 20)
            Dim tw_PodstKodKresk As String = lewo(rz_tw("tw_PodstKodKresk"), 20)
            Dim tw_Nazwa As String = lewo(rz_tw("tw_Nazwa"), 50)
            Dim tw_Opis As String = lewo(rz_tw("tw_Opis"), 255)
            Dim tw_UrzNazwa As String = lewo(rz_tw("tw_UrzNazwa"), 50)
            Dim tw_SWW As String = lewo(rz_tw("tw_SWW"), 20)
            Dim tw_PKWiU As String = lewo(rz_tw("tw_PKWiU"), 20)
            Dim tw_JednMiary As String = lewo(rz_tw("tw_JednMiary"), 10)

            Dim vat_SymbolSp As String = lewo(rz_tw("vat_SymbolSp"), 6)
            Dim vat_StawkaSp As Double = rz_tw("vat_StawkaSp")
            Dim vat_SymbolZk As String = lewo(rz_tw("vat_SymbolZk"), 6)
            Dim vat_StawkaZk As Double = rz_tw("vat_StawkaZk")

            ' Runs one stored-procedure call per exported product on the same connection. Any
            ' failure there gives 0.
            Dim tw_ost_cenazak As Double = Zapis_EPP.tw_ost_cenazak(rz_tw("tw_id"), myconn)
            ' wart turns DBNull into Nothing, which becomes 0 when assigned to a Double or
            ' Integer, so missing numbers are written as 0.0000.
            Dim tc_CenaNettoSp As Double = wart(rz_tw("tc_CenaNettoWaluta"))

            Dim tw_JednMiaryZak As String = lewo(rz_tw("tw_JednMiaryZak"), 10)
            Dim tc_WalutaKurs As Double = wart(rz_tw("tc_WalutaKurs"))
            Dim tc_WalutaId As String = lewo(rz_tw("tc_WalutaId"), 3)

            ' The packaging reference is another product row in the same sd_tw table, and it is
            ' exported by its symbol. The field stays empty when the id is null or not found.
            Dim tw_IdOpakowanie_tw_symbol As String = ""
            If IsDBNull(rz_tw("tw_IdOpakowanie")) = False Then
                rz_Opakowania = sd_tw.Rows.Find(rz_tw("tw_IdOpakowanie"))
                If Not rz_Opakowania Is Nothing Then tw_IdOpakowanie_tw_symbol = lewo(rz_Opakowania("tw_symbol"), 20)
            End If

            Dim tw_JednStanMin As String = lewo(rz_tw("tw_JednStanMin"), 20)
            Dim tw_StanMin As Double = wart(rz_tw("tw_StanMin"))
            Dim tw_CzasDostawy As Integer = wart(rz_tw("tw_CzasDostawy"))

            Dim tw_IdPodstDostawca As String = ""
            If IsDBNull(rz_tw("tw_IdPodstDostawca")) = False Then
                rz_kh = sd_kh.Rows.Find(rz_tw("tw_IdPodstDostawca"))
                If Not rz_kh Is Nothing Then tw_IdPodstDostawca = lewo(rz_kh("kh_symbol"), 20)
            End If

            ' Left at the default Date value and passed to dateconv as it is. The shelf-life day
            ' count is written separately as tw_DniWaznosc.
            Dim tw_DniWaznosc_data As Date = Nothing
            Dim tw_DniWaznosc As Integer = wart(rz_tw("tw_DniWaznosc"))
            Dim tw_JednMiary1 As String = lewo(rz_tw("tw_JednMiary"), 10)
            Dim tw_Objetosc As Double = wart(rz_tw("tw_Objetosc"))
            Dim tw_Wysokosc As Double = 0
            Dim tw_TwrdLimpopy As String = "0"
            Dim tw_CenaOtwarta As Byte = wart(rz_tw("tw_CenaOtwarta"))
            Dim tw_Uwagi As String = lewo(rz_tw("tw_Uwagi"), 255)
            Dim tc_PodstawaKC As Byte = wart(rz_tw("tc_PodstawaKC"))
            Dim tw_WagaEtykiet As Byte = wart(rz_tw("tw_WagaEtykiet"))

            Dim tw_Pole1 As String = lewo(rz_tw("tw_Pole1"), 50)
            Dim tw_Pole2 As String = lewo(rz_tw("tw_Pole2"), 50)
            Dim tw_Pole3 As String = lewo(rz_tw("tw_Pole3"), 50)
            Dim tw_Pole4 As String = lewo(rz_tw("tw_Pole4"), 50)
            Dim tw_Pole5 As String = lewo(rz_tw("tw_Pole5"), 50)
            Dim tw_Pole6 As String = lewo(rz_tw("tw_Pole6"), 50)
            Dim tw_Pole7 As String = lewo(rz_tw("tw_Pole7"), 50)
            Dim tw_Pole8 As String = lewo(rz_tw("tw_Pole8"), 50)
            ' One product record is assembled from several Write calls and ends with the WriteLine
            ' below. The field positions are fixed, so inserting or reordering a value shifts
            ' every following column.
            SW.Write(rodzaj_tw.ToString & "," & ch34(tw_symbol) & "," & ch34(tw_DostSymbol) & "," & ch34(tw_PodstKodKresk) & "," & ch34(tw_Nazwa) & "," & ch34(tw_Opis) & "," & ch34(tw_UrzNazwa) & "," & ch34(tw_SWW) & "," & ch34(tw_PKWiU) & "," & ch34(tw_JednMiary) & ",")
            SW.Write(ch34(vat_SymbolSp) & "," & NFormat(vat_StawkaSp) & "," & ch34(vat_SymbolZk) & "," & NFormat(vat_StawkaZk) & "," & NFormat(tw_ost_cenazak) & "," & NFormat(tc_CenaNettoSp) & "," & ch34(tw_JednMiaryZak) & "," & NFormat(tc_WalutaKurs) & "," & ch34(tc_WalutaId) & ",")
            SW.Write(ch34(tw_IdOpakowanie_tw_symbol) & "," & ch34(tw_JednStanMin) & "," & NFormat(tw_StanMin) & "," & NFormat(tw_CzasDostawy) & "," & ch34(tw_IdPodstDostawca) & "," & dateconv(tw_DniWaznosc_data) & "," & NFormat(tw_DniWaznosc) & "," & ch34(tw_JednMiary1) & "," & NFormat(tw_Objetosc) & ",")
            SW.Write(NFormat(tw_Wysokosc) & "," & ch34(tw_TwrdLimpopy) & "," & tw_CenaOtwarta.ToString & "," & ch34(tw_Uwagi) & "," & tc_PodstawaKC.ToString & "," & tw_WagaEtykiet.ToString & "," & ch34(tw_Pole1) & "," & ch34(tw_Pole2) & "," & ch34(tw_Pole3) & "," & ch34(tw_Pole4) & ",")
            SW.WriteLine(ch34(tw_Pole5) & "," & ch34(tw_Pole6) & "," & ch34(tw_Pole7) & "," & ch34(tw_Pole8))
        Next

        SW.WriteLine("")
        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("CENNIK"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")
        licz_rzedow = 0
        ' Uses the 20–30 progress band. rz_tw is not checked here because the first pass already
        ' returned False for any missing id.
        For Each rzad In towary_wybrane.Rows
            licz_rzedow = licz_rzedow + 1
            pg1.Value = pg_start + 20 + Int(licz_rzedow / liczba_wybranych * 10)
            rz_tw = sd_tw.Rows.Find(rzad("tw_id"))

            ' Price levels 1 to 10 map to columns tc_CenaNetto1..10, tc_CenaBrutto1..10 and so on.
            ' A level is exported only when its name in the first tw_Parametr row is non-blank.
            ' Example: if only names 1 and 3 are set, each product gets two lines. The lookup
            ' needs tw_Parametr to hold at least one row.
            For tctw = 1 To 10
                If IsDBNull(sd_twp.Rows(0).Item("twp_NazwaCeny" + tctw.ToString)) = False AndAlso sd_twp.Rows(0).Item("twp_NazwaCeny" + tctw.ToString).ToString.Trim.Length > 0 Then
                    Dim tw_symbol As String = lewo(rz_tw("tw_symbol"), 20)
                    Dim twp_NazwaCeny As String = lewo(sd_twp.Rows(0).Item("twp_NazwaCeny" + tctw.ToString), 20)
                    Dim tc_CenaNetto As Double = wart(rz_tw("tc_CenaNetto" + tctw.ToString))
                    Dim tc_CenaBrutto As Double = wart(rz_tw("tc_CenaBrutto" + tctw.ToString))
                    Dim tc_Narzut As Double = wart(rz_tw("tc_Narzut" + tctw.ToString))
                    Dim tc_Marza As Double = wart(rz_tw("tc_Marza" + tctw.ToString))
                    Dim tc_Zysk As Double = wart(rz_tw("tc_Zysk" + tctw.ToString))
                    SW.WriteLine(ch34(tw_symbol) & "," & ch34(twp_NazwaCeny) & "," & NFormat(tc_CenaNetto) & "," & NFormat(tc_CenaBrutto) & "," & NFormat(tc_Narzut) & "," & NFormat(tc_Marza) & "," & NFormat(tc_Zysk))
                End If
            Next
        Next

        SW.WriteLine("")
        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("GRUPYTOWAROW"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")
        licz_rzedow = 0
        For Each rzad In towary_wybrane.Rows
            licz_rzedow = licz_rzedow + 1
            pg1.Value = pg_start + 30 + Int(licz_rzedow / liczba_wybranych * 5)
            rz_tw = sd_tw.Rows.Find(rzad("tw_id"))
            ' Products with no group, meaning a null grt_Nazwa from the LEFT JOIN, produce no
            ' line.
            If rz_tw Is Nothing = False AndAlso Not IsDBNull(rz_tw("grt_Nazwa")) Then
                ' The group name is quoted like every text field, followed by a trailing comma.
                SW.WriteLine(ch34(rz_tw("tw_symbol")) + "," + ch34(rz_tw("grt_Nazwa")) + ",")
            End If
        Next

        SW.WriteLine("")
        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("CECHYTOWAROW"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")
        licz_rzedow = 0
        ' Uses the 35–40 progress band. The feature query's INNER JOIN drops products with no
        ' feature rows, so Select returns an empty array for them and nothing is written.
        For Each rzad In towary_wybrane.Rows
            licz_rzedow = licz_rzedow + 1
            pg1.Value = pg_start + 35 + Int(licz_rzedow / liczba_wybranych * 5)
            ' A DataTable.Select filter built from the id's text. It can return several rows, one
            ' per feature of the product.
            rz_cechy = sd_cht.Select("tw_id =" & rzad("tw_id").ToString)
            If rz_cechy.Length > 0 Then
                For tctw = 0 To rz_cechy.Length - 1
                    If IsDBNull(rz_cechy(tctw)("ctw_Nazwa")) = False Then
                        SW.WriteLine(ch34(rz_cechy(tctw)("tw_symbol")) + "," + ch34(rz_cechy(tctw)("ctw_Nazwa")))
                    End If
                Next
            End If
        Next

        SW.WriteLine("")

        ' The DataTables are disposed only on these normal exits; the early Return on a missing id
        ' leaves them to the garbage collector.
        sd_tw.Dispose()
        sd_kh.Dispose()
        sd_twp.Dispose()
        sd_cht.Dispose()

        Return wynik

    End Function

    ''' <summary>
    ''' Writes the [INFO] record followed by a blank line. rwp supplies the company's address and EU
    ''' VAT number, and rwm supplies the warehouse. Reading the columns happens before the Try, so a
    ''' missing column raises to the caller; only failures while writing are caught, reported
    ''' through blad, and returned as False.
    ''' </summary>
    Public Shared Function zapisz_naglowek_epp(ByVal SW As StreamWriter, ByVal rwp As DataRow, ByVal rwm As DataRow, ByVal DtOd As Date, ByVal DtDo As Date,
                                               ByVal program_tworzacy As String,
                                               Optional ByVal WersjaEPP As String = "1.05", Optional StronaKodowa As String = "1250") As Boolean
        Dim wynik As Boolean = True

        Dim pd_Nazwa As String
        Dim pd_NazwaPelna As String
        Dim pd_Miejscowosc As String
        Dim pd_Kod As String
        Dim pd_Adres As String
        Dim pd_nip As String

        Dim TypPakietu As String
        Dim RodzajEksportu As String
        Dim Program As String
        Dim mag_symbol As String
        Dim mag_nazwa As String
        Dim mag_opis As String
        Dim mag_Analityka As String
        Dim DaneOd As String
        Dim DataWygenerowania As Date
        Dim DaneNa As String
        Dim DataWAktualizacja As String
        Dim NIP_UE As String
        Dim Nip_ue_wypelniony As Byte

        ' A fixed package type and the fixed export kind "PLIK" are written into the header.
        TypPakietu = "3"
        Program = lewo(program_tworzacy, 255)
        RodzajEksportu = lewo("PLIK", 20)
        pd_Nazwa = lewo(rwp("adr_Nazwa"), 40)
        pd_NazwaPelna = lewo(rwp("adr_NazwaPelna"), 80)
        pd_Miejscowosc = lewo(rwp("adr_Miejscowosc"), 30)
        pd_Kod = lewo(rwp("adr_Kod"), 6)
        pd_Adres = lewo(rwp("adr_Adres"), 50)
        pd_nip = lewo(rwp("adr_nip"), 13)

        mag_symbol = lewo(rwm("mag_symbol"), 20)
        mag_nazwa = lewo(rwm("mag_nazwa"), 40)
        mag_opis = lewo(rwm("mag_opis"), 255)
        mag_Analityka = lewo(rwm("mag_Analityka"), 5)

        DaneOd = Left(program_tworzacy, 35)
        DataWygenerowania = Date.Today
        DaneNa = Left("Polska", 50)
        DataWAktualizacja = lewo("", 2)
        NIP_UE = lewo(rwp("pd_NIPUE"), 20)
        ' 1 when the EU VAT number is present, otherwise 0. A DBNull column gives "" from lewo and
        ' therefore 0.
        Nip_ue_wypelniony = IIf(String.IsNullOrEmpty(NIP_UE) = True, 0, 1)

        Try
            SW.WriteLine("[INFO]")
            SW.Write(ch34(WersjaEPP) & "," & TypPakietu & "," & StronaKodowa & "," & ch34(Program) & "," & ch34(RodzajEksportu) & ",")
            SW.Write(ch34(pd_Nazwa) & "," & ch34(pd_NazwaPelna) & "," & ch34(pd_Miejscowosc) & "," & ch34(pd_Kod) & "," & ch34(pd_Adres) & "," & ch34(pd_nip) & "," & ch34(mag_symbol) & ",")
            ' The literal ",1," places a constant 1 between the warehouse analytic code and the
            ' date range. dateconv formats DtOd, DtDo and today's date in the EPP style.
            SW.Write(ch34(mag_nazwa) & "," & ch34(mag_opis) & "," & ch34(mag_Analityka) & ",1," & dateconv(DtOd) & "," & dateconv(DtDo) & "," & ch34(DaneOd) & "," & dateconv(DataWygenerowania) & "," & ch34(DaneNa))
            SW.WriteLine("," & ch34(DataWAktualizacja) & "," & ch34(NIP_UE) & "," & Nip_ue_wypelniony.ToString)
            SW.WriteLine("")
        Catch ex As Exception
            blad("Bład zapisu pliku epp - nagłówka", ex, Nothing, Nothing)
            wynik = False
        End Try

        Return wynik

    End Function

    ''' <summary>
    ''' Returns the first liczba characters of st when st is a String, and "" for any other type,
    ''' including DBNull and numbers. st must not be Nothing, because GetType is called on it.
    ''' Example: lewo("ABCDEFGH", 3) gives "ABC", and lewo(DBNull.Value, 20) gives "".
    ''' </summary>
    Public Shared Function lewo(ByVal st As Object, ByVal liczba As Integer) As String
        Dim zwrot As String = ""
        If st.GetType.ToString = "System.String" Then
            zwrot = Left(st, liczba)
        End If
        Return zwrot
    End Function

    ''' <summary>
    ''' Quotes a text field. Strings that are empty or only whitespace, Nothing, and non-strings all
    ''' give "" without quotes, so the field shows up as nothing between two commas.
    ''' </summary>
    Public Shared Function ch34(ByVal st As Object) As String
        Dim zwrot As String = ""
        If Not st Is Nothing Then
            If st.GetType.ToString = "System.String" Then
                If st.Trim.Length > 0 Then
                    ' Embedded quotes are doubled and each CRLF becomes CR CR LF. Example: ab"c is
                    ' written as "ab""c".
                    zwrot = Chr(34) & st.Replace(Chr(34), Chr(34) + Chr(34)).Replace(Chr(13) & Chr(10), Chr(13) & Chr(13) & Chr(10)) & Chr(34)
                End If
            End If
        End If
        Return zwrot
    End Function

    ''' <summary>
    ''' Both date helpers only delegate to dt2str. This one uses the EPP date style; dateconv2 uses
    ''' the Polska style.
    ''' </summary>
    Public Shared Function dateconv(ByVal dt As Object) As String
        Return dt2str(dt, Daty2StrEnum.Dt2StrEPP)
    End Function

    Public Shared Function dateconv2(ByVal dt As Object) As String
        Return dt2str(dt, Daty2StrEnum.Dt2StrPolska)
    End Function

    ''' <summary>
    ''' Formats numbers with four decimals and a dot separator whatever the current culture.
    ''' Example: 23 gives "23.0000" even where Format would produce "23,0000". Only Double, Decimal,
    ''' Int32, Int16 and Byte are formatted; Nothing or any other type gives "0.0000".
    ''' </summary>
    Public Shared Function NFormat(ByVal licz As Object) As String
        Dim zwrot = "0.0000"
        If licz IsNot Nothing Then
            If licz.GetType.ToString = "System.Double" Or licz.GetType.ToString = "System.Decimal" _
                Or licz.GetType.ToString = "System.Int32" Or licz.GetType.ToString = "System.Int16" Or licz.GetType.ToString = "System.Byte" Then
                zwrot = Format(licz, "0.0000").Replace(",", ".")
            End If
        End If
        Return zwrot
    End Function

    ''' <summary>
    ''' Maps DBNull to Nothing and passes every other value through unchanged. wart0 below does the
    ''' same but maps DBNull to 0.
    ''' </summary>
    Public Shared Function wart(ByVal obj As Object) As Object
        Dim zwrot As Object
        If IsDBNull(obj) = True Then
            zwrot = Nothing
        Else
            zwrot = obj
        End If
        Return zwrot
    End Function

    Public Shared Function wart0(ByVal obj As Object) As Object
        Dim zwrot As Object
        If IsDBNull(obj) = True Then
            zwrot = 0
        Else
            zwrot = obj
        End If
        Return zwrot
    End Function

    Public Shared Function tw_ost_cenazak(ByVal twid As Integer, ByVal myconn As SqlConnection) As Double
        Dim zwrot As Double = 0
        Dim sql_command As SqlCommand = New SqlCommand

        Try
            sql_command.Connection = myconn
            sql_command.CommandTimeout = 1000

            sql_command.Parameters.Add("@TowId", SqlDbType.Int).Value = twid
            sql_command.Parameters("@TowId").Direction = ParameterDirection.Input

            sql_command.Parameters.Add("@Cena", SqlDbType.Money)
            sql_command.Parameters("@Cena").Direction = ParameterDirection.Output

            sql_command.CommandType = Data.CommandType.StoredProcedure
            sql_command.CommandText = "dbo.spSub_CenyPoziom_12"
            ' ExecuteScalar runs the procedure; its return value is ignored, and the result is
            ' taken from the output parameter.
            sql_command.ExecuteScalar()

            zwrot = sql_command.Parameters("@Cena").Value
        Catch ex As Exception
            zwrot = 0
        End Try

        sql_command.Dispose()

        Return zwrot
    End Function

    ''' <summary>
    ''' Emits three sections: KONTRAHENCI, GRUPYKONTRAHENTOW and CECHYKONTRAHENTOW. The loading,
    ''' failure and progress behaviour matches zapisz_towary_epp, but with a 0–35 progress band.
    ''' Contractors marked as one-off are left out of the main section but can still appear in the
    ''' group and feature sections.
    ''' </summary>
    Public Shared Function zapisz_kontrahenci_epp(ByVal SW As StreamWriter, ByVal kontrahenci_wybrani As DataTable, ByVal myconn As SqlConnection, ByVal pg_start As Byte, ByVal pg1 As Object) As Boolean
        Dim wynik As Boolean = True

        Dim sd_kh As New DataTable
        Dim sd_ckh As New DataTable

        Dim rzad As DataRow
        Dim rz_kh As DataRow
        Dim rz_cechy As DataRow()
        Dim pytanie As String
        Dim nr_cechy As Byte

        ' SET LANGUAGE ENGLISH runs in the same batch before the SELECT. The joins keep only
        ' address type 1 and the bank account that is primary, of object type 1 and with status
        ' 'N'. A second matching row for the same contractor would duplicate kh_id and make the
        ' primary key below fail.
        pytanie = "SET LANGUAGE ENGLISH " & vbCrLf &
            "SELECT K.*, A.*, grk_Nazwa, P.*, rb_IdObiektu, rb_Bank, rb_Numer " &
        "FROM dbo.kh__Kontrahent K " &
            "LEFT JOIN dbo.adr__Ewid A ON (K.kh_Id=A.adr_IdObiektu AND A.adr_TypAdresu=1) " &
            "LEFT JOIN dbo.sl_Panstwo P ON P.pa_Id=A.adr_IdPanstwo "
        pytanie &= "LEFT JOIN dbo.sl_GrupaKh ON kh_idGrupa=grk_Id " &
            "LEFT JOIN dbo.rb__RachBankowy R ON (K.kh_id=R.rb_IdObiektu AND R.rb_TypObiektu=1 and R.rb_Podstawowy=1 and R.rb_Status='N')"
        wynik = sql_Select(myconn, wynik, sd_kh, pytanie, "Błąd odczytu danych z bazy SQL.", Nothing, 1500)

        wynik = sql_Select(myconn, wynik, sd_ckh, "SELECT kh_id, kh_symbol, ckh_Nazwa " &
                                                    "FROM dbo.kh__Kontrahent " &
                                                    "LEFT JOIN dbo.kh_CechaKh ON kh_id=ck_IdKhnt " &
                                                    "INNER JOIN dbo.sl_cechaKh ON ck_IdCecha=ckh_Id " &
                                                    "ORDER BY kh_symbol", "Błąd odczytu danych z bazy SQL.", Nothing, 1500)

        If wynik = False Then
            sd_kh.Dispose()
            sd_ckh.Dispose()
            Return False
        End If

        ' Makes Rows.Find on kh_id possible. Only sd_kh needs a key, because features are fetched
        ' with Select.
        sd_kh.PrimaryKey = New DataColumn() {sd_kh.Columns("kh_id")}

        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("KONTRAHENCI"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")
        Dim licz_rzedow As Integer = 0
        Dim liczba_wybranych As Integer = kontrahenci_wybrani.Rows.Count
        For Each rzad In kontrahenci_wybrani.Rows
            licz_rzedow = licz_rzedow + 1
            pg1.Value = pg_start + Int(licz_rzedow / liczba_wybranych * 20)
            ' Selected rows whose kh_id is null are skipped silently. An id that is not null but
            ' not found aborts the export with False.
            If IsDBNull(rzad("kh_id")) = False Then
                rz_kh = sd_kh.Rows.Find(rzad("kh_id"))
                If rz_kh Is Nothing Then
                    blad("Błąd dla kontrahenta o id kh=" & rzad("kh_id"), Nothing, Nothing, Nothing)
                    Return False
                End If

                Dim kh_Rodzaj As Byte = CType(rz_kh("kh_Rodzaj"), Byte)
                Dim kh_PodVATZarejestrowanyWUE_bit As Byte
                Dim kh_Symbol As String = lewo(rz_kh("kh_symbol"), 40)
                Dim adr_Nazwa As String = lewo(rz_kh("adr_Nazwa"), 40)
                Dim adr_NazwaPelna As String = lewo(rz_kh("adr_NazwaPelna"), 80)
                Dim adr_Miejscowosc As String = lewo(rz_kh("adr_Miejscowosc"), 30)
                Dim adr_Kod As String = lewo(rz_kh("adr_Kod"), 6)
                Dim adr_Adres As String = lewo(rz_kh("adr_Adres"), 50)
                Dim adr_NIP As String = lewo(rz_kh("adr_NIP"), 20)
                Dim kh_REGON As String = lewo(rz_kh("kh_REGON"), 20)
                Dim adr_Telefon As String = lewo(rz_kh("adr_Telefon"), 50)
                Dim adr_Faks As String = lewo(rz_kh("adr_Faks"), 50)
                Dim adr_Www As String = lewo("", 50)
                Dim kh_EMail As String = lewo(rz_kh("kh_EMail"), 50)
                Dim kh_WWW As String = lewo(rz_kh("kh_WWW"), 50)
                Dim kh_Pracownik As String = lewo(rz_kh("kh_Pracownik"), 50)
                Dim kh_NrAnalitykaO As String = lewo(rz_kh("kh_NrAnalitykaO"), 5)
                Dim kh_NrAnalitykaD As String = lewo(rz_kh("kh_NrAnalitykaD"), 5)
                Dim kh_Pole1 As String = lewo(rz_kh("kh_Pole1"), 50)
                Dim kh_Pole2 As String = lewo(rz_kh("kh_Pole2"), 50)
                Dim kh_Pole3 As String = lewo(rz_kh("kh_Pole3"), 50)
                Dim kh_Pole4 As String = lewo(rz_kh("kh_Pole4"), 50)
                Dim kh_Pole5 As String = lewo(rz_kh("kh_Pole5"), 50)
                Dim kh_Pole6 As String = lewo(rz_kh("kh_Pole6"), 50)
                Dim kh_Pole7 As String = lewo(rz_kh("kh_Pole7"), 50)
                Dim kh_Pole8 As String = lewo(rz_kh("kh_Pole8"), 50)
                Dim rb_Bank As String = lewo(rz_kh("rb_Bank"), 50)
                Dim rb_Numer As String = lewo(rz_kh("rb_Numer"), 50)
                Dim pa_Nazwa As String = lewo(rz_kh("pa_Nazwa"), 50)
                Dim pa_KodPanstwaUE As String
                ' The EU country code is written only for contractors registered for EU VAT, and
                ' the flag is written as 1 or 0. The column must not be DBNull, because CType to
                ' Boolean would then throw.
                If CType(rz_kh("kh_PodVATZarejestrowanyWUE"), Boolean) = True Then
                    pa_KodPanstwaUE = lewo(rz_kh("pa_KodPanstwaUE"), 2)
                    kh_PodVATZarejestrowanyWUE_bit = 1
                Else
                    pa_KodPanstwaUE = ""
                    kh_PodVATZarejestrowanyWUE_bit = 0
                End If

                ' Only contractors with kh_jednorazowy equal to 0 get a record. The values above
                ' are still read for the others.
                If rz_kh("kh_jednorazowy") = 0 Then
                    SW.Write(kh_Rodzaj.ToString & "," & ch34(kh_Symbol) & "," & ch34(adr_Nazwa) & "," & ch34(adr_NazwaPelna) & "," & ch34(adr_Miejscowosc) & "," & ch34(adr_Kod) & "," & ch34(adr_Adres) & "," & ch34(adr_NIP) & "," & ch34(kh_REGON) & ",")
                    SW.Write(ch34(adr_Telefon) & "," & ch34(adr_Faks) & "," & ch34(adr_Www) & "," & ch34(kh_EMail) & "," & ch34(kh_WWW) & "," & ch34(kh_Pracownik) & "," & ch34(kh_NrAnalitykaO) & "," & ch34(kh_NrAnalitykaD) & "," & ch34(kh_Pole1) & ",")
                    SW.Write(ch34(kh_Pole2) & "," & ch34(kh_Pole3) & "," & ch34(kh_Pole4) & "," & ch34(kh_Pole5) & "," & ch34(kh_Pole6) & "," & ch34(kh_Pole7) & "," & ch34(kh_Pole8) & "," & ch34(rb_Bank) & "," & ch34(rb_Numer) & ",")
                    SW.WriteLine(ch34(pa_Nazwa) & "," & ch34(pa_KodPanstwaUE) & "," & kh_PodVATZarejestrowanyWUE_bit.ToString)
                End If
            End If
        Next

        SW.WriteLine("")
        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("GRUPYKONTRAHENTOW"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")
        licz_rzedow = 0
        ' Unlike the other two loops, this one does not check for a null kh_id, and it writes any
        ' contractor that has a group, including one-off ones.
        For Each rzad In kontrahenci_wybrani.Rows
            licz_rzedow = licz_rzedow + 1
            pg1.Value = pg_start + 20 + Int(licz_rzedow / liczba_wybranych * 10)
            rz_kh = sd_kh.Rows.Find(rzad("kh_id"))
            If rz_kh Is Nothing = False AndAlso Not IsDBNull(rz_kh("grk_Nazwa")) Then
                SW.WriteLine(ch34(rz_kh("kh_symbol")) + "," + ch34(rz_kh("grk_Nazwa")))
            End If
        Next

        SW.WriteLine("")
        SW.WriteLine("[NAGLOWEK]")
        SW.WriteLine(ch34("CECHYKONTRAHENTOW"))
        SW.WriteLine("")
        SW.WriteLine("[ZAWARTOSC]")
        licz_rzedow = 0
        For Each rzad In kontrahenci_wybrani.Rows
            licz_rzedow = licz_rzedow + 1
            pg1.Value = pg_start + 30 + Int(licz_rzedow / liczba_wybranych * 5)
            If IsDBNull(rzad("kh_id")) = False Then
                ' Filters the preloaded feature table by the id's text. The query's INNER JOIN
                ' means that only contractors with at least one feature row are present.
                rz_cechy = sd_ckh.Select("kh_id =" & rzad("kh_id").ToString)
                If rz_cechy.Length > 0 Then
                    For nr_cechy = 0 To rz_cechy.Length - 1
                        If IsDBNull(rz_cechy(nr_cechy)("ckh_Nazwa")) = False Then
                            SW.WriteLine(ch34(rz_cechy(nr_cechy)("kh_symbol")) & "," & ch34(rz_cechy(nr_cechy)("ckh_Nazwa")))
                        End If
                    Next
                End If
            End If
        Next

        SW.WriteLine("")

        sd_kh.Dispose()
        sd_ckh.Dispose()

        Return wynik

    End Function

    ''' <summary>
    ''' Trims, truncates to IloscZnakow, doubles quotes and then wraps the result in quotes unless
    ''' it is empty. Truncation happens before doubling, so the quoted result can be longer than
    ''' IloscZnakow+2. tekst must not be Nothing, because Trim is called on it.
    ''' </summary>
    Public Shared Function StringsLeftEPP(ByVal tekst As String, ByVal IloscZnakow As Integer) As String
        Dim zwrot As String = ""
        zwrot = Left(tekst.Trim, IloscZnakow).Replace(Chr(34), Chr(34) + Chr(34))
        If Not String.IsNullOrEmpty(zwrot) Then zwrot = Chr(34) + zwrot + Chr(34)
        Return zwrot
    End Function

    'Zwraca string przekonwertowany z jednego kodowania do drugiego.
    Public Shared Function TxtConvert(ByVal p_from As String, ByVal p_to As String, ByVal p_in As String) As String
        ' Remaps characters between encodings chosen by three-letter codes, using a table of rows
        ' by 18 columns: a character found in column c of the source row is replaced by column c
        ' of the target row. Row 0 is never filled, and index 0 is used for any code the Select
        ' Case blocks do not list.
        Dim pl_chars(13, 18) As Byte 'Tablica z polskimi znakami w roznych kodowaniach
        Dim i As Integer   'licznik petli
        Dim ie As Integer  'licznik petli 2
        Dim zn As Integer  'kod odczytanego znaku
        Dim po_wymianie As Integer ' po wymianie
        Dim tekst As String
        Dim po_konwersji As String

        ' When the two codes are equal, the input is returned trimmed but otherwise untouched, and
        ' CharToOem is not called.
        If p_from <> p_to Then

            tekst = p_in
            Dim out As String = p_in
            ' out starts as a copy of p_in so that the destination buffer is as long as the
            ' source. The remapping below works on out, not on the original text.
            CharToOem(tekst, out)
            p_in = out

            ' Row 1 is built from Asc of unaccented letters. It is reachable only as a target,
            ' through "ASC".
            pl_chars(1, 1) = Asc("A") : pl_chars(1, 2) = Asc("C") : pl_chars(1, 3) = Asc("E")
                pl_chars(1, 4) = Asc("L") : pl_chars(1, 5) = Asc("N") : pl_chars(1, 6) = Asc("O")
            pl_chars(1, 7) = Asc("S") : pl_chars(1, 8) = Asc("Z") : pl_chars(1, 9) = Asc("Z")
            pl_chars(1, 10) = Asc("a") : pl_chars(1, 11) = Asc("c") : pl_chars(1, 12) = Asc("e")
            pl_chars(1, 13) = Asc("l") : pl_chars(1, 14) = Asc("n") : pl_chars(1, 15) = Asc("o")
            pl_chars(1, 16) = Asc("s") : pl_chars(1, 17) = Asc("z") : pl_chars(1, 18) = Asc("z")

            pl_chars(2, 1) = &H8F : pl_chars(2, 2) = &H95 : pl_chars(2, 3) = &H90
                pl_chars(2, 4) = &H9C : pl_chars(2, 5) = &HA5 : pl_chars(2, 6) = &HA3
            pl_chars(2, 7) = &H98 : pl_chars(2, 8) = &HA0
            pl_chars(2, 9) = &HA1 : pl_chars(2, 10) = &H86 : pl_chars(2, 11) = &H8D
            pl_chars(2, 12) = &H91
            pl_chars(2, 13) = &H92 : pl_chars(2, 14) = &HA4 : pl_chars(2, 15) = &HA2
            pl_chars(2, 16) = &H9E : pl_chars(2, 17) = &HA6 : pl_chars(2, 18) = &HA7

            pl_chars(3, 1) = &H80 : pl_chars(3, 2) = &H81 : pl_chars(3, 3) = &H82
                pl_chars(3, 4) = &H83 : pl_chars(3, 5) = &H84 : pl_chars(3, 6) = &H85
            pl_chars(3, 7) = &H86 : pl_chars(3, 8) = &H88
            pl_chars(3, 9) = &H87
            pl_chars(3, 10) = &HA0 : pl_chars(3, 11) = &HA1 : pl_chars(3, 12) = &HA2
            pl_chars(3, 13) = &HA3 : pl_chars(3, 14) = &HA4 : pl_chars(3, 15) = &HA5
            pl_chars(3, 16) = &HA6 : pl_chars(3, 17) = &HA8 : pl_chars(3, 18) = &HA7

            pl_chars(4, 1) = &H80 : pl_chars(4, 2) = &H81 : pl_chars(4, 3) = &H82
                pl_chars(4, 4) = &H83 : pl_chars(4, 5) = &H84 : pl_chars(4, 6) = &H85
            pl_chars(4, 7) = &H86 : pl_chars(4, 8) = &H88
            pl_chars(4, 9) = &H87
            pl_chars(4, 10) = &H90 : pl_chars(4, 11) = &H91 : pl_chars(4, 12) = &H92
            pl_chars(4, 13) = &H93 : pl_chars(4, 14) = &H94 : pl_chars(4, 15) = &H95
            pl_chars(4, 16) = &H96 : pl_chars(4, 17) = &H98 : pl_chars(4, 18) = &H97

            pl_chars(5, 1) = &H80 : pl_chars(5, 2) = &H81 : pl_chars(5, 3) = &H82
                pl_chars(5, 4) = &H83 : pl_chars(5, 5) = &H84 : pl_chars(5, 6) = &H85
            pl_chars(5, 7) = &H86 : pl_chars(5, 8) = &H88
            pl_chars(5, 9) = &H87
            pl_chars(5, 10) = &H89 : pl_chars(5, 11) = &H8A : pl_chars(5, 12) = &H8B
            pl_chars(5, 13) = &H8C : pl_chars(5, 14) = &H8D : pl_chars(5, 15) = &H8E
            pl_chars(5, 16) = &H8F : pl_chars(5, 17) = &H91 : pl_chars(5, 18) = &H90

            pl_chars(6, 1) = &HA4 : pl_chars(6, 2) = &H8F : pl_chars(6, 3) = &HA8 : pl_chars(6, 4) = &H9D
            pl_chars(6, 5) = &HE3 : pl_chars(6, 6) = &HE0 : pl_chars(6, 7) = &H97
            pl_chars(6, 8) = &H8D : pl_chars(6, 9) = &HBD : pl_chars(6, 10) = &HA5
                pl_chars(6, 11) = &H86 : pl_chars(6, 12) = &HA9 : pl_chars(6, 13) = &H88
            pl_chars(6, 14) = &HE4 : pl_chars(6, 15) = &HA2 : pl_chars(6, 16) = &H98
            pl_chars(6, 17) = &HAB : pl_chars(6, 18) = &HBE

            pl_chars(7, 1) = &H8F : pl_chars(7, 2) = &H80 : pl_chars(7, 3) = &H90
                pl_chars(7, 4) = &H9C : pl_chars(7, 5) = &HA5 : pl_chars(7, 6) = &H99
            pl_chars(7, 7) = &HEB : pl_chars(7, 8) = &H9D : pl_chars(7, 9) = &H92
                pl_chars(7, 10) = &HA0 : pl_chars(7, 11) = &H9B : pl_chars(7, 12) = &H82
                pl_chars(7, 13) = &H9F : pl_chars(7, 14) = &HA4 : pl_chars(7, 15) = &HA2
            pl_chars(7, 16) = &H87 : pl_chars(7, 17) = &HA8 : pl_chars(7, 18) = &H91

            pl_chars(8, 1) = &H80 : pl_chars(8, 2) = &H81 : pl_chars(8, 3) = &H82
                pl_chars(8, 4) = &H83 : pl_chars(8, 5) = &H84 : pl_chars(8, 6) = &H85
            pl_chars(8, 7) = &H86 : pl_chars(8, 8) = &H87 : pl_chars(8, 9) = &H88
                pl_chars(8, 10) = &H89 : pl_chars(8, 11) = &H8A : pl_chars(8, 12) = &H8B
            pl_chars(8, 13) = &H8C : pl_chars(8, 14) = &H8D : pl_chars(8, 15) = &H8E
                pl_chars(8, 16) = &H8F : pl_chars(8, 17) = &H90 : pl_chars(8, 18) = &H91

            pl_chars(9, 1) = &H8F : pl_chars(9, 2) = &H80 : pl_chars(9, 3) = &H90
                pl_chars(9, 4) = &H9C : pl_chars(9, 5) = &HA5 : pl_chars(9, 6) = &H93
            pl_chars(9, 7) = &H98 : pl_chars(9, 8) = &H9D : pl_chars(9, 9) = &H92
                pl_chars(9, 10) = &HA0 : pl_chars(9, 11) = &H9B : pl_chars(9, 12) = &H82
                pl_chars(9, 13) = &H9F : pl_chars(9, 14) = &HA4 : pl_chars(9, 15) = &HA2
            pl_chars(9, 16) = &H87 : pl_chars(9, 17) = &HA8 : pl_chars(9, 18) = &H91

            pl_chars(10, 1) = &HA1 : pl_chars(10, 2) = &HC6 : pl_chars(10, 3) = &HCA
                pl_chars(10, 4) = &HA3 : pl_chars(10, 5) = &HD1 : pl_chars(10, 6) = &HD3
                pl_chars(10, 7) = &HA6 : pl_chars(10, 8) = &HAC : pl_chars(10, 9) = &HAF
            pl_chars(10, 10) = &HB1 : pl_chars(10, 11) = &HE6 : pl_chars(10, 12) = &HEA
                pl_chars(10, 13) = &HB3 : pl_chars(10, 14) = &HF1 : pl_chars(10, 15) = &HF3
            pl_chars(10, 16) = &HB6 : pl_chars(10, 17) = &HBC : pl_chars(10, 18) = &HBF

            pl_chars(11, 1) = &H84 : pl_chars(11, 2) = &H8C : pl_chars(11, 3) = &HA2
                pl_chars(11, 4) = &HFC : pl_chars(11, 5) = &HC1 : pl_chars(11, 6) = &HEE
                pl_chars(11, 7) = &HE5 : pl_chars(11, 8) = &H8F : pl_chars(11, 9) = &HFB
            pl_chars(11, 10) = &H88 : pl_chars(11, 11) = &H8D : pl_chars(11, 12) = &HAB
                pl_chars(11, 13) = &HB8 : pl_chars(11, 14) = &HC4 : pl_chars(11, 15) = &H97
                pl_chars(11, 16) = &HE6 : pl_chars(11, 17) = &H90 : pl_chars(11, 18) = &HFD

            pl_chars(12, 1) = &HA5 : pl_chars(12, 2) = &HC6 : pl_chars(12, 3) = &HCA
                pl_chars(12, 4) = &HA3 : pl_chars(12, 5) = &HD1 : pl_chars(12, 6) = &HD3
            pl_chars(12, 7) = &H8C : pl_chars(12, 8) = &H8F : pl_chars(12, 9) = &HAF
            pl_chars(12, 10) = &HB9 : pl_chars(12, 11) = &HE6 : pl_chars(12, 12) = &HEA
            pl_chars(12, 13) = &HB3 : pl_chars(12, 14) = &HF1 : pl_chars(12, 15) = &HF3
            pl_chars(12, 16) = &H9C : pl_chars(12, 17) = &H9F : pl_chars(12, 18) = &HBF

            pl_chars(13, 1) = &H2C : pl_chars(13, 2) = &H27 : pl_chars(13, 3) = &H2C
                pl_chars(13, 4) = &H2F : pl_chars(13, 5) = &H27 : pl_chars(13, 6) = &H27
            pl_chars(13, 7) = &H27 : pl_chars(13, 8) = &H27 : pl_chars(13, 9) = &H2D
            pl_chars(13, 10) = &H2C : pl_chars(13, 11) = &H27 : pl_chars(13, 12) = &H2C
                pl_chars(13, 13) = &H2F : pl_chars(13, 14) = &H27 : pl_chars(13, 15) = &H27
            pl_chars(13, 16) = &H27 : pl_chars(13, 17) = &H27 : pl_chars(13, 18) = &H2D

            ' Source codes cover rows 2 to 12 only. "ASC" and "STD" are accepted as targets but
            ' not as sources.
            Dim kod_from As Byte
            Select Case UCase(p_from)
                Case "MAZ" : kod_from = 2
                Case "CSK" : kod_from = 3
                Case "CYF" : kod_from = 4
                Case "DHN" : kod_from = 5
                Case "LAT" : kod_from = 6
                Case "IEA" : kod_from = 7
                Case "LOG" : kod_from = 8
                Case "MIC" : kod_from = 9
                Case "ISO" : kod_from = 10
                Case "MAC" : kod_from = 11
                Case "WIN" : kod_from = 12
            End Select

            ' Codes are compared in upper case, so lower-case codes work as well.
            Dim kod_to As Byte
            Select Case UCase(p_to)
                Case "MAZ" : kod_to = 2
                Case "CSK" : kod_to = 3
                Case "CYF" : kod_to = 4
                Case "DHN" : kod_to = 5
                Case "LAT" : kod_to = 6
                Case "IEA" : kod_to = 7
                Case "LOG" : kod_to = 8
                Case "MIC" : kod_to = 9
                Case "ISO" : kod_to = 10
                Case "MAC" : kod_to = 11
                Case "WIN" : kod_to = 12
                Case "ASC" : kod_to = 1
                Case "STD" : kod_to = 13
            End Select

            po_konwersji = ""

            ' Asc and Chr go through the current ANSI code page, so values above 127 depend on the
            ' system's code page settings.
            For i = 0 To p_in.Length - 1
                zn = Asc(p_in.Substring(i, 1))
                ' po_wymianie is reset to the original code on each column. If no column matches,
                ' the character is kept; if several columns match, the first one wins.
                For ie = 1 To 18
                    po_wymianie = zn
                    If zn = pl_chars(kod_from, ie) Then
                        po_wymianie = pl_chars(kod_to, ie)
                        Exit For
                    End If
                Next
                po_konwersji = po_konwersji + Chr(po_wymianie)
            Next
        Else
            po_konwersji = p_in
        End If
        ' Leading and trailing spaces are always removed from the result, even when no conversion
        ' was needed.
        Return Trim(po_konwersji)

    End Function
End Class
