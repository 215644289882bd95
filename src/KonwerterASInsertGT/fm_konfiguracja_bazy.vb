''' <summary>
''' Wybór serwera SQL i bazy danych podmiotu Insert GT. Serwer, sposób uwierzytelniania i login są
''' zapisywane w pliku XML obok programu pod kluczem programu i podpowiadane przy następnym starcie.
''' </summary>
Public Class fm_konfiguracja_bazy

    Public Enum RodzajUzyciaEnum
        UruchomienieProgramu = 0
    End Enum
    Public Enum RodzajBazLoginEnum
        MSSQL = 0
    End Enum
    Public Enum ZapiszWybranaBazeEnum
        NieZapisujWybranejBazy = 0
    End Enum

    ''' <summary>
    ''' Nazwa pliku ustawień programów (leży obok programu), wspólnego z GT_Login
    ''' </summary>
    Friend Const PlikUstawienXML As String = "Ustawienia_RALSAZA.xml"

    Public fmResult As Boolean = False
    ' Program uruchomiony przez Insert GT przez COM (z użytkownikiem GT). Tu nie ma COM, więc zawsze False.
    Public com_dll As Boolean = False
    Public com_GTUserID As Integer = -1
    Public com_GTUserNazwiskoImie As String = ""
    Public com_GTUserPasswd As String = ""
    Public SQLServerNazwa As String = ""
    Public SQLServerWinAuth As Boolean = False
    Public SQLServerLogin As String = ""
    Public SQLServerHaslo As String = ""
    Public SQLWybranaBaza As String = ""
    Public SQLWybranyPodmiot As String = ""
    Public SQLIntWybranyPodmiot As Integer = -1

    Private KluczXML As String = ""

    ''' <summary>
    ''' Przygotowuje okno: podpowiada serwer, uwierzytelnianie i login zapisane pod kluczem programu
    ''' (albo podane w argumentach, gdy serwer jest podany).
    ''' </summary>
    ''' <param name="Wlasciciel">okno programu</param>
    ''' <param name="RodzajUzycia">przy starcie programu</param>
    ''' <param name="NazwaProgramu">nazwa programu do tytułu okna</param>
    ''' <param name="KluczProgramuXML">klucz programu w pliku ustawień XML</param>
    ''' <param name="RodzajBazLogin">rodzaj serwera (MSSQL)</param>
    ''' <param name="Serwer">serwer SQL; pusty - z ustawień</param>
    ''' <param name="Login">login SQL (gdy serwer podany)</param>
    ''' <param name="Haslo">hasło SQL (gdy serwer podany)</param>
    ''' <param name="WinAuth">uwierzytelnianie Windows (gdy serwer podany)</param>
    ''' <param name="ZapiszWybranaBaze">czy zapamiętać wybraną bazę; NieZapisujWybranejBazy - okno pyta o bazę przy każdym starcie</param>
    Public Function Init(ByVal Wlasciciel As Form, ByVal RodzajUzycia As RodzajUzyciaEnum, ByVal NazwaProgramu As String, ByVal KluczProgramuXML As String, ByVal RodzajBazLogin As RodzajBazLoginEnum, ByVal Serwer As String, ByVal Login As String, ByVal Haslo As String, ByVal WinAuth As Boolean, ByVal ZapiszWybranaBaze As ZapiszWybranaBazeEnum) As Boolean
        fmResult = False
        KluczXML = KluczProgramuXML
        If Not String.IsNullOrEmpty(NazwaProgramu) Then
            Me.Text = "Wybór bazy danych Insert GT - " & NazwaProgramu
        End If
        If String.IsNullOrEmpty(Serwer) Then
            Serwer = CzytajUstawienieXML(KluczXML, "SQLServer", "")
            Login = CzytajUstawienieXML(KluczXML, "SQLLogin", "sa")
            WinAuth = (CzytajUstawienieXML(KluczXML, "SQLWinAuth", "0") = "1")
            Haslo = ""
        End If
        SQLServerNazwa = Serwer
        SQLServerLogin = Login
        SQLServerHaslo = Haslo
        SQLServerWinAuth = WinAuth
        ' Wybrana baza nie jest zapamiętywana (NieZapisujWybranejBazy), więc SQLWybranaBaza zostaje
        ' pusta i WyborBazy zawsze pokazuje okno.
        SQLWybranaBaza = ""
        SQLWybranyPodmiot = ""
        SQLIntWybranyPodmiot = -1
        tx_serwer.Text = Serwer
        tx_login.Text = Login
        tx_haslo.Text = Haslo
        rb_WinAuth.Checked = WinAuth
        rb_SqlAuth.Checked = Not WinAuth
        UstawLogin()
        cb_bazy.Items.Clear()
        Return True
    End Function

    Private Sub UstawLogin()
        tx_login.Enabled = rb_SqlAuth.Checked
        tx_haslo.Enabled = rb_SqlAuth.Checked
    End Sub

    Private Sub rb_SqlAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_SqlAuth.CheckedChanged, rb_WinAuth.CheckedChanged
        UstawLogin()
    End Sub

    ''' <summary>
    ''' Połączenie z serwerem wpisanym w oknie; Baza pusta - bez wyboru bazy
    ''' </summary>
    Private Function PolaczenieSQL(ByVal Baza As String) As SqlClient.SqlConnection
        Dim csb As New SqlClient.SqlConnectionStringBuilder
        csb.DataSource = tx_serwer.Text.Trim()
        If rb_WinAuth.Checked Then
            csb.IntegratedSecurity = True
        Else
            csb.UserID = tx_login.Text.Trim()
            csb.Password = tx_haslo.Text
        End If
        csb.ConnectTimeout = 10
        ' Połączenia okna są jednorazowe: po zamknięciu nie zostają w puli i nie trzymają bazy.
        csb.Pooling = False
        If Not String.IsNullOrEmpty(Baza) Then
            csb.InitialCatalog = Baza
        End If
        Return New SqlClient.SqlConnection(csb.ConnectionString)
    End Function

    Private Sub ZamknijPolaczenie(ByVal conn As SqlClient.SqlConnection)
        Try
            If conn.State <> ConnectionState.Closed Then
                conn.Close()
            End If
            conn.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bt_PobierzBazy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_PobierzBazy.Click
        Dim conn As SqlClient.SqlConnection
        Dim dt As New DataTable
        Dim nazwa As String
        cb_bazy.Items.Clear()
        If konfig_check(tx_serwer, ToolTip1, "Wpisz nazwę serwera SQL") = False Then Exit Sub
        Cursor = Cursors.WaitCursor
        conn = PolaczenieSQL("")
        If sql_Select(conn, True, dt, "SELECT name FROM sys.databases ORDER BY name", "Nie można połączyć się z serwerem SQL " & tx_serwer.Text.Trim() & " lub odczytać listy baz danych.") Then
            For Each w1 As DataRow In dt.Rows
                nazwa = w1.Item("name").ToString()
                ' Bazy systemowe serwera nie są bazami podmiotów.
                Select Case nazwa.ToLower()
                    Case "master", "tempdb", "model", "msdb"
                    Case Else
                        cb_bazy.Items.Add(nazwa)
                End Select
            Next
        End If
        ZamknijPolaczenie(conn)
        dt.Dispose()
        Cursor = Cursors.Default
        If cb_bazy.Items.Count > 0 Then
            cb_bazy.SelectedIndex = 0
            cb_bazy.Focus()
        Else
            TipShowUni(bt_PobierzBazy, ToolTip1, "Brak baz danych do wyboru", True)
        End If
    End Sub

    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_ok.Click
        Dim conn As SqlClient.SqlConnection
        Dim podmiot As Object = Nothing
        Dim ok As Boolean
        If konfig_check(tx_serwer, ToolTip1, "Wpisz nazwę serwera SQL") = False Then Exit Sub
        If konfig_check(cb_bazy, ToolTip1, "Pobierz listę baz danych i wybierz bazę podmiotu") = False Then Exit Sub
        Cursor = Cursors.WaitCursor
        ' Nazwa podmiotu to rekord firmy (adr_TypAdresu=8) w samej bazie, ten sam co czyta SprawdzNip.
        conn = PolaczenieSQL(cb_bazy.Text)
        ok = sql_Select_Value(conn, True, podmiot, "SELECT TOP 1 adr_Nazwa FROM dbo.adr__Ewid WHERE adr_TypAdresu=8 ORDER BY adr_Id", "adr_Nazwa", "Nie można odczytać danych podmiotu z bazy " & cb_bazy.Text & ".")
        ZamknijPolaczenie(conn)
        Cursor = Cursors.Default
        If ok = False Then Exit Sub
        If podmiot Is Nothing OrElse String.IsNullOrEmpty(podmiot.ToString().Trim()) Then
            TipShowUni(cb_bazy, ToolTip1, "Wybrana baza nie jest bazą podmiotu Insert GT", True)
            Exit Sub
        End If
        SQLServerNazwa = tx_serwer.Text.Trim()
        SQLServerWinAuth = rb_WinAuth.Checked
        SQLServerLogin = tx_login.Text.Trim()
        SQLServerHaslo = tx_haslo.Text
        SQLWybranaBaza = cb_bazy.Text
        SQLWybranyPodmiot = podmiot.ToString().Trim()
        SQLIntWybranyPodmiot = cb_bazy.SelectedIndex
        ZapiszUstawienieXML(KluczXML, "SQLServer", SQLServerNazwa)
        ZapiszUstawienieXML(KluczXML, "SQLWinAuth", IIf(SQLServerWinAuth, "1", "0"))
        ZapiszUstawienieXML(KluczXML, "SQLLogin", SQLServerLogin)
        fmResult = True
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        fmResult = False
        Me.Close()
    End Sub

    Private Shared Function SciezkaUstawienXML() As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PlikUstawienXML)
    End Function

    ''' <summary>
    ''' Odczytuje wartość Nazwa spod klucza programu z pliku ustawień XML; brak pliku lub wartości - Domyslna
    ''' </summary>
    Friend Shared Function CzytajUstawienieXML(ByVal KluczProgramuXML As String, ByVal Nazwa As String, ByVal Domyslna As String) As String
        Dim ret As String = Domyslna
        Dim xml As New System.Xml.XmlDocument
        Dim wezel As System.Xml.XmlNode
        Try
            If IO.File.Exists(SciezkaUstawienXML()) Then
                xml.Load(SciezkaUstawienXML())
                wezel = xml.DocumentElement.SelectSingleNode(KluczProgramuXML & "/" & Nazwa)
                If wezel IsNot Nothing Then
                    ret = wezel.InnerText
                End If
            End If
        Catch ex As Exception
            ret = Domyslna
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Zapisuje wartość Nazwa pod kluczem programu w pliku ustawień XML. Błąd zapisu nie przerywa pracy:
    ''' ustawienia są tylko podpowiedzią przy następnym starcie.
    ''' </summary>
    Friend Shared Sub ZapiszUstawienieXML(ByVal KluczProgramuXML As String, ByVal Nazwa As String, ByVal Wartosc As String)
        Dim xml As New System.Xml.XmlDocument
        Dim klucz, wezel As System.Xml.XmlNode
        Try
            If IO.File.Exists(SciezkaUstawienXML()) Then
                xml.Load(SciezkaUstawienXML())
            Else
                xml.AppendChild(xml.CreateXmlDeclaration("1.0", "utf-8", Nothing))
                xml.AppendChild(xml.CreateElement("Ustawienia"))
            End If
            klucz = xml.DocumentElement.SelectSingleNode(KluczProgramuXML)
            If klucz Is Nothing Then
                klucz = xml.DocumentElement.AppendChild(xml.CreateElement(KluczProgramuXML))
            End If
            wezel = klucz.SelectSingleNode(Nazwa)
            If wezel Is Nothing Then
                wezel = klucz.AppendChild(xml.CreateElement(Nazwa))
            End If
            wezel.InnerText = Wartosc
            xml.Save(SciezkaUstawienXML())
        Catch ex As Exception
        End Try
    End Sub
End Class
