'SKELETON - to be written
Public Class GT_Login
    Inherits System.Windows.Forms.Form
    Public fmResult As Integer = -1
    Public GTUserId As Integer = -1
    Public GTNazwiskoImie As String = ""
    Public GTHaslo As String = ""
    Public GTMagazynId As Integer = -1
    Public GTKasaId As Integer = -1
    Public Function Init(ByVal SqlConn As SqlClient.SqlConnection, ByVal KluczProgramuXML As String, ByVal WyborMagazynuIKasy As Boolean, ByVal MagazynId As Integer, ByVal KasaNazwa As String) As Boolean
        Return True
    End Function
End Class
