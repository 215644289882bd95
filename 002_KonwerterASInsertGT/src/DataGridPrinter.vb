'SKELETON - to be written
Public Class DataGridPrinter
    Public ShowTitle As Boolean = False
    Public ShowPageNumbers As Boolean = False
    Public CenterOnPage As Boolean = False
    Public Title As String = ""
    Public Sub New(ByVal grid As DataGridView)
    End Sub
    Public Sub Print(ByVal Akcja As Drawing.Printing.PrintAction)
    End Sub
End Class
