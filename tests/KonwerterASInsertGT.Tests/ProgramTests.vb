' The jobs of the main window, run as a user runs them: the program is started once on the UI thread
' against a new stand-in database (database dialog, GT login, trial), then its buttons, links and
' menus are used.
Imports System.Text
Imports System.Reflection

Public Module Program
    ''' <summary>
    ''' Set by the first call to Uruchomiony and reused by all later calls.
    ''' </summary>
    Public Serwer As String
    ''' <summary>
    ''' Holds the very list of the Okna used during the start, so the start's message texts stay
    ''' readable after that Okna is disposed.
    ''' </summary>
    Public KomunikatyStartu As List(Of String)
    ''' <summary>
    ''' Nothing until the first start. After that it is the same Form1 for every test.
    ''' </summary>
    Private Okno As Form1

    ''' <summary>The main window after the program's start; call on the UI thread.</summary>
    Public Function Uruchomiony() As Form1
        ' On later calls the window that ProgramTests.Dispose hid is shown again, and the start is
        ' not repeated.
        If Okno IsNot Nothing Then Okno.Show()
        If Okno Is Nothing Then
            If Serwer Is Nothing Then Serwer = UruchomSerwer()
            ' The Okna exists before Form1 is created, so the database dialog and the GT login
            ' opened during the start count as new windows and reach DialogiStartu. Message boxes
            ' opened meanwhile are answered OK and recorded.
            Using o As New Okna(AddressOf DialogiStartu)
                KomunikatyStartu = o.Komunikaty
                ' Reading the My.Forms default instance creates Form1 on the calling thread. That
                ' thread is the UI thread when called through NaWatkuUI.
                Okno = Global.KonwerterASInsertGT.My.MyProject.Forms.Form1
                Okno.Show()
                ' Czekaj pumps messages so the Okna timer keeps ticking. The test fails with its
                ' message if PrgInit is not True within 60 seconds.
                Assert.True(Czekaj(Function() Okno.PrgInit, 60), "start nie zakończony")
            End Using
        End If
        Return Okno
    End Function

    ''' <summary>
    ''' Gets each window that opens during the start. Windows other than these two types are left
    ''' untouched.
    ''' </summary>
    Private Sub DialogiStartu(ByVal f As Form)
        If TypeOf f Is fm_konfiguracja_bazy Then
            With CType(f, fm_konfiguracja_bazy)
                .tx_serwer.Text = Serwer
                .rb_SqlAuth.Checked = True
                .tx_login.Text = "sa"
                .tx_haslo.Text = "x"
                .bt_PobierzBazy.PerformClick()
                ' The database is chosen only after bt_PobierzBazy was clicked, and then the
                ' dialog is confirmed.
                .cb_bazy.SelectedItem = "GT_DEMO"
                .bt_ok.PerformClick()
            End With
        ElseIf TypeOf f Is GT_Login Then
            With CType(f, GT_Login)
                ' FindString gives the index of the first item starting with the text,
                ' case-insensitively, or -1 if none matches. With -1 no user is selected.
                .cb_uzytkownik.SelectedIndex = .cb_uzytkownik.FindString("Kowalski")
                .tx_haslo.Text = "tajne"
                .bt_zaloguj.PerformClick()
            End With
        End If
    End Sub

    ''' <summary>The test export with {DZIS} set to today, written to a new file.</summary>
    Public Function PlikAS() As String
        ' A new GUID file name on each call keeps tests from sharing or overwriting each other's
        ' input.
        Dim plik = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' Only the {DZIS} marks change, to today as four-digit year, month and day. The dates the
        ' tests expect from "today" hang on this.
        File.WriteAllText(plik, File.ReadAllText(Path.Combine(KatalogRepo(), "tests", "KonwerterASInsertGT.Tests", "dane", "as_eksport.xml")).Replace("{DZIS}", Today.ToString("yyyy-MM-dd")))
        Return plik
    End Function

    ''' <summary>Loads the file with bt_Wczytaj_Plik_AS; closes the log window once its close button shows, and returns its log.</summary>
    Public Function Wczytaj(ByVal f As Form1, ByVal plik As String, Optional ByVal przerwij As Boolean = False) As String
        ' Stays Nothing unless the log window's close button was seen. A caller then gets Nothing
        ' back.
        Dim log As String = Nothing
        ' An empty retail symbol makes the load open the configuration window instead, as
        ' Konfiguracja_OdrzucaNieznanySymbolIZapisujeZnany shows. A symbol already set is kept.
        If String.IsNullOrEmpty(Form1.konf.VStr1) Then Form1.konf.VStr1 = "DETAL"
        ' Hidden first so that its visibility afterwards reflects this load alone.
        f.lb_wygeneruj.Visible = False
        f.tx_as_import_file.Text = plik
        ' A 1 ms timer on this thread. Its ticks run inside the modal loops that the load opens
        ' while PerformClick is still blocked.
        Using zegar As New Timer With {.Interval = 1}
            AddHandler zegar.Tick, Sub()
                                       ' The log window is modal, so the main window's button is clicked through its event.
                                       If przerwij AndAlso f.bt_PrzerwijImport.Visible Then GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.bt_PrzerwijImport, {EventArgs.Empty})
                                       ' Read anew on each tick, since the log window may not
                                       ' exist yet or may be replaced.
                                       Dim l = f.ffm
                                       ' Invoke needs a created handle. The log check stops once
                                       ' the text has been taken, so the window is closed only
                                       ' once.
                                       If l IsNot Nothing AndAlso l.IsHandleCreated AndAlso log Is Nothing Then
                                           l.Invoke(Sub()
                                                        ' The text is copied before the close click, so it
                                                        ' survives the window closing.
                                                        If l.bt_zamknij.Visible Then
                                                            log = l.tx_log.Text
                                                            l.bt_zamknij.PerformClick()
                                                        End If
                                                    End Sub)
                                       End If
                                   End Sub
            zegar.Start()
            ' Returns only after the load, with its modal log window, has ended. Only then is the
            ' timer disposed.
            f.bt_Wczytaj_Plik_AS.PerformClick()
        End Using
        Return log
    End Function

    ''' <summary>Raises a link's LinkClicked as a click on it does.</summary>
    Public Sub Kliknij(ByVal link As LinkLabel)
        ' The protected OnLinkClicked, reached by reflection, raises LinkClicked with the first
        ' link. The link's handlers run with no mouse input.
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    Public Function Wiersz(ByVal f As Form1, ByVal numer As String) As DataRow
        ' Single throws unless exactly one row has this number. A missing or repeated document
        ' therefore fails the test.
        Return f.Faktury.Select("dok_numer='" & numer & "'").Single()
    End Function
