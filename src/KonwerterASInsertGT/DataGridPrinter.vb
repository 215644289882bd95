''' <summary>
''' Prints or previews a DataGridView as a table: the title, the headers of the visible columns in
''' their display order and the rows' texts as the grid shows them, page after page.
''' </summary>
Public Class DataGridPrinter
    Public ShowTitle As Boolean = False
    Public ShowPageNumbers As Boolean = False
    Public CenterOnPage As Boolean = False
    Public Title As String = ""

    ' Every text drawn on the pages of the last run, in drawing order, for the tests to check.
    Friend ReadOnly Narysowane As New List(Of String)

    Private ReadOnly Grid As DataGridView
    Private Kolumny As List(Of DataGridViewColumn)
    Private Wiersze As List(Of DataGridViewRow)
    Private NastepnyWiersz As Integer
    Private Strona As Integer

    Public Sub New(ByVal grid As DataGridView)
        Me.Grid = grid
    End Sub

    ''' <summary>
    ''' PrintToPreview shows the pages in a preview window; any other action prints on the default
    ''' printer. A missing printer or a failed job is reported with blad.
    ''' </summary>
    Public Sub Print(ByVal Akcja As Drawing.Printing.PrintAction)
        Try
            Using doc As Drawing.Printing.PrintDocument = UtworzDokument()
                ' Without a printer the framework cannot lay out a page, and the preview window
                ' would fail only while it paints, so the check comes first.
                If Not doc.PrinterSettings.IsValid Then Throw New Drawing.Printing.InvalidPrinterException(doc.PrinterSettings)
                If Akcja = Drawing.Printing.PrintAction.PrintToPreview Then
                    Using dlg As New PrintPreviewDialog
                        dlg.Document = doc
                        dlg.ShowDialog()
                    End Using
                Else
                    doc.Print()
                End If
            End Using
        Catch ex As Exception
            blad("Błąd drukowania", ex)
        End Try
    End Sub

    Friend Function UtworzDokument() As Drawing.Printing.PrintDocument
        Dim doc As New Drawing.Printing.PrintDocument
        doc.DocumentName = If(String.IsNullOrEmpty(Title), "Wydruk", Title)
        AddHandler doc.BeginPrint, AddressOf doc_BeginPrint
        AddHandler doc.PrintPage, AddressOf doc_PrintPage
        Return doc
    End Function

    Private Sub doc_BeginPrint(ByVal sender As Object, ByVal e As Drawing.Printing.PrintEventArgs)
        Kolumny = Grid.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList
        Wiersze = Grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Visible AndAlso Not r.IsNewRow).ToList
        NastepnyWiersz = 0
        Strona = 0
        Narysowane.Clear()
    End Sub

    Private Sub doc_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
        Dim g As Graphics = e.Graphics
        ' Margins come in hundredths of an inch, the page's own unit, and the grid's column widths
        ' in pixels, taken as hundredths too. A printer's page is laid out in points instead, as
        ' Mono's printer surface draws text in points whatever the page unit; its preview bitmaps
        ' draw text right only in the page's own unit.
        Dim Pkt As Single = 1
        If Not CType(sender, Drawing.Printing.PrintDocument).PrintController.IsPreview Then
            g.PageUnit = GraphicsUnit.Point
            Pkt = 0.72F
        End If
        Dim m As New RectangleF(e.MarginBounds.X * Pkt, e.MarginBounds.Y * Pkt, e.MarginBounds.Width * Pkt, e.MarginBounds.Height * Pkt)
        Dim Czcionka As Font = Grid.Font
        Dim Naglowek As New Font(Czcionka, FontStyle.Bold)
        Dim Wysokosc As Single = Czcionka.GetHeight(g) + 4
        Dim Piksele As Integer = Kolumny.Sum(Function(c) c.Width)
        ' Units per grid pixel, fewer when the table is wider than the page.
        Dim Skala As Single = Math.Min(Pkt, m.Width / Piksele)
        Dim x0 As Single = m.Left + If(CenterOnPage, (m.Width - Piksele * Skala) / 2, 0)
        Dim y As Single = m.Top

        Strona += 1
        If ShowTitle Then
            Using TytulCzcionka As New Font(Czcionka.FontFamily, 14, FontStyle.Bold)
                PrintStringMaxWidth(e, Title, Brushes.Black, TytulCzcionka, CInt(m.Left), CInt(y), CInt(m.Width), True, True)
                Narysowane.Add(Title)
                y += TytulCzcionka.GetHeight(g) + Wysokosc / 2
            End Using
        End If

        Dim Teksty As New List(Of String)
        For Each c As DataGridViewColumn In Kolumny
            Teksty.Add(c.HeaderText)
        Next
        Wiersz(g, Teksty, Nothing, Naglowek, x0, y, Wysokosc, Skala, Brushes.LightGray)
        y += Wysokosc

        ' Each page takes at least one row, so a row taller than the page cannot stop the run.
        Dim NaStronie As Integer = 0
        Do While NastepnyWiersz < Wiersze.Count AndAlso (NaStronie = 0 OrElse y + Wysokosc <= m.Bottom)
            Dim r As DataGridViewRow = Wiersze(NastepnyWiersz)
            Teksty.Clear()
            For Each c As DataGridViewColumn In Kolumny
                Teksty.Add(Convert.ToString(r.Cells(c.Index).FormattedValue))
            Next
            Wiersz(g, Teksty, r, Czcionka, x0, y, Wysokosc, Skala, Nothing)
            y += Wysokosc
            NastepnyWiersz += 1
            NaStronie += 1
        Loop

        If ShowPageNumbers Then
            Dim Numer As String = "Strona " & Strona.ToString
            Dim sf As New StringFormat With {.Alignment = StringAlignment.Center}
            g.DrawString(Numer, Czcionka, Brushes.Black, New RectangleF(m.Left, m.Bottom + Wysokosc / 2, m.Width, Wysokosc), sf)
            Narysowane.Add(Numer)
        End If
        Naglowek.Dispose()
        e.HasMorePages = NastepnyWiersz < Wiersze.Count
    End Sub

    ''' <summary>
    ''' One line of the table, a framed cell for each visible column; a grid row (Nothing for the
    ''' headers) gives the cells' alignment.
    ''' </summary>
    Private Sub Wiersz(ByVal g As Graphics, ByVal Teksty As List(Of String), ByVal r As DataGridViewRow, ByVal f As Font, _
                       ByVal x As Single, ByVal y As Single, ByVal h As Single, ByVal Skala As Single, ByVal Tlo As Brush)
        For i As Integer = 0 To Kolumny.Count - 1
            Dim Komorka As New RectangleF(x, y, Kolumny(i).Width * Skala, h)
            Dim sf As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, _
                                             .FormatFlags = StringFormatFlags.NoWrap, .Alignment = StringAlignment.Center}
            If r IsNot Nothing Then
                Dim Wyrownanie As String = r.Cells(Kolumny(i).Index).InheritedStyle.Alignment.ToString
                sf.Alignment = If(Wyrownanie.EndsWith("Center"), StringAlignment.Center, If(Wyrownanie.EndsWith("Right"), StringAlignment.Far, StringAlignment.Near))
            End If
            If Tlo IsNot Nothing Then g.FillRectangle(Tlo, Komorka)
            g.DrawRectangle(Pens.Black, Komorka.X, Komorka.Y, Komorka.Width, Komorka.Height)
            Komorka.Inflate(-2, 0)
            g.DrawString(Teksty(i), f, Brushes.Black, Komorka, sf)
            Narysowane.Add(Teksty(i))
            x += Kolumny(i).Width * Skala
        Next
    End Sub
End Class
