'SKELETON - to be written
Public Class fm_konfiguracja_bazy
    Inherits System.Windows.Forms.Form
    Public Enum RodzajUzyciaEnum
        UruchomienieProgramu = 0
    End Enum
    Public Enum RodzajBazLoginEnum
        MSSQL = 0
    End Enum
    Public Enum ZapiszWybranaBazeEnum
        NieZapisujWybranejBazy = 0
    End Enum
    Public fmResult As Boolean = False
    Public com_dll As Boolean = False
    Public com_GTUserID As Integer = -1
    Public com_GTUserNazwiskoImie As String = ""
    Public com_GTUserPasswd As String = ""
    Public SQLServerNazwa As String = ""
    Public SQLServerWinAuth As Boolean = False
    Public SQLServerLogin As String = ""
    Public SQLServerHaslo As String = ""
    Public SQLWybranaBaza As String = ""
    Public SQLWybranyPodmiot As String = ""
    Public SQLIntWybranyPodmiot As Integer = -1
    Public Function Init(ByVal Wlasciciel As Form, ByVal RodzajUzycia As RodzajUzyciaEnum, ByVal NazwaProgramu As String, ByVal KluczProgramuXML As String, ByVal RodzajBazLogin As RodzajBazLoginEnum, ByVal Serwer As String, ByVal Login As String, ByVal Haslo As String, ByVal WinAuth As Boolean, ByVal ZapiszWybranaBaze As ZapiszWybranaBazeEnum) As Boolean
        Return True
    End Function
End Class
