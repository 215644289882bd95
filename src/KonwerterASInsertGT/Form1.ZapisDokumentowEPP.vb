' Writes accounting documents to an open StreamWriter as EPP text records. Each writer takes one
' document DataRow and converts contractor text with Zapis_EPP.TxtConvert using the form's pll
' field and "WIN", and dates with dateconv. It then writes a [NAGLOWEK] section as a single
' comma-separated line followed by a blank line. epp_obrotowe also calls zapisz_zawartosc, which
' appends a [ZAWARTOSC] section of VAT rows taken from the form-level FakturyPoz table, so that
' table must already hold the positions for the document. Failures are reported through
' Wspolne_RALSAZA.blad, and the writer returns False instead of throwing.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.IO


#End Region

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Deklaracje"

#End Region


#Region "Dokumenty obrotowe"
    ''' <summary>
    ''' Builds and writes one turnover document: a header plus its VAT content. It returns False if
    ''' preparing the fields fails, if writing the header fails, or if zapisz_zawartosc reports an
    ''' error. When preparation fails, nothing is written for this document. Amounts default to 0
    ''' when their column is DBNull, and payment starts at 0 in PLN at rate 1.
    ''' </summary>
    Private Function epp_obrotowe(ByVal sw As StreamWriter, ByVal rw As DataRow, ByRef khTable As DataTable) As Boolean

        Dim ret = True
        Dim ruchGosp As String = ""
        Dim typDok As Integer
        Dim numerKor As String = ""
        Dim numerDokumentu As String = ""
        Dim sz As String = ""
        Dim kodPocztowy As String = ""
        Dim nazwaPelna As String = ""
        Dim nip As String = ""
        Dim nazwa As String = ""
        Dim adres As String = ""
        Dim miasto As String = ""
        Dim symbolKh As String = ""
        Dim formaPl As String = ""
        Dim waluta As String = "PLN"
        Dim dataWyst As String = ""
        Dim dataOperacji As String = ""
        Dim dataWplywu As String = ""
        Dim opis2 As String = ""
        Dim szablonId As String = ""
        Dim szablonNazwa As String = ""
        Dim kraj As String = "Polska"
        Dim kodKraj As String = "PL"
        Dim dokEU As String = "0"
        Dim wartNetto As Decimal
        Dim wartVat As Decimal
        Dim wartBrutto As Decimal
        Dim koszt As Decimal
        Dim doZaplaty As Decimal
        Dim zaplacono As Decimal
        Dim kurs As Decimal = 1
        Dim mnoznik As Integer = 1
        Dim anp As Integer = 0
        Dim wartoscDok As Decimal
        Dim wartoscDod As Decimal
        Dim vatDod As Decimal
        Dim dataTermin As String = ""
        Dim pusta As Boolean = False
        Dim dataKor As String = ""
        Try
            typDok = rw("dok_Typ")
            wartNetto = IIf(IsDBNull(rw("dok_WartNetto")), 0, rw("dok_WartNetto"))
            wartVat = IIf(IsDBNull(rw("dok_WartVAT")), 0, rw("dok_WartVAT"))
            wartBrutto = IIf(IsDBNull(rw("dok_WartBrutto")), 0, rw("dok_WartBrutto"))
            koszt = IIf(IsDBNull(rw("dok_Koszt")), 0, rw("dok_Koszt"))
            ' The full gross value is due by default; only a cash payment form below changes what
            ' counts as already paid.
            doZaplaty = wartBrutto

            zaplacono = 0
            waluta = "PLN"
            kurs = 1

            symbolKh = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_symbol").ToString.Trim)
            nazwa = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_nazwa").ToString.Trim)
            nazwaPelna = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_nazwa").ToString.Trim)
            adres = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_adres").ToString.Trim)
            miasto = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_miasto").ToString.Trim)
            kodPocztowy = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_kodPocztowy").ToString.Trim)
            dataWyst = Zapis_EPP.dateconv(rw("dok_DataWystaw"))
            dataOperacji = Zapis_EPP.dateconv(rw("dok_dataOperacji"))
            ' The tax id is uppercased, trimmed and stripped of "NIP", colons, pipes and spaces
            ' before conversion, so "nip: 12-34" becomes "12-34"; dashes are kept.
            nip = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_nip").ToString.ToUpper.Trim.Replace("NIP", "").Replace(":", "").Replace("|", "").Replace(" ", ""))
            Zapis_EPP.TxtConvert(pll, "WIN", rw("dok_Uwagi").ToString.Trim)

            szablonId = rw("szablon_id").ToString
            szablonNazwa = Zapis_EPP.TxtConvert(pll, "WIN", rw("szablon_nazwa").ToString.Trim)

            kraj = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_Panstwo").ToString.Trim)
            kodKraj = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_PanstwoKod").ToString.Trim)
            ' A DBNull EU registration flag counts as not registered ("0"); any true value becomes
            ' "1".
            If IsDBNull(rw("kh_UERej")) Then
                dokEU = "0"
            Else
                dokEU = IIf(rw("kh_UERej"), "1", "0")
            End If

            If IsDBNull(rw("dok_FormaPlatn")) Then
                formaPl = ""
            Else
                formaPl = Zapis_EPP.TxtConvert(pll, "WIN", rw("dok_FormaPlatn"))
            End If

            numerDokumentu = Zapis_EPP.TxtConvert(pll, "WIN", rw("dok_numer").ToString.Trim)
            dataTermin = Zapis_EPP.dateconv(rw("dok_dataTermin"))
            ' If dateconv yields an empty due date, the issue date is used, so the header always
            ' carries a payment term.
            If String.IsNullOrEmpty(dataTermin) Then dataTermin = Zapis_EPP.dateconv(rw("dok_DataWystaw"))
            ' Both names read the same column; this fallback only matters if the conversion leaves
            ' the full name empty.
            If nazwaPelna = "" Then nazwaPelna = nazwa

            opis2 = ""
            dataWplywu = ""

            ruchGosp = rw("dok_Rodzaj")
            numerKor = Zapis_EPP.TxtConvert(pll, "WIN", rw("dok_numerKor").ToString.Trim)
            dataKor = IIf(IsDBNull(rw("dok_DataWystawKor")), "", Zapis_EPP.dateconv(rw("dok_DataWystawKor")))

            ' A payment form containing "GOTÓWKA" in any letter case marks the document as fully
            ' paid: with gross 123.00, zaplacono and doZaplaty both become 123.00.
            If formaPl.Trim.ToUpper.Contains("GOTÓWKA") Then
                zaplacono = doZaplaty
            End If

            ' The document type selects per-type header values. Types not listed, and those with
            ' empty cases, keep the defaults: content written, multiplier 1, anp 0, empty receipt
            ' date and description.
            Select Case typDok

            '[ FV ]
            '1,Faktura VAT,FV_DOK

                Case tw_instynkt.GTTypDok.FZ
                    pusta = False
                    ' The receipt date falls back to the issue date when no receipt date is
                    ' stored. The description holds the supplier's own number, or the internal
                    ' number tagged " (nr wewn)" when that is missing; for "FZ 5/2" that gives "FZ
                    ' 5/2 (nr wewn)".
                    dataWplywu = IIf(IsDBNull(rw("dok_dataOtrzymania")), Zapis_EPP.dateconv(rw("dok_DataWystaw")), Zapis_EPP.dateconv(rw("dok_dataOtrzymania")))
                    opis2 = IIf(IsDBNull(rw("dok_numerOrg")), "", rw("dok_numerOrg").ToString.Trim)
                    If String.IsNullOrEmpty(opis2) Then opis2 = numerDokumentu & " (nr wewn)"
                    '[/ FV ]

            '[ EW2 (FVZ) ]
            '3,Faktura otrzymana VAT,FVZ,Dokument otrzymanej Faktury VAT - Purchase Invoice
                Case tw_instynkt.GTTypDok.RZ
                    pusta = False
                    dataWplywu = IIf(IsDBNull(rw("dok_dataOtrzymania")), Zapis_EPP.dateconv(rw("dok_DataWystaw")), Zapis_EPP.dateconv(rw("dok_dataOtrzymania")))
                    opis2 = IIf(IsDBNull(rw("dok_numerOrg")), "", rw("dok_numerOrg").ToString.Trim)
                    If String.IsNullOrEmpty(opis2) Then opis2 = numerDokumentu & " (nr wewn)"
                    '[/ EW2 (FVZ) ]

            '[ WP (PA) ]
            '2,Paragon,PA                           Sales receipt - Paragon
                Case tw_instynkt.GTTypDok.FS
                    pusta = False
                    '[/ WP (PA) ]

            '[ FVB (WB) ]
            '210,Faktura VAT bezpośrednia,WB
                Case 210
                    pusta = False
                    ' Type 210 is the only case that sets anp; zapisz_zawartosc also writes the
                    ' extra column groups for this type.
                    anp = 39
                    '[/ FVB (WB) ]

            '[ FVB ]
            '21,Faktura VAT RR,FVB
                Case tw_instynkt.GTTypDok.PA
                    pusta = False
                    '[/ FVB ]

            '[ Pobrania za granicę ]
            '10,Wydanie zewnêtrzne,WZ,Magazynowy dokument wydania zewnętrznego - External Release Document
            '11,Przyjêcie wewnêtrzne,PW,Magazynowy dokument przyjęcia wewnętrznego - Internal Release Document
                Case tw_instynkt.GTTypDok.PZ, tw_instynkt.GTTypDok.WZ
                    ' These types write an empty [ZAWARTOSC] section and a multiplier of 0 in the
                    ' header.
                    pusta = True
                    mnoznik = 0
                    '[/ Pobrania za granicę ]

            '[FZ]
                Case tw_instynkt.GTTypDok.KFZ
                    pusta = False
                    ' Corrections need a corrected-document reference, so a missing number becomes
                    ' "(brak numeru)" and a missing correction date becomes the issue date.
                    If String.IsNullOrEmpty(numerKor) Then numerKor = "(brak numeru)"
                    If String.IsNullOrEmpty(dataKor) Then dataKor = dataWyst
                    dataWplywu = IIf(IsDBNull(rw("dok_dataOtrzymania")), Zapis_EPP.dateconv(rw("dok_DataWystaw")), Zapis_EPP.dateconv(rw("dok_dataOtrzymania")))
                    opis2 = IIf(IsDBNull(rw("dok_numerOrg")), "", rw("dok_numerOrg").ToString.Trim)
                    If String.IsNullOrEmpty(opis2) Then opis2 = numerDokumentu & " (nr wewn)"

            '[ BMZ]
                Case tw_instynkt.GTTypDok.KFS
                    pusta = False
                    If String.IsNullOrEmpty(numerKor) Then numerKor = "(brak numeru)"
                    If String.IsNullOrEmpty(dataKor) Then dataKor = dataWyst

            '[ BPZ ]
                Case tw_instynkt.GTTypDok.ZW
                    pusta = False
                    If String.IsNullOrEmpty(numerKor) Then numerKor = "(brak numeru)"
                    If String.IsNullOrEmpty(dataKor) Then dataKor = dataWyst

            '[ BMW ]
                Case tw_instynkt.GTTypDok.RS
                Case 7
                Case 8
                Case tw_instynkt.GTTypDok.MM
                Case tw_instynkt.GTTypDok.PW
                Case tw_instynkt.GTTypDok.RW
            End Select

        Catch ex As Exception
            ' Clearing ret here stops the header from being written, but the WNT code is still
            ' evaluated below.
            Wspolne_RALSAZA.blad("Błąd przygotowania zapisu dokumentu obrotowego EPP", ex, Nothing, Nothing)
            ret = False
        End Try

        ' The stored WNT flag is mapped to the export code: 0 stays 0, 1 becomes 2, 2 becomes 12,
        ' and anything else becomes 0. kodWnt is a String compared with numeric cases, so a text
        ' value such as "1" still matches Case 1.
        Dim kodWnt As String
        Try
            If Not IsDBNull(rw("dok_WNT")) Then
                kodWnt = rw("dok_WNT")
            Else
                kodWnt = 0
            End If
            Select Case kodWnt
                Case 0
                    kodWnt = 0
                Case 1
                    kodWnt = 2
                Case 2
                    kodWnt = 12
                Case Else
                    kodWnt = 0
            End Select
        Catch ex As Exception
            kodWnt = 0
        End Try

        Dim bladZawartosci As String
        Try
            If ret Then
                ' The header is one line split across several Write calls. Its field order and the
                ' fixed literals between fields make up the record layout, so fields must not be
                ' moved or added without shifting every later column. Apostrophes are removed from
                ' the names, city and address before they are written.
                sw.WriteLine("[NAGLOWEK]")
                sw.Write(Zapis_EPP.StringsLeftEPP(ruchGosp, 3) & "," & "1,0," & wartoscDok.ToString & "," & Zapis_EPP.StringsLeftEPP(opis2, 20) & ",,")
                sw.Write(Zapis_EPP.StringsLeftEPP(numerDokumentu, 30) & "," & Zapis_EPP.StringsLeftEPP(numerKor, 30) & "," & dataKor & ",,")
                sw.Write(Zapis_EPP.StringsLeftEPP(sz, 3) & "," & Zapis_EPP.StringsLeftEPP(symbolKh, 20) & "," & Zapis_EPP.StringsLeftEPP(nazwa.Replace("'", ""), 40) & "," & Zapis_EPP.StringsLeftEPP(nazwaPelna.Replace("'", ""), 255) & ",")
                sw.Write(Zapis_EPP.StringsLeftEPP(miasto.Replace("'", ""), 30) & "," & Zapis_EPP.StringsLeftEPP(kodPocztowy, 6) & "," & Zapis_EPP.StringsLeftEPP(adres.Replace("'", ""), 50) & ",")
                sw.Write(Zapis_EPP.StringsLeftEPP(nip, 20) & "," & Zapis_EPP.StringsLeftEPP(szablonId, 30) & "," & Zapis_EPP.StringsLeftEPP(szablonNazwa, 50) & ",,")
                sw.Write(dataWyst & "," & dataOperacji & "," & dataWplywu)
                sw.Write(",1,1,""Cena ostanitej dost."",")
                sw.Write(Zapis_EPP.NFormat(wartNetto) & "," & Zapis_EPP.NFormat(wartVat) & "," & Zapis_EPP.NFormat(wartBrutto) & "," & Zapis_EPP.NFormat(koszt) & ",,0.0000," & Zapis_EPP.StringsLeftEPP(formaPl, 30) & ",")
                ' mnoznik and anp are placed here as plain integers, so the 0 set for the PZ/WZ
                ' types shows up in this column.
                sw.Write(dataTermin & "," & Zapis_EPP.NFormat(zaplacono) & "," & Zapis_EPP.NFormat(doZaplaty) & ",0,0," & mnoznik.ToString & "," & anp.ToString & ",""Szef"",""Szef"",,0.0000,0.0000,")
                sw.Write(Zapis_EPP.StringsLeftEPP(waluta, 3) & "," & Zapis_EPP.NFormat(kurs) & ",,,,," & "0,0," & kodWnt.ToString & "," & Zapis_EPP.StringsLeftEPP(sz, 50) & "," & Zapis_EPP.NFormat(wartoscDod) & "," & Zapis_EPP.StringsLeftEPP(sz, 50) & "," & Zapis_EPP.NFormat(vatDod) & ",")
                sw.WriteLine(Zapis_EPP.StringsLeftEPP(kraj, 50) & "," & Zapis_EPP.StringsLeftEPP(kodKraj, 2) & "," & dokEU)
                ' The blank line ends the header section before the content section starts.
                sw.WriteLine("")
                ' zapisz_zawartosc signals success with an empty string. Any text it returns is
                ' its error message, which is logged with the document number and makes this
                ' method return False. The header already written stays in the stream.
                bladZawartosci = zapisz_zawartosc(sw, rw, pusta)
                If bladZawartosci.Trim.Length > 0 Then
                    Wspolne_RALSAZA.blad("Wystąpił błąd przy zapisie dokumentu (zawartość VAT): " & numerDokumentu & " Opis błędu: " & bladZawartosci, Nothing, Nothing, Nothing)
                    ret = False
                End If
            End If
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Wystąpił błąd przy zapisie dokumentu numer: " & numerDokumentu, ex, Nothing, Nothing)
            ret = False
        End Try
        epp_obrotowe = ret
    End Function

    ''' <summary>
    ''' Writes the [ZAWARTOSC] section for one document. It scans every row of FakturyPoz and writes
    ''' one line for each row whose poz_DoDok_id equals the document's dok_id, so the cost grows
    ''' with the whole table size for each document. It returns "" on success, or the exception
    ''' message and stack trace; lines written before a failure remain in the stream.
    ''' </summary>
    Private Function zapisz_zawartosc(ByVal sw As StreamWriter, ByVal rw As DataRow, ByVal ZawartoscPusta As Boolean) As String
        Dim log As String = ""
        Dim id As Integer
        Try
            sw.WriteLine("[ZAWARTOSC]")
            id = rw("dok_id")
            ' When the caller marks the content as empty, only the section tag and its closing
            ' blank line are written.
            If Not ZawartoscPusta Then
                For Each rw1 As DataRow In FakturyPoz.Rows
                    If rw1("poz_DoDok_id") = id Then
                        ' Each line starts with the VAT rate id passed through ch34, then the
                        ' rate, net, VAT and gross values, all formatted by NFormat.
                        sw.Write(Zapis_EPP.ch34(rw1("poz_vatId")) & "," & Zapis_EPP.NFormat(rw1("poz_vatprc")) & "," & Zapis_EPP.NFormat(rw1("poz_netto")) & "," & Zapis_EPP.NFormat(rw1("poz_vat")) & "," & Zapis_EPP.NFormat(rw1("poz_brutto")) & ",")
                        ' For type 210 the line continues with the Kon triple and then the Pop
                        ' triple twice. Every other type repeats its own net, VAT and gross and
                        ' pads with six zero columns, so both forms have the same column count.
                        If rw("dok_Typ") = 210 Then
                            sw.WriteLine(Zapis_EPP.NFormat(rw1("poz_nettoKon")) & "," & Zapis_EPP.NFormat(rw1("poz_vatKon")) & "," & Zapis_EPP.NFormat(rw1("poz_bruttoKon")) & "," & Zapis_EPP.NFormat(rw1("poz_nettoPop")) & "," & Zapis_EPP.NFormat(rw1("poz_vatPop")) & "," & Zapis_EPP.NFormat(rw1("poz_bruttoPop")) & "," & Zapis_EPP.NFormat(rw1("poz_nettoPop")) & "," & Zapis_EPP.NFormat(rw1("poz_vatPop")) & "," & Zapis_EPP.NFormat(rw1("poz_bruttoPop")))
                        Else
                            sw.WriteLine(Zapis_EPP.NFormat(rw1("poz_netto")) & "," & Zapis_EPP.NFormat(rw1("poz_vat")) & "," & Zapis_EPP.NFormat(rw1("poz_brutto")) & ",0.0000,0.0000,0.0000,0.0000,0.0000,0.0000")
                        End If

                    End If
                Next

            End If
            sw.WriteLine("")
        Catch ex As Exception
            log = ex.Message & vbNewLine & ex.StackTrace
        End Try

        Return log

    End Function

