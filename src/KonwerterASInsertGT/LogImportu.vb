' Form1 feeds this window from the load on its own thread through Invoke with these delegates.
Public Delegate Sub DelegateSetLog(ByVal opis As String)
Public Delegate Sub DelegateSetProcent(ByVal prc As Integer)
Public Delegate Sub DelegateSetPrzyciski()
Public Delegate Sub DelegateSetLabel(ByVal opis As String)

''' <summary>
''' The log and progress of a load. Form1 creates it on a BackgroundWorker thread and shows it
''' with ShowDialog, while the load writes to it with Invoke. import_as reads przerwij before
''' each document.
''' </summary>
Public Class LogImportu

    Public przerwij As Boolean = False

    Public Sub New()
        InitializeComponent()
        ' The handle is made here, on the creating thread, so Invoke works from the load's first
        ' call; the calls wait until ShowDialog runs this window's message loop.
        CreateHandle()
    End Sub

    Private Sub bt_PrzerwijImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_PrzerwijImport.Click
        przerwij = True
    End Sub

    Private Sub bt_zamknij_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zamknij.Click
        Me.Close()
    End Sub
End Class
