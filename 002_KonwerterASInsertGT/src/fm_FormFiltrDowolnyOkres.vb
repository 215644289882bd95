'SKELETON - to be written
Public Class fm_FormFiltrDowolnyOkres
    Inherits System.Windows.Forms.Form
    Public DataOd As Date = Today
    Public DataDo As Date = Today
    Public CzyOK As Boolean = False
    Public NazwaLink As String = ""
    Public Sub InitForm(ByVal WyborGodzin As Boolean)
    End Sub
End Class
