' Main window of a converter that loads a source XML file of documents into in-memory DataTables,
' from which an EPP file is later generated. The load handler checks the configuration and the
' input path, clears the data tables, and starts a background worker that opens the log window. It
' waits for that window, runs the import on the UI thread, and then waits until the worker flag
' drops. Shared fields hold configuration, licence state and lookup tables that other forms can
' reach. The category view and the file browser work from the loaded Faktury table and from a
' folder stored in the registry.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Konwerter_AS_Insert_GT

    Public Const reg_proj As String = "Konwerter AutoStacja->Insert GT"
    Public Const Reg_Proj_XML As String = "KonwerterASInsGT"  'klucz programu w pliku XML
    Public Shared reg_proj_Wersja As String = "1.2 28.02.2016"
    Public Shared oknip As String = "111-11-11-111"   'NIP firmy do Licencji 
    Public Shared licnazwa As String = "Wersja Demonstracyjna"   'Nazwa firmy do Licencji
    Public Shared WersjaDoPisania As Boolean = False  'Patrz FUNKCJA formularz WarunkiStartowe()

    Public Shared demo As Boolean = False    'Czy wersja demo ??
    Public Shared demodata As Date = "2012/12/31"   'Data końcowa 
    Public Shared Licencja_Numer As Integer = 0   'Patrz FUNKCJA formularz WarunkiStartowe()
    Public Shared WersjaUprawenien As Integer = 100 'Sprawdzana w View_TowaryPoz, teraz mamy MyConn bez hasl z userem ktory nie ma uprawnien.Default 100
    Public Shared Data_Waznosci_Hasla As Date      'Po przekotwersowaniu na string format yyyy-MM-dd
    Public Shared Liczba_Stanowisk As Integer       'Patrz FUNKCJA formularz WarunkiStartowe()
    Public Shared ProgramNumer As Byte = 29
    Public Shared SerwisInsert As Boolean = False           'Uzywane przy serwisie czesc programow obejscie pewnych zabezpieczen
    Public Shared Haslo_Serwis As String                    'Zmienne do serwisu
    Public Shared Master_Haslo_Serwis As String
    Public Shared Login_Serwis As String = ""               'Zmienna obejscia o uzywaniu createobject normalnego

    'Zmienne KRAJOWE - zaladowane globalnie
    Public Shared miasta As New DataTable
    ''' <summary>
    ''' Shared fields exist once for the whole program, so every form that reads them sees the same
    ''' tables.
    ''' </summary>
    Public Shared wojew As New DataTable
    Public Shared waluta As New DataTable
    ''' <summary>
    ''' In Visual Basic, "As New" in a multi-name declaration gives each name its own DataTable, so
    ''' wynik and razem are separate tables.
    ''' </summary>
    Public Shared wynik, razem As New DataTable

    'Konfiguracja programu - domyslne ustawienia
    ' Deklaracja użytych zmiennych
    Public dto, dtd As Date
    Public fsDok_Id As Integer = 0
    Public PrgInit As Boolean = False 'Program niezainicjowany
    ''' <summary>
    ''' The load handler sets this to False before each import, and the abort button is visible only
    ''' while that import runs.
    ''' </summary>
    Public PrzerwijImport As Boolean
    ''' <summary>
    ''' The browse handler reads and writes the "AsPath" value through this object, so it must be
    ''' assigned before the user can browse. The write after a successful pick is outside any Try
    ''' block.
    ''' </summary>
    Public RegPath As RegistryConfiguration
    ''' <summary>
    ''' An upper bound of 0 gives a one-element array, so pmk1 holds exactly one DataColumn.
    ''' </summary>
    Public pmk1(0) As DataColumn
    Public column1 As DataColumn
    ''' <summary>
    ''' VStr1 must hold a non-blank value before a load starts. Otherwise the load handler opens the
    ''' configuration dialog and stops.
    ''' </summary>
    Public Shared konf As Konfiguracja_RALSAZA  'Konfiguracja programu
    ''' <summary>
    ''' ListaKategorii reads the columns zaznacz, szablon_id and szablon_nazwa from these rows. The
    ''' load handler uses the row count to decide whether to show lb_wygeneruj.
    ''' </summary>
    Friend Faktury As New DataTable
    Friend FakturyPoz As New DataTable
    Friend Firmy As New DataTable
    Friend DTKategorieRew As New DataTable       'schemat rewizorow
    Friend DTStawkiVAT As New DataTable
    Public DateImportMin, DateImportMax As Date
    Public OkresZaznacz As New GT_WyborDaty
    Public Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM  'Connect ADO.NET  

    ' Używane typy dokumentów insert + dokumenty w autostacji
    ' +-----------+-------------------+----------------------+
    ' | Rodz.Dok. | Opis              | Macierzysty dokument |
    ' +-----------+-------------------+----------------------+
    ' | FS        | Faktura sprzedaży |                      |
    ' | FSK       | Korekta Faktury   | FS                   |
    ' | RO        | Rezerwacja odbio  |                      |
    ' | RS        | Rezerwacja Sprze  |                      |
    ' | PS        | Paragon           |                      |
    ' | PSK       | Korekta Paragonu  | PS                   |
    ' | WZ        | Wydanie Zewn.     |                      |
    ' | WZK       | Korekta  WZ       | WZ                   |
    ' | ZK        | Zamówienie od kl. |                      |
    ' | ZO        | Zam na zak        | ZK                   |
    ' | FZ        | Faktura zakupu    |                      |
    ' | PZ        | Przyjęcie zew.    |                      |
    ' +-----------+-------------------+----------------------+
    '                                  

    'Konwersja stawki UE ze stawki Insert GT na VAT KOD dla Autostacji
    'W VatAS muszą być zapisane wartości zgodnie z definicja programu AutoStacja
    ' A - %22
    ' B - %7
    ' C - %0
    ' D - %12
    ' E - %3
    ' Z - %ZW
    ' N - %NPO
    ' H - %23
    ' J - %8
    ' I - %5
    ' U - UE
    Public VatASKod() As Char = {"A", "B", "C", "D", "E", _
        "Z", "N", "H", "J", "I", "U"}
    ''' <summary>
    ''' The three VAT arrays are parallel, with 11 entries each, and the same index links a code, a
    ''' rate and an EPP code. For example, index 7 gives "H", 23 and "23". The negative rates -1, -4
    ''' and -3 mark the non-numeric categories, matching "zw", "npo" and "ue" at the same positions.
    ''' </summary>
    Public VatAsStawka() As Decimal = {22, 7, 0, 12, 3, _
        -1, -4, 23, 8, 5, -3}  '22.0 kod AS powinien być 22,00

    ''' <summary>
    ''' Any change here must keep the same order and length as VatASKod and VatAsStawka, because
    ''' lookups match them only by index.
    ''' </summary>
    Public VatEppKod() As String = {"22", "7", "0", "12", "3", _
        "zw", "npo", "23", "8", "5", "ue"}  'kody używane w pliku (EPP) - rewizor


    ' Pliki XML z Autostacji
    Public LogImportStr As String

    ''' <summary>
    ''' The load handler creates a fresh worker for each load, with cancellation enabled.
    ''' </summary>
    Public WithEvents bgwLogImport As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' The load handler sets this to True before starting the worker. It then loops until the flag
    ''' becomes False, and nothing in that handler clears it.
    ''' </summary>
    Public bgwLogImport_work As Boolean = False  'Tyle ile zajmie czas procedury a nie ciągle
    ''' <summary>
    ''' The load handler sets this to Nothing before starting the worker, then busy-waits until it
    ''' is non-Nothing again. This ensures the import writes to the new log window, not to one left
    ''' over from an earlier run.
    ''' </summary>
    Public ffm As New LogImportu
    Public pll As String = "WIN"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ProgramToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KonfiguracjaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents WyjścieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PomocToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OProgramieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lk_ZaznaczOkres As System.Windows.Forms.LinkLabel
    Friend WithEvents bt_PrzerwijImport As System.Windows.Forms.Button
    Friend WithEvents bt_GenerujEPP As System.Windows.Forms.Button
    Friend WithEvents lb_wygeneruj As System.Windows.Forms.Label
    Friend WithEvents lk_odznacz As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_zaznacz As System.Windows.Forms.LinkLabel
    Friend WithEvents bt_Wczytaj_Plik_AS As System.Windows.Forms.Button
    Friend WithEvents dgv2 As System.Windows.Forms.DataGridView
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents bt_przegladaj_AS As System.Windows.Forms.Button
    Friend WithEvents tx_as_import_file As System.Windows.Forms.TextBox
    Friend WithEvents bt_PokazKategorie As System.Windows.Forms.Button
    Friend WithEvents lb_status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pg1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tx_insert_eksport_file As System.Windows.Forms.TextBox
    Friend WithEvents bt_przegladaj_EPP As System.Windows.Forms.Button
    Friend WithEvents lk_WybierzOkres As System.Windows.Forms.LinkLabel
    Friend WithEvents pnl_Okres As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents mnu_WyborOkres As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lb_demo As System.Windows.Forms.Label

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows the configuration modally. The load handler also calls it directly with Nothing
    ''' arguments when the customer symbol is missing.
    ''' </summary>
    Private Sub KonfiguracjaToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles KonfiguracjaToolStripMenuItem.Click
        Dim fm1 As New fm_konfiguracja
        fm1.ShowDialog() : fm1.Close() : fm1.Dispose()
    End Sub

    ''' <summary>
    ''' SQL is closed first because End stops the process at once, without raising the form closing
    ''' events.
    ''' </summary>
    Private Sub WyjścieToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles WyjścieToolStripMenuItem.Click
        ZamknijSQL() : End
    End Sub

    Private Sub OProgramieToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OProgramieToolStripMenuItem.Click
        Dim fm As New fm_about
        fm.init(False)
        fm.Close() : fm.Dispose()
    End Sub


    Private Sub bt_Wczytaj_Plik_AS_Click(sender As System.Object, e As System.EventArgs) Handles bt_Wczytaj_Plik_AS.Click
        ' lb_wygeneruj becomes visible after a load that yields invoices. So a visible label means
        ' earlier data has not been exported yet, and No is the default answer.
        If lb_wygeneruj.Visible Then If MsgBox("Nie są wygenerowane dane do Rewizora !!! Kontynuować ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.No Then Exit Sub

        If String.IsNullOrEmpty(konf.VStr1.Trim()) Then
            Wspolne_RALSAZA.blad("Błąd konfiguracji danych. Ustaw w konfiguracji (Menu PROGRAM->Konfiguracja) Symbol kontrahenta detalicznego" & vbCrLf & vbCrLf & _
            "Wszystkie faktury detaliczne wystawione w Autostacji zostaną skonwertowane na tego kontrahenta w Insert GT. Jeśli takiego kontrahenta nie ma w Insert GT, należy stworzyć kontrahenta detalicznego i w konfiguracji podać jego symbol" & vbCrLf & vbCrLf & _
            "Wywołana zostanie teraz konfiguracja programu", Nothing, Nothing, Nothing)
            ' After showing the configuration the handler exits, so the user must press the load
            ' button again.
            KonfiguracjaToolStripMenuItem_Click(Nothing, Nothing)
            Exit Sub
        End If

        If String.IsNullOrEmpty(tx_as_import_file.Text.Trim()) Then
            Wspolne_RALSAZA.TipShowUni(bt_Wczytaj_Plik_AS, ToolTip1, "Brak pliku AutoStacji", True)
            Exit Sub
        End If

        Try
            ' A path that is non-blank but does not exist gets the tooltip on the text box instead
            ' of on the button.
            If Not System.IO.File.Exists(tx_as_import_file.Text.Trim()) Then
                Wspolne_RALSAZA.TipShowUni(tx_as_import_file, ToolTip1, "Brak pliku AutoStacji", True)
                Exit Sub
            End If
        Catch ex As Exception
            Wspolne_RALSAZA.TipShowUni(tx_as_import_file, ToolTip1, "Bład sprawdzania istnienia pliku", True)
            Exit Sub
        End Try

        ' Sprawdzenie wymaganych danych wejściowych - kategorii
        If Not Init_Form() Then
            Wspolne_RALSAZA.TipShowUni(tx_as_import_file, ToolTip1, "Bład wczytywania kategorii", True)
            Exit Sub
        End If

        ' Czyścimy tabele używane do przechowywania danych
        ' Czyścimy faktury i pozycje
        If Not CzyscTabeleDanych() Then
            Wspolne_RALSAZA.TipShowUni(tx_as_import_file, ToolTip1, "Bład", True)
            Exit Sub
        End If

        ' Setup happens only after the category and table steps succeed, so a failed check leaves
        ' the progress bar and abort button hidden.
        pg1.Visible = True
        pg1.Value = 0
        bt_PrzerwijImport.Visible = True
        ' Repaints so the progress bar and abort button are visible before the import runs
        ' synchronously on the UI thread.
        Refresh() : Application.DoEvents()
        PrzerwijImport = False

        ' Cleared so the log text holds only this run.
        LogImportStr = ""
        bgwLogImport = New System.ComponentModel.BackgroundWorker
        bgwLogImport.WorkerSupportsCancellation = True
        bgwLogImport_work = True
        ' The load writes to the log window that the worker creates, so it waits for that window.
        ffm = Nothing
        bgwLogImport.RunWorkerAsync()
        ' Sleeps in 10 ms steps without pumping messages until the worker has assigned ffm.
        Do While ffm Is Nothing
            Threading.Thread.Sleep(10)
        Loop

        'moduly import
        import_as(tx_as_import_file.Text.Trim())

        ' Reached only after import_as returns, so the progress bar and abort button stay up for
        ' the whole import.
        pg1.Visible = False
        pg1.Value = 100
        bt_PrzerwijImport.Visible = False
        Refresh() : Application.DoEvents()

        LogPrzyciski()

        Dim jj As Int32 = 0
        ' Waits for the worker to finish, sleeping 500 ms per pass. Messages are pumped only every
        ' tenth pass, about every five seconds, so the window reacts slowly during this wait.
        While bgwLogImport_work = True
            Threading.Thread.Sleep(500)
            jj = jj + 1
            If jj = 10 Then
                Application.DoEvents()
                jj = 0
            End If
        End While

        ' Only a load that leaves at least one invoice shows the reminder label that the next load
        ' checks.
        If Faktury.Rows.Count > 0 Then lb_wygeneruj.Visible = True

    End Sub

    ''' <summary>
    ''' The categories come only from marked invoices. An empty Faktury table and a table with
    ''' nothing marked get different messages.
    ''' </summary>
    Private Sub bt_PokazKategorie_Click(sender As System.Object, e As System.EventArgs) Handles bt_PokazKategorie.Click

        Dim szablony As DataTable
        If Faktury.Rows.Count = 0 Then
            Wspolne_RALSAZA.TipShowUni(bt_PokazKategorie, ToolTip1, "Brak dokumentów", True)
            Exit Sub
        End If

        szablony = ListaKategorii()
        If szablony.Rows.Count = 0 Then
            Wspolne_RALSAZA.TipShowUni(bt_PokazKategorie, ToolTip1, "Brak dokumentów, może są nie zaznaczone", True)
            Exit Sub
        End If

        Dim fm1 As New fm_kategorie
        fm1.dgv.DataSource = szablony
        fm1.dgv.Columns("Nazwa").Visible = True
        fm1.dgv.Columns("Nazwa").HeaderText = "Nazwa schematu"
        fm1.dgv.Columns("Nazwa").Width = 350
        fm1.dgv.Columns("ID").Visible = True
        fm1.dgv.Columns("ID").HeaderText = "Kategoria"
        fm1.dgv.Columns("ID").Width = 250
        fm1.dgv.Columns("ID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' Sorts ascending by category number, since ListaKategorii returns pairs in the order they
        ' first appear.
        fm1.dgv.Sort(fm1.dgv.Columns("ID"), System.ComponentModel.ListSortDirection.Ascending)
        fm1.ShowDialog()
        fm1.Close() : fm1.Dispose()

    End Sub
    'Wyciaganie listy kategorii
    Private Function ListaKategorii() As DataTable
        ' Builds the distinct pairs of template number and name over the marked invoices, using a
        ' linear search through the rows already collected. For example, marked rows (5,"A"),
        ' (5,"A") and (5,"B") give two rows. A DBNull in the flag, number or name column raises a
        ' cast exception.
        Dim sz As New DataTable
        sz.Clear()
        sz.Columns.Add("ID", Type.GetType("System.Int32"))
        sz.Columns.Add("Nazwa", Type.GetType("System.String"))

        For Each Schemat As DataRow In Faktury.Rows
            If Schemat("zaznacz") Then
                Dim nowy As Boolean = True
                Dim IDSchematu As Integer = Schemat("szablon_id")
                Dim NazwaSchematu As String = Schemat("szablon_nazwa")
                For Each szablon As DataRow In sz.Rows
                    ' A pair counts as a duplicate only if both the number and the name match, so
                    ' one number with two names gives two rows.
                    If szablon("ID") = IDSchematu And szablon("Nazwa") = NazwaSchematu Then
                        nowy = False
                        Exit For
                    End If
                Next
                If nowy = True Then
                    Dim newz As DataRow = sz.NewRow
                    newz("ID") = IDSchematu
                    newz("Nazwa") = NazwaSchematu
                    sz.Rows.Add(newz)
                End If
            End If
        Next

        Return sz
    End Function
    'Wybór pliku wejściowego
    Private Sub bt_przegladaj_AS_Click(sender As System.Object, e As System.EventArgs) Handles bt_przegladaj_AS.Click

        ' Definiujemy dialog
        Dim dlg As New OpenFileDialog
        Try
            If tx_as_import_file.Text.Trim().Length > 0 Then
                ' The start folder comes from the current text box path, or otherwise from the
                ' stored "AsPath" value. Any exception, such as invalid path characters, is
                ' swallowed and the default folder is used.
                dlg.InitialDirectory = System.IO.Path.GetDirectoryName(tx_as_import_file.Text.Trim())
            Else
                dlg.InitialDirectory = RegPath.ReadRegConfigKey("AsPath", "")
            End If
        Catch ex As Exception
            ' Nie mamy nic - domyślny Directory wg Windows
        End Try
        dlg.Filter = "Pliki danych (*.xml)|*.xml"
        dlg.FilterIndex = 1
        ' RestoreDirectory makes the dialog restore the process's current directory after it
        ' closes.
        dlg.RestoreDirectory = True
        dlg.Title = "Wybierz plik do importu danych z AutoStacji (FS,WZ,PZ,KP,KW)"
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tx_as_import_file.Text = dlg.FileName
            ' Only the folder is stored, so the next browse starts there when the text box is
            ' empty.
            RegPath.WriteRegConfigKey("AsPath", System.IO.Path.GetDirectoryName(dlg.FileName))
        End If
        dlg.Dispose()

    End Sub

End Class