End Module

Public Class ProgramTests
    Implements IDisposable, IClassFixture(Of SerweryKlasy)

    ''' <summary>
    ''' After each test the main window is hidden with its balloon tips, so that nothing of it draws on
    ''' its thread while the next tests draw on theirs (Mono's X11 side does not bear that).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      ' Deactivating hides tips already shown. Reactivating lets later tests get
                      ' tooltips again.
                      f.ToolTip1.Active = False
                      f.Hide()
                      f.ToolTip1.Active = True
                  End Sub)
    End Sub

    <Fact>
    Public Sub Start_LogujeUzytkownikaIUruchamiaProbnaWersje()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Assert.Equal("Zalogowano: Kowalski Jan", f.lb_status.Text)
                      Assert.Contains("Firma Demonstracyjna", f.Text)
                      ' These are the message boxes answered during the start, so the trial is
                      ' announced exactly there.
                      Assert.Contains(KomunikatyStartu, Function(k) k.StartsWith("Aktywowano próbną 10 dniową"))
                      ' The expected end is ten days after today, written as CStr formats a date
                      ' in the current culture.
                      Assert.Contains(KomunikatyStartu, Function(k) k.Contains("do dnia:  " & CStr(Today.AddDays(10))))
                      Assert.False(Form1.demo)
                      Assert.True(f.lb_demo.Visible)
                      ' The trial dates are kept coded in the database settings that a new reader sees.
                      Dim zapisane As New Konfiguracja_RALSAZA(f.Myconn.SqlConn, 0, Form1.ProgramNumer)
                      ' VStr2 holds two coded parts separated by Chr(253). The first decodes to
                      ' the end (today plus ten days), the second to today.
                      Dim daty = zapisane.VStr2.Split(Chr(253))
                      Assert.Equal(Today.AddDays(10), CDate(Wspolne_RALSAZA.PassDeCode(daty(0))))
                      Assert.Equal(Today, CDate(Wspolne_RALSAZA.PassDeCode(daty(1))))
                      ' The default period starts on the first day of the current month.
                      Assert.Equal(New Date(Today.Year, Today.Month, 1), f.OkresZaznacz.DataOd)
                      ' And, not AndAlso: both registry keys are checked, and both must exist.
                      Assert.True(f.RegPath.CheckRegKey("AsPath") And f.RegPath.CheckRegKey("EppPath"))
                      Assert.True(f.DTStawkiVAT.Rows.Count > 0 And f.DTKategorieRew.Rows.Count > 0)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Konfiguracja_OdrzucaNieznanySymbolIZapisujeZnany()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      ' Clearing the symbol makes the next load open fm_konfiguracja, which the
                      ' Okna below hands to its handler.
                      Form1.konf.VStr1 = ""
                      f.lb_wygeneruj.Visible = False
                      Dim podpowiedz As String = Nothing
                      ' A load with no retail symbol opens the configuration, where an unknown symbol is refused.
                      Using o As New Okna(Sub(k)
                                              Dim fk = CType(k, fm_konfiguracja)
                                              fk.tx_symbol.Text = "NIEMA"
                                              fk.bt_zapisz.PerformClick()
                                              ' Read right after the refused save. The window must
                                              ' still be open for the second try.
                                              podpowiedz = TekstPodpowiedzi(fk.ToolTip1)
                                              Assert.True(fk.Visible)
                                              fk.tx_symbol.Text = "DETAL"
                                              fk.bt_zapisz.PerformClick()
                                          End Sub)
                          f.tx_as_import_file.Text = PlikAS()
                          f.bt_Wczytaj_Plik_AS.PerformClick()
                          ' Exactly one message box is expected during this load.
                          Assert.StartsWith("Błąd konfiguracji danych", o.Komunikaty.Single())
                      End Using
                      Assert.Equal("Brak takiego kontrahenta", podpowiedz)
                      ' A fresh reader sees DETAL, so the symbol was written to the database, not
                      ' only kept in memory.
                      Assert.Equal("DETAL", New Konfiguracja_RALSAZA(f.Myconn.SqlConn, 0, Form1.ProgramNumer).VStr1)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Przegladaj_ZapamietujeKatalogiPlikow()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Dim plik = PlikAS()
                      Dim epp = Path.Combine(Path.GetTempPath(), "wynik.epp")
                      ' Cleared so the checks below can only pass if the browse buttons filled
                      ' them.
                      f.tx_as_import_file.Text = ""
                      f.tx_insert_eksport_file.Text = ""
                      ' Each browse button's file dialog goes to WybierzPlik, which types the path
                      ' and clicks Open or Save.
                      Using o As New Okna(Sub(d) WybierzPlik(d, plik))
                          f.bt_przegladaj_AS.PerformClick()
                      End Using
                      Using o As New Okna(Sub(d) WybierzPlik(d, epp))
                          f.bt_przegladaj_EPP.PerformClick()
                      End Using
                      Assert.Equal(plik, f.tx_as_import_file.Text)
                      Assert.Equal(epp, f.tx_insert_eksport_file.Text)
                      ' The directories of both chosen files must have been stored under AsPath
                      ' and EppPath.
                      Dim rej As New RegistryConfiguration(Form1.reg_proj, False)
                      Assert.Equal(Path.GetDirectoryName(plik), rej.ReadRegConfigKey("AsPath", ""))
                      Assert.Equal(Path.GetDirectoryName(epp), rej.ReadRegConfigKey("EppPath", ""))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_WszystkieRodzajeDokumentowZKontrahentamiPoNip()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Dim log = Wczytaj(f, PlikAS())
                      Assert.Contains("Import Dokumentów: SP", log)
                      Assert.Contains("Import Dokumentów: RK", log)
                      Assert.Contains("FS FV 2/2016 Błędna wartość DATA_WYSTAWIENIA", log)
                      ' Sorted kinds compared as a whole sequence: exactly eight rows, one per
                      ' kind. So the FS with the bad date (FV 2/2016) is not among them.
                      Dim rodzaje = f.Faktury.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("dok_Rodzaj"))).OrderBy(Function(r) r)
                      Assert.Equal({"FS", "FZ", "KFS", "KFZ", "KP", "KW", "PZ", "WZ"}, rodzaje)
                      Assert.Equal("DLUGA-NAZWA", Wiersz(f, "FV 1/2016")("kh_symbol"))
                      Assert.Equal("MEGA-ODB", Wiersz(f, "WZ 1/2016")("kh_symbol"))
                      Assert.Equal(125.5D, CDec(Wiersz(f, "PZ 1/2016")("dok_WartNetto")))
                      Assert.Equal(New Date(2016, 2, 10), Wiersz(f, "KFZ 1/2016")("dok_DataWystawKor"))
                      ' A bad cash position is left out alone; the next one keeps its date, and of the two
                      ' contractors with its NIP and neither type 0, the first is taken.
                      Assert.Contains("KP RK 1/2016 - 0 Błędna wartość Data", log)
                      Assert.DoesNotContain("RK 1/2016 - 2 Błędna", log)
                      Assert.Equal(New Date(2016, 2, 6), Wiersz(f, "RK 1/2016 - 2")("dok_DataWystaw"))
                      Assert.Equal("MEGA-DOST", Wiersz(f, "RK 1/2016 - 2")("kh_symbol"))
                      Assert.True(f.lb_wygeneruj.Visible)
                      ' The abort button is hidden again once the load has finished.
                      Assert.False(f.bt_PrzerwijImport.Visible)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_OdrzucaBrakPlikuIPlikSpozaEksportu()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Form1.konf.VStr1 = "DETAL"
                      f.lb_wygeneruj.Visible = False
                      f.tx_as_import_file.Text = ""
                      f.bt_Wczytaj_Plik_AS.PerformClick()
                      ' An empty path and a path to no file get the same tooltip.
                      Assert.Equal("Brak pliku AutoStacji", TekstPodpowiedzi(f.ToolTip1))
                      f.tx_as_import_file.Text = "/nie/ma/takiego.xml"
                      f.bt_Wczytaj_Plik_AS.PerformClick()
                      Assert.Equal("Brak pliku AutoStacji", TekstPodpowiedzi(f.ToolTip1))
                      Dim obcy = Path.GetTempFileName()
                      ' A readable XML file with another root element is refused by message box.
                      File.WriteAllText(obcy, "<INNY><DOKUMENTY/></INNY>")
                      Using o As New Okna()
                          Wczytaj(f, obcy)
                          Assert.StartsWith("Podany plik nie jest plikiem eksportu AutoStacji", o.Komunikaty.Single())
                      End Using
                      ' The test expects the table empty after a refused load, whatever an earlier
                      ' test loaded.
                      Assert.Equal(0, f.Faktury.Rows.Count)
                  End Sub)
    End Sub

    <Fact>
    Public Sub PrzerwijImport_ZatrzymujePrzedKolejnymDokumentem()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      ' The abort fires on the first tick the button is visible, so no document
                      ' remains loaded.
                      Dim log = Wczytaj(f, PlikAS(), przerwij:=True)
                      Assert.Contains("Przerwano", log)
                      Assert.Equal(0, f.Faktury.Rows.Count)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Zaznaczanie_WszystkieZadneIZOkresu()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Wczytaj(f, PlikAS())
                      ' The filter "zaznacz" keeps the rows whose zaznacz column is true.
                      Dim zaznaczone = Function() f.Faktury.Select("zaznacz").Length
                      Kliknij(f.lk_zaznacz)
                      Assert.Equal(f.Faktury.Rows.Count, zaznaczone())
                      Kliknij(f.lk_odznacz)
                      Assert.Equal(0, zaznaczone())
                      ' The period is the current month; only the invoice dated today falls in it.
                      Kliknij(f.lk_ZaznaczOkres)
                      Assert.Equal("FV 1/2016", f.Faktury.Select("zaznacz").Single()("dok_numer"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub PokazKategorie_ListaKopiaIPodglad()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Wczytaj(f, PlikAS())
                      f.bt_PokazKategorie.PerformClick()
                      ' With nothing selected, the list window does not open and only the tooltip
                      ' answers.
                      Assert.Contains("Brak dokumentów, może są nie zaznaczone", TekstPodpowiedzi(f.ToolTip1))
                      Kliknij(f.lk_zaznacz)
                      Dim wiersze As Integer, schowek As String = Nothing, podglad As Boolean
                      ' Not in a Using block: it is disposed before the asserts, so an exception
                      ' from the handler is rethrown first and Komunikaty is still read
                      ' afterwards.
                      Dim o As New Okna(Sub(k)
                                              ' The preview window opened from fm_kategorie's menu
                                              ' is a new window too. It reaches this handler and
                                              ' is closed at once.
                                              If TypeOf k Is PrintPreviewDialog Then
                                                  podglad = True
                                                  k.Close()
                                                  Return
                                              End If
                                              Dim fk = CType(k, fm_kategorie)
                                              wiersze = fk.dgv.Rows.Count
                                              fk.KopiujDoSchowkaToolStripMenuItem.PerformClick()
                                              ' Read on this STA thread, the same one that copied
                                              ' it.
                                              schowek = Clipboard.GetText()
                                              fk.PodgladWydrukuToolStripMenuItem.PerformClick()
                                              fk.bt_zamknij.PerformClick()
                                          End Sub)
                      f.bt_PokazKategorie.PerformClick()
                      o.Dispose()
                      ' One list row per category found among the selected documents of the test
                      ' file.
                      Assert.Equal(8, wiersze)
                      Assert.Contains("Sprzedaż paliwa", schowek)
                      ' With no printer on the machine the preview is refused with a message.
                      Assert.True(podglad Or o.Komunikaty.Exists(Function(k) k.StartsWith("Błąd drukowania")))
                  End Sub)
    End Sub

    <Fact>
    Public Sub GenerujEPP_ZapisujePlikIKategorie()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Wczytaj(f, PlikAS())
                      Dim epp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".epp")
                      f.tx_insert_eksport_file.Text = epp
                      f.bt_GenerujEPP.PerformClick()
                      Assert.Contains("może są nie zaznaczone", TekstPodpowiedzi(f.ToolTip1))
                      Kliknij(f.lk_zaznacz)
                      f.bt_GenerujEPP.PerformClick()
                      Dim tekst = File.ReadAllText(epp, Encoding.GetEncoding(1250))
                      ' The first line is read with the default encoding; "[INFO]" needs no code
                      ' page.
                      Assert.Equal({"[INFO]"}, File.ReadLines(epp).Take(1))
                      ' The second line gives the format version and the 1250 code page that the
                      ' file is written in.
                      Assert.StartsWith("""1.05.1"",0,1250,", File.ReadLines(epp, Encoding.GetEncoding(1250)).ElementAt(1))
                      Assert.Contains("""KONTRAHENCI""", tekst)
                      Assert.Contains("""FS"",1,0,", tekst)
                      Assert.Contains("""KP"",", tekst)
                      Assert.Contains("Przedsiębiorstwo", tekst)
                      Assert.False(f.lb_wygeneruj.Visible)
                      Dim kategorie As New DataTable
                      ' The generation also adds categories 501 and 508 to sl_Kategoria.
                      Assert.True(Wspolne_RALSAZA.sql_Select(f.Myconn.SqlConn, True, kategorie, "SELECT kat_Nazwa, kat_Podtytul FROM dbo.sl_Kategoria WHERE kat_Nazwa IN ('501','508')"))
                      Assert.Equal(2, kategorie.Rows.Count)
                      ' An existing file is overwritten only when the user says so.
                      File.WriteAllText(epp, "stary")
                      ' The overwrite question is answered No, so the old content must remain.
                      Using o As New Okna() With {.Odpowiedz = DialogResult.No}
                          f.bt_GenerujEPP.PerformClick()
                          Assert.Contains("Nadpisać ?", o.Komunikaty.Single())
                      End Using
                      Assert.Equal("stary", File.ReadAllText(epp))
                      ' Answered Yes, the file is generated again over the old content.
                      Using o As New Okna() With {.Odpowiedz = DialogResult.Yes}
                          f.bt_GenerujEPP.PerformClick()
                      End Using
                      Assert.StartsWith("[INFO]", File.ReadAllText(epp))
                      ' An empty output path is refused by tooltip before any file work.
                      f.tx_insert_eksport_file.Text = ""
                      f.bt_GenerujEPP.PerformClick()
                      Assert.Equal("Brak pliku", TekstPodpowiedzi(f.ToolTip1))
                  End Sub)
    End Sub

    <Fact>
    Public Sub GenerujEPP_KorektyNiosaDateINumerKorygowanego_KontrahentPelnaNazwe()
        NaWatkuUI(Sub()
                      Dim f = Uruchomiony()
                      Wczytaj(f, PlikAS())
                      Kliknij(f.lk_zaznacz)
                      Dim epp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".epp")
                      f.tx_insert_eksport_file.Text = epp
                      f.bt_GenerujEPP.PerformClick()
                      Dim linie = File.ReadAllLines(epp, Encoding.GetEncoding(1250))
                      ' A correction's line carries its own number, the corrected document's
                      ' number, and the correction date as year, month, day and six zeros for the
                      ' time. That date is the same one checked in the load test.
                      Assert.Contains(linie, Function(l) l.Contains("""KFZ 1/2016"",""FZ 7/2016"",20160210000000,"))
                      Assert.Contains(linie, Function(l) l.Contains("""KFV 1/2016"",""FV 9/2016"",20160120000000,"))
                      ' The Like pattern means one digit, a comma, then the quoted symbol; Single
                      ' demands exactly one such line.
                      Dim kh = linie.Single(Function(l) l Like "#,""DLUGA-NAZWA""*")
                      ' The contractor line holds the short name first, then the full name.
                      Assert.Contains(",""Przedsiębiorstwo Handlowo-Usługowe Długa"",""Przedsiębiorstwo Handlowo-Usługowe Długa Nazwa Spółka Jawna"",", kh)
                  End Sub)
    End Sub
End Class
