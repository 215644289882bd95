' Converts one sales-document XML node into a header row for the Faktury table and per-rate VAT
' rows in FakturyPoz. Import_FS maps the RODZAJ attribute to a document type and reads the header
' fields. It then requires the KONTRAHENT, SZABLON and VAT_SALDO sections before walking the
' POZYCJA items and the VAT_SALDO rates. Both loops feed DodajVatPoz, which keeps one FakturyPoz
' row per document and VAT code and adds amounts into one of three column groups chosen by a kind
' code. A failed check clears traktuj, later stages are skipped, and the document's VAT rows are
' deleted instead of the header being added.
Imports InsERT
Imports System.Xml
Imports System
Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' ret starts True and is only ever assigned True, so the caller gets True for stored, rejected
    ''' and skipped documents alike; the outcome shows only in Faktury and in the import log.
    ''' </summary>
    Private Function Import_FS(ByVal dokument As XmlNode) As Boolean
        ' Each failed header check clears traktuj but the following header checks still run, so
        ' every bad header field gets its own log line before the document is dropped.
        Dim ret As Boolean = True, traktuj As Boolean = True
        Dim typ As String, dok_Typ As Integer, liczba As Integer, Zw As Integer = 0
        Dim id_Dok As Integer, fskor As String
        Dim kontrahent, pozycja, szablon, r As XmlNode
        Dim VatNetto As Decimal = 0, VatBrutto As Decimal = 0, VatKoszt As Decimal = 0

        Dim Brutto, Netto, Vat, Koszt As Decimal
        Dim VatSaldoBrutto As Decimal = 0, VatSaldoNetto As Decimal = 0, VatSaldoVat As Decimal = 0
        Dim dok_row As DataRow, zaliczka As XmlNode = Nothing, VatSaldo As XmlNode = Nothing
        Dim DataWystaw, DataSprzedazy, DataNastepnego As Date
        Dim ZaliczkaTyp As Byte

        'pobieranie rodzaju dokumentu
        typ = FindDataXmlAttribute(dokument, "RODZAJ").ToString.Trim
        ' Only these four RODZAJ values are imported; any other value returns before a row is
        ' created or fsDok_Id advances, so such documents are skipped without a log entry.
        Select Case typ
            Case "FVAT"
                dok_Typ = tw_instynkt.GTTypDok.FS
                typ = "FS"
            Case "KFVAT"
                dok_Typ = tw_instynkt.GTTypDok.KFS
                typ = "KFS"
            Case "PAR"
                dok_Typ = tw_instynkt.GTTypDok.PA
                typ = "PA"
            Case "KPAR"
                dok_Typ = tw_instynkt.GTTypDok.ZW
                typ = "ZW"
            Case Else
                ret = True
                Return ret
        End Select

        VatNetto = 0
        ' dok_row stays detached from Faktury until the final step and is added only when every
        ' check passed.
        dok_row = Faktury.NewRow

        dok_row.Item("zaznacz") = False
        dok_row.Item("dok_Id") = fsDok_Id
        ' id_Dok links the VAT rows to this header through poz_DoDok_id; the counter advances even
        ' for documents rejected later, so stored ids can have gaps.
        id_Dok = fsDok_Id
        fsDok_Id += 1

        dok_row.Item("dok_Typ") = dok_Typ
        dok_row.Item("dok_Rodzaj") = typ

        'pobieranie numeru dokumentu
        dok_row.Item("dok_numer") = FindDataXmlAttribute(dokument, "NUMER").ToString.Trim
        'pobieranie Id dokumentu
        If FindDataXmlAttributeType(dokument, "ID", liczba) Then
            dok_row.Item("id") = liczba
        Else
            traktuj = False
            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość ID. Import przerwany" + vbNewLine)
        End If


        'pobieranie daty wystawienia
        If FindDataXmlType(dokument, "DATA_WYSTAWIENIA", DataWystaw, Str2DateEnum.yyyymmdd) Then
            dok_row.Item("dok_DataWystaw") = DataWystaw
        Else
            traktuj = False
            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość DATA_WYSTAWIENIA. Import przerwany" + vbNewLine)
        End If
        'pobieranie daty sprzedazy 
        If FindDataXmlType(dokument, "DATA_SPRZEDAZY", DataSprzedazy, Str2DateEnum.yyyymmdd) Then
            dok_row.Item("dok_dataOperacji") = DataSprzedazy
        Else
            traktuj = False
            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość DATA_SPRZEDAZY. Import przerwany" + vbNewLine)
        End If
        'pobieranie daty nastepnego platnosci 
        If FindDataXmlType(dokument, "TERMIN_PLATNOSCI", DataNastepnego, Str2DateEnum.yyyymmdd) Then
            dok_row.Item("dok_dataTermin") = DataNastepnego
        Else
            traktuj = False
            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość TERMIN_PLATNOSCI. Import przerwany" + vbNewLine)
        End If

        dok_row.Item("dok_FormaPlatn") = FindDataXml(dokument, "FORMA_PLATNOSCI").ToString.Trim

        'pobranie numeru dokumentu korygowanego
        If traktuj And (dok_Typ = tw_instynkt.GTTypDok.KFS Or dok_Typ = tw_instynkt.GTTypDok.ZW) Then
            zaliczka = FindDataSubXml(dokument, "KOREKTA")
            If zaliczka IsNot Nothing Then
                If FindDataXmlAttributeType(zaliczka, "DATA", DataWystaw, Str2DateEnum.yyyymmdd) Then
                    dok_row.Item("dok_DataWystawKor") = DataWystaw
                Else
                    traktuj = False
                    LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość DATA dla dokumentu korygowanego. Import przerwany" + vbNewLine)
                End If
                dok_row.Item("dok_numerKor") = FindDataXmlAttribute(zaliczka, "NUMER")
            End If
        End If

        If traktuj Then
            kontrahent = FindDataSubXml(dokument, "KONTRAHENT")
            szablon = FindDataSubXml(dokument, "SZABLON")
            VatSaldo = FindDataSubXml(dokument, "VAT_SALDO")
            If kontrahent IsNot Nothing And szablon IsNot Nothing And VatSaldo IsNot Nothing Then
                dok_row.Item("kh_typ") = 2
                ' kh_typ is set before the contractor lookup, and the lookup's result alone
                ' decides whether import continues.
                traktuj = znajdz_kontrahenta_RewGT(dok_row, kontrahent)
                ' AndAlso parses the template ID only after a successful contractor lookup; a
                ' failure of either lands in the Else branch, so a failed lookup also logs the
                ' template message.
                If traktuj AndAlso FindDataXmlAttributeType(szablon, "DOC_ID", liczba) Then
                    dok_row.Item("szablon_id") = liczba
                    dok_row.Item("szablon_nazwa") = FindDataXmlAttribute(szablon, "NAZWA")
                Else
                    LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Bład wartość ID Szablon" + vbNewLine)
                    traktuj = False
                End If
            Else
                traktuj = False
                LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Brak sekcji Kontrahent albo Szablon albo VAT_SALDO" + vbNewLine)
            End If
        End If

        If traktuj Then
            ' Only child elements named POZYCJA count; a bad item does not end the loop, so later
            ' items are still checked and logged, but DodajVatPoz is no longer called once traktuj
            ' is False.
            For Each pozycja In dokument.ChildNodes
                If pozycja.Name = "POZYCJA" Then
                    ' Reset per item so an advance found on one item does not mark the next one.
                    ZaliczkaTyp = 0
                    'pobieranie wartości pozycji
                    If FindDataXmlType(pozycja, "WARTOSC_NETTO", Netto) Then
                        VatNetto += Netto
                    Else
                        traktuj = False
                        LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna WARTOSC_NETTO" + vbNewLine)
                    End If
                    If FindDataXmlType(pozycja, "WARTOSC_BRUTTO", Brutto) Then
                        VatBrutto += Brutto
                    Else
                        traktuj = False
                        LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna WARTOSC_BRUTTO" + vbNewLine)
                    End If
                    If FindDataXmlType(pozycja, "WARTOSC_KOSZT", Koszt) Then
                        ' VatKoszt becomes the header's dok_Koszt, so cost comes from the items
                        ' while net, VAT and gross come from VAT_SALDO.
                        VatKoszt += Koszt
                    Else
                        traktuj = False
                        LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna WARTOSC_KOSZT" + vbNewLine)
                    End If
                    ' liczba is reused as a scratch integer, which is safe because the document ID
                    ' is already stored in the row.
                    If FindDataXmlType(pozycja, "SP_UE", liczba) Then
                        ' Zw is overwritten for each item, so the last item decides dok_WNT.
                        Zw = liczba
                    Else
                        traktuj = False
                        LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość SP_UE" + vbNewLine)
                    End If
                    If FindDataXmlType(pozycja, "OPOD_POZA_PL", liczba) Then
                        ' SP_UE=1 with OPOD_POZA_PL=1 gives 2, SP_UE=1 with 0 gives 1, and SP_UE=0
                        ' stays 0 whatever OPOD_POZA_PL holds.
                        If Zw = 1 And liczba = 1 Then Zw = 2
                    Else
                        traktuj = False
                        LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość OPOD_POZA_PL" + vbNewLine)
                    End If

                    'pobieranie numeru dokumentu zaliczki
                    If traktuj Then
                        zaliczka = Nothing
                        zaliczka = FindDataSubXml(pozycja, "ZALICZKA")
                        If zaliczka IsNot Nothing Then
                            fskor = FindDataXmlAttribute(zaliczka, "NUMER").ToString.Trim
                            If fskor.ToString.Length > 0 Then
                                ' Each advance number is appended with its prefix and a trailing
                                ' space, so two advances A and B give "Dok.pow.: A Dok.pow.: B ".
                                dok_row.Item("dok_Uwagi") += "Dok.pow.: " + fskor + " "
                            End If
                            ZaliczkaTyp = 1
                            ' Only FS becomes 210, and after the first advance the test no longer
                            ' matches; dok_Rodzaj keeps "FS", and KFS, PA and ZW keep their type.
                            If dok_row.Item("dok_typ") = tw_instynkt.GTTypDok.FS Then
                                dok_row.Item("dok_typ") = 210
                            End If
                        End If
                    End If

                    'sprawdzanie i dodanie podatku do bufora podatku
                    fskor = FindDataXml(pozycja, "STAWKA_VAT")
                    If traktuj Then
                        ' The code must be exactly one character for CChar; kind is 1 for a plain
                        ' item and 2 for an advance item, and VAT is derived, e.g. net 100 and
                        ' gross 123 pass 23.
                        If fskor.Length = 1 Then
                            If Not DodajVatPoz(id_Dok, CChar(fskor), Netto, Brutto - Netto, Brutto, CByte(1 + ZaliczkaTyp), Koszt) Then
                                traktuj = False
                                LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błąd dodania stawki VAT" + vbNewLine)
                            End If
                        Else
                            traktuj = False
                            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Pozycja nie zawiera kodu stawki VAT" + vbNewLine)
                        End If
                    End If
                End If
            Next
        End If

        If traktuj Then
            ' VatSaldo is non-null here because traktuj survived the required-section check.
            For Each r In VatSaldo.ChildNodes
                If r.Name = "STAWKA" Then
                    fskor = FindDataXmlAttribute(r, "KOD")
                    If fskor.Length = 1 Then
                        If FindDataXmlType(r, "NETTO", Netto) Then
                            VatSaldoNetto += Netto
                        Else
                            traktuj = False
                            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość NETTO" + vbNewLine)
                        End If
                        If FindDataXmlType(r, "BRUTTO", Brutto) Then
                            VatSaldoBrutto += Brutto
                        Else
                            traktuj = False
                            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość BRUTTO" + vbNewLine)
                        End If
                        If FindDataXmlType(r, "PODATEK", Vat) Then
                            VatSaldoVat += Vat
                        Else
                            traktuj = False
                            LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędna wartość PODATEK" + vbNewLine)
                        End If

                        If traktuj Then
                            ' VAT_SALDO rates use kind 0 with zero cost, so their amounts go
                            ' unsigned into the base columns of the same per-rate row that also
                            ' holds the item totals.
                            If Not DodajVatPoz(id_Dok, CChar(fskor), Netto, Vat, Brutto, 0, 0) Then
                                traktuj = False
                                LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błąd dodania stawki VAT" + vbNewLine)
                            End If
                        End If
                    Else
                        traktuj = False
                        LogImport("Dokument: " + dok_row.Item("dok_Rodzaj") + " " + dok_row.Item("dok_numer") + " Błędny kod stawki VAT w VAT SALDO: " + fskor + vbNewLine)
                    End If

                End If
            Next
        End If

        If traktuj Then

            ' Header totals are the VAT_SALDO sums, not the item sums.
            dok_row.Item("dok_WartNetto") = VatSaldoNetto
            dok_row.Item("dok_WartVAT") = VatSaldoVat
            dok_row.Item("dok_WartBrutto") = VatSaldoBrutto
            dok_row.Item("dok_Koszt") = VatKoszt
            dok_row.Item("dok_WNT") = Zw

            Faktury.Rows.Add(dok_row)
        Else
            ' DataTable.Select returns an array, so removing rows inside this loop does not
            ' disturb the iteration.
            For Each wierszVat As DataRow In FakturyPoz.Select("poz_DoDok_id=" & id_Dok) : FakturyPoz.Rows.Remove(wierszVat) : Next ' no VAT rows of a rejected document stay
        End If

        Import_FS = ret

    End Function

    ''' <summary>
    ''' Adds one set of amounts to the FakturyPoz row for DokId and the rate matching KodVat,
    ''' creating that row on first use. Rodzaj picks the target columns: 0 for base values, 1 for
    ''' the Kon group, 2 for the Pop group with amounts negated. It returns False only when KodVat
    ''' is not in VatASKod.
    ''' </summary>
    Private Function DodajVatPoz(ByVal DokId As Integer, ByVal KodVat As Char, ByVal Netto As Decimal, ByVal Vat As Decimal, _
                                  ByVal Brutto As Decimal, ByVal Rodzaj As Byte, ByVal Koszt As Decimal) As Boolean

        Dim ret As Boolean = True
        Dim dok_row As DataRow = Nothing
        Dim VatPoz As Short = -1
        Dim StrVatId As String
        Dim VatExist As Boolean = False

        ' The loop has no Exit For, so a code listed twice resolves to its last index; that index
        ' also reads VatEppKod and VatAsStawka, so the three arrays must stay parallel.
        For index As Byte = 0 To VatASKod.Length - 1
            If KodVat = VatASKod(index) Then
                VatPoz = index
            End If
        Next
        ' The caller adds its own message after this one, so an unknown rate produces two log
        ' lines.
        If VatPoz = -1 Then
            LogImport("   Brak zdefiniowanej stawki VAT: " & KodVat & vbNewLine)
            Return False
        End If
        StrVatId = VatEppKod(VatPoz)

        ' Only net, gross and VAT are negated; Koszt is added unsigned. E.g. an advance item with
        ' net 100, VAT 23, gross 123 and cost 80 adds -100, -23 and -123 to the Pop columns and
        ' +80 to poz_koszt.
        If Rodzaj = 2 Then
            Netto *= -1
            Brutto *= -1
            Vat *= -1
        End If

        ' A linear scan finds an existing row for the same document and VAT id, so several items
        ' at one rate add into a single row.
        For index = 0 To FakturyPoz.Rows.Count - 1
            dok_row = FakturyPoz.Rows.Item(index)
            If dok_row.Item("poz_DoDok_id") = DokId And dok_row.Item("poz_vatId") = StrVatId Then
                VatExist = True
                Exit For
            End If
        Next

        ' A new row starts with every amount column at zero so the += below works for any kind.
        If Not VatExist Then
            dok_row = FakturyPoz.NewRow
            dok_row.Item("poz_DoDok_id") = DokId
            dok_row.Item("poz_vatprc") = VatAsStawka(VatPoz)
            dok_row.Item("poz_vatId") = StrVatId
            dok_row.Item("poz_netto") = 0
            dok_row.Item("poz_vat") = 0
            dok_row.Item("poz_brutto") = 0
            dok_row.Item("poz_koszt") = 0
            dok_row.Item("poz_nettoKon") = 0
            dok_row.Item("poz_vatKon") = 0
            dok_row.Item("poz_bruttoKon") = 0
            dok_row.Item("poz_nettoPop") = 0
            dok_row.Item("poz_vatPop") = 0
            dok_row.Item("poz_bruttoPop") = 0
        End If
        Select Case Rodzaj
            Case 0
                dok_row.Item("poz_netto") += Netto
                dok_row.Item("poz_vat") += Vat
                dok_row.Item("poz_brutto") += Brutto
            Case 1
                dok_row.Item("poz_koszt") += Koszt
                dok_row.Item("poz_nettoKon") += Netto
                dok_row.Item("poz_vatKon") += Vat
                dok_row.Item("poz_bruttoKon") += Brutto
            Case 2
                dok_row.Item("poz_koszt") += Koszt
                dok_row.Item("poz_nettoPop") += Netto
                dok_row.Item("poz_vatPop") += Vat
                dok_row.Item("poz_bruttoPop") += Brutto
        End Select
        ' A new row is added only after its amounts are set; an existing row has been updated in
        ' place.
        If Not VatExist Then FakturyPoz.Rows.Add(dok_row)
        DodajVatPoz = ret
    End Function


End Class
