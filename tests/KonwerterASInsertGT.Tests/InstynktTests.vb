' tw_instynkt's product search in a symbol box, as a derived form class uses it.
Public Class InstynktTests
    Implements IClassFixture(Of BazaKlasy)
    Private ReadOnly Conn As SqlClient.SqlConnection

    Public Sub New(ByVal b As BazaKlasy)
        Conn = b.Conn
    End Sub

    ''' <summary>The caller's derived class: Enter on a confirmed product lands here.</summary>
    Private Class WyborTowaru
        Inherits tw_instynkt
        Public Zatwierdzone As New List(Of Integer)
        Public Wywolane As New List(Of String)
        Public Overrides Sub Wykonaj_Po_Enter()
            Zatwierdzone.Add(TwId_Wybranego)
        End Sub
        Public Overrides Sub Wykonaj_Po_F3()
            Wywolane.Add("F3")
        End Sub
        Public Overrides Function Wykonaj_Po_F2() As String
            Wywolane.Add("F2")
            Return "HERB-100"
        End Function
        Public Overrides Function Wykonaj_Po_Insert() As String
            Wywolane.Add("Insert")
            Return ""
        End Function
    End Class

    Private Shared Sub Wpisz(ByVal t As tw_instynkt, ByVal pole As TextBox, ByVal tekst As String)
        For Each z In tekst
            t.InstynktKeyPress(New KeyPressEventArgs(z)) ' KeyPress comes before the box takes the key
            ' Then the box takes it: a key replaces the selection, backspace with none removes the character before the caret.
            If z = ChrW(8) AndAlso pole.SelectionLength = 0 AndAlso pole.SelectionStart > 0 Then pole.Select(pole.SelectionStart - 1, 1)
            pole.SelectedText = If(z = ChrW(8), "", CStr(z))
        Next
    End Sub

    Private Shared Function Klawisz(ByVal t As tw_instynkt, ByVal k As Keys) As KeyEventArgs
        Dim e As New KeyEventArgs(k)
        t.InstynktKeyDown(e)
        Return e
    End Function

    <Fact>
    Public Sub Wyszukiwanie_ListaStrzalkiDwaEnteryEsc()
        Using fm As New Form, symbol As New TextBox, nazwa As New Label, cena As New Label, lista As New ListBox, tip As New ToolTip
            fm.Controls.AddRange({symbol, nazwa, cena, lista})
            fm.Show()
            Dim t As New WyborTowaru
            t.Init(symbol, nazwa, cena, lista, 1, Conn, tip, tw_instynkt.GTTypDok.FS)

            ' FS settings: sorted by description, products without free stock in MAG left out
            ' (CUKIER-1KG has none, HERB-100 all reserved), blocked KAWA-ZIARNO never listed.
            Wpisz(t, symbol, "k")
            Assert.True(lista.Visible)
            Assert.Equal({"KARTON - Karton zbiorczy zwrotny", "KAWA-500 - Kawa mielona 500 g"}, lista.Items.Cast(Of String)())
            Assert.Equal(0, lista.SelectedIndex)
            Assert.True(Klawisz(t, Keys.Down).SuppressKeyPress)
            Klawisz(t, Keys.Down) ' stays on the last one
            Klawisz(t, Keys.Up)
            Klawisz(t, Keys.Down)
            Assert.Equal(1, lista.SelectedIndex)

            Klawisz(t, Keys.Return) ' the first Enter shows the chosen product
            Assert.Equal("KAWA-500", symbol.Text)
            Assert.Equal("Kawa mielona 500 g", nazwa.Text)
            Assert.Equal("18,50", cena.Text)
            Assert.False(lista.Visible)
            Assert.Empty(t.Zatwierdzone)
            Klawisz(t, Keys.Return) ' the second confirms it
            Assert.Equal({1}, t.Zatwierdzone)

            Wpisz(t, symbol, "x")
            Assert.False(lista.Visible) ' nothing matches with an x in the symbol
            Wpisz(t, symbol, ChrW(8)) ' backspace: KAWA-500 again
            Assert.True(lista.Visible)
            Klawisz(t, Keys.Escape)
            Assert.Equal("", symbol.Text)
            Assert.False(lista.Visible)

            ' The search takes the text the box will show: a key over a selection replaces it, and
            ' backspace removes the selected span alone.
            symbol.Text = "KAWA-500"
            symbol.SelectAll()
            Wpisz(t, symbol, "k")
            Assert.Equal(2, lista.Items.Count)
            symbol.Text = "KAWA"
            symbol.Select(3, 1)
            Wpisz(t, symbol, ChrW(8))
            Assert.Equal({"KAWA-500 - Kawa mielona 500 g"}, lista.Items.Cast(Of String)())
            Klawisz(t, Keys.Escape)

            ' The derived form's hooks: F2 hands back a product that is then shown, F3 acts only on
            ' a found symbol, an empty answer to Insert changes nothing.
            Klawisz(t, Keys.F2)
            Assert.Equal("HERB-100", symbol.Text)
            Klawisz(t, Keys.F3)
            Klawisz(t, Keys.Insert)
            Assert.Equal("HERB-100", symbol.Text)
            symbol.Text = "NIEMA"
            Klawisz(t, Keys.F3)
            Assert.Equal({"F2", "F3", "Insert"}, t.Wywolane)
        End Using
    End Sub
End Class
