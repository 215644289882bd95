Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Reflection

''' <summary>GT_WyborDaty's menu and its two dialogs.</summary>
Public Class WyborDatyOkresyTests
    ''' <summary>
    ''' Each test gets its own form, link, menu and GT_WyborDaty, because xUnit creates a new
    ''' instance per test.
    ''' </summary>
    Private ReadOnly Okno As New Form
    Private ReadOnly Lnk As New LinkLabel
    Private ReadOnly Mnu As New ContextMenuStrip
    Private ReadOnly Wybor As New GT_WyborDaty

    ''' <summary>
    ''' Init attaches the link and menu and starts on the current month. The cancel test relies on
    ''' MnuBiezMc being checked afterwards.
    ''' </summary>
    Public Sub New()
        Okno.Controls.Add(Lnk)
        ' As Form1_Shown starts it.
        Assert.True(Wybor.Init(Lnk, Mnu, enumWyborDatyOkresy.BiezacyMiesiac))
    End Sub

    ''' <summary>
    ''' Menu items are looked up by their Name in Mnu.Items.
    ''' </summary>
    Private Function Pozycja(ByVal nazwa As String) As ToolStripMenuItem
        Return CType(Mnu.Items(nazwa), ToolStripMenuItem)
    End Function

    ''' <summary>
    ''' Each item's expected range is computed here from Today. The click must give the same DataOd
    ''' and DataDo, check the item, and set the link to the item's text plus " ▼".
    ''' </summary>
    <Theory>
    <InlineData("MnuBiezDzien")>
    <InlineData("MnuBiezTyg")>
    <InlineData("MnuBiezMc")>
    <InlineData("MnuBiezKw")>
    <InlineData("MnuBiezRok")>
    <InlineData("MnuOst7dni")>
    <InlineData("MnuOst30dni")>
    <InlineData("MnuNieokreslony")>
    Public Sub PozycjaMenu_DajeSwojOkres(ByVal nazwa As String)
        Dim d As Date = Today, od As Date, do_ As Date
        Select Case nazwa
            Case "MnuBiezDzien" : od = d : do_ = d
            Case "MnuBiezTyg"
                od = d
                ' The week starts on the current culture's first day of the week: the loop walks
                ' back to it, and the week ends 6 days later.
                Do While od.DayOfWeek <> Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek
                    od = od.AddDays(-1)
                Loop
                do_ = od.AddDays(6)
            Case "MnuBiezMc" : od = New Date(d.Year, d.Month, 1) : do_ = New Date(d.Year, d.Month, Date.DaysInMonth(d.Year, d.Month))
            Case "MnuBiezKw"
                ' The table maps each month to its quarter's first month. For example, May (index
                ' 4) gives April, so the range is 1 April to 30 June.
                Dim m As Integer = {1, 1, 1, 4, 4, 4, 7, 7, 7, 10, 10, 10}(d.Month - 1)
                od = New Date(d.Year, m, 1) : do_ = New Date(d.Year, m + 2, Date.DaysInMonth(d.Year, m + 2))
            Case "MnuBiezRok" : od = New Date(d.Year, 1, 1) : do_ = New Date(d.Year, 12, 31)
            ' The last 7 or 30 days start 7 or 30 days before today and include today.
            Case "MnuOst7dni" : od = d.AddDays(-7) : do_ = d
            Case "MnuOst30dni" : od = d.AddDays(-30) : do_ = d
            ' Only the unbounded item uses 1900-01-01 to 2099-12-31, and only it sets DataDowolna.
            Case Else : od = New Date(1900, 1, 1) : do_ = New Date(2099, 12, 31)
        End Select
        Pozycja(nazwa).PerformClick()
        Assert.Equal(od, Wybor.DataOd)
        Assert.Equal(do_, Wybor.DataDo)
        Assert.Equal(nazwa = "MnuNieokreslony", Wybor.DataDowolna)
        Assert.True(Pozycja(nazwa).Checked)
        Assert.Equal(Pozycja(nazwa).Text & " ▼", Lnk.Text)
    End Sub

    <Fact>
    Public Sub DowolnyMiesiac_DajeCalyMiesiac()
        ' The callback gets the dialog the menu item opens, fills it in and presses OK. Index 1 is
        ' February, so the range ends on the 29th of leap year 2024.
        Using New Okna(Sub(f)
                           Dim fm = CType(f, fm_FormFiltrDowolnyMiesiacRok)
                           fm.cb_miesiac.SelectedIndex = 1
                           fm.nm_rok.Value = 2024
                           fm.bt_ok.PerformClick()
                       End Sub)
            Pozycja("MnuDownMc").PerformClick()
        End Using
        Assert.Equal(New Date(2024, 2, 1), Wybor.DataOd)
        Assert.Equal(New Date(2024, 2, 29), Wybor.DataDo)
        Assert.Equal("luty 2024 ▼", Lnk.Text)
    End Sub

    <Fact>
    Public Sub DowolnyRok_DajeCalyRok()
        Using New Okna(Sub(f)
                           Dim fm = CType(f, fm_FormFiltrDowolnyMiesiacRok)
                           ' The year dialog reuses the month-and-year form with the month list
                           ' hidden.
                           Assert.False(fm.cb_miesiac.Visible)
                           fm.nm_rok.Value = 2026
                           fm.bt_ok.PerformClick()
                       End Sub)
            Pozycja("MnuDownRok").PerformClick()
        End Using
        Assert.Equal(New Date(2026, 1, 1), Wybor.DataOd)
        Assert.Equal(New Date(2026, 12, 31), Wybor.DataDo)
        Assert.Equal("rok 2026 ▼", Lnk.Text)
    End Sub

    <Fact>
    Public Sub DowolnyOkres_DajeTeDaty()
        Using New Okna(Sub(f)
                           Dim fm = CType(f, fm_FormFiltrDowolnyOkres)
                           fm.dt_od.Value = New Date(2026, 12, 1)
                           fm.dt_do.Value = New Date(2026, 12, 15)
                           fm.bt_ok.PerformClick()
                       End Sub)
            Pozycja("MnuDownOkres").PerformClick()
        End Using
        Assert.Equal(New Date(2026, 12, 1), Wybor.DataOd)
        Assert.Equal(New Date(2026, 12, 15), Wybor.DataDo)
        ' The link text for a custom range is the two dates in dt2str's default format, joined
        ' with " - ".
        Assert.Equal(Wspolne_RALSAZA.dt2str(New Date(2026, 12, 1)) & " - " & Wspolne_RALSAZA.dt2str(New Date(2026, 12, 15)) & " ▼", Lnk.Text)
    End Sub

    <Theory>
    <InlineData("MnuDownMc")>
    <InlineData("MnuDownRok")>
    <InlineData("MnuDownOkres")>
    Public Sub Anuluj_ZostawiaOkres(ByVal nazwa As String)
        ' The state is saved before the click. Cancel (bt_anuluj, found by name) must leave the
        ' dates, the link text and the checked item unchanged.
        Dim od = Wybor.DataOd, do_ = Wybor.DataDo, tekst = Lnk.Text
        Using New Okna(Sub(f) CType(f.Controls("bt_anuluj"), Button).PerformClick())
            Pozycja(nazwa).PerformClick()
        End Using
        Assert.Equal(od, Wybor.DataOd)
        Assert.Equal(do_, Wybor.DataDo)
        Assert.Equal(tekst, Lnk.Text)
        Assert.True(Pozycja("MnuBiezMc").Checked)
    End Sub
End Class

''' <summary>RegistryConfiguration under a test program's own key.</summary>
Public Class RegistryConfigurationTests
    Implements IDisposable
    ''' <summary>
    ''' A GUID makes each test instance's key unique. Dispose removes that key, and its False
    ''' argument means no error if the key was never created.
    ''' </summary>
    Private ReadOnly Program As String = "KonwerterASInsertGT.Tests " & Guid.NewGuid().ToString("N")

    <Fact>
    Public Sub ZapisanyFolder_CzytaNowyObiektTegoProgramu()
        Dim r As New RegistryConfiguration(Program, False)
        r.WriteRegConfigKey("AsPath", "/home/user/AutoStacja")
        r.WriteRegConfigKey("EppPath", "")
        ' A second object reads what the first wrote, so the values come from the registry and not
        ' from the first object.
        Dim r2 As New RegistryConfiguration(Program, False)
        Assert.Equal("/home/user/AutoStacja", r2.ReadRegConfigKey("AsPath", ""))
        ' WyborBazy creates the values empty so that they count as present from then on.
        Assert.True(r2.CheckRegKey("EppPath"))
    End Sub

    <Fact>
    Public Sub BrakWartosci_DajeDomyslna()
        Dim r As New RegistryConfiguration(Program, False)
        ' A fresh key has no AsPath, and writing a different value does not create it.
        Assert.False(r.CheckRegKey("AsPath"))
        Assert.Equal("domyślna", r.ReadRegConfigKey("AsPath", "domyślna"))
        r.WriteRegConfigKey("EppPath", "/tmp")
        Assert.False(r.CheckRegKey("AsPath"))
        Assert.Equal("domyślna", r.ReadRegConfigKey("AsPath", "domyślna"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & Program, False)
    End Sub
End Class

''' <summary>DataGridPrinter on the category grid as bt_PokazKategorie and fm_kategorie set it up.</summary>
Public Class DataGridPrinterTests
    Private ReadOnly Okno As New Form
    ''' <summary>
    ''' Without the new-row line and row headers, only the data rows and the two columns are
    ''' printed.
    ''' </summary>
    Private ReadOnly Dgv As New DataGridView With {.AllowUserToAddRows = False, .RowHeadersVisible = False}

    ''' <summary>
    ''' The arguments come in pairs of id and name, hence step 2. Sorting by ID ascending puts 1
    ''' before 3 in the printed output.
    ''' </summary>
    Private Function Drukarka(ByVal ParamArray kategorie() As Object) As DataGridPrinter
        Dim t As New DataTable
        t.Columns.Add("ID", GetType(Integer))
        t.Columns.Add("Nazwa", GetType(String))
        For i = 0 To kategorie.Length - 1 Step 2
            t.Rows.Add(kategorie(i), kategorie(i + 1))
        Next
        Okno.Controls.Add(Dgv)
        Dgv.DataSource = t
        Dgv.Columns("Nazwa").HeaderText = "Nazwa schematu"
        Dgv.Columns("Nazwa").Width = 350
        Dgv.Columns("ID").HeaderText = "Kategoria"
        Dgv.Columns("ID").Width = 250
        Dgv.Sort(Dgv.Columns("ID"), System.ComponentModel.ListSortDirection.Ascending)
        Return New DataGridPrinter(Dgv) With {.ShowTitle = True, .ShowPageNumbers = True, .CenterOnPage = True, .Title = "Kategorie w pliku eksportu AutoStacji"}
    End Function

    ''' <summary>
    ''' Runs the document's pages for a preview as PrintDocument.Print does, on a Letter page with inch
    ''' margins drawn into a bitmap: Mono's Print refuses to run, the preview too, without a printer.
    ''' </summary>
    Private Function Strony(ByVal p As DataGridPrinter) As Integer
        ' OnBeginPrint and OnPrintPage are called through reflection with a fresh
        ' PrintPageEventArgs per page: 650 x 900 margin bounds inside an 850 x 1100 page. The loop
        ' counts pages until HasMorePages stays False.
        Dim doc = p.UtworzDokument()
        doc.PrintController = New PreviewPrintController()
        Dim f = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(PrintDocument).GetMethod("OnBeginPrint", f).Invoke(doc, {New PrintEventArgs()})
        Dim n As Integer = 0
        Using b As New Bitmap(850, 1100), g = Graphics.FromImage(b)
            Dim e As PrintPageEventArgs
            Do
                e = New PrintPageEventArgs(g, New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), New PageSettings())
                GetType(PrintDocument).GetMethod("OnPrintPage", f).Invoke(doc, {e})
                n += 1
            Loop While e.HasMorePages
        End Using
        Return n
    End Function

    <Fact>
    Public Sub DwieKategorie_JednaStronaZTytulemNaglowkamiIWierszami()
        Dim p = Drukarka(3, "Sprzedaż paliw", 1, "Myjnia")
        Assert.Equal(1, Strony(p))
        ' Narysowane lists the drawn strings in order: title, headers in display order, rows
        ' sorted by ID, then the page number.
        Assert.Equal({"Kategorie w pliku eksportu AutoStacji", "Kategoria", "Nazwa schematu", "1", "Myjnia", "3", "Sprzedaż paliw", "Strona 1"}, p.Narysowane)
    End Sub

    <Fact>
    Public Sub DlugaLista_DwieStrony()
        ' 70 rows overflow one page, giving two pages; the header repeats once per page and each
        ' row is drawn exactly once.
        Dim k As New List(Of Object)
        For i = 1 To 70
            k.AddRange({i, "Schemat " & i})
        Next
        Dim p = Drukarka(k.ToArray())
        Assert.Equal(2, Strony(p))
        Assert.Equal(2, p.Narysowane.Where(Function(s) s = "Kategoria").Count())
        Assert.Contains("Strona 2", p.Narysowane)
        For i = 1 To 70
            Assert.Single(p.Narysowane, "Schemat " & i)
        Next
    End Sub

    <Fact>
    Public Sub BezDrukarki_BladZamiastWydruku()
        ' Where a printer is installed (cups-pdf) this would really print, so it checks only without one.
        If PrinterSettings.InstalledPrinters.Count > 0 Then Return
        ' Preview and printer both report a message containing "Błąd drukowania" instead of
        ' throwing, one message per call.
        Dim p = Drukarka(1, "Myjnia")
        Using o As New Okna()
            p.Print(PrintAction.PrintToPreview)
            p.Print(PrintAction.PrintToPrinter)
            Assert.Equal(2, o.Komunikaty.Count)
            Assert.All(o.Komunikaty, Sub(t) Assert.Contains("Błąd drukowania", t))
        End Using
    End Sub
End Class
