'SKELETON - to be written
Public Class fm_FormFiltrDowolnyMiesiacRok
    Inherits System.Windows.Forms.Form
    Public WybranyMiesiac As Date = Today
    Public CzyOK As Boolean = False
    Public NazwaLink As String = ""
    Public Sub InitForm(ByVal WyborMiesiaca As Boolean)
    End Sub
End Class
