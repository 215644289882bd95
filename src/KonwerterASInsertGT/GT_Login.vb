''' <summary>
''' Logowanie użytkownika Insert GT (pd_Uzytkownik) w wybranej bazie podmiotu. Ostatnio zalogowany
''' użytkownik jest zapisywany pod kluczem programu w pliku ustawień XML i podpowiadany jako pierwszy.
''' </summary>
Public Class GT_Login

    Public fmResult As Integer = -1
    Public GTUserId As Integer = -1
    Public GTNazwiskoImie As String = ""
    ' Hasło w postaci zakodowanej (PassCode), tak jak w bazie
    Public GTHaslo As String = ""
    Public GTMagazynId As Integer = -1
    Public GTKasaId As Integer = -1

    Private KluczXML As String = ""
    ' Wiersze pd_Uzytkownik w kolejności pozycji cb_uzytkownik
    Private Uzytkownicy As New List(Of DataRow)

    ''' <summary>
    ''' Odczytuje użytkowników Insert GT z bazy podmiotu.
    ''' </summary>
    ''' <param name="SqlConn">połączenie z bazą podmiotu</param>
    ''' <param name="KluczProgramuXML">klucz programu w pliku ustawień XML (ostatnio zalogowany użytkownik)</param>
    ''' <param name="WyborMagazynuIKasy">wybór magazynu i kasy - tylko dla programu kasowego; False - GTMagazynId i GTKasaId zostają -1</param>
    ''' <param name="MagazynId">podpowiadany magazyn (przy wyborze magazynu i kasy)</param>
    ''' <param name="KasaNazwa">podpowiadana kasa (przy wyborze magazynu i kasy)</param>
    ''' <returns>False - nie można odczytać użytkowników (komunikat już pokazany)</returns>
    Public Function Init(ByVal SqlConn As SqlClient.SqlConnection, ByVal KluczProgramuXML As String, ByVal WyborMagazynuIKasy As Boolean, ByVal MagazynId As Integer, ByVal KasaNazwa As String) As Boolean
        Dim dt As New DataTable
        Dim OstatniId As String
        fmResult = -1
        KluczXML = KluczProgramuXML
        Uzytkownicy.Clear()
        cb_uzytkownik.Items.Clear()
        If sql_Select(SqlConn, True, dt, "SELECT uz_Id, uz_Nazwisko, uz_Imie, uz_Haslo FROM dbo.pd_Uzytkownik ORDER BY uz_Nazwisko, uz_Imie", "Błąd odczytu użytkowników Insert GT") = False Then
            Return False
        End If
        If dt.Rows.Count = 0 Then
            blad("~Brak użytkowników Insert GT w wybranej bazie.")
            Return False
        End If
        OstatniId = fm_konfiguracja_bazy.CzytajUstawienieXML(KluczXML, "GTUserId", "")
        For Each w1 As DataRow In dt.Rows
            If w1.Item("uz_Id").ToString() = OstatniId Then
                Uzytkownicy.Insert(0, w1)
            Else
                Uzytkownicy.Add(w1)
            End If
        Next
        For Each w1 As DataRow In Uzytkownicy
            cb_uzytkownik.Items.Add(NazwiskoImie(w1))
        Next
        cb_uzytkownik.SelectedIndex = 0
        Return True
    End Function

    Private Function NazwiskoImie(ByVal w1 As DataRow) As String
        Return (w1.Item("uz_Nazwisko").ToString().Trim() & " " & w1.Item("uz_Imie").ToString().Trim()).Trim()
    End Function

    Private Sub GT_Login_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        tx_haslo.Focus()
    End Sub

    Private Sub bt_zaloguj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zaloguj.Click
        Dim w1 As DataRow
        If konfig_check(cb_uzytkownik, ToolTip1, "Wybierz użytkownika") = False Then Exit Sub
        w1 = Uzytkownicy(cb_uzytkownik.SelectedIndex)
        ' W bazie hasło jest zakodowane PassCode; puste uz_Haslo to użytkownik bez hasła.
        If PassDeCode(w1.Item("uz_Haslo").ToString()) <> tx_haslo.Text Then
            tx_haslo.Text = ""
            tx_haslo.Focus()
            TipShowUni(tx_haslo, ToolTip1, "Błędne hasło", True)
            Exit Sub
        End If
        GTUserId = w1.Item("uz_Id")
        GTNazwiskoImie = NazwiskoImie(w1)
        GTHaslo = w1.Item("uz_Haslo").ToString()
        fm_konfiguracja_bazy.ZapiszUstawienieXML(KluczXML, "GTUserId", GTUserId.ToString())
        fmResult = 0
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        fmResult = -1
        Me.Close()
    End Sub
End Class
