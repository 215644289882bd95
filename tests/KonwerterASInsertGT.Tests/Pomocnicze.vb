' The tests' shared helpers: the SQL Server stand-in started over a new data folder, a connection made
' as the program makes it, and a driver for the modal windows (MsgBox and dialogs) that the code opens.
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Pomocnicze

    Private ReadOnly Serwery As New List(Of Process)

    Public Function KatalogRepo() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>Starts the stand-in on a free loopback port over a new data folder (so its database is new) and returns the server name.</summary>
    Public Function UruchomSerwer() As String
        Dim exe = Directory.GetFiles(Path.Combine(KatalogRepo(), "stubs", "mssql"), "*.exe", SearchOption.AllDirectories).First(Function(f) f.Contains(Path.DirectorySeparatorChar & "bin" & Path.DirectorySeparatorChar))
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim dane = Path.Combine(Path.GetTempPath(), "gt_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dane)
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ --port " & port & " --data """ & dane & """") With {.UseShellExecute = False})
        If Serwery.Count = 0 Then AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() ZatrzymajSerwery()
        Serwery.Add(p)
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Exit For
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return "127.0.0.1," & port
    End Function

    ''' <summary>Connects to the demo company database as WyborBazy and UstawSQL do.</summary>
    Public Function Polacz(ByVal serwer As String, Optional ByVal baza As String = "GT_DEMO") As Wspolne_RALSAZA.StructBazaSQL_NonCOM
        Dim c As New Wspolne_RALSAZA.StructBazaSQL_NonCOM With {.SqlSrv = serwer, .SqlBaza = baza, .SqlLogin = "sa", .SqlHaslo = "x"}
        Assert.True(Wspolne_RALSAZA.UstawSQL(c))
        Return c
    End Function

    Public Sub ZatrzymajSerwery()
        For Each p In Serwery
            Try
                p.Kill()
            Catch ex As Exception
            End Try
        Next
        Serwery.Clear()
    End Sub

    Private UI As Form

    ''' <summary>
    ''' Runs akcja on one long-lived thread with a message loop, as the program runs on its main thread:
    ''' the main window and the default instances of My.Forms belong to that thread.
    ''' </summary>
    Public Sub NaWatkuUI(ByVal akcja As Action)
        If UI Is Nothing Then
            Dim gotowe As New Threading.ManualResetEvent(False)
            Dim t As New Threading.Thread(Sub()
                                              UI = New Form()
                                              Dim h = UI.Handle
                                              gotowe.Set()
                                              Application.Run()
                                          End Sub)
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.IsBackground = True
            t.Start()
            gotowe.WaitOne()
        End If
        Dim wyjatek As Exception = Nothing
        UI.Invoke(Sub()
                      Try
                          akcja()
                      Catch ex As Exception
                          wyjatek = ex
                      End Try
                  End Sub)
        If wyjatek IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(wyjatek).Throw()
    End Sub

    ''' <summary>Pumps messages until warunek holds or the time runs out.</summary>
    Public Function Czekaj(ByVal warunek As Func(Of Boolean), Optional ByVal sekundy As Integer = 30) As Boolean
        Dim koniec = Date.Now.AddSeconds(sekundy)
        Do Until warunek()
            If Date.Now > koniec Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>The text of a message box that blad or MsgBox opened, Nothing for other forms.</summary>
    Public Function TekstKomunikatu(ByVal f As Form) As String
        Dim pole = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(pole Is Nothing, Nothing, CStr(pole.GetValue(f)))
    End Function
    ''' <summary>The text that TipShowUni last showed with this tooltip.</summary>
    Public Function TekstPodpowiedzi(ByVal tt As ToolTip) As String
        Dim okno = CType(GetType(ToolTip).GetField("tooltip_window", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tt), Control)
        Return okno.Text.Replace(vbCrLf, " ").Trim()
    End Function

    ''' <summary>In an open or save file dialog, types the file name and confirms it; False for other windows.</summary>
    Public Function WybierzPlik(ByVal f As Form, ByVal sciezka As String) As Boolean
        Dim wszystkie = Potomkowie(f).ToList()
        Dim nazwa = wszystkie.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
        Dim przycisk = wszystkie.OfType(Of Button)().FirstOrDefault(Function(b) {"Open", "Save"}.Contains(b.Text.Replace("&", "")))
        If nazwa Is Nothing OrElse przycisk Is Nothing Then Return False
        nazwa.Text = sciezka
        przycisk.PerformClick()
        Return True
    End Function

    Private Iterator Function Potomkowie(ByVal c As Control) As IEnumerable(Of Control)
        For Each d As Control In c.Controls
            Yield d
            For Each e In Potomkowie(d)
                Yield e
            Next
        Next
    End Function
End Module

''' <summary>For a test class whose stand-ins outlive its tests (IClassFixture): stops them after its last test.</summary>
Public Class SerweryKlasy
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ZatrzymajSerwery()
    End Sub
End Class

''' <summary>
''' While it lives, a timer on the calling thread hands every window opened after its start to obsluga
''' once; message boxes are answered with Odpowiedz and their texts kept in Komunikaty.
''' </summary>
Public Class Okna
    Implements IDisposable
    Public ReadOnly Komunikaty As New List(Of String)
    Public Odpowiedz As DialogResult = DialogResult.OK
    Private ReadOnly Bledy As New List(Of Exception)
    Private ReadOnly Obsluga As Action(Of Form)
    Private ReadOnly Znane As New HashSet(Of Form)
    Private WithEvents Zegar As New Timer With {.Interval = 150}

    Public Sub New(Optional ByVal obsluga As Action(Of Form) = Nothing)
        Me.Obsluga = obsluga
        For Each f As Form In Application.OpenForms
            Znane.Add(f)
        Next
        Zegar.Start()
    End Sub

    Private Sub Zegar_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Zegar.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Znane.Contains(f) OrElse Not f.Visible Then Continue For
            Znane.Add(f)
            Dim tekst = TekstKomunikatu(f)
            If tekst IsNot Nothing Then
                Komunikaty.Add(tekst)
                f.DialogResult = Odpowiedz
            ElseIf Obsluga IsNot Nothing Then
                ' Handed on from the message loop, not from this tick, so that a dialog the handler
                ' opens is met by the timer too.
                f.BeginInvoke(New Action(Sub()
                                             Try
                                                 Obsluga(f)
                                             Catch ex As Exception
                                                 Bledy.Add(ex)
                                             End Try
                                         End Sub))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Zegar.Stop()
        Zegar.Dispose()
        If Bledy.Count > 0 Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Bledy(0)).Throw()
    End Sub
End Class
