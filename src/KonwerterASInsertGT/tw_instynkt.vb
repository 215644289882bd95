' Drives an as-you-type product lookup for a symbol text box on a form. Init binds the caller's
' text box, labels, list box, tooltip and SQL connection, loads unblocked products with their net
' price into TwTowary keyed on tw_symbol, and reads lookup settings for the given document type.
' Until Init has loaded the products, every public handler does nothing. The form forwards its
' KeyPress, KeyDown, Enter and Leave events: KeyPress searches as text changes and fills the list
' box, KeyDown moves through the list and confirms a choice, and wpisz_dane_tw fills the name and
' price labels and records the product id. Overridable Wykonaj_Po_* hooks let a subclass act on
' confirmation and on F2, F3, F4, Insert and character 9, with the product table reloaded
' afterwards where a new symbol may come back.
Option Strict Off
Option Explicit On

Imports InsERT_GT = InsERT
Imports Microsoft
Imports System.Data
Imports System.Data.SqlClient
Public Class tw_instynkt


#Region "Deklaracje"
    Enum GTTypDok
        FZ = 1
        FS = 2
        RZ = 3
        RS = 4
        KFZ = 5
        KFS = 6
        MM = 9
        PZ = 10
        WZ = 11
        PW = 12
        RW = 13
        ZW = 14
        ZD = 15
        ZK = 16
        KP = 17
        KW = 18
        PA = 21
        TS = 51
        FWN = 56
        FWO = 57
    End Enum
    ''' <summary>
    ''' Set when Enter picks a different product from the list, so InstynktEnter sends focus back to
    ''' the symbol box instead of clearing the list; InstynktLeave resets it.
    ''' </summary>
    Dim zostan As Boolean = False
    ''' <summary>
    ''' Sorted copy of the last search result; its row order matches the list box items, so the
    ''' list's SelectedIndex is used directly as a row index when Enter is handled.
    ''' </summary>
    Dim dti As New DataTable
    ''' <summary>
    ''' In-memory product table with tw_symbol as primary key, so Rows.Find checks an exact symbol
    ''' without a database round trip.
    ''' </summary>
    Dim TwTowary As New DataTable
    Public towarysort(1) As DataColumn
    Dim sb_symbol_ins As ListBox = Nothing
    Protected sb_symbol As TextBox = Nothing
    Protected sb_nazwa As Label = Nothing
    Protected sb_cena As Label = Nothing
    Dim myconn As SqlConnection = Nothing
    Dim tip As ToolTip = Nothing
    'pola z ustawien
    Dim insx_count As Integer = 20
    ''' <summary>
    ''' These defaults, with insx_count above, stay in force when dok_Parametr has no row for the
    ''' document type or a column is NULL.
    ''' </summary>
    Dim insx_sort As Boolean = True
    Dim insx_and As Boolean = False
    Dim insx_zerowe As Boolean = True
    Dim insx_rezerwacje As Boolean = True
    ''' <summary>
    ''' -1 means no product is selected; only wpisz_dane_tw changes it.
    ''' </summary>
    Dim twidwybr As Integer = -1
    Dim inited As Boolean = False
    Dim magid As Integer
    Dim _fm_form As Object = Nothing
    Public Property fm_form() As Object
        Get
            Return _fm_form
        End Get
        Set(ByVal Value As Object)
            _fm_form = Value
        End Set
    End Property
    ''' <summary>
    ''' Pixel width given to the list box; Init overwrites it from its optional argument.
    ''' </summary>
    Private _rozmiar_instynkt_szerokosc As Integer = 500
    Public Property rozmiar_instynkt_szerokosc() As Integer
        Get
            Return _rozmiar_instynkt_szerokosc
        End Get
        Set(ByVal Value As Integer)
            _rozmiar_instynkt_szerokosc = Value
        End Set
    End Property
    ''' <summary>
    ''' Maximum rows the list box is sized to show before it scrolls; Init overwrites it.
    ''' </summary>
    Private _ilosc_pozycji_instynkt As Integer = 10
    Public Property ilosc_pozycji_instynkt() As Integer
        Get
            Return _ilosc_pozycji_instynkt
        End Get
        Set(ByVal Value As Integer)
            _ilosc_pozycji_instynkt = Value
        End Set
    End Property

#End Region

    Public ReadOnly Property TwId_Wybranego As Integer
        Get
            Return twidwybr
        End Get
    End Property
    Public Sub New()
        inited = False
        twidwybr = -1
    End Sub
    ''' <summary>
    ''' Products must load for inited to become True; if the parameter query then fails or returns
    ''' no row, inited is still set and the defaults above are used.
    ''' </summary>
    Public Sub Init(ByVal SymbolTw_TextBox As TextBox, ByVal NazwaTw_Label As Label, ByVal TowarCena_Label As Label, ByVal InstynktLista_ListBox As ListBox, ByVal MagazynId As Integer, ByVal SqlConn As SqlConnection, ByVal ToolTipInfo As ToolTip, ByVal GT_TypDokumentu As Integer, Optional ByVal InstynktSzerokosc As Integer = 500, Optional ByVal InstynktIloscPoz As Integer = 10)
        Dim tDzialanie As Boolean
        Dim dtp As New DataTable
        rozmiar_instynkt_szerokosc = InstynktSzerokosc
        ilosc_pozycji_instynkt = InstynktIloscPoz

        myconn = SqlConn
        sb_symbol = SymbolTw_TextBox
        sb_symbol_ins = InstynktLista_ListBox
        sb_cena = TowarCena_Label
        sb_nazwa = NazwaTw_Label
        sb_nazwa.Text = ""
        sb_cena.Text = ""
        sb_symbol.Text = ""
        sb_symbol.Focus()
        ' Lets the pending focus change and label repaint be processed before the slower product
        ' query runs.
        Application.DoEvents()
        sb_symbol_ins.Visible = False
        tip = ToolTipInfo
        magid = MagazynId

        tDzialanie = sql_Select(myconn, True, TwTowary, "SELECT tw_id, tw_symbol, tw_nazwa, tw_rodzaj, tc_CenaNetto0 FROM dbo.tw__Towar INNER JOIN dbo.tw_Cena ON tw_id=tc_IdTowar WHERE tw_zablokowany=0", "Błąd odczytu danych towarów", Nothing, 1500)
        If tDzialanie Then
            'sortowanie tablicy towarow po kodzie ?

            towarysort(0) = TwTowary.Columns("tw_symbol")
            ' The key is what makes every later Rows.Find by symbol work, so it is set again after
            ' each reload of TwTowary.
            TwTowary.PrimaryKey = towarysort
            ' Passing the current tDzialanie makes this query depend on the product load having
            ' succeeded; the document type is inserted as text and only subtype 0 is read.
            tDzialanie = sql_Select(myconn, tDzialanie, dtp, "SELECT dkp_InsxTwSortuj, dkp_InsxTwWarunekAnd, dkp_InsxLiczbaPozTw, dkp_InsxTwBezZerowych, dkp_InsxTwRezerwacje FROM dbo.dok_Parametr WHERE dkp_Typ=" & GT_TypDokumentu.ToString & " AND dkp_Podtyp=0", "Błąd odczytu parametrów instynktu", Nothing, 1500)
            If tDzialanie AndAlso dtp.Rows.Count >= 1 Then
                ' Each setting replaces its default only when not NULL; Option Strict Off lets the
                ' column object convert implicitly.
                If Not IsDBNull(dtp.Rows(0)("dkp_InsxTwSortuj")) Then insx_sort = dtp.Rows(0)("dkp_InsxTwSortuj")
                If Not IsDBNull(dtp.Rows(0)("dkp_InsxTwWarunekAnd")) Then insx_and = dtp.Rows(0)("dkp_InsxTwWarunekAnd")
                If Not IsDBNull(dtp.Rows(0)("dkp_InsxLiczbaPozTw")) Then insx_count = dtp.Rows(0)("dkp_InsxLiczbaPozTw")
                If Not IsDBNull(dtp.Rows(0)("dkp_InsxTwBezZerowych")) Then insx_zerowe = dtp.Rows(0)("dkp_InsxTwBezZerowych")
                If Not IsDBNull(dtp.Rows(0)("dkp_InsxTwRezerwacje")) Then insx_rezerwacje = dtp.Rows(0)("dkp_InsxTwRezerwacje")
            End If

            inited = True
        End If
    End Sub
    ''' <summary>
    ''' Empty text hides and clears the list; otherwise the stored procedure's hits replace the list
    ''' contents, or the list is hidden when there are none.
    ''' </summary>
    Private Sub instynkt(ByVal instval As String)
        '
        ' instval - text ktory wpisuje sie w pole (lub dotychczasowy ciag zapisanych)
        '
        Dim dx As New DataTable
        Dim tDzialanie As Boolean
        If inited Then
            If instval.Length > 0 Then
                ' @stzero is inverted from insx_zerowe (True sends 0), while @rezerw and @warand
                ' pass their flags directly; the search text is trimmed and passed through
                ' str2sqlQuot before being placed in the statement.
                tDzialanie = sql_Select(myconn, True, dx, "EXEC dbo.spxTwEwid_Select @search = " & str2sqlQuot(instval.Trim, False) & " , @count = " & insx_count.ToString & ", @magid = " & magid.ToString & ", @stzero =" & IIf(insx_zerowe, "0", "1") & ", @rezerw =" & IIf(insx_rezerwacje, "1", "0") & ", @warand=" & IIf(insx_and, "1", "0"), "Błąd odczytu danych instynktu towarów", Nothing, 1500) 'tw_Desc, tw_Symbol
                If tDzialanie Then
                    If dx.Rows.Count > 0 Then
                        ' Alphabetical order by description when insx_sort is on, otherwise the
                        ' Rank column returned by the procedure.
                        If insx_sort Then
                            dx.DefaultView.Sort = "tw_Desc"
                        Else
                            dx.DefaultView.Sort = "Rank"
                        End If
                        dti.Clear()
                        dti.Rows.Clear()
                        dti.Columns.Clear()

                        ' ToTable copies the rows in view order, which keeps dti aligned with the
                        ' list items added below.
                        dti = dx.DefaultView.ToTable
                        sb_symbol_ins.Visible = True
                        sb_symbol_ins.IntegralHeight = True
                        ' Places the list 5 pixels under the text box, using the text box's
                        ' coordinates in its own parent.
                        sb_symbol_ins.Location = New System.Drawing.Point(sb_symbol.Location.X, sb_symbol.Location.Y + sb_symbol.Size.Height + 5)
                        ' Height is the row count capped at ilosc_pozycji_instynkt, plus 2.5 rows
                        ' of margin. For example, 15 hits, a cap of 10 and ItemHeight 13 give 10*13 + 32.5 =
                        ' 162.5.
                        sb_symbol_ins.Size = New System.Drawing.Size(rozmiar_instynkt_szerokosc, IIf(dti.Rows.Count > ilosc_pozycji_instynkt, ilosc_pozycji_instynkt, dti.Rows.Count) * sb_symbol_ins.ItemHeight + 2.5 * sb_symbol_ins.ItemHeight)
                        sb_symbol_ins.BringToFront()
                        sb_symbol_ins.Items.Clear()

                        For i As Integer = 0 To dti.Rows.Count - 1
                            sb_symbol_ins.Items.Add(dti.Rows(i).Item("tw_Desc"))
                        Next
                        ' Preselecting the first hit lets a single Enter accept it.
                        sb_symbol_ins.SelectedIndex = 0
                        Application.DoEvents()
                    Else
                        dti.Rows.Clear()
                        sb_symbol_ins.Items.Clear()
                        sb_symbol_ins.Visible = False
                    End If
                End If
            Else
                dti.Rows.Clear()
                sb_symbol_ins.Items.Clear()
                sb_symbol_ins.Visible = False
            End If
            dx.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' KeyPress fires before the text box applies the key, so the handler builds the text as it
    ''' will look afterwards and searches on that. Only characters 32 to 254 except the apostrophe
    ''' (39), plus backspace (8), trigger a search.
    ''' </summary>
    Public Sub InstynktKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If inited Then
            Dim ch As Integer
            Dim txtmem As String

            ch = Asc(e.KeyChar)
            If (ch >= 32 And ch < 255 And ch <> 39) Or ch = 8 Then
                txtmem = sb_symbol.Text.Trim 'Trim
                ' Example: "ABCD" with the caret at 3 and no selection gives Remove(2, 1) = "ABD";
                ' with the caret at 0 it gives Remove(0, 0) and the text stays the same.
                If ch = 8 Then
                    'backspace buton
                    If txtmem.Length > 0 Then
                        If sb_symbol.SelectedText.Length > 0 Then
                            txtmem = sb_symbol.Text.Remove(sb_symbol.SelectionStart, sb_symbol.SelectionLength)
                        Else
                            ' With no selection, backspace drops the character before the caret.
                            txtmem = sb_symbol.Text.Remove(Math.Max(sb_symbol.SelectionStart - 1, 0), Math.Min(sb_symbol.SelectionStart, 1))
                        End If
                    Else
                        txtmem = ""
                    End If
                Else
                    'normalny znak: replaces the selection, or goes in at the caret
                    txtmem = sb_symbol.Text.Remove(sb_symbol.SelectionStart, sb_symbol.SelectionLength).Insert(sb_symbol.SelectionStart, e.KeyChar.ToString)
                End If
                instynkt(txtmem)
            End If 'test czy to liczby ...
            ' Character 9 (Tab or Ctrl+I) runs the hook only when the list is hidden and the typed
            ' symbol exists exactly in TwTowary.
            If ch = 9 Then
                If sb_symbol_ins.Visible Then
                    tipshow("Nie ma" + vbCrLf + "wybranego" + vbCrLf + "towaru")
                Else
                    If Not TwTowary.Rows.Find(sb_symbol.Text.Trim) Is Nothing Then 'jak tak nie dziala
                        Wykonaj_Po_Ctrl_I() 'zfn m.in Enter
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing zostan here makes the next InstynktEnter clear the list rather than refocus.
    ''' </summary>
    Public Sub InstynktLeave()
        If inited Then
            zostan = False
            sb_symbol_ins.Visible = False
            sb_symbol_ins.Items.Clear()
            dti.Clear()
        End If
    End Sub
    ''' <summary>
    ''' When zostan is set the box keeps focus after a list pick; otherwise entering starts with an
    ''' empty, hidden list.
    ''' </summary>
    Public Sub InstynktEnter()
        If inited Then
            If zostan Then
                sb_symbol.Focus()
            Else
                'wyczysc pola
                sb_symbol_ins.Visible = False
                dti.Clear()
                sb_symbol_ins.Items.Clear()
            End If
        End If
    End Sub
    'do przesloniecia
    Public Overridable Sub Wykonaj_Po_Enter()
    End Sub
    Public Overridable Sub Wykonaj_Po_F3()
    End Sub
    ''' <summary>
    ''' The returned symbol is loaded into the labels after the product table is reloaded.
    ''' </summary>
    Public Overridable Function Wykonaj_Po_F4() As String
        Return ""
    End Function
    Public Overridable Sub Wykonaj_Po_Ctrl_I()

    End Sub
    ''' <summary>
    ''' An empty or Nothing result means nothing new to show, and no reload is done.
    ''' </summary>
    Public Overridable Function Wykonaj_Po_Insert() As String
        Return ""
    End Function
    Public Overridable Function Wykonaj_Po_F2() As String
        Return ""
    End Function

    ''' <summary>
    ''' The name and text captured here, before any key handling, let Enter tell a first pick from a
    ''' second press on the same product.
    ''' </summary>
    Public Sub InstynktKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim tDzialanie As Boolean
        If inited Then
            Dim tx_nazwa As String = sb_nazwa.Text
            Dim txt_symb As String = sb_symbol.Text
            Dim nowy_symbol, symbol As String
            ' F3 runs its hook only when no list is open and the typed symbol exists in TwTowary.
            If e.KeyData = Keys.F3 Then
                'obsluga F3
                If sb_symbol_ins.Visible Then
                    tipshow("Nie ma" + vbCrLf + "wybranego" + vbCrLf + "towaru")
                Else
                    symbol = sb_symbol.Text.Trim
                    If Not TwTowary.Rows.Find(symbol) Is Nothing Then 'jak tak nie dziala
                        Wykonaj_Po_F3() 'do przesloniecia
                    End If
                End If
            End If
            If e.KeyData = Keys.F4 Then
                'obsluga F4
                If sb_symbol_ins.Visible Then
                    tipshow("Nie ma" + vbCrLf + "wybranego" + vbCrLf + "towaru")
                Else
                    symbol = sb_symbol.Text.Trim
                    If Not TwTowary.Rows.Find(symbol) Is Nothing Then 'jak tak nie dziala
                        ' F4 reloads the table whatever the hook returns, while F2 and Insert
                        ' reload only when their hook gives a non-empty symbol.
                        nowy_symbol = Wykonaj_Po_F4()
                        tDzialanie = sql_Select(myconn, True, TwTowary, "SELECT tw_id, tw_symbol, tw_nazwa, tw_rodzaj, tc_CenaNetto0 FROM dbo.tw__Towar INNER JOIN dbo.tw_Cena ON tw_id=tc_IdTowar WHERE tw_zablokowany=0", "Błąd odczytu danych towarów", Nothing, 1500)
                        'towary uaktualnione ?
                        If tDzialanie Then
                            towarysort(0) = TwTowary.Columns("tw_symbol")
                            TwTowary.PrimaryKey = towarysort
                            If wpisz_dane_tw(nowy_symbol) Then
                                sb_symbol.Text = nowy_symbol
                            End If
                        End If
                    End If
                End If
            End If
            '-------------

            If e.KeyData = Keys.F2 Then
                'obsluga F2 -
                sb_symbol_ins.Visible = False
                sb_symbol_ins.Items.Clear()
                ' The list is hidden before the hook runs, so a dialog it opens does not sit over
                ' a stale list.
                nowy_symbol = Wykonaj_Po_F2()
                If Not String.IsNullOrEmpty(nowy_symbol) Then
                    tDzialanie = sql_Select(myconn, True, TwTowary, "SELECT tw_id, tw_symbol, tw_nazwa, tw_rodzaj, tc_CenaNetto0 FROM dbo.tw__Towar INNER JOIN dbo.tw_Cena ON tw_id=tc_IdTowar WHERE tw_zablokowany=0", "Błąd odczytu danych towarów", Nothing, 1500)
                    'towary uaktualnione ?
                    If tDzialanie Then
                        towarysort(0) = TwTowary.Columns("tw_symbol")
                        TwTowary.PrimaryKey = towarysort
                        If wpisz_dane_tw(nowy_symbol) Then
                            sb_symbol.Text = nowy_symbol
                        End If
                    End If
                End If
            ElseIf e.KeyData = Keys.Insert Then
                'obsluga wstawiania nowego towaru
                sb_symbol_ins.Visible = False
                sb_symbol_ins.Items.Clear()
                nowy_symbol = Wykonaj_Po_Insert()
                If Not String.IsNullOrEmpty(nowy_symbol) Then
                    tDzialanie = sql_Select(myconn, True, TwTowary, "SELECT tw_id, tw_symbol, tw_nazwa, tw_rodzaj, tc_CenaNetto0 FROM dbo.tw__Towar INNER JOIN dbo.tw_Cena ON tw_id=tc_IdTowar WHERE tw_zablokowany=0", "Błąd odczytu danych towarów", Nothing, 1500)
                    'towary uaktualnione ?
                    If tDzialanie Then
                        towarysort(0) = TwTowary.Columns("tw_symbol")
                        TwTowary.PrimaryKey = towarysort
                        If wpisz_dane_tw(nowy_symbol) Then
                            sb_symbol.Text = nowy_symbol
                        End If
                    End If
                End If
            Else
                ' Enter is two-step. Typing "AB" and picking "ABC" from the list fills the labels,
                ' but "AB" differs from "ABC", so zostan is set and focus stays. A second Enter
                ' finds the list hidden, the symbol and name unchanged, and calls
                ' Wykonaj_Po_Enter.
                If e.KeyData = Keys.Return Then


                    If sb_symbol_ins.Visible Then
                        ' Relies on dti row i matching list item i.
                        symbol = dti.Rows(sb_symbol_ins.SelectedIndex).Item("tw_symbol").ToString.Trim
                    Else
                        symbol = sb_symbol.Text.Trim
                    End If
                    ' Also records the product id in twidwybr, or -1 when the symbol is unknown.
                    If wpisz_dane_tw(symbol) Then  'byl wpisany 
                        sb_symbol.Text = symbol
                        sb_symbol_ins.Visible = False
                        sb_symbol_ins.Items.Clear()
                        dti.Clear()
                        If (tx_nazwa = sb_nazwa.Text And txt_symb = symbol) Then
                            'zatwierdzam towar
                            Wykonaj_Po_Enter()
                            zostan = False
                        Else
                            'towar wybrany z listy wiec mam nazwe pozniej focus powinno byc ustawione na cene 
                            zostan = True
                            sb_symbol.Focus()
                        End If
                        Application.DoEvents()
                    Else
                        Application.DoEvents()
                        ' The tooltip shows the rejected symbol on its last line.
                        tipshow("Nie ma" + vbCrLf + "towaru" + vbCrLf + "o takim kodzie" + vbCrLf + symbol)
                    End If
                End If

                ' Esc czysci pole z symbolem
                If e.KeyData = Keys.Escape Then
                    ' Only hides the list; its items stay until the next search, Leave or Enter
                    ' clears them.
                    sb_symbol.Text = ""
                    sb_symbol_ins.Visible = False
                    dti.Clear()
                End If
                ' Up i Down - sterowanie lista instynktu
                If e.KeyData = Keys.Up Then
                    If sb_symbol_ins.Visible Then
                        If sb_symbol_ins.SelectedIndex > 0 Then sb_symbol_ins.SelectedIndex -= 1
                        ' Suppressing the key keeps the arrow from moving the caret in the text
                        ' box while it moves the list selection.
                        e.SuppressKeyPress = True
                    End If
                End If
                If e.KeyData = Keys.Down Then
                    If sb_symbol_ins.Visible Then
                        If sb_symbol_ins.SelectedIndex < sb_symbol_ins.Items.Count - 1 Then sb_symbol_ins.SelectedIndex += 1
                        e.SuppressKeyPress = True
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Anchored at the text box's horizontal centre and 1.5 box heights below its top: a box at
    ''' (100, 20) sized 80x20 gives (140, 50). The second call keeps it visible for 5000 ms.
    ''' </summary>
    Private Sub tipshow(ByVal tekst As String)
        tip.Show(tekst, sb_symbol.Parent, sb_symbol.Location.X + sb_symbol.Size.Width / 2, sb_symbol.Location.Y + 1.5 * sb_symbol.Size.Height, 1)
        tip.Show(tekst, sb_symbol.Parent, sb_symbol.Location.X + sb_symbol.Size.Width / 2, sb_symbol.Location.Y + 1.5 * sb_symbol.Size.Height, 5000)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Exact, case-sensitive per the table's settings, lookup by symbol. On a hit it fills the name
    ''' and price labels and stores tw_id; on a miss it returns False and sets twidwybr to -1,
    ''' leaving the labels unchanged. Before Init it returns False without touching anything.
    ''' </summary>
    Public Function wpisz_dane_tw(ByVal twc As String) As Boolean
        Dim towfind As Boolean = True
        If Not inited Then Return False
        Dim rowt As DataRow = TwTowary.Rows.Find(twc)
        If Not rowt Is Nothing Then
            sb_nazwa.Text = rowt.Item("tw_nazwa")
            ' Spaces in the format are literal group separators, and Trim drops the ones left in
            ' front of short numbers: 1234.5 becomes "1 234.50" where "." is the current culture's
            ' decimal separator.
            sb_cena.Text = CDbl(rowt.Item("tc_CenaNetto0")).ToString("### ### ### ##0.00").Trim 'tc_CenaNetto0
            twidwybr = rowt.Item("tw_id")
        Else
            towfind = False
            twidwybr = -1
        End If
        Return towfind
    End Function
End Class
