'SKELETON - to be written
Public Class RegistryConfiguration
    Public Sub New(ByVal NazwaProgramu As String, ByVal DlaWszystkichUzytkownikow As Boolean)
    End Sub
    Public Function CheckRegKey(ByVal Nazwa As String) As Boolean
        Return False
    End Function
    Public Function ReadRegConfigKey(ByVal Nazwa As String, ByVal Domyslna As String) As String
        Return Domyslna
    End Function
    Public Sub WriteRegConfigKey(ByVal Nazwa As String, ByVal Wartosc As String)
    End Sub
End Class
