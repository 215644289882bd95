' Converts one XML purchase document into a header row for the Faktury table and VAT-rate rows for
' FakturyPoz. Import_FZ fills the header step by step from attributes and child sections. After
' the date checks, each stage runs only while no earlier check has failed, so a bad document logs
' its reasons through LogImport instead of stopping the caller. VAT rows are written through
' DodajVatPoz before the header is accepted. A rejected document therefore has its FakturyPoz rows
' removed by the id taken from the shared fsDok_Id counter.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports System.Data
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    'Wersje procedur obslugi pojedyńczych dokumentów i pobierania kodu kontrahenta z database
#Region "Import faktur zakupowych do tabeli pomocniczej"
    ''' <summary>
    ''' Returns True only when the header row reaches Faktury; every failure path leaves the result
    ''' at its default False. RODZAJ values other than "ZAK" and "KZA" return False before an id is
    ''' taken, so nothing is added or logged.
    ''' </summary>
    Private Function Import_FZ(ByVal dokument As XmlNode) As Boolean
        '-----------------------.
        'Procedura importuje dokumenty FZ
        'bez rozpiski na stawki VAT
        '-----------------------.
        Dim bolImportOK As Boolean = True 'informacja o powodzeniu importu
        ' Once False, later stages are skipped, but the ID and the four date checks always run, so
        ' one document can log several errors.
        Dim bolImportOK_DOK As Boolean = True 'informacja o powodzeniu importu pojedyńczego  
        Dim strDok_Rodzaj As String 'rodzaj dokumentu "FZ" dla dok_Typ=1
        Dim lngID As Integer 'identyfikator dokumentu
        Dim lngID_Szablonu As Integer
        Dim lngdok_Typ As Integer
        Dim datData As Date
        Dim decNetto As Decimal
        Dim decBrutto As Decimal
        Dim zmXmlNodeKontrahent As XmlNode 'XML wezel Kontrahenta
        Dim zmXmlNodeSzablon As XmlNode 'XML wezel Szablony
        Dim zmXmlNodeKorekta As XmlNode = Nothing 'Numer dla dok. korekty
        Dim zmXmlNodeStawka As XmlNode 'XML wezel Stawka
        Dim zmXmlNodeVat As XmlNode = Nothing
        ' Read from ZAK_UE and stored as dok_WNT; 0 selects code "N" for documents without a VAT
        ' section and allows the switch to RZ, while any other value selects "U".
        Dim sWnt As Integer = 0 'import - 1 oznacza  WNT
        Dim lngLpDP As Integer ' zlicza pozycje dokk

        '--dane pomocnicze dla dokumentu--
        Dim decWartNetto As Decimal = 0
        Dim decWartVAT As Decimal = 0
        Dim decWartBrutto As Decimal = 0
        '--------------------------------

        '--dane pomocnicze dla pozycji---
        Dim decPozWartNetto As Decimal
        Dim decPozWartBrutto As Decimal
        Dim decPozWartPodatek As Decimal
        Dim strKodStawki As String
        '------------------------

        Dim dokRewGT As DataRow
        Dim intTypNr As Integer = 0
        'dane dokumentu pomocnicze
        lngLpDP = 0

        'czy Zakupy czy Sley
        strDok_Rodzaj = FindDataXmlAttribute(dokument, "RODZAJ").ToString.Trim

        ' The XML kind is mapped to the GT document type and rewritten to the short kind stored in
        ' dok_Rodzaj and shown in every log line.
        Select Case strDok_Rodzaj
            Case "ZAK"
                lngdok_Typ = tw_instynkt.GTTypDok.FZ
                strDok_Rodzaj = "FZ"
            Case "KZA"
                lngdok_Typ = tw_instynkt.GTTypDok.KFZ
                strDok_Rodzaj = "KFZ"
            Case Else
                Return False
        End Select

        'dodanie nowego dokumentu naglowka
        dokRewGT = Faktury.NewRow

        dokRewGT("zaznacz") = False
        dokRewGT("dok_Id") = fsDok_Id
        ' The id is taken and the counter advanced before any validation, so a rejected document
        ' still uses up a number; lngID is the key that DodajVatPoz and the final cleanup share.
        lngID = fsDok_Id
        fsDok_Id += 1
        dokRewGT("dok_Typ") = lngdok_Typ
        dokRewGT("dok_Rodzaj") = strDok_Rodzaj
        dokRewGT("dok_numer") = FindDataXmlAttribute(dokument, "NUMER").ToString.Trim
        dokRewGT("dok_numerOrg") = FindDataXml(dokument, "DOC_POWIAZANY").ToString.Trim

        ' ID must parse as an integer; on failure the row already holds the kind and number that
        ' the log message prints.
        If FindDataXmlAttributeType(dokument, "ID", intTypNr) Then
            dokRewGT("id") = intTypNr
        Else
            bolImportOK_DOK = False
            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość ID. Import przerwany" & vbNewLine)
        End If

        ' Each date is read separately, so two bad dates give two log lines; datData can be reused
        ' because each value is stored in the row before the next read.
        If FindDataXmlType(dokument, "DATA_WYSTAWIENIA", datData, Str2DateEnum.yyyymmdd) Then
            dokRewGT("dok_DataWystaw") = datData
        Else
            bolImportOK_DOK = False
            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość DATA_WYSTAWIENIA. Import przerwany" & vbNewLine)
        End If
        If FindDataXmlType(dokument, "DATA_SPRZEDAZY", datData, Str2DateEnum.yyyymmdd) Then
            dokRewGT("dok_dataOperacji") = datData
        Else
            bolImportOK_DOK = False
            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość DATA_SPRZEDAZY. Import przerwany" & vbNewLine)
        End If
        If FindDataXmlType(dokument, "DATA_WPLYWU", datData, Str2DateEnum.yyyymmdd) Then
            dokRewGT("dok_dataOtrzymania") = datData
        Else
            bolImportOK_DOK = False
            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość DATA_WPLYWU. Import przerwany" & vbNewLine)
        End If
        If FindDataXmlType(dokument, "TERMIN_PLATNOSCI", datData, Str2DateEnum.yyyymmdd) Then
            dokRewGT("dok_dataTermin") = datData
        Else
            bolImportOK_DOK = False
            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość TERMIN_PLATNOSCI. Import przerwany" & vbNewLine)
        End If

        dokRewGT("dok_FormaPlatn") = "Przelew"

        ' Correction data is read only for a KFZ that has passed the checks so far; a missing
        ' KOREKTA section is not an error and leaves dok_DataWystawKor and dok_numerKor untouched.
        If bolImportOK_DOK And lngdok_Typ = tw_instynkt.GTTypDok.KFZ Then
            'dla korekt dodaj dane
            zmXmlNodeKorekta = FindDataSubXml(dokument, "KOREKTA")
            If zmXmlNodeKorekta IsNot Nothing Then
                ' The correction date is parsed as yyyymmdd, like the document dates above.
                If FindDataXmlAttributeType(zmXmlNodeKorekta, "DATA", datData, Str2DateEnum.yyyymmdd) Then
                    dokRewGT("dok_DataWystawKor") = datData
                Else
                    bolImportOK_DOK = False
                    LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość DATA dla dokumentu korygowanego. Import przerwany" & vbNewLine)
                End If
                'KSR
                dokRewGT("dok_numerKor") = FindDataXmlAttribute(zmXmlNodeKorekta, "NUMER")
            End If
        End If


        'sprawdz WNT
        If bolImportOK_DOK Then
            ' ZAK_UE must parse as an integer even for domestic purchases, or the document is
            ' rejected.
            If FindDataXmlType(dokument, "ZAK_UE", sWnt) Then
            Else
                bolImportOK_DOK = False
                LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość ZAK_UE" & vbNewLine)
            End If
        End If


        'pobranie wezła na podstawie kodu kontrahenta
        If bolImportOK_DOK Then
            zmXmlNodeKontrahent = FindDataSubXml(dokument, "KONTRAHENT")
            zmXmlNodeSzablon = FindDataSubXml(dokument, "SZABLON")
            zmXmlNodeVat = FindDataSubXml(dokument, "VAT")

            ' Both KONTRAHENT and SZABLON are required; kh_typ is set before the lookup, which
            ' receives the header row itself and whose Boolean result becomes the document flag.
            If Not zmXmlNodeKontrahent Is Nothing And Not zmXmlNodeSzablon Is Nothing Then
                'mamy xml kontrahenta szukaj w GT
                'takiego trzeba tutaj utworzyć w następnym etapie (wybór dokumentu do eksportu)
                dokRewGT("kh_typ") = 1
                bolImportOK_DOK = znajdz_kontrahenta_RewGT(dokRewGT, zmXmlNodeKontrahent)
                If bolImportOK_DOK Then
                    ' DOC_ID must be an integer, while NAZWA is copied without a check.
                    If FindDataXmlAttributeType(zmXmlNodeSzablon, "DOC_ID", lngID_Szablonu) Then
                        dokRewGT("szablon_id") = lngID_Szablonu
                        dokRewGT("szablon_nazwa") = FindDataXmlAttribute(zmXmlNodeSzablon, "NAZWA")
                    Else
                        LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Bład wartość ID Szablon" & vbNewLine)
                        bolImportOK_DOK = False
                    End If
                End If
            Else
                bolImportOK_DOK = False
                LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Brak sekcji Kontrahent albo Szablon" & vbNewLine)
            End If

            'sprawdz czy dokument to RZ
            If bolImportOK_DOK And zmXmlNodeVat Is Nothing And lngdok_Typ = tw_instynkt.GTTypDok.FZ And sWnt = 0 Then
                'można ale bez vata (np. wpis z biletu)
                lngdok_Typ = tw_instynkt.GTTypDok.RZ
                ' Reached when a valid FZ has no VAT section and ZAK_UE is 0, so the document is
                ' reclassified as RZ in both the variable and the row; a KFZ, or any ZAK_UE other
                ' than 0, keeps its type without VAT.
                strDok_Rodzaj = "RZ"
                dokRewGT("dok_Typ") = lngdok_Typ
                dokRewGT("dok_Rodzaj") = strDok_Rodzaj
            End If
        End If

        'sprawdzenie 
        If bolImportOK_DOK Then
            'dane ogólne dla dokumentu, brak sekcji VAT
            If FindDataXmlType(dokument, "WARTOSC_NETTO", decNetto) Then
            Else
                ' Both document totals must parse even when a VAT section exists, although the
                ' header totals then come from the summed rates instead.
                bolImportOK_DOK = False
                LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna WARTOSC_NETTO" & vbNewLine)
            End If

            If FindDataXmlType(dokument, "WARTOSC_BRUTTO", decBrutto) Then
            Else
                bolImportOK_DOK = False
                LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna WARTOSC_BRUTTO" & vbNewLine)
            End If

            'wartości końcowe dla dokumentów bez Vat
            If zmXmlNodeVat Is Nothing Then
                ' A document without VAT gets exactly one VAT row with zero tax, carrying its net
                ' and gross; for example, net 100 and gross 100 give a row of 100/0/100 and the
                ' same header totals.
                If Not DodajVatPoz(lngID, IIf(sWnt = 0, "N", "U"), decNetto, 0, decBrutto, 0, 0) Then
                    bolImportOK_DOK = False
                    LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błąd dodania stawki VAT NPO do dokumentu bez VAT" & vbNewLine)
                End If
                decWartNetto = decNetto
                decWartVAT = 0
                decWartBrutto = decBrutto
            End If
        End If

        'stawki VAT
        If bolImportOK_DOK And Not zmXmlNodeVat Is Nothing Then

            ' Only children named STAWKA are used; a VAT section with none of them adds no VAT
            ' rows and accepts the document with all totals at zero.
            For Each zmXmlNodeStawka In zmXmlNodeVat.ChildNodes
                If zmXmlNodeStawka.Name = "STAWKA" Then
                    ' The rate code must be exactly one character long; any other length rejects
                    ' the document.
                    strKodStawki = FindDataXmlAttribute(zmXmlNodeStawka, "KOD")

                    'sprawdz kod 
                    If strKodStawki.Length = 1 Then
                        'pobranie kwot
                        If FindDataXmlType(zmXmlNodeStawka, "NETTO", decPozWartNetto) Then
                            ' Rates of 100/23/123 and 50/4/54 give header totals of net 150, VAT
                            ' 27 and gross 177. After a parse failure the loop goes on summing and
                            ' logging, but no further rows are written.
                            decWartNetto += decPozWartNetto
                        Else
                            bolImportOK_DOK = False
                            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość NETTO" & vbNewLine)
                        End If
                        If FindDataXmlType(zmXmlNodeStawka, "BRUTTO", decPozWartBrutto) Then
                            decWartBrutto += decPozWartBrutto
                        Else
                            bolImportOK_DOK = False
                            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość BRUTTO" & vbNewLine)
                        End If
                        If FindDataXmlType(zmXmlNodeStawka, "PODATEK", decPozWartPodatek) Then
                            decWartVAT += decPozWartPodatek
                        Else
                            bolImportOK_DOK = False
                            LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędna wartość PODATEK" & vbNewLine)
                        End If

                        'dodaj stawke vat za jednym przebiegiem
                        If bolImportOK_DOK Then
                            'dla każdej sekcji stawki Vat dodaj stawkę do Vat w segmencie ogólnym
                            'jak można dodawac tylko w segmencie dla kontrahentów znajdź kontrahenta na podstawie kodu
                            If Not DodajVatPoz(lngID, strKodStawki, decPozWartNetto, decPozWartPodatek, decPozWartBrutto, 0, 0) Then
                                ' A failed write rejects the whole document; rows already added
                                ' for earlier rates are removed by the cleanup at the end.
                                bolImportOK_DOK = False
                                LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błąd dodania stawki VAT" & vbNewLine)
                            End If
                        End If
                    Else
                        bolImportOK_DOK = False
                        LogImport("Dokument: " & dokRewGT("dok_Rodzaj") & " " & dokRewGT("dok_numer") & " Błędny kod stawki VAT w VAT SALDO: " & strKodStawki & vbNewLine)
                    End If
                End If
            Next
        End If

        If bolImportOK_DOK Then
            'OK, write to Rewizor
            dokRewGT("dok_WartNetto") = decWartNetto
            dokRewGT("dok_WartVAT") = decWartVAT
            dokRewGT("dok_WartBrutto") = decWartBrutto
            ' The cost value is the net total, e.g. 150 in the two-rate case above.
            dokRewGT("dok_Koszt") = decWartNetto
            dokRewGT("dok_WNT") = sWnt

            'dodaj rekord do tabeli Rewizor
            Faktury.Rows.Add(dokRewGT)
            ' bolImportOK is never changed from True, so an accepted document always returns True.
            Import_FZ = bolImportOK
        Else
            ' The header was never added to Faktury, so only the VAT rows keyed by lngID need
            ' removing, including the single row added for the no-VAT case.
            For Each wierszVat As DataRow In FakturyPoz.Select("poz_DoDok_id=" & lngID) : FakturyPoz.Rows.Remove(wierszVat) : Next ' no VAT rows of a rejected document stay
        End If
    End Function

#End Region


End Class
