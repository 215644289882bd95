Public Class StartTests
    <Fact>
    Public Sub Pomocnicze_ZamykajaKomunikat()
        Using o As New Okna()
            Wspolne_RALSAZA.blad("Test komunikatu")
            Assert.Contains("Test komunikatu", o.Komunikaty.Single())
        End Using
    End Sub
End Class
