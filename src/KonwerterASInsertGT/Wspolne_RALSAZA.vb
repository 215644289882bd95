Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Drawing.Printing
Imports System.Net.Mail

''' <summary>
''' Shared helper routines for the converter, grouped in one class: composing and showing error
''' messages, SQL read and execute wrappers, identifier allocation through ins_ident, string, date
''' and hex conversions, reading the licence file into fields of Form1, XML value lookups, splitting
''' a date range into periods, creating custom fields, and a few WinForms, printing and mail
''' helpers. Most SQL wrappers take a Boolean DotychczasowyWynik, do nothing when it is already
''' False and return the updated flag. Callers can therefore pass one flag through a sequence of
''' calls, and everything after the first failure is skipped, with that failure already shown by
''' blad.
''' </summary>
Public Class Wspolne_RALSAZA
    Public Shared relacja_dok_typ_fl_grupy() As Short = {-1, 10, 4, 10, 4, 11, 5, -1, -1, 12, 13, 12, 13, 12, 7, 9, 8, -1, -1, -1, -1, 6}
    ''' <summary>
    ''' Wyświetla komunikat błędu
    ''' </summary>
    ''' <param name="opis_par">Jeżeli pierwszy znak to "~" to nie wyświetla się programistyczny opis błędu</param>
    Public Shared Function blad(ByVal opis_par As String, Optional ByVal ex As Exception = Nothing, Optional ByVal mycon As SqlConnection = Nothing, Optional ByVal db As String = Nothing) As String
        Dim ret As String = ""
        Dim PelnaWersja As Boolean = True
        ' With a Nothing description nothing is shown and an empty string is returned, even if an
        ' exception was passed. Callers can therefore silence a wrapper by passing Nothing as its
        ' error text.
        If opis_par IsNot Nothing Then
            ' A leading '~' is removed and switches off the stack trace part. A description that
            ' is only '~' has length 1, so it is not treated as a marker and is shown as the text
            ' '~'.
            If opis_par.Length > 1 And Left(opis_par, 1) = "~" Then
                opis_par = opis_par.Substring(1)
                PelnaWersja = False
            End If
            ' The message is composed by blad_opis and shown in a modal box with the critical
            ' icon. It is also returned, so the caller can log or reuse the same text.
            ret = Wspolne_RALSAZA.blad_opis(opis_par, ex, mycon, db, PelnaWersja)
            MsgBox(ret, MsgBoxStyle.Critical, "Konwerter AutoStacja dla Insert GT")
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Builds the message text without showing it, in up to three parts: a translated line for COM
    ''' errors of the component, then the caller's text with the exception message on its own line,
    ''' then, in full mode, the stack trace. Example: opis_par 'Read failed', an ordinary exception
    ''' with message 'timeout' and a stack trace, full mode. The result is 'Read failed', a newline,
    ''' 'Opis błędu: timeout', two newlines, then the 'Opis błędu programistyczny:' label with the
    ''' trace and a final newline. Without an exception only opis_par is returned.
    ''' </summary>
    Public Shared Function blad_opis(ByVal opis_par As String, Optional ByVal ex As Exception = Nothing, Optional ByVal mycon As SqlConnection = Nothing, Optional ByVal db As String = Nothing, Optional ByVal WersjaPelnaBladu As Boolean = True) As String
        Dim str As String = ""
        Dim myGTKod As String = ""
        ' PelnyOpis is cleared only in the licence-limit case below, where the list of machines
        ' replaces the caller's text and the exception message.
        Dim PelnyOpis As Boolean = True
        Dim ComEx As System.Runtime.InteropServices.COMException
        Dim OpisStosu As String = ""
        If ex IsNot Nothing Then
            ' Translation applies only when the exception's runtime type name is exactly
            ' COMException and its Source contains 'INSERT' in any letter case; a subclass would
            ' not match the string compare. Every other exception skips to the stack trace step
            ' with str still empty.
            If ex.Source.ToUpper().Contains("INSERT") And ex.GetType.ToString() = "System.Runtime.InteropServices.COMException" Then
                ComEx = ex
                ' ErrorCode holds the HRESULT of the failure. Each listed value gets a fixed
                ' Polish text, and any value not listed falls back to the exception's own Message
                ' in the Case Else.
                Select Case ComEx.ErrorCode
                    Case -2147217636
                        myGTKod = "Zapis spowodowałby naruszenie integralności danych."
                    Case -2147217635
                        myGTKod = "Dostęp zabroniony"
                    Case -2147217634
                        myGTKod = "Operacja nie powiodła się. Należy ponowić próbę."
                    Case -2147217628
                        myGTKod = "Dokument pochodzi z zablokowanego okresu. Nie można go modyfikować."
                    Case -2147217618
                        myGTKod = "Okres jest zablokowany."
                    Case -2147217617
                        myGTKod = "Brak bieżącego rekordu."
                    Case -2147217608
                        myGTKod = "Nie można nadać identyfikatora."
                    Case -2147217599
                        myGTKod = "Błąd bazy danych. Nie udało się rozpocząć transakcji."
                    Case -2147217598
                        myGTKod = "Błąd bazy danych. Nie udało się zatwierdzić transakcji."
                    Case -2147217592
                        myGTKod = "Parametr nie został odnaleziony."
                    Case -2147217657
                        myGTKod = "Błąd połączenia. Program zakończy działanie."
                    Case -2147217653
                        myGTKod = "Nie można odczytać informacji o licencji. Informacje są nieprawidłowe."
                    Case -2147217651
                        myGTKod = "Data instalacji jest niezgodna z ustawieniami systemowymi. Skoryguj datę systemową."
                    Case -2147217650
                        myGTKod = "Program nie obsługuje podmiotu."
                    Case -2147217649
                        myGTKod = "Kod rozszerzający został już wykorzystany."
                    Case -2147217648
                        myGTKod = "Nie ma drukarki w systemie."
                    Case -2147217647
                        myGTKod = "Nie wybrano żadnej drukarki."
                    Case -2147217645
                        myGTKod = "Znaleziono niepoprawny numer licencji. Nie odpowiada informacjom rejestracyjnym."
                    Case -2147217642
                        myGTKod = "Dostęp zabroniony. Użytkownik nie ma prawa do podmiotu."
                    Case -2147217641
                        myGTKod = "Baza danych jest w wersji BETA. Poprawnie mogą z nią działać tylko wersje BETA programów."
                    Case -2147217640
                        myGTKod = "Wersja bazy danych jest nowsza od wersji programu. Dalsza praca nie jest możliwa."
                    Case -2147217638
                        myGTKod = "Dane zostały zmienione w tle."
                    Case -2147217633
                        myGTKod = "Zapis danych nie powiódł się. Proszę spróbować jeszcze raz."
                    Case -2147217627
                        myGTKod = "Dokument unieważniony może być edytowany w ograniczonym zakresie."
                    Case -2147217577
                        myGTKod = "Brak danych adresowych kontrahenta."
                    Case -2147217568
                        myGTKod = "Brak towaru w magazynie."
                    Case -2147217567
                        myGTKod = "Dokument nie może zostać usunięty, ponieważ dostawy dla niektórych pozycji zostały zmodyfikowane."
                    Case -2147217566
                        myGTKod = "Dokument został usunięty z danych."
                    Case -2147217565
                        myGTKod = "Nie można przeprowadzić inwentaryzacji. Jest wykonywana przez operatora"
                    Case -2147217564
                        myGTKod = "Okres jest zablokowany."
                    Case -2147217563
                        myGTKod = "Nie wybrano kontrahenta."
                    Case -2147217562
                        myGTKod = "Nie wybrano magazynu docelowego."
                    Case -2147217561
                        myGTKod = "Brak zdefiniowanej drukarki fiskalnej."
                    Case -2147217560
                        myGTKod = "Nie udało się zainicjować obsługi wydruków fiskalnych."
                    Case -2147217559
                        myGTKod = "Nie udało się zafiskalizować dokumentu."
                    Case -2147217542
                        ' The '%1' placeholder in these two texts stays in the message literally;
                        ' nothing in this method substitutes a value for it.
                        myGTKod = "Dokument %1 został unieważniony. Nie można wystawić faktury do tego dokumentu."
                    Case -2147217541
                        myGTKod = "Dokument %1 został unieważniony. Nie można go korygować."
                    Case -2147217540
                        myGTKod = "Dokument wywołał już skutek magazynowy."
                    Case -2147217539
                        myGTKod = "Dla dokumentu został już cofnięty skutek magazynowy."
                    Case -2147217538
                        myGTKod = "Dokument został już unieważniony."
                    Case -2147217537
                        myGTKod = "Ten typ dokumentu nie wywołuje skutku magazynowego."
                    Case -2147217536
                        myGTKod = "Dla tego typu dokumentu nie można wycofać skutku magazynowego."
                    Case -2147217534
                        myGTKod = "Kontrola wartości dokumentu. Wartość netto dokumentu jest mniejsza niż wymagana."
                    Case -2147217533
                        myGTKod = "Kontrola wartości dokumentu. Wartość brutto dokumentu jest mniejsza niż wymagana."
                    Case -2147217532
                        myGTKod = "Kontrola wartości dokumentu. Wartość netto w stawce jest mniejsza niż wymagana."
                    Case -2147217531
                        myGTKod = "Data otrzymania dokumentu nie może być wcześniejsza niż data wystawienia."
                    Case -2147217530
                        myGTKod = "Data sprzedaży nie może być późniejsza niż data wystawienia dokumentu."
                    Case -2147217527
                        myGTKod = "Podany numer jest niepoprawny."
                    Case -2147217526
                        myGTKod = "Należy podać numer oryginalnego dokumentu."
                    Case -2147217524
                        myGTKod = "Wprowadzona kwota zapłacono kartą jest większa od wartości do zapłaty."
                    Case -2147217512
                        myGTKod = "Data spoza wybranego okresu obrachunkowego."
                    Case -2147217128
                        myGTKod = "Aby dodać element kartoteki powiązanej należy wybrać konto powiązane lub kartotekowe."
                    Case -2147217127
                        myGTKod = "Brak konta w planie kont."
                    Case -2147217126
                        myGTKod = "Niepoprawny numer konta."
                    Case -2147217122
                        myGTKod = "Konto o podanym numerze już istnieje."
                    Case -2147217120
                        myGTKod = "Zbyt długi numer analityki."
                    Case -2147217116
                        myGTKod = "Rozrachunki można prowadzić tylko dla kartotek dostawców, odbiorców, pracowników i instytucji."
                    Case -2147217115
                        myGTKod = "Konto nie istnieje, bądź nie jest powiązane z kartoteką."
                    Case -2147217114
                        myGTKod = "Nie można wprowadzać zapisów na konta posiadające kolejne poziomy analityki."
                    Case -2147217104
                        myGTKod = "Kwoty Wn i Ma na niektórych pozycjach mają jednocześnie wartości różne od zera."
                    Case -2147217103
                        myGTKod = "Kwoty Wn i Ma na niektórych pozycjach mają jednocześnie wartości równe zero."
                    Case -2147217102
                        myGTKod = "Dekret nie bilansuje się."
                    Case -2147217101
                        myGTKod = "Niektóre grupy na dekrecie nie bilansują się."
                    Case -2147217068
                        myGTKod = "Dla pozycji dekretu nie istnieje rozrachunek. Każdy zapis na konto rozrachunkowe musi mieć skojarzony zapis w rozrachunkach."
                    Case -2147216952
                        myGTKod = "Nie podano kwoty lub kwota ma wartość 0 dla pozycji dekretu."
                    Case -2147216929
                        myGTKod = "Nie masz uprawnień do wystawiania dokumentów KP."
                    Case -2147216928
                        myGTKod = "Nie masz uprawnień do wystawiania dokumentów KW. "
                    Case -2147216943
                        myGTKod = "Brak uprawnień do sprzedaży poniżej minimalnej marży. Proszę skorygować zaznaczone pozycje i zapisać dokument."
                    Case -2147216527
                        myGTKod = "Nie masz uprawnień do wystawiania dokumentów wpłata bankowa."
                    Case -2147216526
                        myGTKod = "Nie masz uprawnień do wystawiania dokumentów wypłata bankowa."
                    Case -2147216597
                        myGTKod = "Wybrany użytkownik nie znajduje się w bazie danych podmiotu."
                    Case -2147216616
                        myGTKod = "Należy podać wszystkie wymagane wartości pól własnych."
                    Case -2147216602
                        myGTKod = "Występują grupy z pozycjami o różnych znakach. Należy zmienić kontrolę bilansowania na 'bilansowanie całości dekretu' w schemacie importu."
                    Case -2147216599
                        myGTKod = "Nieudana próba zalogowania do serwera."
                    Case -2147216600
                        myGTKod = "Nie można nawiązać połączenia z bazą danych podmiotu."
                    Case -2147216628
                        myGTKod = "W dekretowanym dokumencie występuje różnica zaokrągleń. Automatyczne dodanie różnicy nie powiodło się gdyż nie podano domyślnego konta różnic zaokrągleń w parametrach planu kont."
                    Case -2147216598
                        myGTKod = "Struktura bazy danych jest nieprawidłowa."
                    Case -2147216594
                        myGTKod = "Istnieje już użytkownik o danym identyfikatorze."
                    Case -2147216590
                        myGTKod = "Wartość z poza dozwolonego zakresu."
                    Case -2147216575
                        myGTKod = "Co najmniej jeden z rozrachunków biorących udział w rozliczeniu jest powiązany z bilansem otwarcia. Nie można wycofać rozliczenia, ponieważ spowodowałoby to zmianę wartości bilansowej tego rozrachunku (tych rozrachunków), a tym samym zmianę bilansu otwarcia."
                    Case -2147216570
                        myGTKod = "Nie można utworzyć zapisu na koncie rozrachunkowym, ponieważ naruszyłoby to reguły integralności."
                    Case -2147216566
                        myGTKod = "Brak Sfery dla danego typu dokumentu."
                    Case -2147216564
                        myGTKod = "Edycja obiektu jest ograniczona."
                    Case -2147216563
                        myGTKod = "W dekretowanym dokumencie występuje różnica zaokrągleń."
                    Case -2147216562
                        myGTKod = "Rozrachunek został utworzony przez dekret, nie można go rozłączyć."
                    Case -2147216561
                        myGTKod = "Rozrachunek jest powiązany z innym kontrahentem, pracownikiem, instytucją lub wspólnikiem."
                    Case -2147216560
                        myGTKod = "Wartość początkowa rozrachunku jest różna od wartości zapisu na koncie."
                    Case -2147216559
                        myGTKod = "Waluta rozrachunku jest różna od waluty zapisu na koncie."
                    Case -2147216558
                        myGTKod = "Kurs rozrachunku jest różny od kursu zapisu na koncie."
                    Case -2147216557
                        myGTKod = "Nie można zmienić danych rozrachunku utworzonego przez dekret. Należy najpierw wycofać rozliczenia rozrachunku."
                    Case -2147216556
                        myGTKod = "Spłata powstała w wyniku realizacji kompensaty. Aby ją usunąc należy wycofać kompensatę."
                    Case -2147216553
                        myGTKod = "Należy podać numer dokumentu."
                    Case -2147216706
                        myGTKod = "Zostało osiągnięte ograniczenie licencji Sfery na liczbę stanowisk."
                        ' The list of machines holding licences is queried and appended after a
                        ' blank line only when both a connection and a non-empty database name are
                        ' given. PelnyOpis is then cleared, so opis_par and ex.Message are left
                        ' out, while the stack trace part still follows. Without them this code is
                        ' handled like any other.
                        If mycon IsNot Nothing And Not String.IsNullOrEmpty(db) And db IsNot Nothing Then
                            myGTKod = myGTKod & vbNewLine & vbNewLine & lic_Sfera_SGT_Wykorzystane(mycon, db)
                            PelnyOpis = False
                        End If
                    Case -2147216427
                        myGTKod = "Nie można zalogować wybranego użytkownika, ponieważ został przekroczony limit wykupionych licencji."
                    Case -2147216423
                        myGTKod = "Nie można zapisać danych kontrahenta. Użytkownik nie ma uprawnień do planu kont."
                    Case -2147216255
                        myGTKod = "Brak uprawnień do zmiany flagi własnej."
                    Case -2147216254
                        myGTKod = "Brak flagi własnej o podanej nazwie."
                    Case -2147216226
                        myGTKod = "Towar jest zablokowany."
                    Case -2147216214
                        myGTKod = "Dla kontrahenta zablokowanego nie można wystawić dokumentu."
                    Case -2147216192
                        myGTKod = "Istnieje już kontrahent o podanym numerze NIP."
                    Case -2147216138
                        myGTKod = "Nieprawidłowe ustawienia strony kodowej w systemie. Do prawidłowej pracy programu niezbędna jest domyślnie ustawiona w opcjach regionalnych strona 1250 ANSI - Europa środkowa."
                    Case -2147216137
                        myGTKod = "Konfiguracja opcji regionalnych w systemie jest nieprawidłowa, co uniemożliwia poprawną pracę programu. W celu naprawy tego problemu należy wybrać w ustawieniach regionalnych język inny niż język polski, a następnie przywrócić ustawienia dla języka polskiego (pamiętając o każdorazowym zatwierdzeniu wyboru przyciskiem OK lub Zastosuj)."
                    Case -2147216116
                        myGTKod = "Jeden z rachunków bankowych nie ma podanej nazwy banku."
                    Case -2147216115
                        myGTKod = "Brak uprawnień do dodawania dokumentów PW lub RW. Dokument nie został zatwierdzony."
                    Case -2147216114
                        myGTKod = "Brak uprawnień do poprawiania/usuwania dokumentów PW lub RW. Dokument nie został usunięty."
                    Case -2147216113
                        myGTKod = "Należy podać datę zdarzenia gospodarczego."
                    Case -2147216109
                        myGTKod = "Brak wzorca o podanym identyfikatorze."
                    Case -2147216107
                        myGTKod = "Uprawnienie Kontrahenci - Dostęp do kontrahentów, których opiekunem jest inny użytkownik nie jest dostępne dla zalogowanego użytkownika. Skontaktuj się z administratorem programu, by je uzyskać."
                    Case -2147023174
                        myGTKod = "Zamknięto lub utracono połączenie z Insert GT."
                    Case Else
                        myGTKod = ComEx.Message
                End Select
                ' The translated line always ends with a newline, so the caller's description
                ' starts on the next line.
                str = "Błąd Sfera GT: " & myGTKod & vbNewLine
            End If
            ' The stack trace is added only when the caller did not ask for the short form (the
            ' '~' prefix handled in blad) and the exception actually carries a trace.
            If WersjaPelnaBladu AndAlso Not IsDBNull(ex.StackTrace) AndAlso Not String.IsNullOrEmpty(ex.StackTrace) Then
                OpisStosu = vbNewLine & vbNewLine & "Opis błędu programistyczny: " & ex.StackTrace & vbNewLine
            End If
        End If
        ' The normal order is: the translated line (if any), the caller's text, then 'Opis błędu:'
        ' with the exception message on a new line.
        If PelnyOpis Then
            str &= opis_par
            If ex IsNot Nothing Then
                str = str & vbNewLine & "Opis błędu: " & ex.Message
            End If
        End If
        ' The stack trace part is appended last and is kept even when PelnyOpis was cleared.
        Return str & OpisStosu
    End Function
    ''' <summary>
    ''' Lists the machines that hold licence sessions on database db by reading
    ''' master.dbo.sysprocesses, so the login needs permission to see other sessions there. Only
    ''' trimmed host names longer than 40 characters and ending with '%31' count, and GROUP BY
    ''' hostname merges several sessions from one host into one row. The text starts with a heading
    ''' line and gets one machine per line. If the query fails, blad has already shown the error and
    ''' a fixed failure note is appended instead.
    ''' </summary>
    Public Shared Function lic_Sfera_SGT_Wykorzystane(ByVal myconnection As SqlConnection, ByVal db As String) As String
        Dim ret As String = "Licencje sfery wykorzystane na komputerach: " & vbNewLine
        Dim sql As String
        Dim dt As New DataTable
        ' The machine name is the text between the first '@' and the first '#' of the trimmed host
        ' name, and prgid is up to 10 characters after the first '%'. Example: a qualifying host
        ' name containing '@PC01#' yields komputer 'PC01'.
        sql = "SELECT SUBSTRING (LTRIM (RTRIM (hostname)), CHARINDEX ('@',LTRIM (RTRIM (hostname)))+1,CHARINDEX ('#',LTRIM (RTRIM (hostname)))-CHARINDEX ('@',LTRIM (RTRIM (hostname)))-1) as 'komputer', SUBSTRING (LTRIM (RTRIM (hostname)), CHARINDEX ('%',LTRIM (RTRIM (hostname)))+1,10) as prgid "
        ' The database name is put into the literal through str2sql, which only doubles single
        ' quotes.
        sql &= "FROM master.dbo.sysprocesses WHERE dbid=db_id('" & Wspolne_RALSAZA.str2sql(db) & "') AND LEN (LTRIM (RTRIM (hostname)))>40 AND RIGHT (RTRIM (hostname),3)='%31' GROUP BY hostname"
        If Wspolne_RALSAZA.sql_Select(myconnection, True, dt, sql, "Błąd sprawdzania licencji Sfery") Then
            For Each row As DataRow In dt.Rows
                ret += row.Item("komputer") + vbNewLine
            Next
        Else
            ret += "Błąd pobierania danych o licencji"
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Builds a string of Dlugosc characters drawn from the 62 digits and Latin letters listed.
    ''' Each character is chosen by taking a fresh 4-byte value from the cryptographic random
    ''' generator and reducing it modulo 62. Dlugosc 0 gives an empty string. Example: bytes giving
    ''' the UInt32 value 100 pick index 100 mod 62 = 38, which is 'C' in Znaki.
    ''' </summary>
    Public Shared Function LosoweHaslo(ByVal Dlugosc As Byte) As String
        Dim Znaki As String = "1234567890abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim ret As String = ""
        Dim RandNum As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
        Dim Bajty(3) As Byte
        For i As Byte = 1 To Dlugosc
            RandNum.GetBytes(Bajty)
            ret &= Znaki(CInt(BitConverter.ToUInt32(Bajty, 0) Mod CUInt(Znaki.Length)))
        Next
        RandNum.Dispose()
        Return ret
    End Function
    Public Shared Function ip_adress_return() As String
        Dim ret As String = ""
        For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            If nic.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up Then
                For Each uip As Net.NetworkInformation.UnicastIPAddressInformation In nic.GetIPProperties.UnicastAddresses
                    If uip.Address.ToString <> "127.0.0.1" Then
                        If Not String.IsNullOrEmpty(ret) Then
                            ret &= ", "
                        End If
                        ret &= uip.Address.ToString
                    End If
                Next
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Reads column Pole of the first row returned by SqlSelect into Wynik. Wynik is left as it was
    ''' when the query returns no rows or the value is DBNull, so callers should preset a default
    ''' before calling. Extra rows are ignored, and a wrong column name throws and counts as a
    ''' failure. Returns the incoming flag on success, False after an error message on exception,
    ''' and False without any message when the connection is Nothing.
    ''' </summary>
    Public Shared Function sql_Select_Value(ByVal myConnection As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByRef Wynik As Object, ByVal SqlSelect As String, ByVal Pole As String, Optional ByVal BladOpis As String = "Błąd odczytu danych z bazy SQL.", Optional ByVal Trans As SqlTransaction = Nothing, Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim SQLDataAdap As SqlDataAdapter = Nothing
        Dim DataTbl As New DataTable
        If myConnection Is Nothing Then
            Return False
        End If
        ' Forcing a leading '~' makes blad leave out the stack trace. A Nothing BladOpis is kept
        ' as it is: the message is silenced, but the method still returns False on failure. The
        ' other SQL wrappers below follow the same rule.
        If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
            BladOpis = "~" & BladOpis
        End If
        ' With the incoming flag already False nothing is executed and False comes straight back,
        ' which is what lets a chain of calls stop after the first failure.
        If DotychczasowyWynik = True Then 'Tu true
            Try
                ' The connection is opened on demand and left open afterwards; closing it remains
                ' the caller's job.
                If myConnection.State <> ConnectionState.Open Then
                    myConnection.Open()
                End If
                SQLDataAdap = New SqlDataAdapter(SqlSelect, myConnection)
                ' TimeOutSec defaults to 1500 seconds and applies to this single command only.
                SQLDataAdap.SelectCommand.CommandTimeout = TimeOutSec
                If Trans IsNot Nothing Then
                    ' When a local transaction is active on the connection, SqlClient refuses
                    ' commands that don't carry it, so callers inside a transaction must pass
                    ' Trans.
                    SQLDataAdap.SelectCommand.Transaction = Trans
                End If
                SQLDataAdap.Fill(DataTbl)
                If DataTbl.Rows.Count > 0 And DotychczasowyWynik = True Then
                    If Not IsDBNull(DataTbl.Rows(0).Item(Pole)) Then
                        Wynik = DataTbl.Rows(0).Item(Pole)
                    End If
                End If
                SQLDataAdap.Dispose()
            Catch ex As Exception
                If BladOpis IsNot Nothing Then
                    blad(BladOpis, ex)
                End If
                DotychczasowyWynik = False
            End Try
        End If
        Return DotychczasowyWynik
    End Function

    ''' <summary>
    ''' Fills DataTbl with the whole result of SqlSelect and returns the updated flag, with the same
    ''' rules as sql_Select_Value. The caller's table is emptied first (rows, primary key, columns),
    ''' and then the ByRef variable is pointed at a new table holding the result. Another reference
    ''' to the old table therefore sees it empty, not filled. After a failed query the old table
    ''' stays cleared and never holds stale rows. A Nothing connection returns False without
    ''' touching the table.
    ''' </summary>
    Public Shared Function sql_Select(ByVal myConnection As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByRef DataTbl As DataTable, ByVal SqlSelect As String, Optional ByVal BladOpis As String = "Błąd odczytu danych z bazy SQL.", Optional ByVal Trans As SqlTransaction = Nothing, Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim SQLDataAdap As SqlDataAdapter = Nothing
        Dim TmpDT As New DataTable
        If myConnection Is Nothing Then
            Return False
        End If
        If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
            BladOpis = "~" & BladOpis
        End If
        If DotychczasowyWynik = True Then 'Tu true
            Try
                DataTbl.Clear()
                DataTbl.Rows.Clear()
                DataTbl.PrimaryKey = Nothing
                DataTbl.Columns.Clear()
                If myConnection.State <> ConnectionState.Open Then
                    myConnection.Open()
                End If
                SQLDataAdap = New SqlDataAdapter(SqlSelect, myConnection)
                SQLDataAdap.SelectCommand.CommandTimeout = TimeOutSec
                If Trans IsNot Nothing Then
                    SQLDataAdap.SelectCommand.Transaction = Trans
                End If
                SQLDataAdap.Fill(TmpDT)
                DataTbl = TmpDT
            Catch ex As Exception
                If BladOpis IsNot Nothing Then
                    blad(BladOpis, ex)
                End If
                DotychczasowyWynik = False
            End Try
            ' The adapter is disposed whether the query succeeded or failed.
            If SQLDataAdap IsNot Nothing Then
                SQLDataAdap.Dispose()
            End If
        End If
        Return DotychczasowyWynik
    End Function
    ''' <summary>
    ''' Runs each entry of SqlSelect, trimmed, in order on one SqlCommand, with the same parameters,
    ''' transaction and timeout. Nothing and whitespace-only entries are skipped, so an all-blank
    ''' array succeeds. The first statement that throws stops the loop and is reported. Statements
    ''' already executed stay applied unless the caller rolls back the transaction it passed.
    ''' </summary>
    Public Shared Function sql_Exec(ByVal MyConn As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByVal SqlSelect() As String, Optional ByVal BladOpis As String = "Błąd wykonania skryptu SQL.", Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal SqlParams() As SqlParameter = Nothing, Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim sqlel As Integer
        Dim sqlComm As New SqlCommand
        If MyConn Is Nothing Then
            Return False
        End If
        If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
            BladOpis = "~" & BladOpis
        End If
        If DotychczasowyWynik = True Then 'tu jest true
            Try
                If MyConn.State <> ConnectionState.Open Then
                    MyConn.Open()
                End If
                sqlComm.Connection = MyConn
                sqlComm.CommandTimeout = TimeOutSec
                sqlComm.CommandType = CommandType.Text
                If SqlParams IsNot Nothing Then
                    ' The SqlParameter objects become members of this command's collection and
                    ' stay there after Dispose. SqlClient won't add a parameter that already
                    ' belongs to another command, so a second call needs fresh objects, such as
                    ' those made by CopySqlParameters.
                    sqlComm.Parameters.AddRange(SqlParams)
                End If
                If trans IsNot Nothing Then
                    sqlComm.Transaction = trans
                End If
                For sqlel = 0 To SqlSelect.Length - 1
                    If Not IsNothing(SqlSelect(sqlel)) AndAlso Not String.IsNullOrEmpty(SqlSelect(sqlel).Trim) Then
                        sqlComm.CommandText = SqlSelect(sqlel).Trim
                        sqlComm.ExecuteNonQuery()
                    End If
                Next
            Catch ex As Exception
                If BladOpis IsNot Nothing Then
                    blad(BladOpis, ex)
                End If
                DotychczasowyWynik = False
            End Try
            sqlComm.Dispose()
        End If
        Return DotychczasowyWynik
    End Function
    ''' <summary>
    ''' Wykonuje podany skrypt SQL
    ''' </summary>
    ''' <param name="MyConn">połączona baza sql</param>
    ''' <param name="DotychczasowyWynik">flaga sprawdzająca czy dotychczasowy program funkcjonuje poprawnie</param>
    ''' <param name="SqlSelect">skrypt SQL do wykonania</param>
    ''' <param name="BladOpis">opis błędu w przypadku wystąpienia takiego</param>
    ''' <returns>czy operacja podany sqlselect przeszła bez błędu ? </returns>
    Public Shared Function sql_Exec(ByVal MyConn As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByVal SqlSelect As String, Optional ByVal BladOpis As String = "Błąd wykonania skryptu SQL.", Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal SqlParams() As SqlParameter = Nothing, Optional ByVal TimeOutSec As Integer = 1500) As Boolean
        Dim sqlComm As New SqlCommand
        If MyConn Is Nothing Then
            Return False
        End If
        If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
            BladOpis = "~" & BladOpis
        End If
        If DotychczasowyWynik = True Then 'tu jest true
            Try
                If MyConn.State <> ConnectionState.Open Then
                    MyConn.Open()
                End If
                sqlComm.Connection = MyConn
                sqlComm.CommandTimeout = TimeOutSec
                sqlComm.CommandType = CommandType.Text
                If SqlParams IsNot Nothing Then
                    ' As in the array version, these parameter objects stay bound to this command,
                    ' so reusing the same array in a later call needs copies from
                    ' CopySqlParameters.
                    sqlComm.Parameters.AddRange(SqlParams)
                End If
                If trans IsNot Nothing Then
                    sqlComm.Transaction = trans
                End If
                ' A blank script is skipped and still returns success. A Nothing script throws on
                ' Trim inside the Try, so it is reported and returns False.
                If Not String.IsNullOrEmpty(SqlSelect.Trim) Then
                    sqlComm.CommandText = SqlSelect.Trim
                    sqlComm.ExecuteNonQuery()
                End If
            Catch ex As Exception
                If BladOpis IsNot Nothing Then
                    blad(BladOpis, ex)
                End If
                DotychczasowyWynik = False
            End Try
            sqlComm.Dispose()
        End If
        Return DotychczasowyWynik
    End Function
    ''' <summary>
    ''' Runs one INSERT and returns in DodaneId the value of column Nazwa_Pola_ID of the inserted
    ''' row. The statement is rewritten to OUTPUT that column into a table variable, which is
    ''' selected back in the same batch. DodaneId stays -1 when nothing is returned: the incoming
    ''' flag is False, the text has no 'VALUES', or execution fails. In the no-'VALUES' case the
    ''' statement is not run at all and the flag comes back unchanged, so True alone does not prove
    ''' an id was obtained.
    ''' </summary>
    Public Shared Function sql_Insert_ID_Identity(ByVal MyConn As SqlConnection, ByVal DotychczasowyWynik As Boolean, ByRef DodaneId As Integer, ByVal Nazwa_Pola_ID As String, ByVal SqlSelect As String, Optional ByVal BladOpis As String = "Błąd wykonania skryptu SQL Insert", Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal SqlParams() As SqlParameter = Nothing) As Boolean
        Dim sqlComm As New SqlCommand
        Dim reader As SqlDataReader
        Dim tempSQL As String
        ' This is set before any check, so every exit path leaves -1 unless a row id was actually
        ' read.
        DodaneId = -1
        If BladOpis IsNot Nothing AndAlso BladOpis.Length > 0 AndAlso Left(BladOpis, 1) <> "~" Then
            BladOpis = "~" & BladOpis
        End If
        If DotychczasowyWynik = True Then 'tu jest true
            tempSQL = "DECLARE @tmp_ralsaza_Inserted_tbl TABLE (ID INT)" & vbCrLf
            If SqlSelect.Contains("VALUES") Then
                ' Example: 'INSERT INTO t (a) VALUES (1)' with id column 'id' becomes 'INSERT INTO
                ' t (a)  OUTPUT Inserted.id INTO @tmp_ralsaza_Inserted_tbl VALUES  (1)'. Contains
                ' and Replace are case-sensitive and Replace changes every occurrence of
                ' upper-case 'VALUES'. The table variable is declared INT, so the id column must
                ' fit in INT.
                tempSQL &= SqlSelect.Replace("VALUES", " OUTPUT Inserted." & Nazwa_Pola_ID & " INTO @tmp_ralsaza_Inserted_tbl VALUES ") & vbCrLf
                tempSQL &= "SELECT ID FROM @tmp_ralsaza_Inserted_tbl"
                Try
                    If MyConn.State <> ConnectionState.Open Then
                        MyConn.Open()
                    End If
                    sqlComm.Connection = MyConn
                    ' The timeout is fixed at 1500 seconds here, because this wrapper has no
                    ' TimeOutSec parameter.
                    sqlComm.CommandTimeout = 1500
                    sqlComm.CommandType = CommandType.Text
                    If SqlParams IsNot Nothing Then
                        sqlComm.Parameters.AddRange(SqlParams)
                    End If
                    If trans IsNot Nothing Then
                        sqlComm.Transaction = trans
                    End If
                    If Not String.IsNullOrEmpty(SqlSelect.Trim) Then
                        sqlComm.CommandText = tempSQL.Trim
                        reader = sqlComm.ExecuteReader()
                        ' With several inserted rows the loop keeps the last id it reads. GetInt32
                        ' requires the value to be an INT.
                        While (reader.Read())
                            DodaneId = reader.GetInt32(0)
                        End While
                        reader.Close()
                    End If
                Catch ex As Exception
                    blad(BladOpis, ex)
                    DotychczasowyWynik = False
                End Try
            End If
        End If
        ' Dispose sits outside the flag check, so it also runs when no command was executed.
        sqlComm.Dispose()
        Return DotychczasowyWynik
    End Function

    Public Shared Function tbl_insIdent_max_id(ByVal myconn As SqlConnection, ByVal tabela As String, ByVal ile As Integer, Optional ByVal trans As SqlTransaction = Nothing) As Integer
        Dim ret As Integer
        Dim myCMD As New SqlCommand
        Dim dt As New DataTable
        ' If this existence check itself fails, its error is shown and the code still goes on to
        ' call the procedure.
        If sql_Select(myconn, True, dt, "SELECT ido_nazwa FROM [dbo].[ins_ident] WHERE ido_nazwa='" & str2sql(tabela.Trim()) & "'", "Błąd sprawdzania istnienia wpisu w tabeli ID", trans) Then
            If dt.Rows.Count = 0 Then
                Dim SQLInsertIdent As String = "INSERT INTO [dbo].[ins_ident] (ido_wartosc, ido_nazwa, ido_minIdValue) VALUES (1, '" & str2sql(tabela.Trim()) & "', 0)"
                If Not Wspolne_RALSAZA.sql_Exec(myconn, True, SQLInsertIdent, "Błąd dodawania tabeli do ins_ident", trans) Then
                    Return -1
                End If
            End If
        End If
        Try
            myCMD.Connection = myconn
            myCMD.CommandTimeout = 1000
            ' The name is trimmed the same way as in the ins_ident lookup, so both refer to the
            ' same row.
            myCMD.Parameters.Add("@nazwa", SqlDbType.VarChar).Value = tabela.Trim()
            myCMD.Parameters("@nazwa").Direction = ParameterDirection.Input
            myCMD.Parameters.Add("@liczba", SqlDbType.Int).Value = ile
            myCMD.Parameters("@liczba").Direction = ParameterDirection.Input
            myCMD.Parameters.Add("@wynik", SqlDbType.Int)
            myCMD.Parameters("@wynik").Direction = ParameterDirection.Output
            myCMD.CommandType = CommandType.StoredProcedure
            myCMD.CommandText = "spIdentyfikator"
            If trans IsNot Nothing Then
                myCMD.Transaction = trans
            End If
            ' ExecuteScalar's return value is ignored. The result is read from the output
            ' parameter, which is only filled after execution.
            myCMD.ExecuteScalar()
            ' A DBNull output can't be converted to Integer, so it ends in the Catch and returns
            ' -1 after an error message.
            ret = myCMD.Parameters("@wynik").Value
        Catch ex As Exception
            blad("~Błąd uzyskania ID dla tabeli: " & tabela, ex)
            ret = -1
        End Try
        myCMD.Dispose()
        Return ret
    End Function

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a T-SQL '...' literal; it adds no
    ''' surrounding quotes. Example: it's becomes it''s. A Nothing argument throws.
    ''' </summary>
    Public Shared Function str2sql(ByVal str As String) As String
        Return str.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Applies the same escaping and adds the surrounding quotes, with an N prefix for a Unicode
    ''' literal unless BezNChar is True. Example: it's becomes N'it''s'.
    ''' </summary>
    Public Shared Function str2sqlQuot(ByVal str As String, Optional ByRef BezNChar As Boolean = False) As String
        Return IIf(BezNChar, "", "N") & "'" & str.Replace("'", "''") & "'"
    End Function
    ''' <summary>
    ''' Formats a DateTime in the layout chosen by sposob. Returns an empty string for DBNull,
    ''' Nothing, any non-DateTime object, and any date not after midnight of 1900-01-01, which also
    ''' covers Date.MinValue. Only the Dt2StrSQL and Dt2StrSQLCzas forms include surrounding single
    ''' quotes, ready to drop into SQL text. Example for day 5, month 3, year 2024 at 14:07:09:
    ''' Dt2StrEPP gives 20240305000000, Dt2StrNimiecki gives 05.03.24, and Dt2StrSQLCzas gives
    ''' '2024/03/05 14:07:09'.
    ''' </summary>
    Public Shared Function dt2str(ByVal dt As Object, Optional ByVal sposob As Daty2StrEnum = Daty2StrEnum.Dt2StrPolska) As String
        Dim ret As String = ""
        If Not IsDBNull(dt) AndAlso Not IsNothing(dt) AndAlso dt.GetType.ToString = "System.DateTime" AndAlso dt > CType("1900/01/01", Date) Then
            Dim dt_tmp As Date = dt
            Select Case sposob
                Case Daty2StrEnum.Dt2StrPolska
                    ' In .NET format strings '/' stands for the current culture's date separator.
                    ' This form, like the other '/' formats, therefore prints dots or dashes under
                    ' cultures that use them. The SQL forms build the text from parts to keep a
                    ' literal '/'.
                    ret = dt_tmp.ToString("yyyy/MM/dd")
                Case Daty2StrEnum.Dt2StrSQLAmerykanski
                    ret = dt_tmp.ToString("MM/dd/yyyy")
                Case Daty2StrEnum.Dt2StrEPP
                    ret = dt_tmp.ToString("yyyyMMdd") & "000000"
                Case Daty2StrEnum.Dt2StrSQL
                    ret = "'" & dt_tmp.Year.ToString("0000") & "/" & dt_tmp.Month.ToString("00") & "/" & dt_tmp.Day.ToString("00") & "'"
                Case Daty2StrEnum.Dt2StrNimiecki
                    ret = dt_tmp.ToString("dd.MM.yy")
                Case Daty2StrEnum.Dt2StrSQLCzas
                    ret = "'" & dt_tmp.Year.ToString("0000") & "/" & dt_tmp.Month.ToString("00") & "/" & dt_tmp.Day.ToString("00") & " " & dt_tmp.Hour.ToString("00") & ":" & dt_tmp.Minute.ToString("00") & ":" & dt_tmp.Second.ToString("00") & "'"
                Case Daty2StrEnum.yyMMdd_kropka
                    ret = dt_tmp.ToString("yy.MM.dd")
                Case Daty2StrEnum.DT2StrPolskaCzas
                    ret = dt_tmp.ToString("yyyy/MM/dd HH:mm:ss")
            End Select
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Replaces ParamDst with new SqlParameter objects carrying each source parameter's name, value
    ''' and SqlDbType, so the same values can be attached to another command. Direction, size and
    ''' other properties are not copied. Always returns True, and an empty source gives an empty
    ''' array.
    ''' </summary>
    Friend Shared Function CopySqlParameters(ByRef ParamSrc() As SqlParameter, ByRef ParamDst() As SqlParameter) As Boolean
        Dim Ret As Boolean = True, ssparam As SqlParameter, i As Integer = 0
        ' ReDim to -1 gives a zero-length array, which then grows by one slot per source
        ' parameter.
        ReDim ParamDst(-1)
        For Each ssparam In ParamSrc
            ReDim Preserve ParamDst(i)
            ParamDst(i) = New SqlParameter(ssparam.ParameterName, ssparam.Value)
            ParamDst(i).SqlDbType = ssparam.SqlDbType
            i += 1
        Next
        Return Ret
    End Function
    ''' <summary>
    ''' Funkcja sprawdzająca poprawność nipu w Polsce podanego na argumencie
    ''' </summary>
    ''' <param name="NIPstr">Wejściowy ciąg z NIPem do sprawdzenia</param>
    ''' <returns>TRUE - gdy nip poprawny lub srgument NIPstr ciag pusty
    ''' FALSE - gdy jest nieprawidłowy (liczy z ostatmiej cyfry nipu za pomocą kodów kontrolnych)</returns>
    ''' <remarks>NIPstr moze być polaczeniem kilku numerów oddzielonych przecinkiem</remarks>
    Public Shared Function SprawdzNipyPoprawne(ByVal NIPstr As String) As Boolean
        Dim Ret As Boolean = True
        Dim Numer As String
        ' Weights for the first nine digits: the weighted sum modulo 11 must equal the tenth
        ' digit. Example: 1234563218 gives 6+10+21+8+15+24+15+12+7 = 118, and 118 mod 11 = 8,
        ' which matches the last digit.
        Dim Kody() As Byte = {6, 5, 7, 2, 3, 4, 5, 6, 7}
        Dim i As Byte
        ' A trimmed input of at most one character is accepted as valid. Longer input is split on
        ' commas and every part must pass. One bad entry, or an empty entry from a doubled or
        ' trailing comma, makes the whole list invalid.
        If NIPstr.Trim.Length > 1 Then
            Dim NIPy() As String = NIPstr.Split(",")
            Dim SumKontr As Long
            For Each NumerNIP In NIPy
                ' Spaces and dashes are removed first, so 123-456-32-18 is checked as 1234563218.
                Numer = NumerNIP.Trim.Replace(" ", "").Replace("-", "")
                SumKontr = 0
                If IsNumeric(Numer) And Numer.Length = 10 Then
                    For i = 1 To 9
                        SumKontr += Kody(i - 1) * CInt(Mid(Numer, i, 1))
                    Next
                    ' A remainder of 10 never equals a single digit, so such numbers always fail.
                    If SumKontr Mod 11 <> CInt(Right(Numer, 1)) Then
                        Return False
                    End If
                Else
                    Return False
                End If
            Next
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' podajemy cala liste nipow a w niej jest tylko numer analizowanej bazy
    ''' </summary>
    Public Shared Function SprawdzNip(ByVal myConn As SqlConnection, ByVal NIPstr As String, Optional ByVal LicencjaBiuroRachunkowe As Boolean = False) As Boolean
        Dim Ret As Boolean = False
        Dim NIPTmp() As String
        Dim Nipt2 As String
        Dim i As Integer
        Dim MyDT As New DataTable
        ' Returns True when any comma-separated entry, with dashes and spaces removed, equals the
        ' entity's own number. That number is pd_LicNIP from pd__Podmiot when
        ' LicencjaBiuroRachunkowe is set, otherwise adr_NIP of the first adr__Ewid row with
        ' adr_typAdresu 8. The query must return exactly one row; none or several give False.
        ' Input of at most one character returns False without querying.
        If NIPstr.Trim.Length > 1 Then
            NIPTmp = NIPstr.Split(",")
            If sql_Select(myConn, True, MyDT, _
                          IIf(LicencjaBiuroRachunkowe, "SELECT ISNULL (pd_LicNIP,'') as adr_NIP FROM dbo.pd__Podmiot", "SELECT TOP 1 adr_NIP FROM dbo.adr__Ewid WHERE adr_typAdresu=8 ORDER BY adr_Id"), _
                          "Błąd odczytu danych NIPu") AndAlso MyDT.Rows.Count = 1 Then
                For i = 0 To NIPTmp.Length - 1
                    Nipt2 = NIPTmp(i).Trim.Replace("-", "").Replace(" ", "")
                    ' The comparison is exact and case-sensitive after the same cleaning on both
                    ' sides, so a letter prefix present on only one side prevents a match.
                    If Nipt2 = MyDT.Rows(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", "") Then
                        Ret = True
                    End If
                Next
            End If
        End If
        MyDT.Dispose()
        Return Ret
    End Function
    ''' <summary>
    ''' Reverses the layout written by PassCode. The first two characters form a header whose code
    ''' difference is the stored length. Each following pair holds one character as (code − n + 32,
    ''' n + 32) for some n, so the character is recovered as the sum of both codes minus 64. Returns
    ''' an empty string for input under three characters, input too short for the stated length, or
    ''' any conversion failure, such as a negative length or a code outside the Byte range.
    ''' </summary>
    Public Shared Function PassDeCode(ByVal ps As String) As String
        Dim Ret As String = ""
        Dim Szum As Byte
        Dim ZnakKod As Byte
        Dim rndm As New Random
        Dim Rozmiar As Byte
        Dim i As Short
        Dim i2 As Byte
        Try
            If ps.Length < 3 Then
                Return ""
            End If
            ' PassCode writes Chr(w) and Chr(w + length), so this difference gives back the
            ' original length, at most 250. The random padding added to short texts is never read,
            ' because only that many pairs are decoded.
            Rozmiar = Asc(ps.Substring(1, 1)) - Asc(ps.Substring(0, 1))
            i = 2
            ' The input must hold the two header characters plus two characters per stored
            ' character.
            If ps.Length < (Rozmiar * 2) + 2 Then
                Return ""
            End If
            Do While Ret.Length < Rozmiar
                Szum = Asc(ps.Substring(i, 1))
                ZnakKod = Asc(ps.Substring(i + 1, 1)) - 32
                i2 = Szum - 32 + ZnakKod
                Ret &= Chr(i2)
                i += 2
            Loop
        Catch ex As Exception
            Ret = ""
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Protekcja tekstu
    ''' </summary>
    Public Shared Function PassCode(ByVal ps As String) As String
        Dim Ret As String = ""
        Dim Znak As Byte
        Dim ZnakKod As Byte
        Dim Szum As Byte
        Dim rndm As New Random
        Dim Wstep As Short
        Dim plbak As String
        Dim i As Short
        ' Only the first 250 characters are kept, so longer text comes back truncated after
        ' decoding.
        If ps.Length > 250 Then
            plbak = ps.Substring(0, 250)
        Else
            plbak = ps
        End If
        ' Random.Next excludes its upper bound: Wstep is 65 to 69, and the padding characters are
        ' 65 to 89 ('A' to 'Y').
        Wstep = rndm.Next(65, 70)
        Ret = Chr(Wstep) & Chr(Wstep + plbak.Length)
        ' Texts under 20 characters are padded with random letters to 20, so the output is always
        ' at least 2 + 20·2 = 42 characters. PassDeCode drops the padding using the header length.
        ' The Random instance is time-seeded, so the same input usually gives different output on
        ' each call.
        Do While plbak.Length < 20
            plbak &= Chr(rndm.Next(65, 90))
        Loop
        For i = 0 To plbak.Length - 1
            Znak = Asc(plbak.Substring(i, 1))
            ' The noise n is picked by character range: 0 below 32, 0–29 for 32–64, 33–56 for
            ' 65–89, and 65–89 from 90 up. This keeps every encoded code 32 + code − n at 32 or
            ' above.
            If Znak < 32 Then
                Szum = 0
            End If
            If Znak >= 32 And Znak < 65 Then
                Szum = rndm.Next(0, 30)
            End If
            If Znak >= 65 And Znak < 90 Then
                Szum = rndm.Next(33, 57)
            End If
            If Znak >= 90 Then
                Szum = rndm.Next(65, 90)
            End If
            ' Example: 'A' (65) with n = 40 is written as Chr(57) then Chr(72). PassDeCode
            ' computes 57 + 72 − 64 = 65, which gives 'A' back.
            ZnakKod = 32 + Znak - Szum
            Szum = 32 + Szum
            Ret &= Chr(ZnakKod)
            Ret &= Chr(Szum)
        Next
        Return Ret
    End Function
    ''' <summary>
    ''' Concatenates the hexadecimal code of each character with no separator or padding. Example:
    ''' 'AB' gives '4142'. Asc uses the system's ANSI code page, so non-ASCII characters give that
    ''' page's code.
    ''' </summary>
    Public Shared Function Str2Hex(ByVal str As String) As String
        Dim Ret As String = ""
        For i As Integer = 0 To str.Length - 1
            Ret &= Hex(Asc(str.Substring(i, 1)))
        Next
        Return Ret
    End Function
    Public Shared Function Hex2Str(ByVal str As String) As String
        ' First checks that every character is 0–9 or A–F, ignoring case through the upper-cased
        ' copy. Then each two-digit pair is turned into a character with Chr. Any other character,
        ' including a space, gives an empty string, and so does empty input. A trailing odd digit
        ' is ignored because a pair needs two characters left: '41424' gives 'AB'.
        Dim Ret As String = "", i As Integer = 0, ZnakInt As Byte, st As String = str.ToUpper, z As Char
        For Each z In st
            If Not ((Asc(z) >= 48 And Asc(z) <= 57) Or (Asc(z) >= 65 And Asc(z) <= 70)) Then
                i = -1
                Exit For
            End If
        Next
        If i = 0 Then
            Try
                Do While i < str.Length - 1
                    ZnakInt = Byte.Parse(str.Substring(i, 2), Globalization.NumberStyles.HexNumber)
                    Ret &= Chr(ZnakInt)
                    i += 2
                Loop
            Catch ex As Exception
                Ret = ""
            End Try
        Else
            Ret = ""
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Reads license.lic, by default from the executable's folder or otherwise from pth, and
    ''' decodes every line with PassDeCodeLic. When the layout is recognised and its program number
    ''' equals Form1.ProgramNumer, the licence data is copied into fields of Form1. Two layouts are
    ''' accepted: a seven-line one whose first line starts with 'TRGTv2', and an older one with an
    ''' 8-character first line and a 50-character fourth line. With no file the program runs in demo
    ''' mode. Returns False after a message for an unusable file or a too-low permission version.
    ''' </summary>
    Public Shared Function ReadLicense(Optional ByVal pth As String = "") As Boolean
        Dim ret As Boolean = True, i As Integer, tab() As String
        Dim tmp_str As String = ""
        Dim tmp_ok As Boolean = False
        Dim tmp_str1, tmp_str2, tmp_str3, GT_Pod_Indx, strID_Programu, strLic_Nr, StrLiczbaStanowisk As String
        Dim iLic_Serie, iLic_Nr, iLic_Demo, iIdProgramu, iSerwisInsert As Integer
        Dim dtDemo As Date
        If pth.Trim = "" Then
            Try
                ' The folder comes from the first command-line argument, which is the executable
                ' path, with quotes removed. Any exception leaves tmp_str empty, and a path over
                ' 250 characters is replaced by '.', a directory. File.Exists is False in both
                ' cases, so the demo branch runs.
                tmp_str = Path.GetDirectoryName(Path.GetFullPath(System.Environment.GetCommandLineArgs(0).Replace("""", ""))) & "\license.lic"
                If tmp_str.Length > 250 Then
                    tmp_str = "."
                End If
            Catch ex As Exception
            End Try
        Else
            tmp_str = pth.Trim()
        End If
        If File.Exists(tmp_str) Then
            ' Lines are read with code page 1250 and decoded in place. A line that can't be
            ' decoded becomes an empty string and then fails the length checks below.
            tab = File.ReadAllLines(tmp_str, System.Text.Encoding.GetEncoding(1250))
            For i = 0 To tab.Length - 1
                tab(i) = PassDeCodeLic(tab(i))
            Next
            ' Both layouts need at least four lines and a first line of 8 or more characters.
            If tab.Length >= 4 AndAlso tab(0).Length >= 8 Then
                ' The new layout must have exactly seven lines. tab(0) is 'TRGTv2' followed by a
                ' 4-digit program id and a 4-digit licence number, 14 characters in all.
                If Left(tab(0), 6) = "TRGTv2" And tab.Length = 7 Then 'standardowy
                    ' tab(1) holds an 8-digit ddmmyyyy date followed by a 5-digit series number.
                    ' tab(2) starts with two one-digit flags for Form1.demo and
                    ' Form1.SerwisInsert, followed by the text stored in Form1.oknip. tab(6)
                    ' starts with a 4-digit count.
                    If tab(0).Length = 14 And tab(1).Length = 13 And tab(2).Length >= 3 And tab(3).Length >= 5 And tab(6).Length >= 4 Then
                        strID_Programu = tab(0).Substring(6, 4)
                        strLic_Nr = tab(0).Substring(10, 4)
                        tmp_str1 = tab(1).Substring(0, 8)
                        tmp_str2 = tab(1).Substring(8, 5)
                        tmp_str3 = tab(2).Substring(0, 1)
                        GT_Pod_Indx = tab(2).Substring(1, 1)
                        StrLiczbaStanowisk = tab(6).Substring(0, 4)
                        ' Any non-numeric part skips the block and leaves tmp_ok False, which ends
                        ' in the 'bad licence file' message.
                        If IsNumeric(strID_Programu) And IsNumeric(strLic_Nr) _
                                And IsNumeric(tmp_str2) And IsNumeric(tmp_str3) _
                                And IsNumeric(GT_Pod_Indx) And IsNumeric(tmp_str1) _
                                And IsNumeric(StrLiczbaStanowisk) Then
                            ' Exceptions from the conversions, or from tab(5) and tab(6) being too
                            ' short, are swallowed here. The file counts as accepted only if
                            ' tmp_ok was set before the failure.
                            Try
                                iIdProgramu = CUInt(strID_Programu)
                                iLic_Nr = CUInt(strLic_Nr)
                                iLic_Serie = CUInt(tmp_str2)
                                iLic_Demo = CUInt(tmp_str3)
                                iSerwisInsert = CUInt(GT_Pod_Indx)
                                ' The 8 digits are rebuilt as dd/mm/yyyy and parsed with the
                                ' explicit ddmmyyyy kind; an impossible date gives Date.MinValue
                                ' rather than an exception.
                                dtDemo = Wspolne_RALSAZA.Str2Date(tmp_str1.Substring(0, 2) & "/" & tmp_str1.Substring(2, 2) & "/" & tmp_str1.Substring(4, 4), Str2DateEnum.ddmmyyyy)
                                ' A licence for another program number leaves tmp_ok False, so it
                                ' is rejected like a damaged file.
                                If iIdProgramu = Form1.ProgramNumer Then
                                    Form1.licnazwa = Left(tab(3).Trim, 100)
                                    Form1.oknip = Left(tab(2).Substring(2).Trim, 50)
                                    ' tab(5) holds an 8-digit ddmmyyyy date, parsed below into
                                    ' Data_Waznosci_Hasla, followed by the login, which is
                                    ' upper-cased and cut to 20 characters.
                                    Form1.Login_Serwis = Left(tab(5).Substring(8).Trim().ToUpper(), 20)
                                    tmp_ok = True
                                    Form1.Licencja_Numer = iLic_Serie
                                    Form1.demo = IIf(iLic_Demo = 0, False, True)
                                    Form1.SerwisInsert = IIf(iSerwisInsert = 0, False, True)
                                    Form1.demodata = dtDemo
                                    ' tab(6) holds Haslo_Serwis after its 4-digit count, and
                                    ' tab(4) is stored whole, trimmed to 50 characters, as
                                    ' Master_Haslo_Serwis.
                                    Form1.Haslo_Serwis = Left(tab(6).Substring(4).Trim().ToUpper(), 50)
                                    Form1.Master_Haslo_Serwis = Left(tab(4).Trim, 50)

                                    tmp_str1 = tab(5).Substring(0, 8)
                                    Form1.Data_Waznosci_Hasla = Wspolne_RALSAZA.Str2Date(tmp_str1.Substring(0, 2) & "/" & tmp_str1.Substring(2, 2) & "/" & tmp_str1.Substring(4, 4), Str2DateEnum.ddmmyyyy)
                                    Form1.Liczba_Stanowisk = CUInt(StrLiczbaStanowisk)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                ElseIf tab(0).Length = 8 And tab(1).Length = 13 And tab(2).Length > 2 And tab(3).Length = 50 Then 'stary licence
                    strID_Programu = tab(0).Substring(0, 4)
                    strLic_Nr = tab(0).Substring(4, 4)
                    tmp_str1 = tab(1).Substring(0, 8)
                    tmp_str2 = tab(1).Substring(8, 5)
                    tmp_str3 = tab(2).Substring(0, 1)
                    GT_Pod_Indx = tab(2).Substring(1, 1)
                    If IsNumeric(strID_Programu) And IsNumeric(strLic_Nr) _
                            And IsNumeric(tmp_str2) And IsNumeric(tmp_str3) _
                            And IsNumeric(GT_Pod_Indx) And IsNumeric(tmp_str1) Then
                        Try
                            iIdProgramu = CUInt(strID_Programu)
                            iLic_Nr = CUInt(strLic_Nr)
                            iLic_Serie = CUInt(tmp_str2)
                            iLic_Demo = CUInt(tmp_str3)
                            iSerwisInsert = CUInt(GT_Pod_Indx)
                            dtDemo = Wspolne_RALSAZA.Str2Date(tmp_str1.Substring(0, 2) & "/" & tmp_str1.Substring(2, 2) & "/" & tmp_str1.Substring(4, 4), Str2DateEnum.ddmmyyyy)
                            If iIdProgramu = Form1.ProgramNumer Then
                                Form1.licnazwa = tab(3).Substring(0, 40).Trim()
                                Form1.oknip = tab(2).Substring(2).Trim
                                Form1.Login_Serwis = tab(3).Substring(40, 10).Trim().ToUpper()
                                tmp_ok = True
                                Form1.Licencja_Numer = iLic_Serie
                                Form1.demo = IIf(iLic_Demo = 0, False, True)
                                Form1.SerwisInsert = IIf(iSerwisInsert = 0, False, True)
                                Form1.demodata = dtDemo
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Else
            ' Without a licence file the program runs in demo mode. The licence number is set to
            ' the current permission version, so the check below can't fail.
            tmp_ok = True
            Form1.demo = True
            iLic_Nr = Form1.WersjaUprawenien
        End If
        If tmp_ok Then
            ' Demo licences skip the version check; a full licence needs a licence number of at
            ' least Form1.WersjaUprawenien.
            If Not Form1.demo And iLic_Nr < Form1.WersjaUprawenien Then
                blad("Wersja uprawnień zbyt niska aby uruchomić program. Należy wykupić upgrade programu.")
                ret = False
            End If
        Else
            Wspolne_RALSAZA.blad("Błędny plik licencji lub nie od tego programu !")
            ret = False
        End If
        If ret Then
            ' On success the permission version becomes the licence number read from the file, or
            ' stays the same when no file was found.
            Form1.WersjaUprawenien = iLic_Nr
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Uses the same pair scheme as PassDeCode, but with a 4-character header. Characters 2, 3 and
    ''' 4 minus the first give the hundreds, ones and tens digits of the length, in that order.
    ''' Example: header codes 65, 66, 68, 67 give 1·100 + 2·10 + 3 = 123 characters. Rozmiar is a
    ''' Byte, so a length over 255 or a negative digit fails the conversion and returns an empty
    ''' string. Input shorter than 4 + 2·length also returns an empty string.
    ''' </summary>
    Public Shared Function PassDeCodeLic(ByVal ps As String) As String
        Dim Ret As String = ""
        Dim rndm As New Random
        Dim Rozmiar As Byte
        Dim i As Short
        Dim i2 As Byte
        Dim Licb1, Licb10, Licb100 As Byte
        Try
            If ps.Length < 4 Then
                Return ""
            End If
            Licb1 = Asc(ps.Substring(0, 1))
            Licb100 = (Asc(ps.Substring(1, 1)) - Licb1)
            Licb10 = (Asc(ps.Substring(3, 1)) - Licb1)
            Licb1 = Asc(ps.Substring(2, 1)) - Licb1
            Rozmiar = Licb100 * 100 + Licb10 * 10 + Licb1
            i = 4
            If ps.Length < (Rozmiar * 2) + 4 Then
                Return ""
            End If
            Do While Ret.Length < Rozmiar
                Licb10 = Asc(ps.Substring(i, 1))
                Licb1 = Asc(ps.Substring(i + 1, 1))
                Licb100 = Licb1 - 32
                ' Each pair decodes as first code + second code − 64, the same rule as PassDeCode.
                i2 = Licb10 - 32 + Licb100
                Ret &= Chr(i2)
                i += 2
            Loop
        Catch ex As Exception
            Ret = ""
        End Try
        Return Ret
    End Function

    ''' <param name="trans">transakcja sqla</param>
    ''' <param name="WybierzMagazynGlowny">czy magazyn główny ma być wybrany z tych podanych</param>
    Public Shared Function UstawComboBoxGTMagazyn(ByVal MySQLConnection As SqlConnection, ByRef DTMagazyn As DataTable, ByVal AktualnyMagazynId As Integer, ByRef CmbBox As ComboBox, Optional ByVal trans As SqlTransaction = Nothing, Optional ByVal WybierzMagazynGlowny As Boolean = False) As Boolean
        Dim ret As Boolean = False
        Dim row As DataRow
        Dim i, MagaIndx As Integer
        Dim MagIndxGlowny As Integer = -1
        MagaIndx = -1
        If Wspolne_RALSAZA.sql_Select(MySQLConnection, True, DTMagazyn, "SELECT mag_Id, mag_Symbol+' - '+mag_Nazwa as Nazwa, mag_Nazwa, mag_Symbol, mag_Glowny FROM dbo.sl_Magazyn WHERE mag_Status=1 ORDER BY mag_symbol", "Błąd odczytu danych magazynu", trans) Then
            CmbBox.Items.Clear()
            For i = 0 To DTMagazyn.Rows.Count - 1
                row = DTMagazyn.Rows(i)
                CmbBox.Items.Add(row.Item("Nazwa").ToString.Trim)
                If row.Item("mag_id") = AktualnyMagazynId Then
                    MagaIndx = i
                End If
                If WybierzMagazynGlowny AndAlso row.Item("mag_Glowny") = 1 Then
                    MagIndxGlowny = i
                End If
            Next
            If MagaIndx = -1 AndAlso WybierzMagazynGlowny Then
                CmbBox.SelectedIndex = MagIndxGlowny
            Else
                CmbBox.SelectedIndex = MagaIndx
            End If
            ret = True
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Copies every row of the grid, with header text, to the clipboard in both Unicode and ANSI
    ''' text forms. The grid is temporarily switched to full-row, multi-select mode with all rows
    ''' selected. Afterwards the selection is cleared and MultiSelect, the selection mode and the
    ''' current cell are restored. Unless z_formatowaniem is True, visible integer and Decimal
    ''' columns are formatted as '0.00' during the copy, and their own formats are put back
    ''' afterwards. Only ExternalException, raised when the clipboard can't be accessed, is caught;
    ''' it returns False.
    ''' </summary>
    Public Shared Function kopiuj_grid_do_schowka(ByVal grid As DataGridView, _
                                                  Optional ByVal z_formatowaniem As Boolean = False) As Boolean
        Dim ret As Boolean = True
        Dim Zapamietana_Komorka As DataGridViewCell
        Dim Kolumna As DataGridViewColumn
        Dim AktKompletKom As String = ""
        Dim AktNazwyKol As String = ""
        Dim kol_liczbowe() As String = Nothing
        Dim bkp_formatow As String() = Nothing
        Try
            If grid.CurrentCell IsNot Nothing Then
                Zapamietana_Komorka = grid.CurrentCell
            Else
                Zapamietana_Komorka = Nothing
            End If
            Dim MultiSelect As Boolean = grid.MultiSelect
            Dim OldSelectMode As DataGridViewSelectionMode = grid.SelectionMode
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Dim i As Integer
            If Not z_formatowaniem Then
                Dim lnum As Integer = 0
                For Each Kolumna In grid.Columns
                    ' The type test matches any type name containing 'System.Int', plus
                    ' System.Decimal; Double and Single columns keep their own format.
                    If Kolumna.Visible And (Kolumna.ValueType.ToString.Contains("System.Int") Or Kolumna.ValueType.ToString = "System.Decimal") Then
                        lnum = lnum + 1
                        ReDim Preserve kol_liczbowe(lnum - 1)
                        ReDim Preserve bkp_formatow(lnum - 1)
                        kol_liczbowe(lnum - 1) = Kolumna.Name
                        bkp_formatow(lnum - 1) = Kolumna.DefaultCellStyle.Format
                        Kolumna.DefaultCellStyle.Format = "0.00"
                    End If
                Next
            End If
            grid.MultiSelect = True
            grid.SelectAll()
            ' In full-row mode SelectAll fills SelectedRows, so an empty grid copies nothing and
            ' leaves the clipboard as it was.
            If grid.SelectedRows.Count > 0 Then
                grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
                ' Both forms are taken from GetClipboardContent and stored in one DataObject, so
                ' targets that read either Unicode or ANSI text get the same table.
                AktKompletKom = grid.GetClipboardContent.GetData(DataFormats.UnicodeText)
                AktNazwyKol = grid.GetClipboardContent.GetData(DataFormats.Text)
                Dim dataObj As New DataObject(DataFormats.UnicodeText, AktKompletKom)
                dataObj.SetData(DataFormats.Text, AktNazwyKol)
                Clipboard.SetDataObject(dataObj)
            End If
            ' Formats are restored by column name from the arrays saved above, in the same order.
            If Not z_formatowaniem And kol_liczbowe IsNot Nothing Then
                For i = 0 To kol_liczbowe.Length - 1
                    grid.Columns(kol_liczbowe(i)).DefaultCellStyle.Format = bkp_formatow(i)
                Next
            End If
            grid.ClearSelection()
            grid.MultiSelect = MultiSelect
            grid.SelectionMode = OldSelectMode
            If Zapamietana_Komorka IsNot Nothing Then
                grid.CurrentCell = Zapamietana_Komorka
            End If
            ret = True
            grid.Focus()
            Application.DoEvents()
        Catch EXT As System.Runtime.InteropServices.ExternalException
            ret = False
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Returns the InnerText of the first direct child whose name equals co, ignoring case. Returns
    ''' an empty string when there is no such child, xml is Nothing, or any exception occurs. Only
    ''' immediate children are searched, and names are compared with any namespace prefix included.
    ''' </summary>
    Public Shared Function FindDataXml(ByVal xml As XmlNode, ByVal co As String) As String
        Dim ret As String = ""
        Dim wezel As XmlNode
        Try
            If xml IsNot Nothing AndAlso xml.ChildNodes.Count > 0 Then
                For Each wezel In xml.ChildNodes
                    If wezel.Name.ToUpper() = co.ToUpper Then
                        ret = wezel.InnerText
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Same lookup over the attributes of xml, returning the value of the first attribute whose
    ''' name matches, ignoring case. Nodes without an attribute collection (Attributes is Nothing)
    ''' throw inside the Try and also give an empty string.
    ''' </summary>
    Public Shared Function FindDataXmlAttribute(ByVal xml As XmlNode, ByVal co As String) As String
        Dim ret As String = ""
        Dim atrybut As XmlAttribute
        Try
            If xml IsNot Nothing AndAlso xml.Attributes.Count > 0 Then
                For Each atrybut In xml.Attributes
                    If atrybut.Name.ToUpper() = co.ToUpper Then
                        ret = atrybut.Value
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Typed readers built on FindDataXmlAttribute. Each sets Result and returns True only when the
    ''' attribute is present and converts. On failure Result gets a sentinel (-1 for numbers, False
    ''' for Boolean, Nothing for dates), so a real -1 can only be told apart by the return value. A
    ''' value outside the Integer range ends in the Catch and returns False with -1.
    ''' </summary>
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Integer) As Boolean
        Dim ret As Boolean = False
        Dim DaneStr As String
        DaneStr = FindDataXmlAttribute(xml, XmlName).Trim
        If String.IsNullOrEmpty(DaneStr) Then
            Result = -1
            Return False
        End If
        If Not IsNumeric(DaneStr) Then
            Result = -1
            Return False
        End If
        Try
            Result = CInt(DaneStr)
            ret = True
        Catch ex As Exception
            Result = -1
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Zwraca false gdy atrybut nie został odnaleziony
    ''' </summary>
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Decimal) As Boolean
        Dim ret As Boolean = False
        Dim DaneStr As String
        ' Dots become commas before IsNumeric and CDec, which both use the current culture.
        ' '12.50' is therefore read as 12.5 only where the comma is the decimal separator.
        DaneStr = FindDataXmlAttribute(xml, XmlName).Trim.Replace(".", ",")
        If String.IsNullOrEmpty(DaneStr) Then
            Result = -1
            Return False
        End If
        If Not IsNumeric(DaneStr) Then
            Result = -1
            Return False
        End If
        Try
            Result = CDec(DaneStr)
            ret = True
        Catch ex As Exception
            Result = -1
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Accepts only upper-case Y, T or 1 for True and N, F or 0 for False. Anything else, such as
    ''' 'y' or 'true', returns False and leaves Result unchanged.
    ''' </summary>
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Boolean) As Boolean
        Dim ret As Boolean = False
        Dim DaneStr As String
        DaneStr = FindDataXmlAttribute(xml, XmlName).Trim
        If String.IsNullOrEmpty(DaneStr) Then
            Result = False
            Return False
        End If
        If DaneStr = "Y" Or DaneStr = "T" Or DaneStr = "1" Then
            Result = True
            ret = True
        End If
        If DaneStr = "N" Or DaneStr = "F" Or DaneStr = "0" Then
            Result = False
            ret = True
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Parses the text with Str2Date in the given order; the default yyyymmdd also guesses other
    ''' orders. Returns False when the attribute is missing or the text is not a valid date, and
    ''' Result is then Nothing, i.e. Date.MinValue.
    ''' </summary>
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Date, Optional ByVal DataType As Str2DateEnum = Str2DateEnum.yyyymmdd) As Boolean
        Dim DaneStr As String
        DaneStr = FindDataXmlAttribute(xml, XmlName).Trim
        If String.IsNullOrEmpty(DaneStr) Then
            Result = Nothing
            Return False
        End If
        Result = Str2Date(DaneStr, DataType)
        Return IIf(Result = Nothing, False, True)
    End Function
    ''' <summary>
    ''' Result is the trimmed value, and True means it is not empty.
    ''' </summary>
    Public Shared Function FindDataXmlAttributeType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As String) As Boolean
        Result = FindDataXmlAttribute(xml, XmlName).Trim
        Return Not String.IsNullOrEmpty(Result)
    End Function
    ''' <summary>
    ''' Element-based twins of the FindDataXmlAttributeType overloads, with the same conversions,
    ''' sentinels and return values. The text is the InnerText of the first matching child element
    ''' found by FindDataXml.
    ''' </summary>
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Integer) As Boolean
        Dim ret As Boolean = False
        Dim DaneStr As String
        DaneStr = FindDataXml(xml, XmlName).Trim
        If String.IsNullOrEmpty(DaneStr) Then
            Result = -1
            Return False
        End If
        If Not IsNumeric(DaneStr) Then
            Result = -1
            Return False
        End If
        Try
            Result = CInt(DaneStr)
            ret = True
        Catch ex As Exception
            Result = -1
        End Try
        Return ret
    End Function
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Decimal) As Boolean
        Dim ret As Boolean = False
        Dim DaneStr As String
        DaneStr = FindDataXml(xml, XmlName).Trim.Replace(".", ",")
        If String.IsNullOrEmpty(DaneStr) Then
            Result = -1
            Return False
        End If
        If Not IsNumeric(DaneStr) Then
            Result = -1
            Return False
        End If
        Try
            Result = CDec(DaneStr)
            ret = True
        Catch ex As Exception
            Result = -1
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' As in the attribute version, only upper-case Y/T/1 and N/F/0 are recognised; any other text
    ''' returns False and leaves Result unchanged.
    ''' </summary>
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Boolean) As Boolean
        Dim ret As Boolean = False
        Dim DaneStr As String
        DaneStr = FindDataXml(xml, XmlName).Trim
        If String.IsNullOrEmpty(DaneStr) Then
            Result = False
            Return False
        End If
        If DaneStr = "Y" Or DaneStr = "T" Or DaneStr = "1" Then
            Result = True
            ret = True
        End If
        If DaneStr = "N" Or DaneStr = "F" Or DaneStr = "0" Then
            Result = False
            ret = True
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Returns False with Result Nothing when the element is missing. An unparsable date also
    ''' yields Nothing and therefore False.
    ''' </summary>
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As Date, Optional ByVal DataType As Str2DateEnum = Str2DateEnum.yyyymmdd) As Boolean
        Dim DaneStr As String
        DaneStr = FindDataXml(xml, XmlName).Trim
        If String.IsNullOrEmpty(DaneStr) Then
            Result = Nothing
            Return False
        End If
        Result = Str2Date(DaneStr, DataType)
        Return IIf(Result = Nothing, False, True)
    End Function
    Public Shared Function FindDataXmlType(ByVal xml As XmlNode, ByVal XmlName As String, ByRef Result As String) As Boolean
        Result = FindDataXml(xml, XmlName).Trim
        Return Not String.IsNullOrEmpty(Result)
    End Function
    ''' <summary>
    ''' Returns the first direct child whose name matches co, ignoring case, or Nothing. It is the
    ''' step down one level before reading values from the result with the FindDataXml helpers.
    ''' </summary>
    Public Shared Function FindDataSubXml(ByVal xml As XmlNode, ByVal co As String) As XmlNode
        Dim ret As XmlNode = Nothing
        Dim i As Integer
        Try
            If xml IsNot Nothing AndAlso xml.ChildNodes.Count >= 1 Then
                For i = 0 To xml.ChildNodes.Count - 1
                    If xml.ChildNodes(i).Name.ToUpper() = co.ToUpper Then
                        ret = xml.ChildNodes(i)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Extracts a value from a 'key=value;' string. It finds the first occurrence of OptStr,
    ''' ignoring case, takes the text after it up to the next ';' or the end, and trims it. OptStr
    ''' should include the '=' to get only the value. Example: in 'uid=u; database = Db1;pwd=p' the
    ''' key 'database' gives '= Db1', while 'database =' gives 'Db1'. The search can also match
    ''' inside a longer key, and a missing key gives an empty string.
    ''' </summary>
    Public Shared Function InitStringValue(ByVal ConStr As String, ByVal OptStr As String) As String
        Dim ret As String = ""
        Dim tempstr As String
        Dim tempInt As Integer = ConStr.IndexOf(OptStr, StringComparison.OrdinalIgnoreCase)
        If tempInt >= 0 And ConStr.Length >= tempInt + OptStr.Length Then
            tempstr = ConStr.Substring(tempInt + OptStr.Length)
            tempInt = tempstr.IndexOf(";")
            If tempInt >= 0 Then
                ret = Left(tempstr, tempInt)
            Else
                ret = tempstr
            End If
        End If
        Return ret.Trim
    End Function
    ''' <summary>
    ''' Wyświetla w tooltipie obiekt
    ''' </summary>
    ''' <param name="obj">obiekt</param>
    ''' <param name="tooltp">tooltip</param>
    ''' <param name="tekst">tekst do wyświetlenia</param>
    ''' <param name="PodzielSlowa">rozdzielać słowa na nowe linie</param>
    Public Shared Sub TipShowUni(ByVal obj As Control, ByVal tooltp As ToolTip, ByVal tekst As String, Optional ByVal PodzielSlowa As Boolean = False)
        Dim tmpstr As String = tekst
        Dim lines() As String
        Dim line As String
        If PodzielSlowa Then
            ' Word mode turns CR and LF into spaces and puts every non-empty word on its own line
            ' followed by CRLF, so a sentence becomes a narrow vertical list.
            tmpstr = tekst.Replace(vbCr, " ").Replace(vbLf, " ")
            lines = tmpstr.Split(" ")
            tmpstr = ""
            For Each line In lines
                If Not String.IsNullOrEmpty(line.Trim()) Then
                    tmpstr &= line & vbCrLf
                End If
            Next
        End If
        ' Coordinates are relative to the control's parent: horizontally at the control's centre,
        ' vertically half its height below its bottom edge. Example: a control at (10, 20) of size
        ' 80×24 shows the tip at (50, 56). The tip is shown with a 1 ms duration and then again
        ' with 5000 ms, which is how long it stays.
        tooltp.Show(tmpstr, obj.Parent, CInt(obj.Location.X + (obj.Size.Width / 2)), CInt(obj.Location.Y + 1.5 * obj.Size.Height), 1)
        tooltp.Show(tmpstr, obj.Parent, CInt(obj.Location.X + (obj.Size.Width / 2)), CInt(obj.Location.Y + 1.5 * obj.Size.Height), 5000)
    End Sub
    ''' <summary>
    ''' Variant that places the tip at the control's top-left corner shifted by DodajX and DodajY,
    ''' again in the parent's coordinates, with the same word splitting and timing.
    ''' </summary>
    Public Shared Sub TipShowUni(ByVal obj As Control, ByVal tooltp As ToolTip, ByVal tekst As String, ByVal DodajX As Integer, ByVal DodajY As Integer, Optional ByVal PodzielSlowa As Boolean = False)
        Dim tmpstr As String = tekst
        Dim lines() As String
        Dim line As String
        If PodzielSlowa Then
            tmpstr = tekst.Replace(vbCr, " ").Replace(vbLf, " ")
            lines = tmpstr.Split(" ")
            tmpstr = ""
            For Each line In lines
                If Not String.IsNullOrEmpty(line.Trim()) Then
                    tmpstr &= line & vbCrLf
                End If
            Next
        End If
        tooltp.Show(tmpstr, obj.Parent, obj.Location.X + DodajX, obj.Location.Y + DodajY, 1)
        tooltp.Show(tmpstr, obj.Parent, obj.Location.X + DodajX, obj.Location.Y + DodajY, 5000)
    End Sub
    ''' <summary>
    ''' True when the last character is '.', ',', ';' or '-', the same set StrSplitWhiteCharacters
    ''' splits after. Spaces don't count, and an empty string gives False.
    ''' </summary>
    Public Shared Function StrIsLastCharWhite(ByVal strText As String) As Boolean
        Dim ret As Boolean = False
        If strText.Length >= 1 Then
            Dim tempChar As Char
            tempChar = Right(strText, 1)
            If tempChar = "." Or tempChar = "," Or tempChar = ";" Or tempChar = "-" Then
                ret = True
            End If
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Splits on whitespace, then cuts each word after every '.', ',', ';' or '-', keeping the mark
    ''' at the end of its piece. Example: 'ab. cd-5' gives 'ab.', '', 'cd-', '5'; a word ending with
    ''' a mark also yields an empty piece. Empty words from repeated spaces are skipped, and input
    ''' with no words returns an array holding one empty string.
    ''' </summary>
    Public Shared Function StrSplitWhiteCharacters(ByVal strTmp As String) As String()
        Dim nazwytmp() As String = strTmp.Split()
        Dim nazwy_lista As New Generic.List(Of String)
        For Each element As String In nazwytmp
            Dim slowo As String = element.Trim
            If slowo.Length > 0 Then
                Dim i As Integer = 0
                Dim fragment As String = ""
                While i <= slowo.Length - 1
                    Dim znak As Char
                    znak = slowo(i)
                    fragment = fragment & znak
                    If znak = "." Or znak = "," Or znak = ";" Or znak = "-" Then
                        nazwy_lista.Add(fragment)
                        fragment = ""
                    End If
                    i += 1
                End While
                nazwy_lista.Add(fragment)
            End If
        Next
        If nazwy_lista.Count = 0 Then
            nazwy_lista.Add("")
        End If
        Return nazwy_lista.ToArray()
    End Function
    ''' <summary>
    ''' Output layouts for dt2str. DT2StrPolskaCzas has the value 7 although it is declared second,
    ''' so code that stores these as numbers must use the values, not the declaration order.
    ''' </summary>
    Public Enum Daty2StrEnum As Integer
        Dt2StrPolska = 0
        DT2StrPolskaCzas = 7
        Dt2StrSQLAmerykanski = 1
        Dt2StrEPP = 2
        Dt2StrSQL = 3
        Dt2StrNimiecki = 4
        Dt2StrSQLCzas = 5
        yyMMdd_kropka = 6
    End Enum
    ''' <summary>
    ''' Part order for Str2Date. Only yyyymmdd, the default, makes Str2Date guess the order from the
    ''' numbers; every other value is applied as given.
    ''' </summary>
    Public Enum Str2DateEnum
        ''' <summary>
        ''' y-m-d
        ''' </summary>
        yyyymmdd = 0
        ''' <summary>
        ''' y-m-d
        ''' </summary>
        yymmdd = 1
        ''' <summary>
        ''' d-m-y
        ''' </summary>
        ddmmyy = 2
        ''' <summary>
        ''' d-m-y
        ''' </summary>
        ddmmyyyy = 3
        ''' <summary>
        ''' m-d-y
        ''' </summary>
        mmddyy = 4
        ''' <summary>
        ''' m-d-y
        ''' </summary>
        mmddyyyy = 5
    End Enum
    ''' <summary>
    ''' Parses a date written as three numbers separated by '.', '-' or '/'. Only the first 10
    ''' characters are used, so a trailing time is dropped. Returns Nothing (Date.MinValue) when
    ''' there aren't exactly three parts, a part is too large for Integer, or the numbers don't form
    ''' a valid date.
    ''' </summary>
    Public Shared Function Str2Date(ByVal StrDate As String, Optional ByVal RodzajDaty As Str2DateEnum = Str2DateEnum.yyyymmdd) As Date
        Dim tmpDate As Date = Nothing
        Dim tmpRodzDaty As Str2DateEnum
        ' Example: '05-03-2024 10:00' is cut to '05-03-2024' and split into 05, 03 and 2024.
        Dim tmp_strdata() As String = Left(StrDate.Trim, 10).Replace(".", "/").Replace("-", "/").Split("/")
        If tmp_strdata.Length = 3 Then
            Dim tmpRokval As Integer
            Dim tmpMiesval As Integer
            Dim tmpdzienval As Integer
            Try
                ' Val reads leading digits and gives 0 for text, so letters fail the range checks
                ' later rather than here. A number too large for Integer overflows and returns
                ' Date.MinValue.
                tmpRokval = Val(tmp_strdata(0))
                tmpMiesval = Val(tmp_strdata(1))
                tmpdzienval = Val(tmp_strdata(2))
            Catch ex As Exception
                Return Date.MinValue
            End Try
            ' Auto-detection tries the rules in order and takes the first match. The variable
            ' names follow the year/month/day layout even when the parts mean something else.
            ' Example: 05/03/2024 fails the first rule, since 5 is not in 1900–2199, and matches
            ' the second, so it is read as day 5, month 3, year 2024.
            If RodzajDaty = Str2DateEnum.yyyymmdd Then
                If tmpRokval >= 1900 And tmpRokval <= 2199 And tmpMiesval > 0 And tmpMiesval <= 12 And tmpdzienval > 0 And tmpdzienval <= 31 Then
                    tmpRodzDaty = Str2DateEnum.yyyymmdd
                ElseIf tmpdzienval >= 1900 And tmpdzienval <= 2199 And tmpMiesval > 0 And tmpMiesval <= 12 And tmpRokval > 0 And tmpRokval <= 31 Then
                    tmpRodzDaty = Str2DateEnum.ddmmyyyy
                ElseIf tmpRokval > 31 And tmpRokval < 99 And tmpMiesval > 0 And tmpMiesval <= 12 And tmpdzienval > 0 And tmpdzienval <= 31 Then
                    tmpRodzDaty = Str2DateEnum.yymmdd
                ElseIf tmpdzienval >= 31 And tmpdzienval <= 99 And tmpMiesval > 0 And tmpMiesval <= 12 And tmpRokval > 0 And tmpRokval <= 31 Then
                    tmpRodzDaty = Str2DateEnum.ddmmyy
                ElseIf tmpdzienval >= 0 And tmpdzienval <= 99 And tmpMiesval > 0 And tmpMiesval <= 12 And tmpRokval > 12 And tmpRokval <= 31 Then
                    tmpRodzDaty = Str2DateEnum.ddmmyy
                ElseIf tmpRokval >= 0 And tmpRokval <= 99 And tmpMiesval > 0 And tmpMiesval <= 12 And tmpdzienval > 12 And tmpdzienval <= 31 Then
                    tmpRodzDaty = Str2DateEnum.yymmdd
                ElseIf tmpRokval > 0 And tmpRokval <= 12 And tmpMiesval > 12 And tmpMiesval <= 31 And tmpdzienval >= 0 And tmpdzienval <= 99 Then
                    tmpRodzDaty = Str2DateEnum.mmddyy
                ElseIf tmpRokval > 0 And tmpRokval <= 12 And tmpMiesval > 12 And tmpMiesval <= 31 And tmpdzienval >= 1900 And tmpdzienval <= 2199 Then
                    tmpRodzDaty = Str2DateEnum.mmddyyyy
                Else
                    tmpRodzDaty = Str2DateEnum.yymmdd
                End If
            Else
                tmpRodzDaty = RodzajDaty
            End If
            Try
                Select Case tmpRodzDaty
                    Case Str2DateEnum.yyyymmdd
                        tmpDate = New Date(tmpRokval, tmpMiesval, tmpdzienval)
                    Case Str2DateEnum.yymmdd
                        ' Two-digit years above 30 go to the 1900s and the rest to the 2000s: 31
                        ' gives 1931, and 30 gives 2030.
                        tmpRokval += IIf(tmpRokval > 30, 1900, 2000)
                        tmpDate = New Date(tmpRokval, tmpMiesval, tmpdzienval)
                    Case Str2DateEnum.ddmmyy
                        ' The same threshold of 30 applies when the year is the last part.
                        tmpdzienval += IIf(tmpdzienval > 30 And tmpdzienval <= 99, 1900, 2000)

                        tmpDate = New Date(tmpdzienval, tmpMiesval, tmpRokval)
                    Case Str2DateEnum.ddmmyyyy
                        tmpDate = New Date(tmpdzienval, tmpMiesval, tmpRokval)
                    Case Str2DateEnum.mmddyy
                        tmpdzienval += IIf(tmpdzienval > 30 And tmpdzienval <= 99, 1900, 2000)
                        tmpDate = New Date(tmpdzienval, tmpRokval, tmpMiesval)
                    Case Str2DateEnum.mmddyyyy
                        tmpDate = New Date(tmpdzienval, tmpRokval, tmpMiesval)
                End Select
            Catch ex As Exception
                tmpDate = Nothing
            End Try
        End If
        Return tmpDate
    End Function
    Public Enum OkresyEnum
        Dzien = 0
        Tydzien = 1
        Miesiac = 2
        Kwartal = 3
        PolRocze = 4
        Rok = 5
    End Enum
    Public Enum OkresyPodsumowanie
        BrakPodsumowania = 0
        PodsumowanieNaPoczatku = 1
        PodsumowanieNaKoncu = 2
    End Enum
    ''' <summary>
    ''' One period from PodajOkresy; DataOd and DataDo are both inclusive days.
    ''' </summary>
    Public Structure OkresyStructure
        Public Id As Integer
        Public DataOd As Date
        Public DataDo As Date
        Public Nazwa As String
    End Structure
    ''' <summary>
    ''' Zwraca tablicę z podanymi okresami. Strukturę stanowi: Id (Integer), DataOd (Date), DataDo (Date), Nazwa (String)
    ''' </summary>
    ''' <param name="DataOd">Podaj datę od kiedy podzielić na okresy</param>
    ''' <param name="DataDo">Podaj datę do kiedy podzielić na okresy</param>
    ''' <param name="Przedzial">Przedział w którym potrzeba uzyskać okresy</param>
    ''' <param name="Podsumowanie">Miejsce na ewentualne dane za pełen okres</param>
    ''' <returns>Tablica ze strukturą: Id (Integer), DataOd (Date), DataDo (Date), Nazwa (String)</returns>
    Public Shared Function PodajOkresy(ByVal DataOd As Date, ByVal DataDo As Date, ByVal Przedzial As OkresyEnum, Optional ByVal Podsumowanie As OkresyPodsumowanie = OkresyPodsumowanie.BrakPodsumowania) As OkresyStructure()
        Dim Arr() As OkresyStructure = {}
        ' An inverted range returns Nothing, not an empty array, so callers must test for Nothing
        ' before using the result.
        If DataDo < DataOd Then
            Return Nothing
        End If
        Dim i As Integer = 0, DzienOd As Date, DzienDo As Date
        If Podsumowanie = Wspolne_RALSAZA.OkresyPodsumowanie.PodsumowanieNaPoczatku Then
            ' A leading summary entry takes Id 0, so the real periods are numbered from 1.
            ReDim Preserve Arr(0)
            Arr(0).DataOd = DataOd
            Arr(0).DataDo = DataDo
            Arr(0).Nazwa = "Razem okres"
            Arr(0).Id = i
            i += 1
        End If
        DzienOd = DataOd
        ' Starting one day before DataOd guarantees at least one pass, also when DataOd equals
        ' DataDo.
        DzienDo = DataOd.AddDays(-1)
        Dim Nazwa As String = ""
        ' Each pass makes one period from DzienOd to the natural end of its calendar unit, clipped
        ' to DataDo, so only the first and last periods can be partial. Example: months from 15
        ' January to 10 March give 15–31 January, all of February, and 1–10 March.
        Do While DzienDo < DataDo
            Select Case Przedzial
                Case OkresyEnum.Dzien
                    DzienDo = DzienOd
                    Nazwa = dt2str(DzienDo)
                Case OkresyEnum.Tydzien
                    ' Weeks end on Sunday. DayOfWeek numbers Sunday 0 and Monday 1, so 7 −
                    ' DayOfWeek reaches the coming Sunday (a Monday start adds 6). A Sunday start
                    ' makes a one-day period.
                    If DzienOd.DayOfWeek = DayOfWeek.Sunday Then
                        DzienDo = DzienOd
                    Else
                        DzienDo = DzienOd.AddDays(7 - DzienOd.DayOfWeek)
                    End If
                    Nazwa = dt2str(DzienOd) & " - " & dt2str(DzienDo)
                Case OkresyEnum.Miesiac
                    DzienDo = New Date(DzienOd.Year, DzienOd.Month, System.DateTime.DaysInMonth(DzienOd.Year, DzienOd.Month))
                    ' Month names look like 2024.03, built from the starting day's year and month.
                    Nazwa = DzienOd.Year.ToString & "." & DzienOd.Month.ToString("00")
                Case OkresyEnum.Kwartal
                    If DzienOd.Month >= 1 And DzienOd.Month <= 3 Then
                        DzienDo = New Date(DzienOd.Year, 3, 31)
                        Nazwa = "I kw. " & DzienOd.Year.ToString("0000")
                    End If
                    If DzienOd.Month >= 4 And DzienOd.Month <= 6 Then
                        DzienDo = New Date(DzienOd.Year, 6, 30)
                        Nazwa = "II kw. " & DzienOd.Year.ToString("0000")
                    End If
                    If DzienOd.Month >= 7 And DzienOd.Month <= 9 Then
                        DzienDo = New Date(DzienOd.Year, 9, 30)
                        Nazwa = "III kw. " & DzienOd.Year.ToString("0000")
                    End If
                    If DzienOd.Month >= 10 And DzienOd.Month <= 12 Then
                        DzienDo = New Date(DzienOd.Year, 12, 31)
                        Nazwa = "IV kw. " & DzienOd.Year.ToString("0000")
                    End If
                Case OkresyEnum.PolRocze
                    If DzienOd.Month <= 6 Then
                        DzienDo = New Date(DzienOd.Year, 6, 30)
                        Nazwa = "I pol." & DzienOd.Year.ToString()
                    Else
                        DzienDo = New Date(DzienOd.Year, 12, 31)
                        Nazwa = "II pol." & DzienOd.Year.ToString()
                    End If
                Case OkresyEnum.Rok
                    DzienDo = New Date(DzienOd.Year, 12, 31)
                    Nazwa = "Rok " & DzienOd.Year.ToString
            End Select
            If DzienDo > DataDo Then
                DzienDo = DataDo
            End If
            ReDim Preserve Arr(i)
            Arr(i).Id = i
            Arr(i).DataOd = DzienOd
            Arr(i).DataDo = DzienDo
            Arr(i).Nazwa = Nazwa
            i += 1
            ' The next period starts the day after the current end, and the loop stops once the
            ' end reaches DataDo.
            DzienOd = DzienDo.AddDays(1)
        Loop
        ' A trailing summary entry gets the next Id after the last period.
        If Podsumowanie = Wspolne_RALSAZA.OkresyPodsumowanie.PodsumowanieNaKoncu Then
            ReDim Preserve Arr(i)
            Arr(i).DataOd = DataOd
            Arr(i).DataDo = DataDo
            Arr(i).Nazwa = "Razem okres"
            Arr(i).Id = i
        End If
        Return Arr
    End Function
    ''' <summary>
    ''' Custom field kinds. ZalozPoleWlasne writes values 1 to 7 as pwp_Typ in pw_Pole, while 100
    ''' and 101 select the eight fixed name slots of tw_parametr and kh_parametrG instead.
    ''' </summary>
    Public Enum PolaWlasneTypEnum
        Data = 1
        Liczba = 2
        Tekst = 3
        Kwota = 4
        Slownik = 5
        SQL = 6
        Flaga = 7
        StandardoweTowary = 100
        StandardoweKontrahenci = 101
    End Enum
    Public Structure PolaWlasne
        Public IDPola As Integer
        Public NazwaPola As String
        Public PoleSQL As String
        Public TypPola As Integer
    End Structure

    ''' <summary>
    ''' Struktura zawierająca informację o połączeniu z bazą oraz z danych programu bez rozszerzenia Interop.ZestMan.DLL (bez wymagania pliku com.xml)
    ''' </summary>
    Public Structure StructBazaSQL_NonCOM
        ''' <summary>
        ''' Nazwa bazy danych Sql
        ''' </summary>
        Public SqlBaza As String 'nazwa bazy sql
        ''' <summary>
        ''' Login Sql
        ''' </summary>
        Public SqlLogin As String
        ''' <summary>
        ''' Hasło Sql
        ''' </summary>
        Public SqlHaslo As String
        ''' <summary>
        ''' Connection String Sql bez wyboru tabeli
        ''' </summary>
        Public ConnectionString As String
        ''' <summary>
        ''' Ścieżka do serwera Sql
        ''' </summary>
        Public SqlSrv As String
        ''' <summary>
        ''' Czy SQL uwierzytelniany Windowsem (tzw integrated)
        ''' </summary>
        Public WinAuth As Boolean
        ''' <summary>
        ''' Połączenie do bazy
        ''' </summary>
        Public SqlConn As SqlConnection
        ''' <summary>
        ''' Nazwa wybranego podmiotu aktualnego połączenia do bazy danych
        ''' </summary>
        Public GTNazwaPodmiotu As String

        ''' <summary>
        ''' UserId usera wybranego podmiotu aktualnego połączenia do bazy
        ''' </summary>
        Public GTUserId As Integer
        ''' <summary>
        ''' Nazwisko i imię usera user wybranego aktualnego połączenia do bazy
        ''' </summary>
        Public GTUserNazwiskoImie As String
        ''' <summary>
        ''' Hasło użytkownika (w zaszyfrowanym formacie)
        ''' </summary>
        Public GTUserHaslo As String
        ''' <summary>
        ''' Magazyn Id aktualnego połączenia. Wartość dla kasjera lub rozszerzenia Kasiarz
        ''' </summary>
        Public GTMagazynId As Integer
        ''' <summary>
        ''' Kasa Id aktualnego połączenia. Wartość dla kasjera lub rozszerzenia Kasiarz
        ''' </summary>
        Public GTKasaId As Integer

        ''' <summary>
        ''' Wersja podmiotu aktualnego połączenia
        ''' </summary>
        Public GTWersja As Integer
        ''' <summary>
        ''' Indeks podmiotu aktualnego połączenia
        ''' </summary>
        Public GTPodmiotIdx As Integer
        ''' <summary>
        ''' Czy inicjalizacja Sql Db OK (na początku false)
        ''' </summary>
        Public InitOK As Boolean
    End Structure
    ''' <summary>
    ''' Opens the connection if needed and runs SET LANGUAGE ENGLISH with a 15-second timeout. This
    ''' fixes language-dependent session settings, such as how SQL Server reads date strings. If
    ''' opening fails the flag is already False; sql_Exec then does nothing and returns False, so
    ''' the cleanup below still runs. On any failure the connection is closed and every pool is
    ''' cleared.
    ''' </summary>
    Public Shared Function UstawSQL(ByRef MyConn As SqlConnection) As Boolean
        Dim ret As Boolean = True
        If MyConn.State <> ConnectionState.Open Then
            Try
                MyConn.Open()
            Catch ex As Exception
                blad("~Błąd otwarcia połączenia z bazą danych SQL")
                ret = False
            End Try
        End If
        If Not sql_Exec(MyConn, ret, "SET LANGUAGE ENGLISH", "Błąd otwarcia połączenia z bazą danych SQL", _
                      Nothing, Nothing, 15) Then
            Try
                MyConn.Close()
                ' ClearAllPools empties all connection pools in the process, not only this
                ' connection's.
                SqlConnection.ClearAllPools()
            Catch ex As Exception
            End Try
            ret = False
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Application ids that SetInsertGT_pd_Sesja writes to ss_apid.
    ''' </summary>
    Public Enum pdSesjaApplicationId As Integer
        Subiekt = 8 'ApplicationId := 8; // dla Subiekta GT 
        Rachmistrz = 9 'ApplicationId := 9; // dla Rachmistrza GT  
        mikroGratyfikant = 10 'ApplicationId := 10; // dla Gratyfikanta GT (wersja mikroGratyfikant)
        Kasiarz = 12 'ApplicationId := 12; // dla Kasjera GT 
        Rewizor = 19 'ApplicationId := 19; // dla Rewizora GT 
        Gratyfikant = 20 'ApplicationId := 20; // dla Gratyfikanta GT (z Gestorem)
        Gestor = 50 'ApplicationId := 50; // dla Gestora GT 
    End Enum
    ''' <summary>
    ''' Ustawia właściwości struktury bazy sql a także łączy z bazą danych
    ''' </summary>
    ''' <param name="MyConn">Struktura</param>
    ''' <param name="RegProject">nazwa projektu (do komunikatu w tytule logowania)</param>
    ''' <param name="OknoForm">Nazwa formularza oryginalnego (do komunikatu w tytule logowania)</param>
    ''' <returns>Powodzenie czy błąd</returns>
    Public Shared Function UstawSQL(ByRef MyConn As StructBazaSQL_NonCOM, Optional ByVal RegProject As String = "", Optional ByRef OknoForm As Form = Nothing) As Boolean
        Dim ret As Boolean = True
        ' Any earlier connection in the structure is closed and disposed first, ignoring errors,
        ' so the call can be repeated to reconnect after the server or database fields change.
        If MyConn.SqlConn IsNot Nothing Then
            Try
                If MyConn.SqlConn.State <> ConnectionState.Closed Then
                    MyConn.SqlConn.Close()
                End If
            Catch ex As Exception
            End Try
            Try
                MyConn.SqlConn.Dispose()
            Catch ex As Exception
            End Try
        End If
        If OknoForm IsNot Nothing Then
            ' The window caption is set before connecting, so it changes even when the connection
            ' fails.
            OknoForm.Text = RegProject & " - " & MyConn.GTNazwaPodmiotu
        End If
        ' Uses Windows authentication when WinAuth is set, otherwise uid and pwd from the
        ' structure. Connection Timeout=0 makes Open wait without a time limit.
        MyConn.SqlConn = New SqlConnection( _
                    "server=" & MyConn.SqlSrv & ";" & IIf(MyConn.WinAuth, "Integrated Security=SSPI", "uid=" & MyConn.SqlLogin & ";pwd=" & MyConn.SqlHaslo) & ";Connection Timeout=0;database=" & MyConn.SqlBaza)
        If MyConn.SqlConn.State <> ConnectionState.Open Then
            Try
                MyConn.SqlConn.Open()
            Catch ex As Exception
                blad("~Błąd otwarcia połączenia z wybraną bazą danych: " & MyConn.SqlBaza)
                ret = False
            End Try
        End If
        ' Applies the same language setting and failure cleanup as the SqlConnection overload; the
        ' connection object stays in MyConn.SqlConn either way.
        If Not sql_Exec(MyConn.SqlConn, ret, "SET LANGUAGE ENGLISH", "~Błąd otwarcia połączenia z wybraną bazą danych: " & MyConn.SqlBaza, _
                      Nothing, Nothing, 15) Then
            Try
                MyConn.SqlConn.Close()
                SqlConnection.ClearAllPools()
            Catch ex As Exception
            End Try
            ret = False
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Sends one message over SMTP with login credentials. Returns an empty string on success, or a
    ''' Polish error text containing the exception message on failure; it doesn't throw. Email_To
    ''' may hold several comma-separated recipients, and Attachments is a list of file paths. The
    ''' mail client is configured entirely from the parameters, with port 587 and SSL off by
    ''' default.
    ''' </summary>
    Public Shared Function SendEmail(ByVal Email_From As String, ByVal Email_To As String, ByVal Email_Login As String, _
                                     ByVal Email_Pass As String, ByVal Email_SMTP As String, ByVal Email_Subject As String, ByVal Email_Body As String, _
                                     Optional ByVal Port As Integer = 587, Optional ByVal Attachments As List(Of String) = Nothing, _
                                     Optional ByVal HTML As Boolean = False, Optional ByVal SSL As Boolean = False) As String
        Dim Ret As String = "" 'powodzenie
        Dim msg_ As New System.Net.Mail.MailMessage
        Dim EmailTo As String()
        Dim FromName As String = ""
        Try
            Dim ss As Integer
            Dim SSC As Integer
            ' The text inside <...> becomes the display name, and the rest, with spaces removed,
            ' becomes the address, so the expected form is 'address <Display Name>'. A '>' before
            ' the '<' leaves the text as it is.
            If Email_From.Contains("<") AndAlso Email_From.Contains(">") Then
                ss = Email_From.IndexOf("<")
                SSC = Email_From.IndexOf(">")
                If ss < SSC Then
                    FromName = Email_From.Substring(ss + 1, SSC - ss - 1)
                    Email_From = Email_From.Remove(ss, SSC - ss + 1).Replace(" ", "")
                End If
            End If
            Dim client As New System.Net.Mail.SmtpClient()
            ' Each recipient is trimmed. An empty entry, for example from a trailing comma, makes
            ' the address collection throw, and the error text is returned without sending.
            EmailTo = Email_To.Split(",")
            If Not Attachments Is Nothing Then
                For Each Atta As String In Attachments
                    ' Attachments are opened from their paths right away; a missing file throws,
                    ' and nothing is sent.
                    msg_.Attachments.Add(New Attachment(Atta))
                Next
            End If
            If FromName.Length > 0 Then
                msg_.From = New MailAddress(Email_From, FromName)
            Else
                msg_.From = New MailAddress(Email_From)
            End If
            For Each toAddress As String In EmailTo
                msg_.To.Add(toAddress.Trim)
            Next
            msg_.Subject = Email_Subject 'tytuł
            msg_.Body = Email_Body 'treść
            msg_.IsBodyHtml = HTML ' hmtl lub nie
            client.Host = Email_SMTP ' smtpclient
            client.Port = Port
            client.Credentials = New System.Net.NetworkCredential(Email_Login, Email_Pass) 'ustawiamy kto się loguje do skrzynki
            client.EnableSsl = SSL
            client.Send(msg_)
        Catch ex As Exception
            Ret = "Błąd wysłania Emaila. Opis błędu: " & ex.Message
        Finally
            ' Disposing the message also releases the attachment files.
            msg_.Dispose()
        End Try
        Return Ret
    End Function
    Public Shared Function SetInsertGT_pd_Sesja(ByVal UserId As Integer, ByVal ApplicationId As pdSesjaApplicationId, ByVal SqlConn As SqlConnection) As Boolean
        Dim MyDt As New DataTable
        Dim SqlSkrypt As String
        Dim SqlParams(4) As SqlParameter
        If SqlConn.State <> ConnectionState.Open Then
            Try
                SqlConn.Open()
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd otwarcia połączenia SQL", ex)
                Return False
            End Try
        End If
        ' Exactly one pd_Blokada row with bl_id 1 is required; otherwise False is returned, with a
        ' message only when the query itself failed.
        If Not sql_Select(SqlConn, True, MyDt, "SELECT bl_BlokadaSubiekt, bl_BlokadaRew FROM dbo.pd_Blokada WHERE bl_id=1", _
                          "Błąd odczytu informacji o blokadzie Subiekt/Rewizor") OrElse MyDt.Rows.Count <> 1 Then
            Return False
        End If
        ' The script copies parameters @P1–@P5 into local variables and uses @@SPID directly, so
        ' it must run as one batch through the single-string sql_Exec.
        SqlSkrypt = "DECLARE @uid" & vbTab & vbTab & "AS INT" & vbCrLf
        SqlSkrypt &= "DECLARE @hid" & vbTab & vbTab & "AS TNazwa" & vbCrLf
        SqlSkrypt &= "DECLARE @apid" & vbTab & vbTab & "AS INT" & vbCrLf
        SqlSkrypt &= "DECLARE @dataRew " & vbTab & "AS datetime" & vbCrLf
        SqlSkrypt &= "DECLARE @dataSub " & vbTab & "AS datetime" & vbCrLf
        SqlSkrypt &= "SET @uid =" & vbTab & vbTab & "@P1" & vbCrLf
        SqlSkrypt &= "SET @hid =" & vbTab & vbTab & "@P2" & vbCrLf
        SqlSkrypt &= "SET @apid =" & vbTab & vbTab & "@P3" & vbCrLf
        SqlSkrypt &= "SET @dataRew =" & vbTab & "@P4" & vbCrLf
        SqlSkrypt &= "SET @dataSub =" & vbTab & "@P5" & vbCrLf
        SqlSkrypt &= "DELETE FROM pd_Sesja WHERE ss_spid = @@SPID" & vbCrLf
        SqlSkrypt &= "DELETE FROM dok_MagDysp WHERE md_spid = @@SPID" & vbCrLf
        SqlSkrypt &= "UPDATE pd_Sesja SET ss_uid = @uid, ss_hid = @hid, ss_apid = @apid, ss_data = getdate(), ss_ignore = 0 , ss_data_zamkniecia = @dataSub, ss_data_blokady_rach = @dataRew WHERE ss_spid = @@spid" & vbCrLf
        SqlSkrypt &= "IF @@ROWCOUNT<=0" & vbCrLf
        SqlSkrypt &= "BEGIN" & vbCrLf
        SqlSkrypt &= vbTab & "INSERT INTO pd_Sesja (ss_spid, ss_uid, ss_hid, ss_apid, ss_data_zamkniecia, ss_data_blokady_rach) VALUES (@@spid, @uid, @hid, @apid, @dataSub, @dataRew)" & vbCrLf
        SqlSkrypt &= "END" & vbCrLf
        SqlParams(0) = New SqlParameter("@P1", UserId)
        SqlParams(0).SqlDbType = SqlDbType.Int
        SqlParams(1) = New SqlParameter("@P2", Environment.MachineName)
        SqlParams(1).SqlDbType = SqlDbType.VarChar
        SqlParams(2) = New SqlParameter("@P3", ApplicationId)
        SqlParams(2).SqlDbType = SqlDbType.Int
        SqlParams(3) = New SqlParameter("@P4", MyDt.Rows(0).Item("bl_BlokadaSubiekt"))
        SqlParams(3).SqlDbType = SqlDbType.DateTime
        SqlParams(4) = New SqlParameter("@P5", MyDt.Rows(0).Item("bl_BlokadaRew"))
        SqlParams(4).SqlDbType = SqlDbType.DateTime
        Return Wspolne_RALSAZA.sql_Exec(SqlConn, True, SqlSkrypt, "Bład ustawienia sesji połączenia z Insert GT", Nothing, SqlParams)
    End Function
    ''' <summary>
    ''' Validation helper for settings forms. When the box is empty or whitespace, it shows
    ''' blad_opis one word per line in a tooltip under the control, moves focus there and returns
    ''' False.
    ''' </summary>
    Public Shared Function konfig_check(ByVal obj As TextBox, ByVal tooltp As ToolTip, Optional ByVal blad_opis As String = "Parametr musi być wpisany") As Boolean
        Dim ret As Boolean = True
        If String.IsNullOrEmpty(obj.Text.Trim) Then
            TipShowUni(obj, tooltp, blad_opis, True)
            obj.Focus()
            ret = False
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Fails only when no item is selected (SelectedIndex -1). Text typed into an editable combo
    ''' that matches no item also counts as no selection.
    ''' </summary>
    Public Shared Function konfig_check(ByVal obj As ComboBox, ByVal tooltp As ToolTip, Optional ByVal blad_opis As String = "Parametr musi być wybrany") As Boolean
        Dim ret As Boolean = True
        If obj.SelectedIndex = -1 Then
            TipShowUni(obj, tooltp, blad_opis, True)
            obj.Focus()
            ret = False
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Draws one line of text at PosX, PosY during a PrintPage event. With ShrinkFont it keeps
    ''' creating a copy of the font 0.25 units smaller until the measured width fits MaxWidth,
    ''' disposing each intermediate font but never the caller's. The function has no As clause, so
    ''' it returns an Object holding True when drawn, or False after an error message.
    ''' </summary>
    Friend Shared Function PrintStringMaxWidth(ByVal ev As PrintPageEventArgs, ByVal StringToPring As String, ByVal PBrush As Brush, _
                                               ByVal FontToPrint As Font, ByVal PosX As Integer, ByVal PosY As Integer, ByVal MaxWidth As Integer, _
                                               ByVal ShrinkFont As Boolean, ByVal CenterString As Boolean)
        Dim tempFont As Font
        Dim RetBool As Boolean = False
        Try
            tempFont = FontToPrint
            If ShrinkFont = True Then
                'a ile mogę zmiejszyć, żeby mieścił się w jednym wierszu
                Do Until ev.Graphics.MeasureString(StringToPring, tempFont).Width <= MaxWidth
                    ' If the text never fits, the size eventually reaches zero, the Font
                    ' constructor throws and the method returns False after an error message.
                    Dim mniejszy = New Font(FontToPrint.FontFamily, tempFont.Size - 0.25, FontToPrint.Style, FontToPrint.Unit, FontToPrint.GdiCharSet)
                    If tempFont IsNot FontToPrint Then tempFont.Dispose()
                    tempFont = mniejszy
                Loop
            End If
            ' With CenterString the text starts half of the spare width to the right: MaxWidth 200
            ' and a measured width of 150 draw at PosX + 25. The width is measured again with the
            ' final font.
            ev.Graphics.DrawString(StringToPring, tempFont, PBrush, PosX + If(CenterString, (MaxWidth - ev.Graphics.MeasureString(StringToPring, tempFont).Width) / 2, 0), PosY, New StringFormat())
            If tempFont IsNot FontToPrint Then tempFont.Dispose()
            RetBool = True
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Bład drukowania", ex)
            RetBool = False
        End Try
        Return RetBool
    End Function
    ''' <summary>
    ''' Dictionary kinds for PodajGTSlownik; each one selects a fixed table and name column there.
    ''' </summary>
    Public Enum EnumSlownikGT
        CechaTw = 0
        GrupaTw = 1
        CechaKh = 2
        GrupaKh = 3
        Kategoria = 4
        FormaPlatnosci = 5
        Rabat = 6
        Personel = 7
        Panstwo = 8
        Region = 9
        Branza = 10
        GrupaPr = 11
        CechaPr = 12
        Wojewodztwo = 13
        Gimna = 14
        UrzadSkarbowy = 15
        StanowiskoPr = 16
        DzialPr = 17
        ZestawPlacowy = 18
    End Enum
    Public Structure SlownikRezultat
        Public ID As Integer
        Public Nazwa As String
    End Structure
    ''' <summary>
    ''' Zwraca wynik wyszukania pozycji w słowniku
    ''' </summary>
    ''' <param name="Nazwa">Nazwa pola bez wyszukiwania sql Paramaters (dokładny tekst (bez whitespace))</param>
    ''' <param name="CoSzukac">jakie zagadnienie znajduje się w słowniku</param>
    ''' <returns>Struktura z wynikiem. Jeżeli ID = -1 to żadnej wartości nie uzyskano.
    ''' Przy podaniu dwóch zdefiniowanych wartości równych brak zwracana pierwsza (w porządku rosnącym)
    ''' </returns>
    Public Shared Function PodajGTSlownik(ByVal Nazwa As String, ByVal CoSzukac As EnumSlownikGT, ByVal SqlDstCon As SqlConnection) As SlownikRezultat
        Dim Rezultat As SlownikRezultat = Nothing, sql As String
        Dim MyDT As New DataTable
        Rezultat.ID = -1
        Rezultat.Nazwa = ""
        Select Case CoSzukac
            Case EnumSlownikGT.CechaTw
                ' Each query compares the stored name with spaces removed against the search text
                ' with spaces removed, so 'Big Box' finds 'BigBox'. Letter case follows the
                ' database collation. The search text is escaped and passed as a Unicode literal
                ' by str2sqlQuot.
                sql = "SELECT ctw_Id as ID, ctw_nazwa as Nazwa FROM dbo.sl_CechaTw WHERE REPLACE (LTRIM (RTRIM (ctw_nazwa)),' ','')="
            Case EnumSlownikGT.GrupaTw
                sql = "SELECT grt_Id as ID, grt_nazwa as Nazwa FROM dbo.sl_GrupaTw WHERE REPLACE (LTRIM (RTRIM (grt_nazwa)),' ','')="
            Case EnumSlownikGT.CechaKh
                sql = "SELECT ckh_Id as ID, ckh_nazwa as Nazwa FROM dbo.sl_CechaKh WHERE REPLACE (LTRIM (RTRIM (ckh_nazwa)),' ','')="
            Case EnumSlownikGT.GrupaKh
                sql = "SELECT grk_Id as ID, grk_nazwa as Nazwa FROM dbo.sl_GrupaKh WHERE REPLACE (LTRIM (RTRIM (grk_nazwa)),' ','')="
            Case EnumSlownikGT.Kategoria
                sql = "SELECT kat_Id as ID, kat_nazwa as Nazwa FROM dbo.sl_Kategoria WHERE REPLACE (LTRIM (RTRIM (kat_nazwa)),' ','')="
            Case EnumSlownikGT.FormaPlatnosci
                sql = "SELECT fp_Id as ID, fp_nazwa as Nazwa FROM dbo.sl_FormaPlatnosci WHERE REPLACE (LTRIM (RTRIM (fp_nazwa)),' ','')="
            Case EnumSlownikGT.Rabat
                sql = "SELECT rt_Id as ID, rt_nazwa as Nazwa FROM dbo.sl_Rabat WHERE REPLACE (LTRIM (RTRIM (rt_nazwa)),' ','')="
            Case EnumSlownikGT.Personel
                ' Staff are matched on surname followed by first name, joined and without spaces,
                ' and returned as 'surname first-name'.
                sql = "SELECT uz_Id as ID, LTRIM (RTRIM (uz_Nazwisko+' '+uz_Imie)) as Nazwa FROM dbo.pd_uzytkownik WHERE REPLACE (uz_Nazwisko+uz_Imie,' ','')="
            Case EnumSlownikGT.Panstwo
                sql = "SELECT pa_Id as ID, pa_nazwa as Nazwa FROM dbo.sl_Panstwo WHERE REPLACE (LTRIM (RTRIM (pa_nazwa)),' ','')="
            Case EnumSlownikGT.Region
                sql = "SELECT reg_id as ID, reg_Nazwa as Nazwa FROM dbo.sl_CrmRegion WHERE REPLACE (LTRIM (RTRIM (reg_nazwa)),' ','')="
            Case EnumSlownikGT.Branza
                sql = "SELECT bra_id as ID, bra_Nazwa as Nazwa FROM dbo.sl_CrmBranza WHERE REPLACE (LTRIM (RTRIM (bra_nazwa)),' ','')="
            Case EnumSlownikGT.CechaPr
                sql = "SELECT cpr_Id as ID, cpr_nazwa as Nazwa FROM dbo.sl_CechaPr   WHERE REPLACE (LTRIM (RTRIM (cpr_nazwa)),' ','')="
            Case EnumSlownikGT.GrupaPr
                sql = "SELECT grp_Id as ID, grp_nazwa as Nazwa FROM dbo.sl_GrupaPrac WHERE REPLACE (LTRIM (RTRIM (grp_nazwa)),' ','')="
            Case EnumSlownikGT.Wojewodztwo
                sql = "SELECT woj_Id as ID, woj_nazwa as Nazwa FROM dbo.sl_Wojewodztwo WHERE REPLACE (LTRIM (RTRIM (woj_nazwa)),' ','')="
            Case EnumSlownikGT.Gimna
                sql = "SELECT gm_Id as ID, gm_nazwa as Nazwa FROM dbo.sl_Gmina WHERE REPLACE (LTRIM (RTRIM (gm_nazwa)),' ','')="
            Case EnumSlownikGT.UrzadSkarbowy
                ' Here the rows come from adr__Ewid filtered by adr_TypAdresu 5, with
                ' adr_IdObiektu returned as the ID.
                sql = "SELECT adr_IdObiektu as ID, adr_Nazwa as Nazwa FROM dbo.adr__Ewid WHERE adr_TypAdresu=5 AND REPLACE (LTRIM (RTRIM (adr_nazwa)),' ','')="
            Case EnumSlownikGT.DzialPr
                sql = "SELECT dzi_Id as ID, dzi_Nazwa as Nazwa FROM dbo.sl_Dzial WHERE REPLACE (LTRIM (RTRIM (dzi_nazwa)),' ','')="
            Case EnumSlownikGT.StanowiskoPr
                sql = "SELECT stn_Id as ID, stn_Nazwa as Nazwa FROM dbo.sl_Stanowisko WHERE REPLACE (LTRIM (RTRIM (stn_nazwa)),' ','')="
            Case EnumSlownikGT.ZestawPlacowy
                sql = "SELECT zpl_Id as ID, zpl_Nazwa as Nazwa FROM dbo.plb_SzablonZP WHERE REPLACE (LTRIM (RTRIM (zpl_nazwa)),' ','')="
            Case Else
                ' Unknown kinds use a dummy query that matches only an empty search text and even
                ' then returns ID -1.
                sql = "SELECT -1 as ID, '' as Nazwa WHERE ''="
        End Select
        sql &= str2sqlQuot(Nazwa.Trim.Replace(" ", ""))
        ' A failed query returns the not-found result after blad has shown the error.
        If Not sql_Select(SqlDstCon, True, MyDT, sql, "Błąd sprawdzania danych") Then Return Rezultat
        If MyDT.Rows.Count > 0 Then
            ' The queries have no ORDER BY, so when several rows match, whichever row the server
            ' returns first is used.
            Rezultat.ID = MyDT.Rows(0).Item("ID")
            Rezultat.Nazwa = MyDT.Rows(0).Item("Nazwa")
        End If
        Return Rezultat
    End Function
    ''' <summary>
    ''' Zwraca nazwę wolnego pola własnego (bez warunków sortowania i formatowania)
    ''' </summary>
    ''' <param name="SQLConnection">Połączenie z bazą</param>
    ''' <param name="RodzajPolaWlasnego">Podaj typ pola własnego którego szukasz</param>
    ''' <param name="TypObiektu">Tablica typów dla jakich pola chcesz znaleźć. Np podajac określasz czy da się pole założyć pod wszystkie typy dokumentów.
    ''' 1003 - Faktura sprzedaży.</param>
    ''' <param name="trans">Transakcja</param>
    ''' <returns>Rezultat w postaci nazwy pełnej pola jako String.</returns>
    Public Shared Function ZnajdzWolnePoleWlasne(ByVal SQLConnection As SqlConnection, ByVal RodzajPolaWlasnego As PolaWlasneTypEnum, ByVal TypObiektu() As Integer, Optional ByVal trans As SqlTransaction = Nothing) As String
        Dim WolnePole As String = "", RetBool As Boolean
        Dim DTTmp As New DataTable
        Dim dbfield As String = ""
        Dim SqlSel As String, StandardoweSelect As String, i As Integer, PelnaNazwaPola As String
        '>100 pole standardowe. Wartości to PolaWlasneTypEnum
        Dim TypPola As Integer 'pwd_flaga, pwd_tekst, pwd_data, pwd_liczba, pwd_kwota, pwd_fk
        ' Standard kinds use one-row parameter tables with eight name columns. The first column
        ' that is NULL or blank is free, and its column name, e.g. twp_Nazwa3, is returned.
        ' ZalozPoleWlasne then writes the new name into that column.
        If RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweKontrahenci Or RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweTowary Then
            Select Case RodzajPolaWlasnego
                Case PolaWlasneTypEnum.StandardoweTowary
                    StandardoweSelect = "SELECT twp_Nazwa1, twp_Nazwa2, twp_Nazwa3, twp_Nazwa4, twp_Nazwa5, twp_Nazwa6, twp_Nazwa7, twp_Nazwa8 from tw_parametr"
                    dbfield = "twp_Nazwa" 'twp_Nazwa1 to 8
                    PelnaNazwaPola = "tw_Pole" 'tw_Pole01 to 08
                Case PolaWlasneTypEnum.StandardoweKontrahenci
                    StandardoweSelect = "SELECT khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8 from kh_parametrG"
                    dbfield = "khp_Nazwa" 'khp_Nazwa1 to 8
                    PelnaNazwaPola = "kh_Pole"
                Case Else
                    StandardoweSelect = ""
                    dbfield = ""
                    PelnaNazwaPola = ""
            End Select
            If StandardoweSelect.Length > 0 AndAlso sql_Select(SQLConnection, True, DTTmp, StandardoweSelect, "Bład sprawdzania wolnych pól własnych", trans) AndAlso DTTmp.Rows.Count > 0 Then
                For i = 1 To 8
                    If IsDBNull(DTTmp.Rows(0).Item(dbfield & i.ToString)) OrElse DTTmp.Rows(0).Item(dbfield & i.ToString).ToString.Trim.Length = 0 OrElse String.IsNullOrEmpty(DTTmp.Rows(0).Item(dbfield & i.ToString).ToString.Trim) Then
                        WolnePole = dbfield & i.ToString
                        Exit For
                    End If
                Next
            End If
        Else

            ' Other kinds map to a pw_Pole column prefix (Data shares pwd_Tekst; SQL and Slownik
            ' share pwd_Fk) and try slots 01 to 10. The first name, e.g. pwd_Kwota03, that has no
            ' pw_Pole row with this pwp_Typ for any of the given object types is returned. Returns
            ' an empty string when all ten are taken, the kind is unknown or a query fails.
            TypPola = RodzajPolaWlasnego
            Select Case RodzajPolaWlasnego
                Case PolaWlasneTypEnum.SQL, PolaWlasneTypEnum.Slownik
                    dbfield = "pwd_Fk"
                Case PolaWlasneTypEnum.Tekst, PolaWlasneTypEnum.Data
                    dbfield = "pwd_Tekst"
                Case PolaWlasneTypEnum.Flaga
                    dbfield = "pwd_Flaga"
                Case PolaWlasneTypEnum.Kwota
                    dbfield = "pwd_Kwota"
                Case PolaWlasneTypEnum.Liczba
                    dbfield = "pwd_Liczba"
                Case Else
                    dbfield = ""
            End Select

            If dbfield.Length > 0 Then
                SqlSel = ""
                For Each TypDokIds In TypObiektu
                    ' The type ids form the IN list: {1003, 1004} gives '1003,1004'. An empty
                    ' array leaves the list empty; SQL Server then rejects the query and the
                    ' lookup returns an empty string after an error message.
                    SqlSel &= IIf(SqlSel.Length > 0, ",", "") & TypDokIds.ToString
                Next

                RetBool = True 'udało się sprawdzić istnienie tego pola
                i = 1
                Do While i <= 10
                    PelnaNazwaPola = dbfield & i.ToString("00")
                    ' RetBool carries the previous result, so after one failed query the remaining
                    ' slots are skipped and nothing is returned.
                    RetBool = sql_Select(SQLConnection, RetBool, DTTmp, _
                                  "SELECT * FROM dbo.pw_Pole WHERE pwp_Pole=" & str2sqlQuot(PelnaNazwaPola) & " AND pwp_TypObiektu IN (" & SqlSel & ") AND pwp_Typ=" & TypPola.ToString, _
                                  "Błąd odczytu danych pola własnego", trans)
                    If RetBool AndAlso DTTmp.Rows.Count = 0 Then
                        WolnePole = PelnaNazwaPola
                        Exit Do
                    End If
                    i += 1
                Loop
            End If
        End If
        Return WolnePole
    End Function
    ''' <summary>
    ''' Zakłada pole własne. Zwraca ostatni wstawiony indeks, -2 jeżeli występuje pole o takiej nazwie
    ''' </summary>
    ''' <param name="SQLConnection">Połączenie z bazą danych</param>
    ''' <param name="RodzajPolaWlasnego">Typ pola który chcesz założyć. Informacje w PolaWlasneTypEnum</param>
    ''' <param name="NazwaPolaWlasnego">Nazwa pola którego ma być dodane</param>
    ''' <param name="DlaTypuDokumentowNazwa">Nazwa typu dokumentów lub pola dla którego na jakim polu ma być założone dodatkowe pole. Jeżeli nic pytanie nie ma podanej drugiej części</param>
    ''' <param name="TypObiektu">Tablica typów dla jakich pola chcesz założyć. Np podajac określasz czy da się pole założyć pod wszystkie typy dokumentów.
    ''' 1003 - Faktura sprzedaży.</param>
    ''' <param name="PoleWymagane">Jeżeli True to pole będze wymagane</param>
    ''' <param name="PominacPytanie">Pomijanie okna dialogowego "czy" - wartość True pomija pytanie</param>
    ''' <param name="DomyslneSortowanie">Ustawia wartość domyślnego sortowania pola</param>
    ''' <param name="FormatPola">Ustawia sposób prezentacji wartości, na potrzeby kwot opcjonalnie zaokrąglenie
    ''' 0 - kwota fin - rozwinięcie 2
    ''' 1 - kwota fin - rozwinięcie 4
    ''' 2 - kwota fin - bez rozwinięcia
    ''' 3 - kwota cen - rozwinięcie 2 i obcięcie końcowych 0
    ''' 4 - kwota cen - rozwinięcie 2
    ''' 5 - kwota cen - rozwinięcie 4 i obcięcie końcowych 0
    ''' 6 - kwota cen - rozwinięcie 4
    ''' 7 - rozrachunki
    ''' 8 - ilości - kwota o wartości 3 miejsc po przecinku</param>
    ''' <param name="IdSlownika">Id słownika (patrz odpowiednia tabela sl). Wartość dla pewjów słownikowych</param>
    ''' <param name="PwSQLSelect">Select dla pewjów słownikowych</param>
    ''' <param name="WartoscDomyslna">Wartość pola domyślna dla wszystkich typów dokumentów (wartasc zależna od typu pola w ENUM PolaWlasneTypEnum)</param>
    ''' <returns>Ostatni wstawiony indeks, -2 jeżeli istnieje pole o tej nazwie. -1 w przypadku jakiejkolwiek niemožliwości założenia pola.</returns>
    Public Shared Function ZalozPoleWlasne(ByVal SQLConnection As SqlConnection, ByVal RodzajPolaWlasnego As PolaWlasneTypEnum, ByVal NazwaPolaWlasnego As String, ByVal DlaTypuDokumentowNazwa As String, ByVal TypObiektu() As Integer, ByVal PoleWymagane As Boolean, Optional ByVal PominacPytanie As Boolean = False, Optional ByVal DomyslneSortowanie As Boolean = True, Optional ByVal FormatPola As Integer = 0, Optional ByVal IdSlownika As Integer = -1, Optional ByVal PwSQLSelect As String = "", Optional ByVal WartoscDomyslna As Object = Nothing) As Integer
        Dim Trans As SqlTransaction = Nothing
        Dim SqlSkrypty() As String
        Dim NewPolaId As Integer, NewPoleIdX As Integer
        Dim WynikId As Integer = -1, RetBool As Boolean = False, DefValue As String
        Dim DefField As String = ""
        'RodzajPolaWlasnego - 1 daty, 2 int, 3 tekst, 4 kwota, 5 słownik
        'FormatPola:
        ' 0 - kwota fin - rozwinięcie 2()
        ' 1 - kwota fin - rozwinięcie 4()
        ' 2 - kwota fin - bez rozwinięcia()
        ' 3 - kwota cen - rozwinięcie 2 i obcięcie końcowych 0()
        ' 4 - kwota cen - rozwinięcie 2()
        ' 5 - kwota cen - rozwinięcie 4 i obcięcie końcowych 0()
        ' 6 - kwota cen - rozwinięcie 4()
        ' 7 - rozrachunki()
        ' 8 - ilości - kwota o wartości 3 miejsc po przecinku()
        If Not CzyIstniejePoleWlase(SQLConnection, RodzajPolaWlasnego, NazwaPolaWlasnego, TypObiektu) Then
            ' A field is created only when CzyIstniejePoleWlase finds none with this name and
            ' kind. With PominacPytanie False the user is asked first, and answering No returns -1
            ' without a message.
            If PominacPytanie OrElse MsgBox("Czy założyć pole własne " & If(DlaTypuDokumentowNazwa.Length > 0, "dla " & DlaTypuDokumentowNazwa, "") & " : " & NazwaPolaWlasnego & " ?", MsgBoxStyle.YesNo, "Pytanie pole własne: " & NazwaPolaWlasnego) = MsgBoxResult.Yes Then
                Try
                    ' The slot must be free for every listed object type at once. Without one, the
                    ' 'no free field' message is shown and -1 is returned.
                    Dim WolnePole As String = ZnajdzWolnePoleWlasne(SQLConnection, RodzajPolaWlasnego, TypObiektu)
                    Dim TypPola As Integer
                    If WolnePole.Length > 0 Then
                        TypPola = RodzajPolaWlasnego
                        ' DefValue is SQL text placed into the INSERT as it is: 'NULL' by default,
                        ' otherwise reformatted per kind below. For Liczba, Slownik and SQL the
                        ' value's ToString is used unchanged.
                        If WartoscDomyslna Is Nothing Then
                            DefValue = "NULL"
                        Else
                            DefValue = WartoscDomyslna.ToString
                        End If
                        Select Case RodzajPolaWlasnego
                            ' Simple kinds get a fixed dictionary id of 1059 and a NULL
                            ' pwp_Select. FormatPola is forced to 0, except for Kwota, where the
                            ' caller's value is kept and checked, and Tekst, which gets 255.
                            Case PolaWlasneTypEnum.Data
                                IdSlownika = 1059
                                PwSQLSelect = "NULL"
                                FormatPola = 0
                                DefField = "pwp_DefData"
                                If WartoscDomyslna IsNot Nothing Then
                                    ' Dates go in through dt2str's Dt2StrSQL form, already quoted,
                                    ' e.g. '2024/03/05'.
                                    DefValue = dt2str(WartoscDomyslna, Daty2StrEnum.Dt2StrSQL)
                                End If
                            Case PolaWlasneTypEnum.Flaga
                                IdSlownika = 1059
                                PwSQLSelect = "NULL"
                                FormatPola = 0
                                DefField = "pwp_DefFlaga"
                                If WartoscDomyslna IsNot Nothing Then
                                    ' The default value is converted to Boolean, giving 1 for True
                                    ' and 0 for False.
                                    DefValue = IIf(WartoscDomyslna, "1", "0")
                                End If
                            Case PolaWlasneTypEnum.Kwota
                                IdSlownika = 1059
                                PwSQLSelect = "NULL"
                                DefField = "pwp_DefKwota"
                                If WartoscDomyslna IsNot Nothing Then
                                    ' InvariantCulture keeps a dot as the decimal separator
                                    ' whatever the regional settings, so 12,5 is written as 12.5.
                                    DefValue = CDec(WartoscDomyslna).ToString(Globalization.CultureInfo.InvariantCulture)
                                End If
                                If FormatPola < 0 OrElse FormatPola > 8 Then
                                    blad("Błędny format pola dla typu kwoty")
                                    Return -1
                                End If
                            Case PolaWlasneTypEnum.Liczba
                                IdSlownika = 1059
                                PwSQLSelect = "NULL"
                                FormatPola = 0
                                DefField = "pwp_DefLiczba"
                            Case PolaWlasneTypEnum.Slownik
                                ' Slownik needs both a dictionary id and a select text; the select
                                ' is stored as an N'...' literal through str2sqlQuot.
                                If IdSlownika < 0 OrElse PwSQLSelect.Length = 0 Then
                                    blad("Brak wymaganych danych aby założyć słownik")
                                    Return -1
                                End If
                                PwSQLSelect = Wspolne_RALSAZA.str2sqlQuot(PwSQLSelect)
                                FormatPola = 0
                                DefField = "pwp_DefFk"
                            Case PolaWlasneTypEnum.SQL
                                If PwSQLSelect.Length = 0 Then
                                    blad("Brak wymaganych danych aby założyć słownik")
                                    Return -1
                                End If
                                PwSQLSelect = Wspolne_RALSAZA.str2sqlQuot(PwSQLSelect)
                                FormatPola = 0
                                DefField = "pwp_DefFk"
                                IdSlownika = 1059
                            Case PolaWlasneTypEnum.Tekst
                                IdSlownika = 1059
                                PwSQLSelect = "NULL"
                                FormatPola = 255
                                DefField = "pwp_DefTekst"
                                If WartoscDomyslna IsNot Nothing Then
                                    ' The default text is escaped and quoted as N'...'.
                                    DefValue = Wspolne_RALSAZA.str2sqlQuot(DefValue)
                                End If
                            ' For standard kinds PwSQLSelect carries the parameter table name used
                            ' in the UPDATE below.
                            Case PolaWlasneTypEnum.StandardoweKontrahenci
                                PwSQLSelect = "kh_parametrG"
                            Case PolaWlasneTypEnum.StandardoweTowary
                                PwSQLSelect = "tw_parametr"
                        End Select
                        If RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweKontrahenci Or RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweTowary Then
                            ' Names may have up to 20 characters for standard slots and up to 50
                            ' for pw_Pole fields. A longer name returns -1 before any transaction
                            ' starts.
                            If NazwaPolaWlasnego.Trim.Length > 20 Then
                                blad("Błędna długość pola własnego standardowego: " & NazwaPolaWlasnego)
                                Return -1
                            End If
                        Else
                            If NazwaPolaWlasnego.Trim.Length > 50 Then
                                blad("Błędna długość pola własnego rozszerzonego: " & NazwaPolaWlasnego)
                                Return -1
                            End If
                        End If

                        ' The connection is already open here, because the existence check above
                        ' ran a query on it. Every write below belongs to this transaction.
                        Trans = SQLConnection.BeginTransaction()
                        If RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweKontrahenci Or RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweTowary Then
                            ReDim SqlSkrypty(0)
                            SqlSkrypty(0) = "UPDATE dbo." & PwSQLSelect & " SET " & WolnePole & "=" & Wspolne_RALSAZA.str2sqlQuot(NazwaPolaWlasnego)
                            ' For standard slots the returned id is the slot number taken from the
                            ' last character of the column name, e.g. khp_Nazwa5 gives 5.
                            If IsNumeric(Right(WolnePole, 1)) AndAlso Integer.TryParse(Right(WolnePole, 1), NewPolaId) Then
                            Else
                                NewPolaId = -1
                            End If
                            RetBool = sql_Exec(SQLConnection, True, SqlSkrypty, "Bład dodania pola: " & NazwaPolaWlasnego, Trans)
                        Else

                            ' One pw_Pole id is reserved per object type inside the transaction.
                            ' Each INSERT uses NewPolaId plus its position, so ids NewPolaId to
                            ' NewPolaId + n − 1 are used and the first is returned.
                            NewPolaId = tbl_insIdent_max_id(SQLConnection, "pw_Pole", TypObiektu.Length, Trans)
                            If NewPolaId > 0 Then
                                NewPoleIdX = 0
                                ReDim SqlSkrypty(-1)
                                ReDim Preserve SqlSkrypty(TypObiektu.Length - 1)
                                For Each TypDokIds In TypObiektu
                                    ' One row is written per object type, each with the same
                                    ' column, kind, format and name. pwp_RodzajSlownika is always
                                    ' 0, and the default goes into the kind-specific column chosen
                                    ' above as DefField.
                                    SqlSkrypty(NewPoleIdX) = "INSERT INTO dbo.pw_Pole (pwp_Id,pwp_TypObiektu,pwp_Pole,pwp_Typ,pwp_Format,pwp_Nazwa,pwp_RodzajSlownika,pwp_Wymagane,pwp_IdSlownika,pwp_Select,pwp_SortSelect," & DefField & ") VALUES ("
                                    SqlSkrypty(NewPoleIdX) &= (NewPolaId + (NewPoleIdX)).ToString _
                                        & "," & TypDokIds.ToString _
                                        & "," & Wspolne_RALSAZA.str2sqlQuot(WolnePole) _
                                        & "," & TypPola.ToString _
                                        & "," & FormatPola.ToString _
                                        & "," & Wspolne_RALSAZA.str2sqlQuot(NazwaPolaWlasnego)
                                    SqlSkrypty(NewPoleIdX) &= ",0," & _
                                            IIf(PoleWymagane, "1", "0") & "," & IdSlownika.ToString & "," & PwSQLSelect & "," & _
                                            IIf(DomyslneSortowanie, "1", "0") & "," & DefValue & ")"
                                    NewPoleIdX += 1
                                Next
                                RetBool = sql_Exec(SQLConnection, True, SqlSkrypty, "Bład dodania pola: " & NazwaPolaWlasnego, Trans)
                            Else
                                RetBool = False
                                blad("Błąd nadania identyfikatora")
                            End If
                        End If
                        ' Commit happens only if every statement succeeded. Otherwise everything
                        ' done in this transaction, including the ins_ident work, is rolled back
                        ' and -1 is returned.
                        If RetBool Then
                            Trans.Commit()
                            WynikId = NewPolaId
                        Else
                            Trans.Rollback()
                        End If
                    Else
                        blad("Nie udało się znaleźć wolnego pola własnego dla wszystkich typów dokumentów")
                    End If
                Catch ex As Exception
                    ' Unexpected exceptions are reported, the transaction is rolled back if one
                    ' was started, and -1 is returned.
                    blad("Bład dodania pola: " & NazwaPolaWlasnego, ex)
                    Try
                        If Trans IsNot Nothing Then
                            Trans.Rollback()
                        End If
                    Catch ex1 As Exception

                    End Try
                End Try
            End If
        Else
            blad("Pole własne: " & NazwaPolaWlasnego & " istnieje, więc nie zakładam")
            ' -2 lets callers tell 'already exists' apart from other failures (-1); a message is
            ' shown in this case too.
            WynikId = -2
        End If
        Return WynikId
    End Function
    ''' <summary>
    ''' Returns the second dot-separated part of a version string as an integer, e.g. '7.45.2' gives
    ''' 45. Gives -1 when there is no second part or it isn't a plain integer, including text that
    ''' IsNumeric accepts but TryParse rejects.
    ''' </summary>
    Public Shared Function WersjaGT(ByVal StrWersja As String) As Integer
        Dim RetWersja As Integer = -1
        Dim CzesciWersji As String()
        CzesciWersji = StrWersja.Split(".")
        If CzesciWersji.Length >= 2 AndAlso IsNumeric(CzesciWersji(1)) AndAlso Not Integer.TryParse(CzesciWersji(1), RetWersja) Then
            RetWersja = -1
        End If
        Return RetWersja
    End Function
    ''' <summary>
    ''' UWAGA: Na razie nie obsługuje SLOWNIKÓW!
    ''' </summary>
    ''' <param name="SQLConnection">połączenie z bazą Sql</param>
    ''' <param name="RodzajPolaWlasnego">Typ pola własnego</param>
    ''' <param name="NazwaPolaWlasnego">Nazwa pola własnego</param>
    ''' <param name="TypObiektu">Tablica typów obiektów, dla których sprawdzane jest pole</param>
    ''' <param name="trans">Transakcja SQL</param>
    ''' <returns>True jeżeli pole istnieje</returns>
    Public Shared Function CzyIstniejePoleWlase(ByVal SQLConnection As SqlConnection, ByVal RodzajPolaWlasnego As PolaWlasneTypEnum, ByVal NazwaPolaWlasnego As String, Optional ByVal TypObiektu() As Integer = Nothing, Optional ByVal trans As SqlTransaction = Nothing) As Boolean
        Dim Ret As Boolean = False
        Dim DTTmp As New DataTable
        Dim dbfield As String
        Dim StandardoweSelect As String
        Dim SqlSel As String, TypPola As Integer
        Dim i As Integer
        ' Standard kinds: True when any of the eight name columns of the one-row parameter table
        ' equals the name after trimming, compared without regard to case through ToUpper.
        If RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweKontrahenci Or RodzajPolaWlasnego = PolaWlasneTypEnum.StandardoweTowary Then
            Select Case RodzajPolaWlasnego
                Case PolaWlasneTypEnum.StandardoweTowary
                    StandardoweSelect = "SELECT twp_Nazwa1, twp_Nazwa2, twp_Nazwa3, twp_Nazwa4, twp_Nazwa5, twp_Nazwa6, twp_Nazwa7, twp_Nazwa8 from tw_parametr"
                    dbfield = "twp_Nazwa" 'twp_Nazwa1 to 8
                Case PolaWlasneTypEnum.StandardoweKontrahenci
                    StandardoweSelect = "SELECT khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8 from kh_parametrG"
                    dbfield = "khp_Nazwa" 'khp_Nazwa1 to 8
                Case Else
                    StandardoweSelect = ""
                    dbfield = ""
            End Select

            If StandardoweSelect.Length > 0 AndAlso sql_Select(SQLConnection, True, DTTmp, StandardoweSelect, "Bład sprawdzania wolnych pól własnych", trans) AndAlso DTTmp.Rows.Count > 0 Then
                i = 1
                Do While i <= 8
                    If Not IsDBNull(DTTmp.Rows(0).Item(dbfield & i.ToString)) AndAlso String.Compare(DTTmp.Rows(0).Item(dbfield & i.ToString).ToString.Trim.ToUpper, NazwaPolaWlasnego.Trim.ToUpper) = 0 Then
                        Ret = True
                        Exit Do
                    End If
                    i += 1
                Loop
            End If
        Else

            ' Other kinds: True when pw_Pole holds a row with exactly this trimmed name and
            ' pwp_Typ for at least one listed object type. TypObiektu must be supplied for these
            ' kinds, since the loop walks it directly. A failed query also returns False after its
            ' error is shown.
            SqlSel = ""
            For Each TypDokIds In TypObiektu
                SqlSel &= IIf(SqlSel.Length > 0, ",", "") & TypDokIds.ToString
            Next

            TypPola = RodzajPolaWlasnego
            If sql_Select(SQLConnection, True, DTTmp, _
                          "SELECT * FROM dbo.pw_Pole WHERE pwp_Nazwa=" & str2sqlQuot(NazwaPolaWlasnego.Trim) & " AND pwp_TypObiektu IN (" & SqlSel & ") AND pwp_Typ=" & TypPola.ToString, _
                          "Błąd odczytu danych pola własnego", trans) Then
                If DTTmp.Rows.Count = 0 Then
                    Ret = False
                Else
                    Ret = True
                End If
            End If

        End If
        Return Ret
    End Function
End Class
