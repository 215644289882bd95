' Handles form startup and document export. On first show it checks the licence and connects to
' SQL Server through the database-picker and user-login dialogs. It then runs the date-guarded
' 10-day trial check and ends the program if the session is still in demo mode. The export path
' fills the category dictionary inside a transaction and writes selected rows of Faktury into one
' Windows-1250 .epp file: trade documents first, then cash documents, then the contractors from
' Firmy. A BackgroundWorker hosts the LogImportu dialog on its own thread, and the Log* helpers
' marshal updates to it through ffm.Invoke.
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Imports Wspolne_RALSAZA.myExec
Imports Wspolne_RALSAZA.MyTabExec
Imports Wspolne_RALSAZA.Konfiguracja_RALSAZA
Imports System.Threading

Partial Public Class Form1
  Inherits System.Windows.Forms.Form

 ''' <summary>
 ''' Startup order matters: licence, then connection and login, then NIP check, then the trial. Each
 ''' later step needs Myconn.SqlConn and konf, which WyborBazy sets up. InitOK stays False until the
 ''' end, so an early End leaves the connection marked as not initialised.
 ''' </summary>
 Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
  Me.Activate()
  Refresh()
  Application.DoEvents()
  'jeżeli przerwana inicjalizacja
  Myconn.InitOK = False
  'sprawdź poprawność licencji
  If Not ReadLicense("") Then
   End
  End If
  'Połącz z bazą SQL
  If WyborBazy(False) = False Then
   ' Closes the connection before End so that no pooled connection is left open.
   ZamknijSQL()
   End
  End If

  ' If the selected company's NIP does not match the licensed one (oknip), the session starts in
  ' demo mode.
  If SprawdzNip(Myconn.SqlConn, oknip, False) = False Then
   demo = True
  End If
  If demo = False Then
   ' The company is licensed, but it is also the demo NIP; only the permission level is raised.
   If SprawdzNip(Myconn.SqlConn, "111-11-11-111", False) Then
    WersjaUprawenien = 999
   End If
  End If

  ' The trial block runs only in demo mode with WersjaDoPisania off. If demo is set and
  ' WersjaDoPisania is on, the Else branch hides the label and the End at the bottom still runs.
  If demo = True And WersjaDoPisania = False Then
    lb_demo.Visible = True
    WersjaUprawenien = 999
    Dim dt As Date
    ' The server clock is used rather than the local one, falling back to the local clock if the
    ' query fails. dts keeps the date part only.
    If Not sql_Select_Value(Myconn.SqlConn, True, dt, "SELECT GETDATE () as DT", "DT", Nothing, Nothing, 1500) Then
     dt = Date.Now
    End If
    Dim dts As New DateTime(dt.Year, dt.Month, dt.Day)
    Dim dtp As String
    Dim dtt() As String
    ' VStr2 stores two encoded dates separated by Chr(253): the trial end date, then the date of
    ' the last run. An empty value means the trial has never been started.
    If String.IsNullOrEmpty(konf.VStr2.Trim()) Then
     demodata = New DateTime(Date.Today.Year, Date.Today.Month, Date.Today.Day)
     demodata = demodata.AddDays(10) ' 10  dni próbnych
     ' On the first run the stored pair is (today + 10 days, today). dt is set to dts so the
     ' clock-rollback test below cannot fire on that same run.
     konf.VStr2 = PassCode(Str2Date(demodata, Str2DateEnum.yyyymmdd)) & Chr(253) & PassCode(Str2Date(dts, Str2DateEnum.yyyymmdd))
     dt = dts
     If konf.WriteConfig(Nothing) = True Then
      blad("Aktywowano próbną 10 dniową wersję testową programu" & vbCrLf & "Konwerter AutoStacja do Insert GT" & vbCrLf & "Po minięciu okresu testowego będzie można testować program tylko z podmiotem próbnym o NIP 111-11-11-111.", Nothing, Nothing, Nothing)
     Else
      ' A fixed past date used as the expiry disables the trial for good; the same value is used
      ' for every failure below.
      demodata = New DateTime(1980, 1, 1)
     End If
    Else
     ' Any malformed stored value disables the trial: a wrong part count, a decoded text that is
     ' not 10 characters, or text that is not a date.
     dtt = konf.VStr2.Split(Chr(253))
     If dtt.Length = 2 Then
      dtp = PassDeCode(dtt(0))
      If dtp.Length = 10 AndAlso IsDate(dtp) Then
       demodata = dtp
      Else
       demodata = New DateTime(1980, 1, 1)
      End If
      dtp = PassDeCode(dtt(1))
      If dtp.Length = 10 AndAlso IsDate(dtp) Then
       dt = dtp
      Else
       demodata = New DateTime(1980, 1, 1)
       dt = dts
      End If
     Else
      demodata = New DateTime(1980, 1, 1)
      dt = dts
     End If
    End If
    ' dt now holds the last-run date. For example, if the stored last run is the 20th and the
    ' server says the 18th, the clock went back and the trial is cancelled.
    If dts < dt Then
     blad("Wykryto zmianę daty systemowej na wcześniejszą." & vbCrLf & _
     "Wersja DEMO 10 dniowa została wyłączona !!!", Nothing, Nothing, Nothing)
     demodata = New DateTime(1980, 1, 1)
    End If
    ' The pair is rewritten on every run so the last-run date follows the server date. Once the
    ' expiry is reset, the past date is stored and the trial cannot come back.
    konf.VStr2 = PassCode(Str2Date(demodata, Str2DateEnum.yyyymmdd)) & Chr(253) & PassCode(Str2Date(dts, Str2DateEnum.yyyymmdd))
    ' If the configuration cannot be saved, the trial is refused, so unsaved state cannot extend
    ' it.
    If konf.WriteConfig(Nothing) = False Then
     demodata = New DateTime(1980, 1, 1)
    End If
    ' The comparison includes the end day. An expiry of today + 10 lets the program run for 11
    ' calendar days, counting day 0.
    If demodata >= dts Then
     blad("Uruchomiono wersję testową programu." & vbCrLf & "Program będzie działał bez ograniczeń do dnia:  " & Str2Date(demodata, Str2DateEnum.yyyymmdd), Nothing, Nothing, Nothing)
     demo = False
    Else
     blad("Minął 10 dniowy czas testowy." & vbCrLf & "Program będzie działał tylko z podmiotem DEMO o numerze NIP 111-11-11-111", Nothing, Nothing, Nothing)
    End If
   ' An expired trial still works with the demo company, so demo is cleared when the connected
   ' company has the demo NIP.
   If SprawdzNip(Myconn.SqlConn, "111-11-11-111", False) = True Then demo = False
  Else
  lb_demo.Visible = False
  End If

  OkresZaznacz.Init(lk_WybierzOkres, mnu_WyborOkres, enumWyborDatyOkresy.BiezacyMiesiac)
  Myconn.InitOK = True

  PrgInit = True
  ' A session still in demo mode at this point ends the process.
  If demo = True Then End
 End Sub

 ''' <summary>
 ''' Both steps swallow exceptions, so this can be called on a half-initialised connection.
 ''' </summary>
 Private Sub ZamknijSQL()
  Try
   If Myconn.SqlConn.State Then
    Myconn.SqlConn.Close()
   End If
  Catch ex As Exception
  End Try
  Try
   SqlClient.SqlConnection.ClearAllPools()
  Catch ex As Exception
  End Try
 End Sub

 ''' <summary>
 ''' Returns True only when the database is chosen, the connection is opened, a user is logged in
 ''' and Init_Form succeeds. Every False path after the connection is set up closes it first.
 ''' </summary>
 Private Function WyborBazy(ByVal ZmianaBazy As Boolean) As Boolean
  Dim myres As Boolean = True
  Dim f1 As New fm_konfiguracja_bazy
  With f1
   If .Init(Me, fm_konfiguracja_bazy.RodzajUzyciaEnum.UruchomienieProgramu, reg_proj, Reg_Proj_XML, fm_konfiguracja_bazy.RodzajBazLoginEnum.MSSQL, "", "", "", False, fm_konfiguracja_bazy.ZapiszWybranaBazeEnum.NieZapisujWybranejBazy) = False Then
    End
   End If
   ' Forced database change always shows the picker. Otherwise the picker opens only when no
   ' database is stored and no user came from com_dll. In the com_dll case the user is taken over
   ' without a login dialog.
   If ZmianaBazy = True Then
    .ShowDialog(Me)
   Else
    If .com_dll = False Then
     If String.IsNullOrEmpty(.SQLWybranaBaza) = True Then
      .ShowDialog(Me)
     End If
    Else
     Myconn.GTUserId = .com_GTUserID
     Myconn.GTUserNazwiskoImie = .com_GTUserNazwiskoImie
     Myconn.GTUserHaslo = .com_GTUserPasswd
    End If
   End If
   If .fmResult = False Then Return False
   Myconn.GTNazwaPodmiotu = .SQLWybranyPodmiot
   Myconn.GTPodmiotIdx = .SQLIntWybranyPodmiot
   Myconn.SqlBaza = .SQLWybranaBaza
   Myconn.SqlLogin = .SQLServerLogin.Trim
   Myconn.SqlHaslo = .SQLServerHaslo
   Myconn.WinAuth = .SQLServerWinAuth
   Myconn.SqlSrv = .SQLServerNazwa.Trim()
   .Dispose()
  End With
  If UstawSQL(Myconn, reg_proj, Me) = False Then
   ZamknijSQL()
   Return False
  End If
  ' The login dialog appears when com_dll supplied no user (id 0 or less) or the database is being
  ' changed. A negative fmResult means the login was cancelled.
  If Myconn.GTUserId <= 0 Or ZmianaBazy = True Then
   Dim fm As New GT_Login
   If fm.Init(Myconn.SqlConn, Reg_Proj_XML, False, -1, "") Then
    fm.ShowDialog(Me)
    If fm.fmResult >= 0 Then
     Myconn.GTUserNazwiskoImie = fm.GTNazwiskoImie
     Myconn.GTUserId = fm.GTUserId
     Myconn.GTUserHaslo = fm.GTHaslo
     Myconn.GTMagazynId = fm.GTMagazynId
     Myconn.GTKasaId = fm.GTKasaId
    Else
     ZamknijSQL()
     Return False
    End If
   Else
    ZamknijSQL()
    Return False
   End If
  End If
  ' Configuration is bound to the open connection, so it can only be built after login.
  ' Form1_Shown reads konf.VStr2 right after this call.
  konf = New Konfiguracja_RALSAZA(Myconn.SqlConn, 0, ProgramNumer)
  RegPath = New RegistryConfiguration(reg_proj, False)

  ' Creates empty AsPath and EppPath keys so later reads such as the one in
  ' bt_przegladaj_EPP_Click find them.
  If RegPath.CheckRegKey("AsPath") = False Then
   RegPath.WriteRegConfigKey("AsPath", "")
  End If
  If RegPath.CheckRegKey("EppPath") = False Then
   RegPath.WriteRegConfigKey("EppPath", "")
  End If
  myres = Init_Form()
  If myres = False Then
   ZamknijSQL()
  Else
   lb_status.Text = "Zalogowano: " & Myconn.GTUserNazwiskoImie
  End If
  Return myres
 End Function

 Private Sub lk_ZaznaczOkres_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczOkres.LinkClicked
  For Each w1 As DataRow In Faktury.Rows
   ' Only marks rows whose issue date falls in the chosen period, with both ends included. Rows
   ' outside the period keep their current mark.
   If w1.Item("dok_DataWystaw") >= OkresZaznacz.DataOd And w1.Item("dok_DataWystaw") <= OkresZaznacz.DataDo Then
    w1.Item("zaznacz") = True
   End If
  Next
 End Sub

 Private Sub lk_zaznacz_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lk_zaznacz.LinkClicked
  For Each w1 As DataRow In Faktury.Rows
   w1.Item("zaznacz") = True
  Next
 End Sub

 Private Sub lk_odznacz_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lk_odznacz.LinkClicked
  For Each w1 As DataRow In Faktury.Rows
   w1.Item("zaznacz") = False
  Next
 End Sub

 ''' <summary>
 ''' Only sets a flag; whatever loop reads PrzerwijImport has to check it itself.
 ''' </summary>
 Private Sub bt_PrzerwijImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_PrzerwijImport.Click
  PrzerwijImport = True
 End Sub

 ''' <summary>
 ''' The log dialog is shown modally on the worker thread, so it has its own message loop.
 ''' ShowDialog blocks until the user closes it, and the flag stays True for that whole time.
 ''' </summary>
 Private Sub bw_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwLogImport.DoWork
  bgwLogImport_work = True
  ffm = New LogImportu
  ffm.bt_zamknij.Visible = False
  ffm.bt_PrzerwijImport.Visible = True
  ffm.ShowDialog()
  ffm.Close()
  ffm.Dispose()
  ffm = Nothing
  bgwLogImport_work = False
  bgwLogImport.CancelAsync()
 End Sub

 Private Sub bw_Complete(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwLogImport.RunWorkerCompleted
  ' Cleans up if the worker finished while the form was still alive.
  If ffm Is Nothing = False Then
   ffm.Close()
   ffm.Dispose()
   ffm = Nothing
  End If
  bgwLogImport_work = False
 End Sub

 'Set Object From Background Thread.
 Private Sub SetProcent_TS(ByVal prc As Integer)
  ffm.pg1.Value = prc
 End Sub

 Private Sub SetPrzyciski_TS()
  ffm.bt_zamknij.Visible = True
  ffm.bt_PrzerwijImport.Visible = False
  ffm.BringToFront()
  ' Switching TopMost on and off brings the window in front of other windows without keeping it
  ' pinned there.
  ffm.TopMost = True
  ffm.TopMost = False
  ffm.Focus()
  ffm.pg1.Visible = False
  ffm.lb_opis.Visible = False
  ffm.bt_zamknij.Focus()
 End Sub

 Private Sub SetLabel_TS(ByVal opis As String)
  ffm.lb_opis.Text = opis
 End Sub

 'Set Object From Background Thread.
 Private Sub SetLog_TS(ByVal opis As String)
  ffm.tx_log.Text = opis
 End Sub

 ''' <summary>
 ''' The text accumulates, and the whole log is resent on every call. Like the other Log* helpers,
 ''' it needs ffm to exist with its handle created, that is while bw_DoWork is showing it.
 ''' </summary>
 Private Sub LogImport(ByVal opis As String)
  Dim D As New DelegateSetLog(AddressOf SetLog_TS)
  LogImportStr += opis
  ffm.Invoke(D, LogImportStr)
 End Sub

 Private Sub LogPrc(ByVal prc As Integer)
  Dim D As New DelegateSetProcent(AddressOf SetProcent_TS)
  ffm.Invoke(D, prc)
 End Sub

 Private Sub LogPrzyciski()
  ' Create instance of delegate.
  Dim D As New DelegateSetPrzyciski(AddressOf SetPrzyciski_TS)
  ffm.Invoke(D)
 End Sub

 Private Sub LogOpis(ByVal opis As String)
  ' Create instance of delegate.
  Dim D As New DelegateSetLabel(AddressOf SetLabel_TS)
  ffm.Invoke(D, opis)
 End Sub

 ''' <summary>
 ''' Returns True only when the query succeeds and returns a symbol equal to the trimmed input. A
 ''' missing row or a failed query gives False.
 ''' </summary>
 Friend Function SprawdzKontrahentaDetalicznego(ByVal KontrahentSymbol As String) As Boolean
  Dim rval As String = ""
  Dim sval As Boolean = False
  If sql_Select_Value(Myconn.SqlConn, True, rval, "SELECT kh_symbol FROM dbo.kh__kontrahent WHERE kh_symbol=" & str2sqlQuot(KontrahentSymbol.Trim(), False), "kh_symbol", "Bład sprawdzania symbolu kontrahenta detaliczna", Nothing, 1500) _
   AndAlso rval = KontrahentSymbol.Trim() Then
   sval = True
  End If
  Return sval
 End Function

 Private Sub bt_GenerujEPP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_GenerujEPP.Click
  GenerujEPP()
 End Sub

 ''' <summary>
 ''' Checks run in order and stop at the first problem: no rows, no categories from ListaKategorii,
 ''' no file name, then a failure to register the categories. Categories are committed to the
 ''' database before the file is written.
 ''' </summary>
 Private Sub GenerujEPP()
  Dim sval As Boolean = True
  Dim tbl As DataTable
  Dim pl As StreamWriter = Nothing
  Dim KonSymbol As String
  Dim KonNazwa1, KonNazwa2 As String
  Dim KonAdres, KonMiasto, KonKoPoczt As String
  Dim NIP As String
  Dim Panstwo As String
  Dim PanstwoKod As String
  Dim UERej As String
  Dim c, r As Integer
  Dim dok_typ As Byte
  If Faktury.Rows.Count = 0 Then
   TipShowUni(bt_GenerujEPP, ToolTip1, "Brak dokumentów", True)
   Exit Sub
  End If
  tbl = ListaKategorii()
  If tbl.Rows.Count = 0 Then
   TipShowUni(bt_GenerujEPP, ToolTip1, "Brak dokumentów, może są nie zaznaczone", True)
   Exit Sub
  End If
  If String.IsNullOrEmpty(tx_insert_eksport_file.Text.Trim()) = True Then
   TipShowUni(tx_insert_eksport_file, ToolTip1, "Brak pliku", True)
   Exit Sub
  End If
  If DopiszKategorieRew(tbl) = False Then
   TipShowUni(bt_GenerujEPP, ToolTip1, "Błąd", True)
   Exit Sub
  End If
  Try
   ' The question defaults to "No". Errors from the existence check are ignored and the file is
   ' then written.
   If File.Exists(tx_insert_eksport_file.Text.Trim()) = True AndAlso MsgBox("Podany plik EPP istnieje (" & tx_insert_eksport_file.Text.Trim() & ")" & vbCrLf & vbCrLf & "Nadpisać ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.No Then
    TipShowUni(bt_GenerujEPP, ToolTip1, "Plik istnieje", True)
    Exit Sub
   End If
  Catch ex As Exception
  End Try

   Try
    pg1.Visible = True
    pg1.Value = 0
    Refresh()
    Application.DoEvents()
    ' The second argument is False, so the file is overwritten. Windows-1250 matches the 1250
    ' value written in the header.
    pl = New StreamWriter(tx_insert_eksport_file.Text.Trim(), False, System.Text.Encoding.GetEncoding(1250))
   pl.WriteLine("[INFO]")
    ' Double quotes in the licence name are doubled so the quoted field stays valid.
    pl.Write("""1.05.1"",0,1250,""Konwerter AS->GT wersja: " & reg_proj_Wersja & " Licencja dla: " & licnazwa.Replace("""", """""") & """,""PLIK"",")
    pl.Write("""Konwerter AS->GT"",""Konwerter AS->GT"",,,,""1111111111"",""MAG"",")
    pl.Write("""Magazyn"",,,1,20000101000000,20200101000000,""Szef"",20060212000000,""Polska""")
    pl.WriteLine(",""PL"",,0")
    pl.WriteLine("")

   Dim z As Integer = 1
   Dim zz As Integer = Faktury.Rows.Count
   For Each w1 As DataRow In Faktury.Rows
    ' The first pass uses 0–55 % of the progress bar. With 200 rows, the 100th row shows
    ' Int(100/200*55) = 27.
    pg1.Value = Int(z / zz * 55)
    z += 1
    ' z has already been incremented here, so the screen refreshes after rows 99, 199 and so on.
    If z / 100 = Int(z / 100) Then
     Refresh()
     Application.DoEvents()
    End If

    If w1.Item("zaznacz") Then
     dok_typ = w1.Item("dok_Typ")
     ' The first pass writes trade and warehouse document types, including raw type 210. This puts
     ' all of them ahead of the cash documents in the file.
     If dok_typ = tw_instynkt.GTTypDok.FZ Or dok_typ = tw_instynkt.GTTypDok.FS Or dok_typ = tw_instynkt.GTTypDok.RZ Or dok_typ = tw_instynkt.GTTypDok.KFZ Or dok_typ = tw_instynkt.GTTypDok.KFS Or dok_typ = 210 Or dok_typ = tw_instynkt.GTTypDok.PA Or dok_typ = tw_instynkt.GTTypDok.ZW Or dok_typ = tw_instynkt.GTTypDok.PZ Or dok_typ = tw_instynkt.GTTypDok.WZ Then
      If epp_obrotowe(pl, w1, Firmy) = False Then
       sval = False
       Exit For
      End If
     End If
    End If
   Next
   z = 1
   For Each w1 As DataRow In Faktury.Rows
    ' The second pass covers 55–95 % and writes only KP and KW cash documents.
    pg1.Value = 55 + Int(z / zz * 40)
    z += 1
    If z / 100 = Int(z / 100) Then
     Refresh()
     Application.DoEvents()
    End If

    If w1.Item("zaznacz") Then
     dok_typ = w1.Item("dok_Typ")
     If dok_typ = tw_instynkt.GTTypDok.KP Or dok_typ = tw_instynkt.GTTypDok.KW Then
      If epp_kasa(pl, w1, Firmy) = False Then
       sval = False
       Exit For
      End If
     End If
    End If
   Next
 Catch ex As Exception
    blad("Wystąpił błąd przy zapisie dokumentów.", ex, Nothing, Nothing)
    sval = False
   End Try

   If sval = True Then
    Try
     ' The contractor section is written only when both document passes succeeded; it fills the
     ' last 95–100 %.
     If Firmy.Rows.Count >= 1 Then
      pl.WriteLine("[NAGLOWEK]")
      pl.WriteLine("""KONTRAHENCI""")
      pl.WriteLine("")
      pl.WriteLine("[ZAWARTOSC]")
      c = 1
      r = Firmy.Rows.Count
      For Each w1 As DataRow In Firmy.Rows
       pg1.Value = 95 + Int(c / r * 5)
       c += 1
       KonNazwa1 = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_nazwaPelna").ToString().Trim())
       KonNazwa2 = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_nazwa").ToString().Trim())
       KonAdres = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_adres").ToString().Trim())
       KonMiasto = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_miasto").ToString().Trim())
       KonKoPoczt = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_kodPocztowy").ToString().Trim())
       KonSymbol = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_symbol").ToString().Trim())
       ' The NIP is upper-cased, and "NIP", colons, pipes and spaces are removed. For example,
       ' "nip: 12 34" becomes "1234".
       NIP = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_nip").ToString().ToUpper().Trim().Replace("NIP", "").Replace(":", "").Replace("|", "").Replace(" ", ""))
       Panstwo = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_Panstwo").ToString().Trim())
       PanstwoKod = Zapis_EPP.TxtConvert(pll, "WIN", w1.Item("kh_PanstwoKod").ToString().Trim())
       ' A null EU-registration flag is written as 0.
       If IsDBNull(w1.Item("kh_UERej")) = True Then
        UERej = "0"
       Else
        UERej = CStr(IIf(w1.Item("kh_UERej"), "1", "0"))
       End If
       ' The full name falls back to the short name, then to the symbol. A row without a symbol or
       ' short name is left out entirely.
       If String.IsNullOrEmpty(KonNazwa1) = True Then KonNazwa1 = KonNazwa2
       If String.IsNullOrEmpty(KonNazwa1) = True Then KonNazwa1 = KonSymbol
       If String.IsNullOrEmpty(KonSymbol) = False And (String.IsNullOrEmpty(KonNazwa2) = False) Then
        ' Each field goes through StringsLeftEPP with a fixed length per column (symbol 20, short
        ' name 40, full name 80, and so on). The empty commas keep the country fields in their
        ' column positions.
        pl.Write(w1.Item("kh_typ").ToString() & "," & _
          Zapis_EPP.StringsLeftEPP(KonSymbol, 20) & "," & _
          Zapis_EPP.StringsLeftEPP(KonNazwa2, 40) & "," & _
          Zapis_EPP.StringsLeftEPP(KonNazwa1, 80) & "," & _
          Zapis_EPP.StringsLeftEPP(KonMiasto, 30) & "," & _
          Zapis_EPP.StringsLeftEPP(KonKoPoczt, 30) & ",")
        pl.WriteLine(Zapis_EPP.StringsLeftEPP(KonAdres, 50) & "," & _
         Zapis_EPP.StringsLeftEPP(NIP, 20) & ",,,,,,,,,,,,,,,,,,,," & _
        Zapis_EPP.StringsLeftEPP(Panstwo, 50) & "," & _
        Zapis_EPP.StringsLeftEPP(PanstwoKod, 2) & "," & _
        UERej)
       End If
      Next
     End If
     ' The label is hidden only when the contractor section finished without error.
     lb_wygeneruj.Visible = False
    Catch ex As Exception
     blad("Wystąpił błąd przy zapisie dokumentów.", ex, Nothing, Nothing)
     sval = False
    End Try
   End If
   pg1.Value = 100
   Refresh()
   Application.DoEvents()
   Try
    ' The file is closed on every path, even after a failed pass, so a partly written file stays
    ' on disk.
    If Not pl Is Nothing Then pl.Close()
   Catch ex As Exception
    blad("Wystąpił błąd przy zapisie dokumentów.", ex, Nothing, Nothing)
   End Try

   pg1.Visible = False
 End Sub

 ''' <summary>
 ''' Adds any category whose name (the row's ID) is missing from sl_Kategoria, inside one
 ''' transaction. New rows get the next id from tbl_insIdent_max_id, type 2, and Nazwa as the
 ''' subtitle. After the first failure the remaining rows are skipped and everything is rolled back.
 ''' </summary>
 Private Function DopiszKategorieRew(ByVal tbl As System.Data.DataTable) As Boolean
  Dim sval As Boolean = True
  Dim rval As String
  Dim id As Integer
  Dim dt As New DataTable
  Dim sqltrans As SqlClient.SqlTransaction = Nothing
  Try
   sqltrans = Myconn.SqlConn.BeginTransaction()
   For Each w1 As DataRow In tbl.Rows
    rval = ""
    If sval = True Then
     sval = sql_Select_Value(Myconn.SqlConn, sval, rval, "SELECT kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Nazwa=" & str2sqlQuot(w1("ID").ToString(), False), "kat_Nazwa", "Błąd sprawdzania obecności kategorii", sqltrans, 1500)
     If rval <> w1("ID").ToString() Then
      If sval = True Then
       id = tbl_insIdent_max_id(Myconn.SqlConn, "sl_Kategoria", 1, sqltrans)
       sval = sql_Exec(Myconn.SqlConn, sval, _
       "INSERT INTO dbo.sl_Kategoria (kat_id, kat_Nazwa, kat_Typ, kat_Podtytul) VALUES (" & _
       id.ToString() & "," & str2sqlQuot(w1("ID").ToString(), False) & ",2," & str2sqlQuot(w1("Nazwa"), False) & ")", _
       "Błąd dodania kategorii do bazy Insert GT", sqltrans, Nothing, 1500)
      End If
     End If
    End If
   Next
  Catch ex As Exception
   sval = False
  End Try
  Try
   If sval = True Then
    sqltrans.Commit()
   Else
    ' sqltrans is Nothing when BeginTransaction itself threw, so rollback is skipped in that case.
    If Not sqltrans Is Nothing Then sqltrans.Rollback()
   End If
  Catch ex As Exception
   ' A failed commit or rollback also reports failure to the caller.
   sval = False
  End Try
  Return sval
 End Function

 Private Sub bt_przegladaj_EPP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_przegladaj_EPP.Click
  Dim dlg As New SaveFileDialog
  Try
   ' The dialog starts in the folder of the current path, or else in the last folder stored in the
   ' registry. GetDirectoryName errors on an invalid path are ignored.
   If tx_insert_eksport_file.Text.Trim().Length > 0 Then
    dlg.InitialDirectory = Path.GetDirectoryName(tx_insert_eksport_file.Text.Trim())
   Else
    dlg.InitialDirectory = RegPath.ReadRegConfigKey("EppPath", "")
   End If
  Catch ex As Exception
  End Try

  dlg.Filter = "Pliki danych (*.epp)|*.epp"
  dlg.FilterIndex = 1
  dlg.RestoreDirectory = True
  dlg.Title = "Wybierz plik do eksportu danych Insert GT EPP"
  If dlg.ShowDialog() = DialogResult.OK Then
   tx_insert_eksport_file.Text = dlg.FileName
   ' The chosen folder is saved for the next time the dialog opens.
   RegPath.WriteRegConfigKey("EppPath", Path.GetDirectoryName(dlg.FileName))
  End If
  dlg.Dispose()
 End Sub

End Class
