' GT_WyborDaty's event, callback and Zakoncz; the ranges of its menu items are tested elsewhere.
Public Class WyborDatyTests
    ''' <summary>
    ''' WithEvents lets the Handles clause count each PoZmianieDaty raise in Zdarzenia.
    ''' </summary>
    Private WithEvents Wybor As GT_WyborDaty
    Private Zdarzenia As Integer

    Private Sub Wybor_PoZmianieDaty() Handles Wybor.PoZmianieDaty
        Zdarzenia += 1
    End Sub

    <Fact>
    Public Sub ZdarzenieWywolanieIZakoncz()
        Using lnk As New LinkLabel With {.Text = "Okres"}, menu As New ContextMenuStrip
            Wybor = New GT_WyborDaty
            Dim wywolania As New List(Of Object)
            Dim pierwsze = 0
            ' Only the last registered callback is kept, so pierwsze stays 0.
            Wybor.DodajUruchomienieProceduryPoZmianieDaty(Sub(s, e) pierwsze += 1)
            Wybor.DodajUruchomienieProceduryPoZmianieDaty(Sub(s, e) wywolania.Add(s)) ' replaces the first
            Assert.True(Wybor.Init(lnk, menu, enumWyborDatyOkresy.BiezacyMiesiac))
            Assert.Equal(1, Zdarzenia) ' the start period fires both
            Assert.Equal(1, wywolania.Count)

            Dim rok = CType(menu.Items("MnuBiezRok"), ToolStripMenuItem)
            rok.PerformClick()
            Assert.Equal(2, Zdarzenia)
            ' The callback's sender is the GT_WyborDaty itself.
            Assert.Equal({Wybor, Wybor}, wywolania)
            Assert.Equal(0, pierwsze)
            Assert.Equal("bieżący rok ▼", lnk.Text)

            ' Zakoncz puts back the link's original text and empties the menu; the rok item still
            ' exists, but clicking it fires nothing.
            Wybor.Zakoncz()
            Assert.Equal("Okres", lnk.Text)
            Assert.Equal(0, menu.Items.Count)
            rok.PerformClick() ' detached: nothing fires
            Assert.Equal(2, Zdarzenia)
            Assert.Equal(2, wywolania.Count)
        End Using
    End Sub
End Class