#End Region

#Region "Dokumenty kasowe"

    ''' <summary>
    ''' Builds and writes one cash document header, without a content section. Only the KP and KW
    ''' types get a movement code; any other type is written with an empty one. It returns False
    ''' after logging if either preparation or writing fails.
    ''' </summary>
    Private Function epp_kasa(ByVal sw As StreamWriter, ByVal rw As DataRow, ByVal khTable As DataTable) As Boolean
        Dim ret = True
        Dim ruchGosp As String = ""
        Dim numerDokumentu As String = ""
        Dim kodPocztowy As String = ""
        Dim nazwaPelna As String = ""
        Dim nip As String = ""
        Dim nazwa As String = ""
        Dim adres As String = ""
        Dim miasto As String = ""
        Dim symbolKh As String = ""
        Dim dataWyst As String = ""
        Dim opis2 As String = ""
        Dim szablonId As String = ""
        Dim szablonNazwa As String = ""
        Dim rodzajKasa As String = "KAS"
        Dim rodzajKasaN As String = "Kasa"
        Dim kraj As String = "Polska"
        Dim kodKraj As String = "PL"
        Dim dokEU As String = "0"
        Dim typDok As Integer
        Dim wartoscDok As Decimal
        Dim wartBrutto As Decimal
        Try
            typDok = rw("dok_Typ")
            ' Unlike epp_obrotowe, this read has no DBNull guard, so a null gross value fails the
            ' conversion and the document is skipped through the Catch below.
            wartBrutto = rw("dok_WartBrutto")
            symbolKh = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_symbol").ToString.Trim)
            nazwa = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_nazwa").ToString.Trim)
            nazwaPelna = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_nazwa").ToString.Trim)
            adres = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_adres").ToString.Trim)
            miasto = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_miasto").ToString.Trim)
            kodPocztowy = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_kodPocztowy").ToString.Trim)
            dataWyst = Zapis_EPP.dateconv(rw("dok_DataWystaw"))
            nip = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_nip").ToString.ToUpper.Trim.Replace("NIP", "").Replace(":", "").Replace("|", "").Replace(" ", ""))
            ' Here the remarks are kept as the description, which is written later with width 144.
            opis2 = Zapis_EPP.TxtConvert(pll, "WIN", rw("dok_Uwagi").ToString.Trim)
            szablonId = rw("szablon_id").ToString
            szablonNazwa = Zapis_EPP.TxtConvert(pll, "WIN", rw("szablon_nazwa").ToString.Trim)
            numerDokumentu = Zapis_EPP.TxtConvert(pll, "WIN", rw("dok_numer").ToString.Trim)
            kraj = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_Panstwo").ToString.Trim)
            kodKraj = Zapis_EPP.TxtConvert(pll, "WIN", rw("kh_PanstwoKod").ToString.Trim)
            If IsDBNull(rw("kh_UERej")) Then
                dokEU = "0"
            Else
                dokEU = IIf(rw("kh_UERej"), "1", "0")
            End If

            Select Case typDok
            '[KP]
                Case tw_instynkt.GTTypDok.KP
                    ruchGosp = "KP"
            '[KW]
                Case tw_instynkt.GTTypDok.KW
                    ruchGosp = "KW"
            End Select
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd przygotowania zapisu dokumentu kasowo/bankowego EPP", ex, Nothing, Nothing)
            ret = False
        End Try
        If Not ret Then Return False ' no record is written from fields that could not be prepared

        Try
            sw.WriteLine("[NAGLOWEK]")
            ' Names, city and address are written as converted, without the apostrophe removal
            ' done for turnover documents, and the full name gets width 80 instead of 255.
            sw.Write(Zapis_EPP.StringsLeftEPP(ruchGosp, 3) & ",1," & wartoscDok.ToString & "," & Zapis_EPP.StringsLeftEPP(numerDokumentu, 30) & "," & dataWyst)
            sw.Write(",1," & Zapis_EPP.StringsLeftEPP(symbolKh, 20) & "," & Zapis_EPP.StringsLeftEPP(nazwa, 40) & "," & Zapis_EPP.StringsLeftEPP(nazwaPelna, 80) & "," & Zapis_EPP.StringsLeftEPP(miasto, 30) & "," & Zapis_EPP.StringsLeftEPP(kodPocztowy, 6) & "," & Zapis_EPP.StringsLeftEPP(adres, 50) & "," & Zapis_EPP.StringsLeftEPP(nip, 20) & ",")
            ' The run of commas stands for header columns left empty; the literal date and the
            ' cash register symbol and name fill fixed positions in the cash record layout.
            sw.Write(",,,,,18991230000000,,,,,,,,,,,,,,,," & Zapis_EPP.StringsLeftEPP(szablonId, 30) & "," & Zapis_EPP.StringsLeftEPP(szablonNazwa, 50) & "," & Zapis_EPP.StringsLeftEPP(opis2, 144) & ",1," & dataWyst & ",,,")
            ' The gross value is written twice as an absolute value, so a stored -50.00 is
            ' exported as 50.00 in both columns; the direction comes only from the KP/KW code.
            sw.Write(Zapis_EPP.NFormat(Math.Abs(wartBrutto)) & "," & Zapis_EPP.NFormat(Math.Abs(wartBrutto)) & ",")
            sw.WriteLine("0,,,,""Szef"",""Szef""," & Zapis_EPP.StringsLeftEPP(rodzajKasa, 50) & "," & Zapis_EPP.StringsLeftEPP(rodzajKasaN, 50) & ",,," & Zapis_EPP.StringsLeftEPP(kraj, 50) & "," & Zapis_EPP.StringsLeftEPP(kodKraj, 2) & "," & dokEU)
            sw.WriteLine("")
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Wystąpił błąd przy zapisie dokumentów kasy numer: " & numerDokumentu, ex, Nothing, Nothing)
            ret = False
        End Try

        epp_kasa = ret
    End Function

#End Region

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
