''' <summary>
''' Turns a LinkLabel and a ContextMenuStrip supplied by the caller into a date-range picker:
''' clicking the link drops the menu just below it, and each menu item computes a start and end
''' date, stores them and relabels the link. Init must run first: it rebuilds the menu, wires the
''' handlers and fires the handler for the starting period, so the dates are set before anyone reads
''' them. Every handler ends in MenuCheck, which moves the check mark, sets the link text, raises
''' PoZmianieDaty and then calls the optional callback. Zakoncz undoes Init by restoring the
''' original link text, unhooking the handlers and emptying the menu.
''' </summary>
Public Class GT_WyborDaty
    Private Llnk As System.Windows.Forms.LinkLabel
    Private LMnu As ContextMenuStrip
    ''' <summary>
    ''' Start and end of the selected range, both inclusive; the built-in periods always produce
    ''' dates with no time of day.
    ''' </summary>
    Private LDataOd As Date
    Private LDataDo As Date
    ''' <summary>
    ''' Set to True only by the "(nieokreślony)" choice; the dialog-based handlers read it to decide
    ''' whether to seed their dialogs with the current range.
    ''' </summary>
    Private LDataNieokreslona As Boolean = False
    ''' <summary>
    ''' Takes Init's result, so Zakoncz does nothing unless Init completed with a valid starting
    ''' period.
    ''' </summary>
    Private LInited As Boolean = False
    ''' <summary>
    ''' Link caption captured in Init before it is overwritten, and restored by Zakoncz.
    ''' </summary>
    Private LPierwotnyTekstLinka As String = ""

    Private MnuNieokreslony As ToolStripMenuItem
    Private MnuBiezDzien As ToolStripMenuItem
    Private MnuBiezTyg As ToolStripMenuItem
    Private MnuBiezMc As ToolStripMenuItem
    Private MnuBiezRok As ToolStripMenuItem
    Private MnuBiezKw As ToolStripMenuItem
    Private MnuOst7dni As ToolStripMenuItem
    Private MnuOst30dni As ToolStripMenuItem
    Private MnuDownMc As ToolStripMenuItem
    Private MnuDownRok As ToolStripMenuItem
    Private MnuDownOkres As ToolStripMenuItem
    Private ToolStripSeparator1 As ToolStripSeparator
    Private ToolStripSeparator2 As ToolStripSeparator
    Private ToolStripSeparator3 As ToolStripSeparator
    ''' <summary>
    ''' Assigned only in Init from the starting period; the menu handlers do not change it, so
    ''' WybranyOkres reports the period Init was given.
    ''' </summary>
    Private AktualnyWybor As enumWyborDatyOkresy = enumWyborDatyOkresy.BrakWyboru

    Public ReadOnly Property DataOd() As Date
        Get
            Return LDataOd
        End Get
    End Property
    Public ReadOnly Property DataDo() As Date
        Get
            Return LDataDo
        End Get
    End Property
    Public ReadOnly Property DataDowolna() As Boolean
        Get
            Return LDataNieokreslona
        End Get
    End Property

    ''' <summary>
    ''' A single delegate: each call to DodajUruchomienieProceduryPoZmianieDaty replaces the
    ''' previous one, so only the last registered procedure runs, with Me as sender and Nothing as
    ''' arguments.
    ''' </summary>
    Private ProcToRunAfterClick As System.EventHandler = Nothing
    Public Sub DodajUruchomienieProceduryPoZmianieDaty(ByVal AddressOfProcedure As EventHandler)
        ProcToRunAfterClick = AddressOfProcedure
    End Sub
    ReadOnly Property WybranyOkres() As enumWyborDatyOkresy
        Get
            Return AktualnyWybor
        End Get
    End Property

    ''' <summary>
    ''' Raised on every successful selection, including the one Init triggers, so handlers attached
    ''' before Init also see the starting period arrive.
    ''' </summary>
    Public Event PoZmianieDaty()

    ''' <summary>
    ''' The menu must be filled before the starting period is fired, because MenuCheck reaches the
    ''' strip through the item's Owner, which is set only once the item is in LMnu.Items.
    ''' </summary>
    Public Function Init(ByVal LinkLabelWinForm As System.Windows.Forms.LinkLabel _
                         , ByVal ContexMenuWinFom As ContextMenuStrip _
                         , ByVal OkresStartowy As enumWyborDatyOkresy) As Boolean
        Dim Wynik As Boolean = True

        '*** Pobierz zmienne wejsjiowe
        LMnu = ContexMenuWinFom
        Llnk = LinkLabelWinForm
        LPierwotnyTekstLinka = Llnk.Text
        Llnk.LinkBehavior = LinkBehavior.AlwaysUnderline

        '*** Utwórz wszystkie pozycje menu
        MnuNieokreslony = New ToolStripMenuItem
        ToolStripSeparator1 = New ToolStripSeparator
        MnuBiezDzien = New ToolStripMenuItem
        MnuBiezTyg = New ToolStripMenuItem
        MnuBiezMc = New ToolStripMenuItem
        MnuBiezRok = New ToolStripMenuItem
        MnuBiezKw = New ToolStripMenuItem
        ToolStripSeparator2 = New ToolStripSeparator
        MnuOst7dni = New ToolStripMenuItem
        MnuOst30dni = New ToolStripMenuItem
        ToolStripSeparator3 = New ToolStripSeparator
        MnuDownMc = New ToolStripMenuItem
        MnuDownRok = New ToolStripMenuItem
        MnuDownOkres = New ToolStripMenuItem

        '*** Parametry linka
        Llnk.ActiveLinkColor = System.Drawing.SystemColors.Highlight
        Llnk.AutoSize = True
        Llnk.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Llnk.LinkColor = System.Drawing.SystemColors.WindowText
        Llnk.MinimumSize = New System.Drawing.Size(0, 20)

        '*** Parametry menu kontekstowego
        LMnu.SuspendLayout()
        ' Whatever the caller had in the strip is discarded; from here on the strip holds only the
        ' items created above.
        LMnu.Items.Clear()
        LMnu.Items.AddRange(New System.Windows.Forms.ToolStripItem() _
            {MnuNieokreslony _
             , ToolStripSeparator1 _
             , MnuBiezDzien _
             , MnuBiezTyg _
             , MnuBiezMc _
             , MnuBiezKw _
             , MnuBiezRok _
             , ToolStripSeparator2 _
             , MnuOst7dni _
             , MnuOst30dni _
             , ToolStripSeparator3 _
             , MnuDownMc _
             , MnuDownRok _
             , MnuDownOkres})
        LMnu.Name = "LMnu"

        LMnu.Size = New System.Drawing.Size(164, 286)

        ' 
        ' MnuNieokreslony
        ' 
        MnuNieokreslony.Name = "MnuNieokreslony"
        MnuNieokreslony.Size = New System.Drawing.Size(163, 22)
        MnuNieokreslony.Text = "(nieokreślony)"

        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New System.Drawing.Size(160, 6)
        ' 
        ' MnuBiezDzien
        ' 
        MnuBiezDzien.Name = "MnuBiezDzien"
        MnuBiezDzien.Size = New System.Drawing.Size(163, 22)
        MnuBiezDzien.Text = "bieżący dzień"

        ' 
        ' MnuBiezTyg
        ' 
        MnuBiezTyg.Name = "MnuBiezTyg"
        MnuBiezTyg.Size = New System.Drawing.Size(163, 22)
        MnuBiezTyg.Text = "bieżący tydzień"

        ' 
        ' MnuBiezMc
        ' 
        MnuBiezMc.Name = "MnuBiezMc"
        MnuBiezMc.Size = New System.Drawing.Size(163, 22)
        MnuBiezMc.Text = "bieżący miesiąc"

        ' 
        ' MnuBiezRok
        ' 
        MnuBiezRok.Name = "MnuBiezRok"
        MnuBiezRok.Size = New System.Drawing.Size(163, 22)
        MnuBiezRok.Text = "bieżący rok"

        ' 
        ' MnuBiezKw
        ' 
        MnuBiezKw.Name = "MnuBiezKw"
        MnuBiezKw.Size = New System.Drawing.Size(163, 22)
        MnuBiezKw.Text = "bieżący kwartał"

        ' 
        ' ToolStripSeparator2
        ' 
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New System.Drawing.Size(160, 6)

        ' 
        ' MnuOst7dni
        ' 
        MnuOst7dni.Name = "MnuOst7dni"
        MnuOst7dni.Size = New System.Drawing.Size(163, 22)
        MnuOst7dni.Text = "ostatnie 7 dni"

        ' 
        ' MnuOst30dni
        ' 
        MnuOst30dni.Name = "MnuOst30dni"
        MnuOst30dni.Size = New System.Drawing.Size(163, 22)
        MnuOst30dni.Text = "ostatnie 30 dni"

        ' 
        ' ToolStripSeparator3
        ' 
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)

        ' 
        ' MnuDownMc
        ' 
        MnuDownMc.Name = "MnuDownMc"
        MnuDownMc.Size = New System.Drawing.Size(163, 22)
        MnuDownMc.Text = "dowolny miesiąc"

        ' 
        ' MnuDownRok
        ' 
        MnuDownRok.Name = "MnuDownRok"
        MnuDownRok.Size = New System.Drawing.Size(163, 22)
        MnuDownRok.Text = "dowolny rok"

        ' 
        ' MnuDownOkres
        ' 
        MnuDownOkres.Name = "MnuDownOkres"
        MnuDownOkres.Size = New System.Drawing.Size(163, 22)
        MnuDownOkres.Text = "dowolny okres"

        LMnu.ResumeLayout(False)
        ' Tag holds the currently checked item for MenuCheck; clearing it keeps MenuCheck from
        ' unchecking an item left over from an earlier Init.
        LMnu.Tag = Nothing

        ' 
        ' MnuBiez
        ' 
        RemoveHandler MnuBiezDzien.Click, AddressOf MnuBiezDzien_Click
        AddHandler MnuBiezDzien.Click, AddressOf MnuBiezDzien_Click
        RemoveHandler MnuBiezTyg.Click, AddressOf MnuBiezTyg_Click
        AddHandler MnuBiezTyg.Click, AddressOf MnuBiezTyg_Click
        RemoveHandler MnuBiezMc.Click, AddressOf MnuBiezMc_Click
        AddHandler MnuBiezMc.Click, AddressOf MnuBiezMc_Click
        RemoveHandler MnuBiezKw.Click, AddressOf MnuBiezKw_Click
        AddHandler MnuBiezKw.Click, AddressOf MnuBiezKw_Click
        RemoveHandler MnuBiezRok.Click, AddressOf MnuBiezRok_Click
        AddHandler MnuBiezRok.Click, AddressOf MnuBiezRok_Click
        RemoveHandler MnuNieokreslony.Click, AddressOf MnuNieokreslony_Click
        AddHandler MnuNieokreslony.Click, AddressOf MnuNieokreslony_Click
        RemoveHandler MnuOst7dni.Click, AddressOf MnuOst7dni_Click
        AddHandler MnuOst7dni.Click, AddressOf MnuOst7dni_Click
        RemoveHandler MnuOst30dni.Click, AddressOf MnuOst30dni_Click
        AddHandler MnuOst30dni.Click, AddressOf MnuOst30dni_Click
        RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
        AddHandler Llnk.LinkClicked, AddressOf lnk_click
        RemoveHandler MnuDownMc.Click, AddressOf MnuDownMc_Click
        AddHandler MnuDownMc.Click, AddressOf MnuDownMc_Click
        RemoveHandler MnuDownRok.Click, AddressOf MnuDownRok_Click
        AddHandler MnuDownRok.Click, AddressOf MnuDownRok_Click
        RemoveHandler MnuDownOkres.Click, AddressOf MnuDownOkres_Click
        AddHandler MnuDownOkres.Click, AddressOf MnuDownOkres_Click

        '*** Wyzwól okres startowy
        AktualnyWybor = OkresStartowy
        Select Case OkresStartowy
            Case enumWyborDatyOkresy.Nieokreslony
                ' The handlers never read sender or e, so calling them directly with Nothing
                ' behaves like a menu click.
                Call MnuNieokreslony_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.BiezacyDzien
                Call MnuBiezDzien_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.BiezacyTydzien
                Call MnuBiezTyg_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.BiezacyMiesiac
                Call MnuBiezMc_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.BiezacyKwartal
                Call MnuBiezKw_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.BiezacyRok
                Call MnuBiezRok_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.Ostatnie30Dni
                Call MnuOst30dni_Click(Nothing, Nothing)
            Case enumWyborDatyOkresy.Ostatnie7Dni
                Call MnuOst7dni_Click(Nothing, Nothing)
            Case Else
                Call blad("Błedny okres startowy", Nothing, Nothing, Nothing)
                Wynik = False

        End Select

        Init = Wynik
        LInited = Wynik

    End Function
    ''' <summary>
    ''' Only runs if Init succeeded; after this the link no longer opens the menu, and Init must be
    ''' called again before the picker can be reused.
    ''' </summary>
    Public Sub Zakoncz()
        If LInited Then
            Llnk.Text = LPierwotnyTekstLinka
            RemoveHandler MnuBiezDzien.Click, AddressOf MnuBiezDzien_Click
            RemoveHandler MnuBiezTyg.Click, AddressOf MnuBiezTyg_Click
            RemoveHandler MnuBiezMc.Click, AddressOf MnuBiezMc_Click
            RemoveHandler MnuBiezKw.Click, AddressOf MnuBiezKw_Click
            RemoveHandler MnuBiezRok.Click, AddressOf MnuBiezRok_Click
            RemoveHandler MnuNieokreslony.Click, AddressOf MnuNieokreslony_Click
            RemoveHandler MnuOst7dni.Click, AddressOf MnuOst7dni_Click
            RemoveHandler MnuOst30dni.Click, AddressOf MnuOst30dni_Click
            RemoveHandler Llnk.LinkClicked, AddressOf lnk_click
            RemoveHandler MnuDownMc.Click, AddressOf MnuDownMc_Click
            RemoveHandler MnuDownRok.Click, AddressOf MnuDownRok_Click
            RemoveHandler MnuDownOkres.Click, AddressOf MnuDownOkres_Click

            LMnu.Items.Clear()
        End If
    End Sub
    Private Sub lnk_click(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim lnk As LinkLabel = CType(sender, LinkLabel)
        ' The sender is always Llnk, the only link wired to this handler; the offset of (0, link
        ' height) puts the menu's top-left corner at the link's bottom-left corner.
        LMnu.Show(lnk, 0, lnk.Height)
    End Sub
    Private Sub MenuCheck(ByVal MenuPoz As ToolStripMenuItem, ByVal text As String)

        ' The item's Owner is LMnu because Init added every item to its Items collection; the
        ' strip's Tag remembers which item was checked last.
        Dim m As ContextMenuStrip = CType(MenuPoz.Owner, ContextMenuStrip)

        If Not m.Tag Is Nothing Then CType(m.Tag, ToolStripMenuItem).Checked = False
        MenuPoz.Checked = True
        m.Tag = MenuPoz
        ' The dialogs pass their own caption (NazwaLink) describing the chosen month, year or
        ' range; when it is empty the menu caption is used, and the arrow suffix marks the link as
        ' a drop-down.
        If Not text Is Nothing AndAlso Not String.IsNullOrEmpty(text) Then
            Llnk.Text = text & " ▼"
        Else
            Llnk.Text = MenuPoz.Text & " ▼"
        End If
        ' The dates are already stored when the event and then the callback run, so both can read
        ' DataOd and DataDo directly.
        RaiseEvent PoZmianieDaty()


        If Not ProcToRunAfterClick Is Nothing Then
            ProcToRunAfterClick.Invoke(Me, Nothing)
        End If

    End Sub
    Private Sub MnuNieokreslony_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' A fixed wide span stands in for "no limit", so code reading only DataOd and DataDo still
        ' gets a usable range, while DataDowolna tells callers the range is open.
        LDataOd = New Date(1900, 1, 1)
        LDataDo = New Date(2099, 12, 31)
        LDataNieokreslona = True
        MenuCheck(MnuNieokreslony, Nothing)

    End Sub
    Private Sub MnuDownMc_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim fm As New fm_FormFiltrDowolnyMiesiacRok

        ' With an open range the dialog starts at today; otherwise it starts at the end of the
        ' current range, so reopening the picker lands on the last period shown.
        If LDataNieokreslona Then
            fm.WybranyMiesiac = Today
        Else
            fm.WybranyMiesiac = LDataDo
        End If
        fm.InitForm(True)
        fm.ShowDialog()

        ' A cancelled dialog changes nothing: no dates, no check mark, no event.
        If fm.CzyOK Then
            LDataOd = New Date(fm.WybranyMiesiac.Year, fm.WybranyMiesiac.Month, 1)
            ' The first of the month plus one month, minus one day, gives the month's last day; a
            ' February picked in a leap year ends on the 29th.
            LDataDo = LDataOd.AddMonths(1).AddDays(-1)
            LDataNieokreslona = False
            MenuCheck(MnuDownMc, fm.NazwaLink)
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly on both the OK and the cancel paths.
        fm.Close()
        fm.Dispose()

    End Sub
    Private Sub MnuDownRok_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim fm As New fm_FormFiltrDowolnyMiesiacRok

        If LDataNieokreslona Then
            fm.WybranyMiesiac = Today
        Else
            fm.WybranyMiesiac = LDataDo
        End If
        fm.InitForm(False)
        fm.ShowDialog()

        If fm.CzyOK Then
            ' Only the year of the dialog's value is used; the range always covers 1 January to 31
            ' December.
            LDataOd = New Date(fm.WybranyMiesiac.Year, 1, 1)
            LDataDo = New Date(fm.WybranyMiesiac.Year, 12, 31)
            LDataNieokreslona = False
            MenuCheck(MnuDownRok, fm.NazwaLink)
        End If
        fm.Close()
        fm.Dispose()

    End Sub
    Private Sub MnuDownOkres_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim fm As New fm_FormFiltrDowolnyOkres

        ' With an open range the dialog keeps its own default dates instead of receiving the 1900
        ' and 2099 bounds.
        If Not LDataNieokreslona Then
            fm.DataOd = LDataOd
            fm.DataDo = LDataDo
        End If
        fm.InitForm(False)
        fm.ShowDialog()

        If fm.CzyOK Then
            ' The dates are taken exactly as the dialog returns them; nothing here checks their
            ' order.
            LDataOd = fm.DataOd
            LDataDo = fm.DataDo
            LDataNieokreslona = False
            MenuCheck(MnuDownOkres, fm.NazwaLink)
        End If
        fm.Close()
        fm.Dispose()

    End Sub
    Private Sub MnuOst30dni_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Both ends are inclusive, so the range covers 31 calendar days; if today is the 31st, it
        ' runs from the 1st of the same month.
        LDataOd = Today.AddDays(-30)
        LDataDo = Today
        LDataNieokreslona = False
        MenuCheck(MnuOst30dni, Nothing)

    End Sub
    Private Sub MnuOst7dni_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Inclusive at both ends, so eight calendar days: if today is the 10th, the range runs
        ' from the 3rd to the 10th.
        LDataOd = Today.AddDays(-7)
        LDataDo = Today
        LDataNieokreslona = False
        MenuCheck(MnuOst7dni, Nothing)

    End Sub
    Private Sub MnuBiezDzien_Click(ByVal sender As Object, ByVal e As EventArgs)

        LDataOd = Today
        LDataDo = Today
        LDataNieokreslona = False
        MenuCheck(MnuBiezDzien, Nothing)

    End Sub
    Private Sub MnuBiezTyg_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim prz As Integer
        ' DayOfWeek counts Sunday as 0 through Saturday as 6; subtracting the culture's first day
        ' gives how many days have passed since the week began, and a negative result wraps by 7.
        prz = Today.DayOfWeek - System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek
        ' For example, a Sunday in a culture whose week starts on Monday gives 0 − 1 = −1, then 6,
        ' so the week runs from the Monday six days earlier to that Sunday; a Sunday-first culture
        ' would instead start the week on that Sunday.
        If prz < 0 Then prz += 7

        LDataOd = Today.AddDays(-1 * prz)
        LDataDo = LDataOd.AddDays(6)
        LDataNieokreslona = False
        MenuCheck(MnuBiezTyg, Nothing)

    End Sub
    Private Sub MnuBiezMc_Click(ByVal sender As Object, ByVal e As EventArgs)

        LDataOd = New Date(Today.Year, Today.Month, 1)
        LDataDo = LDataOd.AddMonths(1).AddDays(-1)
        LDataNieokreslona = False
        MenuCheck(MnuBiezMc, Nothing)

    End Sub
    Private Sub MnuBiezKw_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim kwartal As Integer
        ' Integer division maps months to quarters: May is 5, (5 − 1) \ 3 + 1 = 2, the start month
        ' is 2 × 3 − 2 = 4 (April), and adding three months minus one day ends the range on 30
        ' June.
        kwartal = (Today.Month - 1) \ 3 + 1
        LDataOd = New Date(Today.Year, kwartal * 3 - 2, 1)
        LDataDo = LDataOd.AddMonths(3).AddDays(-1)
        LDataNieokreslona = False

        MenuCheck(MnuBiezKw, Nothing)

    End Sub
    Private Sub MnuBiezRok_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' The whole calendar year, independent of culture settings.
        LDataOd = New Date(Today.Year, 1, 1)
        LDataDo = New Date(Today.Year, 12, 31)
        LDataNieokreslona = False
        MenuCheck(MnuBiezRok, Nothing)

    End Sub
End Class
