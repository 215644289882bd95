'SKELETON - to be written
Public Class fm_about
    Inherits System.Windows.Forms.Form
    Public Sub init(ByVal PokazInformacjeSerwisowe As Boolean)
    End Sub
End Class
