' GT_Login as WyborBazy (Form1.StartIGenerowanieEPP.vb) calls it, over the stand-in's demo company database.
Public Class GTLoginTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes the class instance after each test, so every server a test here started with
    ''' UruchomSerwer is stopped by ZatrzymajSerwery before the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ZatrzymajSerwery()
    End Sub

    ''' <summary>Picks the user, types the password and presses Zaloguj, then runs dalej; posted so it runs in ShowDialog's own loop.</summary>
    Private Shared Sub Zaloguj(ByVal okno As Form, ByVal uzytkownik As String, ByVal haslo As String, Optional ByVal dalej As Action(Of GT_Login) = Nothing)
        Dim f = CType(okno, GT_Login)
        ' The steps run only after the dialog's loop starts pumping messages, and dalej runs after
        ' the click handler returns, so it sees the form as the login attempt left it.
        f.BeginInvoke(New Action(Sub()
                                     f.cb_uzytkownik.SelectedItem = uzytkownik
                                     f.tx_haslo.Text = haslo
                                     f.bt_zaloguj.PerformClick()
                                     If dalej IsNot Nothing Then dalej(f)
                                 End Sub))
    End Sub

    <Fact>
    Public Sub DobreHaslo_ZwracaUzytkownikaIPodajeGoNastepnymRazemPierwszego()
        Dim c = Polacz(UruchomSerwer())
        Dim fm As New GT_Login
        ' Init must succeed before ShowDialog, because it is what fills cb_uzytkownik with the
        ' users read from the database.
        Assert.True(fm.Init(c.SqlConn, Form1.Reg_Proj_XML, False, -1, ""))
        Using o As New Okna(Sub(okno) Zaloguj(okno, "Nowak Anna", "anna1"))
            fm.ShowDialog()
        End Using
        ' A non-negative fmResult marks a successful login; the wrong-password test checks that
        ' cancelling leaves it negative.
        Assert.True(fm.fmResult >= 0)
        Assert.Equal(2, fm.GTUserId)
        Assert.Equal("Nowak Anna", fm.GTNazwiskoImie)
        ' GTHaslo holds the password coded, so it is compared after PassDeCode turns it back into
        ' the typed "anna1".
        Assert.Equal("anna1", Wspolne_RALSAZA.PassDeCode(fm.GTHaslo))
        Assert.Equal(-1, fm.GTMagazynId)
        Assert.Equal(-1, fm.GTKasaId)
        fm.Dispose()

        Dim fm2 As New GT_Login
        ' A second Init over the same connection puts the last logged-in user first, which shows
        ' that the first login stored its choice.
        Assert.True(fm2.Init(c.SqlConn, Form1.Reg_Proj_XML, False, -1, ""))
        Assert.Equal("Nowak Anna", fm2.cb_uzytkownik.Items(0))
        fm2.Dispose()
        c.SqlConn.Close()
    End Sub

    <Fact>
    Public Sub ZleHaslo_Odrzucone()
        Dim c = Polacz(UruchomSerwer())
        ' Both are set inside the posted callback while the dialog is still open, and checked only
        ' after ShowDialog returns.
        Dim otwartePoZaloguj As Boolean, podpowiedz As String = Nothing
        Dim fm As New GT_Login
        Assert.True(fm.Init(c.SqlConn, Form1.Reg_Proj_XML, False, -1, ""))
        Using o As New Okna(Sub(okno) Zaloguj(okno, "Kowalski Jan", "zle", Sub(d)
                                                                          podpowiedz = TekstPodpowiedzi(d.ToolTip1)
                                                                          ' Visible still True means a wrong password keeps
                                                                          ' the dialog open instead of closing it.
                                                                          otwartePoZaloguj = d.Visible
                                                                          ' Cancel is what ends ShowDialog here; without it
                                                                          ' the test would wait on a dialog nobody closes.
                                                                          d.bt_anuluj.PerformClick()
                                                                      End Sub))
            fm.ShowDialog()
        End Using
        Assert.True(otwartePoZaloguj)
        Assert.Contains("Błędne", podpowiedz)
        Assert.True(fm.fmResult < 0)
        Assert.Equal(-1, fm.GTUserId)
        fm.Dispose()
        c.SqlConn.Close()
    End Sub

    ' The users cannot be read: a connection to a loopback port nothing listens on.
    <Fact>
    Public Sub Init_UzytkownicyNieDoOdczytu_False()
        ' Port 0 lets the system pick a free port; stopping the listener right away leaves that
        ' port closed, so the connection is refused rather than hanging.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Using o As New Okna()
            ' Connection Timeout=2 keeps the failing Init short, and Single requires exactly one
            ' message to have been shown.
            Assert.False(New GT_Login().Init(New SqlClient.SqlConnection("server=127.0.0.1," & port & ";uid=sa;pwd=x;Connection Timeout=2"), Form1.Reg_Proj_XML, False, -1, ""))
            Assert.Contains("Błąd odczytu użytkowników Insert GT", o.Komunikaty.Single())
        End Using
    End Sub
End Class
