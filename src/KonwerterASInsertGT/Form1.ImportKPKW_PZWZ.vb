' Turns XML document nodes into rows of the Faktury data table and gathers partner rows in the
' Firmy table. Import_KPKW makes one KP or KW row from each POZYCJA of a RAPC document.
' Import_PZWZ makes a single row from a PZ or WZ document, with its value summed over the
' positions. Both take row numbers from the shared counter fsDok_Id and call
' znajdz_kontrahenta_RewGT, which fills the partner fields on the row, looks the partner up by NIP
' in the database and adds a Firmy row when that symbol is not there yet. Init_Form loads the VAT
' rates and categories and then checks the default partner konf.VStr1. Closing the form closes SQL
' and ends the program.
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Text.RegularExpressions
Imports Wspolne_RALSAZA
Imports InsERT
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only documents whose RODZAJ is RAPC are handled; any other kind returns True with no rows
    ''' added. Each POZYCJA child becomes its own Faktury row. Its number is "document number -
    ''' position number", and its type is KP for KASA_P or KW for KASA_M. The function always
    ''' returns True, so failures show only in the log and in the rows that are missing.
    ''' </summary>
    Private Function Import_KPKW(ByVal dokument As System.Xml.XmlNode) As Boolean
        Dim NewRowDok As System.Data.DataRow, kodPozycji As String, tmpId As Integer, ValueArtNetto As Decimal
        Dim dok_id As Integer, dok_rodzaj As String, dok_Numer As String, dok_NumerPozycji As String
        Dim XmlNode_Poz As System.Xml.XmlNode, XmlNode_Kontr As System.Xml.XmlNode, XmlNode_Szablon As System.Xml.XmlNode
        Dim dataczas As System.DateTime, dok_typ As Integer
        Dim Wynik As Boolean, PrawidloweDane As Boolean, IdPrawidlowe As Boolean
        Wynik = True 'założenie na wejściu że dobre dane
        PrawidloweDane = True
        dok_rodzaj = FindDataXmlAttribute(dokument, "RODZAJ").ToString.Trim
        Select Case dok_rodzaj
            ' The value -1 is never used in a row, because each position overwrites dok_typ with
            ' KP or KW before the row is built.
            Case "RAPC" : dok_typ = -1
            Case Else : Return True
        End Select
        dok_Numer = FindDataXmlAttribute(dokument, "NUMER").ToString.Trim 'numer dokumentu, na wypadek błędnych danych
        'dok_id , na wypadek błędnych danych
        If FindDataXmlAttributeType(dokument, "ID", tmpId) = True Then 'odczyt ID
            dok_id = tmpId
        Else
            PrawidloweDane = False
            LogImport("Dokument: " & dok_Numer & " Błędna wartość ID. Import przerwany" & vbCrLf)
        End If
        ' IdPrawidlowe keeps the result of the ID check so that each position starts from it. With
        ' a bad ID, every position is still read and logged, but none is added.
        IdPrawidlowe = PrawidloweDane
        For Each XmlNode_Poz In dokument.ChildNodes 'przetworzenie wszystkich pozycji dokumentów 
            If XmlNode_Poz.Name = "POZYCJA" Then
                PrawidloweDane = IdPrawidlowe ' each position is checked on its own
                kodPozycji = FindDataXmlAttribute(XmlNode_Poz, "KOD").ToString.Trim 'kod pozycji
                dok_NumerPozycji = FindDataXmlAttribute(XmlNode_Poz, "NUMER").ToString.Trim 'numer pozycji, na wypadek błędnych danych
                Select Case kodPozycji
                    Case "KASA_P" : dok_typ = tw_instynkt.GTTypDok.KP : dok_rodzaj = "KP"
                    Case "KASA_M" : dok_typ = tw_instynkt.GTTypDok.KW : dok_rodzaj = "KW"
                    Case Else
                        LogImport("Dokument: " & dok_Numer & " - " & dok_NumerPozycji & " Nieznany Kod dokumentu. Import przerwany" & vbCrLf)
                        ' This returns instead of skipping the position. Positions after an
                        ' unknown code are not read, and rows added before it stay in Faktury.
                        Return True
                End Select
                NewRowDok = Faktury.NewRow
                NewRowDok("zaznacz") = False
                ' The shared counter advances as soon as the row is created, even if the row is
                ' later rejected, so dok_Id values can have gaps.
                NewRowDok("dok_Id") = fsDok_Id : fsDok_Id += 1
                ' Every position gets the same source ID, so several Faktury rows can share "id"
                ' while their dok_Id values differ.
                NewRowDok("id") = dok_id
                NewRowDok("dok_Typ") = dok_typ
                NewRowDok("dok_Rodzaj") = dok_rodzaj
                NewRowDok("dok_numer") = (dok_Numer & " - " & FindDataXmlAttribute(XmlNode_Poz, "NUMER").ToString).Trim 'numer dokumentu z numerem pozycji
                NewRowDok("dok_Uwagi") = FindDataXml(XmlNode_Poz, "OPIS").ToString.Trim
                ' Example: an OPIS of "FV 12" becomes "Dok.pow.: FV 12". An empty OPIS leaves the
                ' field empty.
                If NewRowDok("dok_Uwagi").ToString.Length > 0 Then NewRowDok("dok_Uwagi") = "Dok.pow.: " + NewRowDok("dok_Uwagi")
                'odczyt daty wystawienia
                If PrawidloweDane AndAlso FindDataXmlType(XmlNode_Poz, "DATA", dataczas, Str2DateEnum.yyyymmdd) = True Then
                    NewRowDok("dok_DataWystaw") = dataczas
                Else
                    PrawidloweDane = False
                    LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Błędna wartość Data. Import przerwany" + vbCrLf)
                End If
                'odczyt reszty danych (nie wymaganych)
                If PrawidloweDane Then
                    XmlNode_Kontr = FindDataSubXml(XmlNode_Poz, "KONTRAHENT")
                    XmlNode_Szablon = FindDataSubXml(XmlNode_Poz, "SZABLON")
                    ' And evaluates both sides. Both the KONTRAHENT and SZABLON nodes must be
                    ' present, or the position is rejected.
                    If ((Not XmlNode_Kontr Is Nothing) And (Not XmlNode_Szablon Is Nothing)) Then 'jest treść atrybutu
                        ' kh_typ 0 must be set before the call, because znajdz_kontrahenta_RewGT
                        ' reads it as the document's partner kind.
                        NewRowDok("kh_typ") = 0
                        PrawidloweDane = znajdz_kontrahenta_RewGT(NewRowDok, XmlNode_Kontr)
                        If PrawidloweDane AndAlso FindDataXmlAttributeType(XmlNode_Szablon, "DOC_ID", tmpId) = True Then 'odczyt ID 
                            NewRowDok("szablon_id") = tmpId
                            NewRowDok("szablon_nazwa") = CStr(FindDataXmlAttribute(XmlNode_Szablon, "NAZWA"))
                        Else
                            PrawidloweDane = False
                            LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Bład wartość ID Szablon" + vbCrLf)
                        End If
                    Else
                        PrawidloweDane = False
                        LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Brak sekcji Kontrahent albo Szablon" + vbCrLf)
                    End If
                End If
                'odczyt wymaganych danych
                If FindDataXmlType(XmlNode_Poz, "WARTOSC", ValueArtNetto) = True Then 'odczyt wart. Netto
                    NewRowDok("dok_WartNetto") = ValueArtNetto
                    NewRowDok("dok_WartBrutto") = ValueArtNetto
                    NewRowDok("dok_Koszt") = ValueArtNetto
                    If PrawidloweDane Then Faktury.Rows.Add(NewRowDok) 'dodanie dokumentu do DataTable
                Else
                    PrawidloweDane = False
                    LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Błędna wartość Wartość. Import przerwany" + vbCrLf)
                End If
            End If
        Next XmlNode_Poz

        Return Wynik
    End Function

    ''' <summary>
    ''' Only PZ and WZ are handled; any other kind returns True with no row. Unlike Import_KPKW, the
    ''' whole document becomes one Faktury row. Its header fields come from the document node, and
    ''' its value is the sum of WARTOSC over all POZYCJA children. The row is added only if the ID,
    ''' both dates, the partner, the template and every position value were read correctly. The
    ''' function still always returns True.
    ''' </summary>
    Private Function Import_PZWZ(ByVal dokument As System.Xml.XmlNode) As Boolean
        Dim NewRowDok As System.Data.DataRow,
        ValueArtNetto As Decimal, ValueArtNettoRazem As Decimal
        Dim dok_id As Integer, dok_rodzaj As String
        Dim XmlNode_Poz As System.Xml.XmlNode, XmlNode_Kontr As System.Xml.XmlNode, XmlNode_Szablon As System.Xml.XmlNode
        Dim dataczas As System.DateTime, dok_typ As Integer
        Dim Wynik As Boolean, PrawidloweDane As Boolean
        Wynik = True 'założenie na wejściu że dobre dane
        PrawidloweDane = True
        dok_rodzaj = FindDataXmlAttribute(dokument, "RODZAJ").ToString.Trim
        ' SprzedazZakup becomes kh_typ on the row: 1 for PZ and 2 for WZ. znajdz_kontrahenta_RewGT
        ' compares partner kinds found in Firmy and the database against this value.
        Dim SprzedazZakup As Integer = 0
        Select Case dok_rodzaj
            Case "PZ"
                dok_typ = tw_instynkt.GTTypDok.PZ 'przyjęcie zewnętrzne
                SprzedazZakup = 1
            Case "WZ"
                dok_typ = tw_instynkt.GTTypDok.WZ 'wydanie zewnętrzne
                SprzedazZakup = 2
            Case Else : Return True
        End Select
        ValueArtNettoRazem = 0
        ' The row is created before any validation, so fsDok_Id advances even for documents that
        ' are rejected.
        NewRowDok = Faktury.NewRow
        NewRowDok("zaznacz") = False 'wybrany albo nie
        NewRowDok("dok_Id") = fsDok_Id : fsDok_Id += 1
        NewRowDok("kh_typ") = SprzedazZakup
        NewRowDok("dok_Typ") = dok_typ  'PZ lub WZ
        NewRowDok("dok_Rodzaj") = dok_rodzaj 'PZ lub WZ
        NewRowDok("dok_numer") = FindDataXmlAttribute(dokument, "NUMER").ToString.Trim 'numer dokumentu

        NewRowDok("dok_Uwagi") = FindDataXml(dokument, "DOC_POWIAZANY").ToString.Trim
        If NewRowDok("dok_Uwagi").ToString.Length > 0 Then NewRowDok("dok_Uwagi") = "Dok. powiązany: " + NewRowDok("dok_Uwagi")
        'odczyt ID, na wypadek błędnych danych
        If FindDataXmlAttributeType(dokument, "ID", dok_id) = True Then 'odczyt ID 
            NewRowDok("id") = dok_id
        Else
            PrawidloweDane = False
            LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Błędna wartość ID. Import przerwany" + vbCrLf)
        End If
        'odczyt daty wystawienia
        If PrawidloweDane AndAlso FindDataXmlType(dokument, "DATA", dataczas, Str2DateEnum.yyyymmdd) = True Then
            NewRowDok("dok_DataWystaw") = dataczas
        Else
            PrawidloweDane = False
            LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Błędna wartość Data. Import przerwany" + vbCrLf)
        End If
        'odczyt daty operacji
        If PrawidloweDane AndAlso FindDataXmlType(dokument, "DATA_OPERACJI", dataczas, Str2DateEnum.yyyymmdd) = True Then
            NewRowDok("dok_dataOperacji") = dataczas
        Else
            PrawidloweDane = False
            LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Błędna wartość Data Operacji. Import przerwany" + vbCrLf)
        End If
        'odczyt reszty danych (nie wymaganych)
        If PrawidloweDane Then
            XmlNode_Kontr = FindDataSubXml(dokument, "KONTRAHENT")
            XmlNode_Szablon = FindDataSubXml(dokument, "SZABLON")
            ' This is the same rule as in Import_KPKW: both nodes must exist, or the document is
            ' rejected and logged.
            If ((Not XmlNode_Kontr Is Nothing) And (Not XmlNode_Szablon Is Nothing)) Then 'jest treść atrybutu
                PrawidloweDane = znajdz_kontrahenta_RewGT(NewRowDok, XmlNode_Kontr)
                If PrawidloweDane AndAlso FindDataXmlAttributeType(XmlNode_Szablon, "DOC_ID", dok_id) = True Then 'odczyt ID Szablonu
                    NewRowDok("szablon_id") = dok_id
                    NewRowDok("szablon_nazwa") = CStr(FindDataXmlAttribute(XmlNode_Szablon, "NAZWA"))
                Else
                    PrawidloweDane = False
                    LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Bład wartość ID Szablon" + vbCrLf)
                End If
            Else
                PrawidloweDane = False
                LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Brak sekcji Kontrahent albo Szablon" + vbCrLf)
            End If
        End If

        'odczyt wymaganych danych
        For Each XmlNode_Poz In dokument.ChildNodes 'przetworzenie wszystkich pozycji dokumentów
            If XmlNode_Poz.Name = "POZYCJA" Then
                If FindDataXmlType(XmlNode_Poz, "WARTOSC", ValueArtNetto) = True Then 'odczyt wart. Netto
                    ValueArtNettoRazem += ValueArtNetto ' za pozycje w dokumencie
                Else
                    PrawidloweDane = False
                    LogImport("Dokument: " + NewRowDok("dok_Rodzaj") + " " + NewRowDok("dok_numer") + " Błędna wartość WARTOSC. Import przerwany" + vbCrLf)
                End If
            End If
        Next XmlNode_Poz
        If PrawidloweDane Then 'odczyt wart. Netto
            NewRowDok("dok_WartNetto") = ValueArtNettoRazem
            NewRowDok("dok_WartBrutto") = ValueArtNettoRazem
            NewRowDok("dok_Koszt") = ValueArtNettoRazem
            Faktury.Rows.Add(NewRowDok) 'dodanie dokumentu do DataTable
        End If
        Return Wynik
    End Function

    ''' <summary>
    ''' Always returns True. A partner not found in the database falls back to a built symbol
    ''' instead of failing. Reads kh_Typ from the row, so the caller must set it first.
    ''' </summary>
    Private Function znajdz_kontrahenta_RewGT(ByRef Dokument As System.Data.DataRow, ByVal Firma As System.Xml.XmlNode) As Boolean
        Dim firmyMini As New DataTable
        Dim kluczKh As String
        Dim KhTyp As Integer, KHTypNowyTmp As Integer
        Dim CzyJestFirma As Boolean = False
        Dim kh_Symbol As String, kh_NazwaPelna As String, kh_adres As String
        Dim kh_miasto As String, kh_kodPocztowy As String, kh_NIP As String, PanstwoKod As String, Panstwo As String
        Dim myRow As System.Data.DataRow, CzyUEvat As Boolean
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        kluczKh = FindDataXmlAttribute(Firma, "ID").Trim
        kh_NazwaPelna = FindDataXml(Firma, "NAZWA")
        ' ADRES is split on semicolons. The first part holds the postal code and city, and the
        ' remaining parts are joined with spaces into the street address.
        Dim adres() As String = FindDataXml(Firma, "ADRES").ToString.Split(";"c)
        kh_NIP = FindDataXml(Firma, "NIP")
        ' This is the partner kind the caller set on the row: 0 for cash positions, 1 for PZ, 2
        ' for WZ.
        KhTyp = Dokument("kh_Typ")
        ' The symbol starts as the default konf.VStr1. It stays that way when the NIP is empty,
        ' and then no Firmy row is touched.
        kh_Symbol = konf.VStr1 'domyślny wydział
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        kh_adres = "" : kh_miasto = "" : kh_kodPocztowy = ""
        Panstwo = "Polska" : PanstwoKod = "PL"
        CzyUEvat = False
        ' -1 means that no kind was read from the database. It decides later whether a new Firmy
        ' row takes the database kind or the document kind KhTyp.
        KHTypNowyTmp = -1 'flaga oznaczajaca ze nie odczytana
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If adres.Length > 0 Then
            ' Example: "00-950 Miasto;ul. Prosta 1;lok. 2" gives the postal code "00-950", the
            ' city "Miasto" and the address "ul. Prosta 1 lok. 2". A first part without the NN-NNN
            ' pattern becomes the city unchanged.
            kh_kodPocztowy = System.Text.RegularExpressions.Regex.Match(adres(0), "[0-9]{2}-[0-9]{3}").Value
            If kh_kodPocztowy.Length > 0 Then adres(0) = adres(0).Replace(kh_kodPocztowy, "").ToString.Trim
            kh_miasto = adres(0).Trim
            If adres.Length > 1 Then
                For ID_line = 1 To adres.Length - 1
                    kh_adres += adres(ID_line).Trim & " "
                Next ID_line
                kh_adres = kh_adres.Trim
            End If
        End If
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If kh_NIP.Replace("-", "").Replace(" ", "").Trim.Length > 0 Then
            ' The NIP is compared with dashes and spaces removed on both sides, and single quotes
            ' in the literal are doubled. The left joins use address type 1 and the country table,
            ' so a missing country reads as Polska with an empty code.
            Dim zapz As String = "SELECT kh_id, kh_symbol, kh_Rodzaj, kh_PodVATZarejestrowanyWUE, ISNULL (pa_Nazwa,'Polska') as Panstwo, ISNULL (pa_KodPanstwaUE,'') as PanstwoKod FROM dbo.kh__kontrahent" +
            " LEFT JOIN dbo.adr__Ewid ON (adr_TypAdresu=1 AND adr_IdObiektu=kh_Id)" +
            " LEFT JOIN sl_Panstwo ON adr_IdPanstwo=pa_id" +
            " WHERE LTRIM (RTRIM (REPLACE (REPLACE (adr_NIP,'-',''),' ','')))=" &
            "'" & kh_NIP.ToString.Trim.Replace(" ", "").Replace("-", "").Trim.Replace("'", "''") & "'"
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, True, firmyMini, zapz, "Bład wyszukania kontrahenta w Rewizorze GT po NIPie", Nothing, 1500) AndAlso firmyMini.Rows.Count > 0 Then
                ' A single match is taken as it is. With several matches, the first whose
                ' kh_Rodzaj equals the document kind or is 0 wins. If none fits, the first row is
                ' used.
                If firmyMini.Rows.Count = 1 Then
                    kh_Symbol = CStr(firmyMini.Rows(0).Item("kh_symbol"))
                    KHTypNowyTmp = CInt(firmyMini.Rows(0).Item("kh_Rodzaj"))
                    Panstwo = CStr(firmyMini.Rows(0).Item("Panstwo"))
                    PanstwoKod = CStr(firmyMini.Rows(0).Item("PanstwoKod"))
                    CzyUEvat = CBool(firmyMini.Rows(0).Item("kh_PodVATZarejestrowanyWUE"))
                Else
                    For Each myRow In firmyMini.Rows
                        If myRow.Item("kh_Rodzaj") = KhTyp Or myRow.Item("kh_Rodzaj") = 0 Then
                            kh_Symbol = CStr(myRow.Item("kh_symbol"))
                            KHTypNowyTmp = CInt(myRow.Item("kh_Rodzaj"))
                            Panstwo = CStr(myRow.Item("Panstwo"))
                            PanstwoKod = CStr(myRow.Item("PanstwoKod"))
                            CzyUEvat = CBool(myRow.Item("kh_PodVATZarejestrowanyWUE"))
                            Exit For
                        End If
                    Next
                    If KHTypNowyTmp = -1 Then ' zostaw pierwszego kupca
                        kh_Symbol = CStr(firmyMini.Rows(0).Item("kh_symbol"))
                        KHTypNowyTmp = CInt(firmyMini.Rows(0).Item("kh_Rodzaj"))
                        Panstwo = CStr(firmyMini.Rows(0).Item("Panstwo"))
                        PanstwoKod = CStr(firmyMini.Rows(0).Item("PanstwoKod"))
                        CzyUEvat = CBool(firmyMini.Rows(0).Item("kh_PodVATZarejestrowanyWUE"))
                    End If
                End If
                ' A partner found with a specific kind other than the document's is recorded as 0.
                ' Example: a WZ (KhTyp 2) matching a partner of kind 1 gives 0, while kind 0 or
                ' kind 2 stays unchanged.
                If (KHTypNowyTmp > 0) AndAlso (KHTypNowyTmp <> KhTyp) Then KHTypNowyTmp = 0
            Else
                ' This is used when the query fails or finds nothing. The symbol is the NIP digits
                ' plus " ID:" plus the XML partner ID. For example, NIP "123-456" with ID "7"
                ' gives "123456 ID:7". Such a symbol differs from the default, so a Firmy row is
                ' created for it.
                kh_Symbol = kh_NIP.Replace("-", "").Replace(" ", "") + " ID:" + kluczKh ' dodanie fikcyjnego kontrahenta
            End If
        End If
        ' This fills PL only for a Polish country name with an empty code. A foreign country
        ' without an EU code keeps the empty code.
        If String.IsNullOrEmpty(PanstwoKod) AndAlso Panstwo.ToUpper = "POLSKA" Then PanstwoKod = "PL"
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        ' te dane ładujemy bezpośrednio do dokumentu
        Dokument("kh_symbol") = kh_Symbol
        Dokument("kh_nazwa") = kh_NazwaPelna
        Dokument("kh_adres") = kh_adres
        Dokument("kh_miasto") = kh_miasto
        Dokument("kh_kodPocztowy") = kh_kodPocztowy
        Dokument("kh_nip") = kh_NIP
        Dokument("kh_Panstwo") = Panstwo
        Dokument("kh_PanstwoKod") = PanstwoKod
        Dokument("kh_UERej") = CzyUEvat
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If kh_Symbol <> konf.VStr1 Then
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            CzyJestFirma = False ' na wejściu niech wiadomo
            ' sprawdzenie czy jest firma 
            For Each myRow In Firmy.Rows
                ' Firmy is searched by symbol only, and the first match ends the search.
                If myRow("kh_symbol") = kh_Symbol Then
                    CzyJestFirma = True 'jest firma
                    ' A partner used with two different kinds becomes kind 0 both in Firmy and on
                    ' the current row. Faktury rows added earlier keep the kind they already had.
                    If myRow("kh_Typ") <> KhTyp Then ' jest firma
                        myRow("kh_Typ") = 0 'sprzedaż i zakup
                        Dokument("kh_Typ") = 0  'sprzedaż i zakup
                    End If
                    Exit For 'wyszły dane
                End If
            Next
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If CzyJestFirma = False Then 'jeżęli firmy nie ma to dodaj ją
                myRow = Firmy.NewRow
                ' A kind read from the database takes precedence over the document kind. A value
                ' of -1 means no database partner was found.
                myRow("kh_Typ") = IIf(KHTypNowyTmp = -1, KhTyp, KHTypNowyTmp)
                myRow("kh_symbol") = kh_Symbol
                ' The short name is cut to 40 characters and the full name to 250, each then
                ' trimmed.
                myRow("kh_nazwa") = Strings.Left(kh_NazwaPelna, 40).Trim 'nazwa skrócona - 40 znaków 
                myRow("kh_nazwaPelna") = Strings.Left(kh_NazwaPelna, 250).Trim
                myRow("kh_adres") = kh_adres
                myRow("kh_miasto") = kh_miasto
                myRow("kh_kodPocztowy") = kh_kodPocztowy
                myRow("kh_nip") = kh_NIP
                myRow("kh_Panstwo") = Panstwo
                myRow("kh_PanstwoKod") = PanstwoKod
                myRow("kh_UERej") = CzyUEvat
                Firmy.Rows.Add(myRow)  'uzupełnienie o kontrahenta gdy go nie ma
            End If
        End If
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~       
        Return True
    End Function

    ''' <summary>
    ''' Adds the default partner konf.VStr1 to Firmy as kind 0. Its name, address, postal code and
    ''' NIP are copied from the first row of its type-1 address in the database. Returns False if
    ''' the query fails or no partner has that symbol.
    ''' </summary>
    Private Function DodajKHDetal() As Boolean
        Dim wynik As Boolean = True 'domyślnie że będzie dobry
        Dim kontrahent As New System.Data.DataTable
        ' The WHERE clause ends at kh_symbol=. It is completed with the output of str2sqlQuot for
        ' the symbol when the query runs.
        Dim sql As String = "SELECT kh_id, kh_symbol, adr__Ewid.* FROM dbo.kh__kontrahent" +
                             " LEFT JOIN dbo.adr__Ewid ON (adr_TypAdresu=1 AND adr_IdObiektu=kh_Id) WHERE kh_symbol="
        Dim wydzial As String
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        wydzial = konf.VStr1.Trim

        Dim myRow As DataRow

        If sql_Select(Myconn.SqlConn, True, kontrahent, sql + str2sqlQuot(wydzial, False), "Bład wyszukania kontrahenta w Rewizorze GT po NIPie", Nothing, 1500) AndAlso kontrahent.Rows.Count > 0 Then
            '###################################################################
            ' dla Wydziału
            myRow = Firmy.NewRow
            ' The default partner is kind 0, so it is not tied to either PZ or WZ.
            myRow("kh_typ") = 0  'sprzedaż i zakup
            myRow("kh_symbol") = kontrahent.Rows(0).Item("kh_Symbol")
            myRow("kh_nazwa") = kontrahent.Rows(0).Item("adr_Nazwa")
            myRow("kh_nazwaPelna") = kontrahent.Rows(0).Item("adr_NazwaPelna")
            myRow("kh_adres") = kontrahent.Rows(0).Item("adr_Adres")
            myRow("kh_miasto") = kontrahent.Rows(0).Item("adr_Miejscowosc")
            myRow("kh_kodPocztowy") = kontrahent.Rows(0).Item("adr_Kod")
            myRow("kh_nip") = kontrahent.Rows(0).Item("adr_NIP")
            Firmy.Rows.Add(myRow)
            '###################################################################
        Else
            wynik = False
        End If
        Return wynik
    End Function

    ''' <summary>
    ''' Loads the visible VAT rates, highest first, into DTStawkiVAT, and the categories into
    ''' DTKategorieRew, then calls CzyscTabeleDanych. The partner check on konf.VStr1 runs only if
    ''' both loads reported success.
    ''' </summary>
    Private Function Init_Form() As Boolean
        Dim Wynik As Boolean = True
        Dim zapz As String
        '--------------------------------------------------------------------------------------------

        zapz = "SELECT vat_id, vat_stawka, vat_symbol, vat_nazwa FROM dbo.sl_StawkaVAT WHERE vat_CzyWidoczna=1 ORDER BY vat_stawka DESC"
        ' The previous result is passed into each sql_Select call and the call's result is stored
        ' back in Wynik.
        Wynik = Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, Wynik, DTStawkiVAT, zapz, "Błąd odczytu danych stawek VAT", Nothing, 1500)
        '----- definicje  sl_kate
        zapz = "SELECT kat_id, kat_nazwa FROM (SELECT kat_Id, kat_nazwa FROM dbo.sl_Kategoria UNION SELECT -1 as kat_id, '(dowolna)' as kat_nazwa) AS A " +
               "ORDER BY CASE WHEN kat_id<0 THEN 0 ELSE 1 END, kat_nazwa"
        Wynik = Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, Wynik, DTKategorieRew, zapz, "Błąd odczytu danych kategorii", Nothing, 1500)
        CzyscTabeleDanych()

        If Wynik Then
            Wynik = SprawdzKontrahentaDetalicznego(konf.VStr1)
        End If

        ' TopMost is switched on and then off around DoEvents. This brings the window to the front
        ' without leaving it always on top.
        Me.BringToFront()
        Me.TopMost = True
        Windows.Forms.Application.DoEvents()
        Me.TopMost = False

        Return Wynik
    End Function

    Private Sub Form1_close(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        ' The End statement terminates the whole process right after the SQL connection is closed.
        ZamknijSQL()
        End ' koniec programu 
    End Sub

End Class
