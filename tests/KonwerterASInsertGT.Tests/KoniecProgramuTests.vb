' The jobs that end the program (End ends the whole process) run in a process of their own: the test
' assembly started with mono, the stand-in's server name and what to do after the start.
Public Module Dziecko
    Public Sub Main(ByVal args() As String)
        Console.OutputEncoding = Text.Encoding.UTF8
        Serwer = args(0)
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Console.WriteLine(String.Join(vbLf, KomunikatyStartu))
        Dim f = Uruchomiony()
        Select Case args(1)
            Case "wyjscie" : f.WyjścieToolStripMenuItem.PerformClick()
            Case "zamknij" : f.Close()
        End Select
        Console.WriteLine("Program nie zakończył się")
    End Sub
End Module

Public Class KoniecProgramuTests
    Implements IClassFixture(Of SerweryKlasy)

    ''' <summary>Runs the program in a process of its own and returns the messages it showed.</summary>
    Private Function Uruchom(ByVal serwer As String, ByVal akcja As String) As String
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KonwerterASInsertGT.Tests.exe") & """ " & serwer & " " & akcja) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Text.Encoding.UTF8})
        Dim wyjscie = p.StandardOutput.ReadToEndAsync()
        Assert.True(p.WaitForExit(120000))
        Assert.True(0 = p.ExitCode, p.StandardError.ReadToEnd() & wyjscie.Result)
        Assert.DoesNotContain("Program nie zakończył się", wyjscie.Result)
        Return wyjscie.Result
    End Function

    <Fact>
    Public Sub WyjscieIZamkniecieOkna_KonczaProgram()
        For Each akcja In {"wyjscie", "zamknij"}
            Assert.Contains("Uruchomiono wersję testową", Uruchom(UruchomSerwer(), akcja))
        Next
    End Sub

    <Fact>
    Public Sub WygaslaProbaIZmianaDatyWstecz_KonczaProgram()
        ' The trial's end date and the last start, as Form1_Shown keeps them coded in konf.VStr2.
        For Each przypadek In {({Today.AddDays(-1), Today, "Minął 10 dniowy czas testowy"}), ({Today.AddDays(5), Today.AddDays(1), "Wykryto zmianę daty systemowej"})}
            Dim serwer = UruchomSerwer()
            Dim c = Polacz(serwer)
            Dim konf As New Konfiguracja_RALSAZA(c.SqlConn, 0, Form1.ProgramNumer)
            konf.VStr2 = Wspolne_RALSAZA.PassCode(CStr(przypadek(0))) & Chr(253) & Wspolne_RALSAZA.PassCode(CStr(przypadek(1)))
            Assert.True(konf.WriteConfig())
            c.SqlConn.Close()
            Dim komunikaty = Uruchom(serwer, "start")
            Assert.Contains(CStr(przypadek(2)), komunikaty)
            Assert.DoesNotContain("Uruchomiono wersję testową", komunikaty)
        Next
    End Sub
End Class
