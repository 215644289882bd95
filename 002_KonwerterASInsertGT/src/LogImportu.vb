'SKELETON - to be written
Public Delegate Sub DelegateSetLog(ByVal opis As String)
Public Delegate Sub DelegateSetProcent(ByVal prc As Integer)
Public Delegate Sub DelegateSetPrzyciski()
Public Delegate Sub DelegateSetLabel(ByVal opis As String)
Public Class LogImportu
    Inherits System.Windows.Forms.Form
    Public przerwij As Boolean = False
    Friend WithEvents tx_log As New TextBox
    Friend WithEvents lb_opis As New Label
    Friend WithEvents pg1 As New ProgressBar
    Friend WithEvents bt_PrzerwijImport As New Button
    Friend WithEvents bt_zamknij As New Button
End Class
