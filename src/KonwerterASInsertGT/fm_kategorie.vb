''' <summary>
''' Menu handlers for a form showing the grid dgv. The copy item passes dgv with False to
''' kopiuj_grid_do_schowka. The print and preview items each build a new DataGridPrinter over dgv
''' with the same title, page numbers and page centering, and differ only in passing PrintToPrinter
''' or PrintToPreview to Print. No state is kept between calls, so each print request sets up its
''' own printer object. The close button only closes the form.
''' </summary>
Public Class fm_kategorie


    Private Sub KopiujDoSchowkaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KopiujDoSchowkaToolStripMenuItem.Click
        kopiuj_grid_do_schowka(dgv, False)
    End Sub

    Private Sub DrukujKategorieToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DrukujKategorieToolStripMenuItem.Click
        Dim dgp As New DataGridPrinter(dgv)
        dgp.ShowTitle = True
        dgp.ShowPageNumbers = True
        dgp.CenterOnPage = True
        dgp.Title = "Kategorie w pliku eksportu AutoStacji"

        ' Print the DataGrid
        dgp.Print(Drawing.Printing.PrintAction.PrintToPrinter)
    End Sub

    Private Sub PodgladWydrukuToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PodgladWydrukuToolStripMenuItem.Click
        Dim dgp As New DataGridPrinter(dgv)
        dgp.ShowTitle = True
        dgp.ShowPageNumbers = True
        dgp.CenterOnPage = True
        dgp.Title = "Kategorie w pliku eksportu AutoStacji"

        ' Print the DataGrid
        dgp.Print(Drawing.Printing.PrintAction.PrintToPreview)
    End Sub

    Private Sub bt_zamknij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zamknij.Click
        Me.Close()
    End Sub
End Class
