' Form1's window and handlers, the import log window LogImportu and the "O programie" box.
Imports System.Reflection
Imports System.Threading

Public Class OknoGlowneTests
    Implements IClassFixture(Of SerweryKlasy)

    ''' <summary>
    ''' Shared by all tests in the class: Wczytaj opens it on first use and reuses it afterwards.
    ''' </summary>
    Private Shared Polaczenie As Wspolne_RALSAZA.StructBazaSQL_NonCOM

    ''' <summary>The names of the methods joined to any event of c.</summary>
    Private Shared Function Obslugi(ByVal c As ComponentModel.Component) As List(Of String)
        ' Component keeps its handlers in the non-public Events list, keyed by objects held in
        ' static fields such as the ones Control declares.
        Dim lista = CType(GetType(ComponentModel.Component).GetProperty("Events", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(c), ComponentModel.EventHandlerList)
        Dim wynik As New List(Of String)
        Dim t = c.GetType()
        Do While t IsNot Nothing
            ' Event keys live in static Object fields declared on the control's own class or on
            ' its bases, so the loop walks up to Object, and DeclaredOnly visits each field once;
            ' Object fields that are not keys just find no delegate.
            For Each klucz In t.GetFields(BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly).Where(Function(p) p.FieldType Is GetType(Object))
                Dim d = lista(klucz.GetValue(Nothing))
                ' Only the method names are kept, so Handles clauses on Form1 show up as, for
                ' example, "bt_GenerujEPP_Click".
                If d IsNot Nothing Then wynik.AddRange(d.GetInvocationList().Select(Function(x) x.Method.Name))
            Next
            t = t.BaseType
        Loop
        Return wynik
    End Function

    Private Shared Function PlikAS(ByVal dokumenty As String) As String
        ' A GUID in the name keeps files from separate calls or runs from overwriting one another.
        Dim plik = Path.Combine(Path.GetTempPath(), "as_" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(plik, "<?xml version=""1.0"" encoding=""utf-8""?><AUTOSTACJA><LISTA_DOKUMENTOW><DOKUMENTY TYP=""SP"">" & dokumenty & "</DOKUMENTY></LISTA_DOKUMENTOW></AUTOSTACJA>")
        Return plik
    End Function

    ''' <summary>A sales invoice; without an ID the load logs it as faulty and skips it.</summary>
    Private Shared Function Faktura(ByVal numer As String, ByVal id As String) As String
        ' With id Nothing the ID attribute is left out, so Faktura("N1", Nothing) starts <DOKUMENT
        ' RODZAJ="FVAT" NUMER="N1">.
        Return "<DOKUMENT RODZAJ=""FVAT"" NUMER=""" & numer & """" & If(id Is Nothing, "", " ID=""" & id & """") & ">" &
            "<DATA_WYSTAWIENIA>2016-02-10</DATA_WYSTAWIENIA><DATA_SPRZEDAZY>2016-02-10</DATA_SPRZEDAZY><TERMIN_PLATNOSCI>2016-02-24</TERMIN_PLATNOSCI>" &
            "<FORMA_PLATNOSCI>Gotówka</FORMA_PLATNOSCI><KONTRAHENT ID=""7""><NAZWA>Hurtex</NAZWA><ADRES>00-001 Warszawa;ul. Długa 1</ADRES><NIP></NIP></KONTRAHENT>" &
            "<SZABLON DOC_ID=""3"" NAZWA=""Sprzedaż""/>" &
            "<POZYCJA><WARTOSC_NETTO>100.00</WARTOSC_NETTO><WARTOSC_BRUTTO>123.00</WARTOSC_BRUTTO><WARTOSC_KOSZT>80.00</WARTOSC_KOSZT><SP_UE>0</SP_UE><OPOD_POZA_PL>0</OPOD_POZA_PL><STAWKA_VAT>H</STAWKA_VAT></POZYCJA>" &
            "<VAT_SALDO><STAWKA KOD=""H""><NETTO>100.00</NETTO><BRUTTO>123.00</BRUTTO><PODATEK>23.00</PODATEK></STAWKA></VAT_SALDO></DOKUMENT>"
    End Function

    ''' <summary>
    ''' Loads plik with a new Form1 joined to the demo database as WyborBazy leaves it (its start
    ''' sequence is not run, so Form1 is not shown and the click is raised as PerformClick raises it).
    ''' A watcher thread hands the load's log window, made on the BackgroundWorker's thread, to
    ''' naOkno on that window's thread, waits for its close button and closes it with that button.
    ''' Returns Form1 and the log read then; Form1.konf is restored.
    ''' </summary>
    Private Shared Function Wczytaj(ByVal plik As String, ByRef log As String, Optional ByVal naOkno As Action(Of LogImportu) = Nothing) As Form1
        If Polaczenie.SqlConn Is Nothing Then Polaczenie = Polacz(UruchomSerwer())
        ' Form1.konf is shared, so it is saved here and put back in Finally even when the load
        ' throws.
        Dim konf = Form1.konf
        Dim f As New Form1
        Try
            f.Myconn = Polaczenie
            Form1.konf = New Konfiguracja_RALSAZA(f.Myconn.SqlConn, 0, Form1.ProgramNumer)
            Form1.konf.VStr1 = "DETAL"
            Dim odczyt As String = Nothing
            ' Only a log window other than the one Form1 held before the click counts as made by
            ' this load.
            Dim poprzednie = f.ffm
            Dim obserwator As New Thread(
                Sub()
                    ' A 60-second limit keeps a load that never finishes from blocking the test
                    ' for ever.
                    Dim koniec = Date.Now.AddSeconds(60)
                    Dim okno As LogImportu = Nothing
                    Do While Date.Now < koniec
                        Thread.Sleep(50)
                        If okno Is Nothing Then
                            Dim o = f.ffm
                            If o Is Nothing OrElse o Is poprzednie Then Continue Do
                            okno = o
                            ' Invoke is used for the window because it belongs to the thread that
                            ' created it, not to the watcher.
                            If naOkno IsNot Nothing Then okno.Invoke(Sub() naOkno(okno))
                        End If
                        ' The close button turning visible is taken as the sign that the load has
                        ' finished writing the log.
                        If CBool(okno.Invoke(Function() okno.bt_zamknij.Visible)) Then
                            ' The log is read before the close button is pressed, while the window
                            ' still holds it.
                            odczyt = CStr(okno.Invoke(Function() okno.tx_log.Text))
                            okno.Invoke(Sub() okno.bt_zamknij.PerformClick())
                            Exit Do
                        End If
                    Loop
                    ' On timeout the window is closed anyway; log stays Nothing, which the
                    ' caller's NotNull check reports.
                    If odczyt Is Nothing AndAlso okno IsNot Nothing Then okno.Invoke(Sub() okno.Close())
                End Sub)
            ' A background thread cannot keep the test process alive if it is still polling when
            ' the run ends.
            obserwator.IsBackground = True
            obserwator.Start()
            f.tx_as_import_file.Text = plik
            ' Button.PerformClick raises Click only when the button can be selected, which it
            ' cannot be on a form never shown, so OnClick is called directly.
            GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.bt_Wczytaj_Plik_AS, {EventArgs.Empty})
            ' The work goes on in a BackgroundWorker after the click handler returns, so Join is
            ' what waits for the load to end and the log to be read.
            obserwator.Join()
            log = odczyt
        Finally
            Form1.konf = konf
        End Try
        Return f
    End Function

    <Fact>
    Public Sub Form1_MaKontrolkiIPodpieteObslugi()
        Dim f As New Form1
        For Each o As Object In {f.ToolTip1, f.StatusStrip1, f.MenuStrip1, f.ProgramToolStripMenuItem, f.KonfiguracjaToolStripMenuItem, f.ToolStripSeparator1,
                                 f.WyjścieToolStripMenuItem, f.PomocToolStripMenuItem, f.OProgramieToolStripMenuItem, f.lk_ZaznaczOkres, f.bt_PrzerwijImport,
                                 f.bt_GenerujEPP, f.lb_wygeneruj, f.lk_odznacz, f.lk_zaznacz, f.bt_Wczytaj_Plik_AS, f.dgv2, f.Label6, f.Label9, f.bt_przegladaj_AS,
                                 f.tx_as_import_file, f.bt_PokazKategorie, f.lb_status, f.pg1, f.Label1, f.tx_insert_eksport_file, f.bt_przegladaj_EPP,
                                 f.lk_WybierzOkres, f.pnl_Okres, f.mnu_WyborOkres, f.Label2, f.lb_demo}
            Assert.NotNull(o)
            ' Find searches nested controls too, and Single with Same proves that the name is
            ' unique and belongs to this very instance; a ContextMenuStrip is skipped because it
            ' is not in the Controls tree.
            If TypeOf o Is Control AndAlso Not TypeOf o Is ContextMenuStrip Then Assert.Same(o, f.Controls.Find(CType(o, Control).Name, True).Single())
            ' Tool strip items are not controls, so having an Owner is what shows that each one
            ' was added to a strip.
            If TypeOf o Is ToolStripItem Then Assert.NotNull(CType(o, ToolStripItem).Owner)
        Next
        ' Each key is the handler expected among the methods joined to the component that is its
        ' value.
        Dim pary As New Dictionary(Of String, ComponentModel.Component) From {
            {"KonfiguracjaToolStripMenuItem_Click", f.KonfiguracjaToolStripMenuItem},
            {"WyjścieToolStripMenuItem_Click", f.WyjścieToolStripMenuItem},
            {"OProgramieToolStripMenuItem_Click", f.OProgramieToolStripMenuItem},
            {"bt_Wczytaj_Plik_AS_Click", f.bt_Wczytaj_Plik_AS},
            {"bt_PokazKategorie_Click", f.bt_PokazKategorie},
            {"bt_przegladaj_AS_Click", f.bt_przegladaj_AS},
            {"lk_ZaznaczOkres_LinkClicked", f.lk_ZaznaczOkres},
            {"lk_zaznacz_LinkClicked", f.lk_zaznacz},
            {"lk_odznacz_LinkClicked", f.lk_odznacz},
            {"bt_PrzerwijImport_Click", f.bt_PrzerwijImport},
            {"bt_GenerujEPP_Click", f.bt_GenerujEPP},
            {"bt_przegladaj_EPP_Click", f.bt_przegladaj_EPP}}
        For Each p In pary
            Assert.Contains(p.Key, Obslugi(p.Value))
        Next
    End Sub

    <Fact>
    Public Sub OProgramie_PokazujeNazweIWersjeIZamykaSieNaOK()
        Dim f As New Form1
        Dim okno As fm_about = Nothing
        Dim teksty As New List(Of String)
        Using o As New Okna(Sub(x)
                                okno = CType(x, fm_about)
                                ' Only the texts of the box's direct controls are collected before
                                ' OK is pressed.
                                teksty.AddRange(okno.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                                okno.bt_ok.PerformClick()
                            End Sub)
            f.OProgramieToolStripMenuItem.PerformClick()
        End Using
        Assert.NotNull(okno)
        Assert.Contains(Form1.reg_proj, teksty)
        Assert.Contains(teksty, Function(t) t.Contains(Form1.reg_proj_Wersja))
        Assert.DoesNotContain(teksty, Function(t) t.StartsWith("Wersja demonstracyjna"))
        ' IsDisposed checks that OK disposed the box rather than merely hiding it.
        Assert.True(okno.IsDisposed)
    End Sub

    <Fact>
    Public Sub PrzerwanieZOknaLogu_ZatrzymujeWczytaniePrzedNastepnymDokumentem()
        ' 300 invoices without an ID are each logged as faulty and skipped, so nothing is imported
        ' and the log grows one document at a time.
        Dim dokumenty = String.Concat(Enumerable.Range(1, 300).Select(Function(i) Faktura("N" & i, Nothing)))
        Dim wPrzerwaniu As Integer = -1
        Dim log As String = Nothing
        ' The abort is clicked while the load waits on a document's log line, so that document is
        ' the last one.
        Wczytaj(PlikAS(dokumenty), log,
            Sub(okno)
                ' The handler is added through naOkno, which runs on the window's own thread, so
                ' it fires as each log line is written.
                AddHandler okno.tx_log.TextChanged,
                    Sub(s, e)
                        ' wPrzerwaniu < 0 makes the abort be clicked only once, at the first text
                        ' that mentions a document.
                        If wPrzerwaniu < 0 AndAlso okno.tx_log.Text.Contains("Dokument:") Then
                            ' Split gives one more part than there are matches, so "a Dokument: b
                            ' Dokument: c" gives 3 parts and 2 documents.
                            wPrzerwaniu = Split(okno.tx_log.Text, "Dokument:").Length - 1
                            okno.bt_PrzerwijImport.PerformClick()
                        End If
                    End Sub
            End Sub)
        Assert.NotNull(log)
        ' A count below 300 shows that the abort came before the last document was reached.
        Assert.InRange(wPrzerwaniu, 1, 299)
        ' The same count in the final log shows that no further document was handled after the
        ' abort.
        Assert.Equal(wPrzerwaniu, Split(log, "Dokument:").Length - 1)
        Assert.EndsWith("Przerwano !!!!" & vbCrLf, log)
        Assert.DoesNotContain("Zaimportowano...", log)
    End Sub
End Class
