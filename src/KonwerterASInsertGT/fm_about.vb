''' <summary>
''' The "O programie" box: the program's name and version, the licence holder and NIP as
''' ReadLicense left them.
''' </summary>
Public Class fm_about

    ''' <summary>
    ''' Fills the box from Form1 and shows it modally. The one caller passes False; the service
    ''' information the flag would choose is not shown by this box.
    ''' </summary>
    Public Sub init(ByVal PokazInformacjeSerwisowe As Boolean)
        lb_nazwa.Text = Form1.reg_proj
        lb_wersja.Text = "Wersja: " & Form1.reg_proj_Wersja
        lb_licencja.Text = "Licencja dla: " & Form1.licnazwa
        lb_nip.Text = "NIP: " & Form1.oknip
        Me.ShowDialog()
    End Sub

    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_ok.Click
        Me.Close()
    End Sub
End Class
