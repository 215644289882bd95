''' <summary>
''' The program's own values in the registry, under Software\NazwaProgramu of the current user or,
''' for all users, of the machine. Mono keeps this registry in files under the user's home.
''' </summary>
Public Class RegistryConfiguration
    Private ReadOnly Galaz As Microsoft.Win32.RegistryKey
    Private ReadOnly Klucz As String

    Public Sub New(ByVal NazwaProgramu As String, ByVal DlaWszystkichUzytkownikow As Boolean)
        Galaz = If(DlaWszystkichUzytkownikow, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
        Klucz = "Software\" & NazwaProgramu
    End Sub

    ''' <summary>
    ''' True when the value exists, even if it is empty.
    ''' </summary>
    Public Function CheckRegKey(ByVal Nazwa As String) As Boolean
        Using k As Microsoft.Win32.RegistryKey = Galaz.OpenSubKey(Klucz)
            Return k IsNot Nothing AndAlso k.GetValue(Nazwa) IsNot Nothing
        End Using
    End Function

    Public Function ReadRegConfigKey(ByVal Nazwa As String, ByVal Domyslna As String) As String
        Using k As Microsoft.Win32.RegistryKey = Galaz.OpenSubKey(Klucz)
            If k Is Nothing Then Return Domyslna
            Return k.GetValue(Nazwa, Domyslna).ToString
        End Using
    End Function

    ''' <summary>
    ''' Creates the program's key when it is missing. A failed write is reported with blad and
    ''' leaves the old value.
    ''' </summary>
    Public Sub WriteRegConfigKey(ByVal Nazwa As String, ByVal Wartosc As String)
        Try
            Using k As Microsoft.Win32.RegistryKey = Galaz.CreateSubKey(Klucz)
                k.SetValue(Nazwa, Wartosc)
            End Using
        Catch ex As Exception
            blad("Błąd zapisu ustawienia " & Nazwa & " do rejestru", ex)
        End Try
    End Sub
End Class
