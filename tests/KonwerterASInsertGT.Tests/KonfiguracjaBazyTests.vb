' fm_konfiguracja_bazy as WyborBazy (Form1.StartIGenerowanieEPP.vb) calls it, driven through its controls.
Public Class KonfiguracjaBazyTests
    Implements IDisposable

    ''' <summary>
    ''' Stops the servers this test's UruchomSerwer calls started once xUnit disposes the class
    ''' instance after the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ZatrzymajSerwery()
    End Sub

    Private Shared Function NoweOkno() As fm_konfiguracja_bazy
        Dim f As New fm_konfiguracja_bazy
        ' NieZapisujWybranejBazy is why a later NoweOkno offers the server and login again but
        ' leaves SQLWybranaBaza empty.
        Assert.True(f.Init(Nothing, fm_konfiguracja_bazy.RodzajUzyciaEnum.UruchomienieProgramu, Form1.reg_proj, Form1.Reg_Proj_XML, fm_konfiguracja_bazy.RodzajBazLoginEnum.MSSQL, "", "", "", False, fm_konfiguracja_bazy.ZapiszWybranaBazeEnum.NieZapisujWybranejBazy))
        Return f
    End Function

    ''' <summary>Fills server and SQL login and lists the databases, then runs dalej; posted so it runs in ShowDialog's own loop.</summary>
    Private Shared Sub Wypelnij(ByVal okno As Form, ByVal serwer As String, ByVal dalej As Action(Of fm_konfiguracja_bazy))
        Dim f = CType(okno, fm_konfiguracja_bazy)
        ' Queued with BeginInvoke, so the fields are filled only once the dialog is on screen and
        ' its loop is running.
        f.BeginInvoke(New Action(Sub()
                                     f.tx_serwer.Text = serwer
                                     f.rb_SqlAuth.Checked = True
                                     f.tx_login.Text = "sa"
                                     f.tx_haslo.Text = "x"
                                     ' The database list is fetched synchronously by this click,
                                     ' so cb_bazy is already filled when dalej reads it.
                                     f.bt_PobierzBazy.PerformClick()
                                     dalej(f)
                                 End Sub))
    End Sub

    <Fact>
    Public Sub WybranaBaza_ZwracaBazeINazwePodmiotu()
        Dim serwer = UruchomSerwer()
        Dim bazy As New List(Of String)
        Dim f = NoweOkno()
        Using o As New Okna(Sub(okno) Wypelnij(okno, serwer, Sub(d)
                                                                 ' The items are copied while the dialog exists,
                                                                 ' because they are checked after ShowDialog returns.
                                                                 bazy.AddRange(d.cb_bazy.Items.Cast(Of String)())
                                                                 d.cb_bazy.SelectedItem = "GT_DEMO"
                                                                 d.bt_ok.PerformClick()
                                                             End Sub))
            f.ShowDialog()
            ' An empty Komunikaty shows that the whole pick, from fetching databases to OK, showed
            ' no message box.
            Assert.Empty(o.Komunikaty)
        End Using
        Assert.Contains("GT_DEMO", bazy)
        ' The system database master is left out of the offered list, while the demo database is
        ' kept.
        Assert.DoesNotContain("master", bazy)
        Assert.True(f.fmResult)
        Assert.Equal("GT_DEMO", f.SQLWybranaBaza)
        Assert.Equal("Firma Demonstracyjna Sp. z o.o.", f.SQLWybranyPodmiot)
        ' The server name comes back exactly as typed, including the port part that UruchomSerwer
        ' put in it.
        Assert.Equal(serwer, f.SQLServerNazwa)
        Assert.Equal("sa", f.SQLServerLogin)
        Assert.False(f.com_dll)
        f.Dispose()

        ' The next start offers the server and login, but not the database, so the dialog opens again.
        Dim f2 = NoweOkno()
        Assert.Equal(serwer, f2.tx_serwer.Text)
        Assert.Equal("sa", f2.tx_login.Text)
        Assert.Equal("", f2.SQLWybranaBaza)
        f2.Dispose()
    End Sub

    ' The stand-in accepts any login and password, so the refusal it can produce is a server that
    ' does not answer: a loopback port nothing listens on.
    <Fact>
    Public Sub SerwerNiedostepny_OknoZostajeIBazaNieJestZwracana()
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim serwer = "127.0.0.1," & CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim otwartePoOK As Boolean, podpowiedz As String = Nothing
        Dim f = NoweOkno()
        Using o As New Okna(Sub(okno) Wypelnij(okno, serwer, Sub(d)
                                                                 ' OK is pressed with no database listed, after the
                                                                 ' fetch has failed.
                                                                 d.bt_ok.PerformClick()
                                                                 podpowiedz = TekstPodpowiedzi(d.ToolTip1)
                                                                 otwartePoOK = d.Visible
                                                                 d.bt_anuluj.PerformClick()
                                                             End Sub))
            f.ShowDialog()
            ' Exactly one message box comes up, the connection error, and the OK press that
            ' follows shows no message box of its own.
            Assert.Contains("Nie można połączyć się z serwerem SQL", o.Komunikaty.Single())
        End Using
        Assert.True(otwartePoOK)
        ' The hint text breaks lines with vbCrLf, so the line breaks are turned into spaces before
        ' looking for the phrase.
        Assert.Contains("wybierz bazę", podpowiedz.Replace(vbCrLf, " "))
        Assert.False(f.fmResult)
        Assert.Equal("", f.SQLWybranaBaza)
        f.Dispose()
    End Sub
End Class
