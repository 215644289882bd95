' The SQL helpers and the settings table run on the SQL Server stand-in.
Imports System.Data.SqlClient

''' <summary>One stand-in for a test class (IClassFixture): started before its first test, stopped after its last.</summary>
Public Class BazaKlasy
    Implements IDisposable
    Public ReadOnly Baza As Wspolne_RALSAZA.StructBazaSQL_NonCOM = Polacz(UruchomSerwer())

    Public ReadOnly Property Conn As SqlConnection
        Get
            Return Baza.SqlConn
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Baza.SqlConn.Close()
        ZatrzymajSerwery()
    End Sub
End Class

Public Class SqlTests
    Implements IClassFixture(Of BazaKlasy)
    Private ReadOnly Conn As SqlConnection

    Public Sub New(ByVal b As BazaKlasy)
        Conn = b.Conn
    End Sub

    <Fact>
    Public Sub Konfiguracja_TworzyTabeleZapisujeIOdczytuje()
        Dim c = Polacz(UruchomSerwer()).SqlConn ' a new database: the table does not exist yet
        Dim dt As New DataTable
        Assert.False(Wspolne_RALSAZA.sql_Select(c, True, dt, "SELECT * FROM ralsaza_konfiguracja", Nothing))

        Dim k As New Konfiguracja_RALSAZA(c, 0, 5)
        Assert.False(k.ConfigurationExists())
        k.VStr1 = "DETAL" : k.VInt3 = 42 : k.VBool2 = True : k.VMoney1 = 12.5 : k.VStrL8 = New String("x"c, 300)
        Assert.True(k.WriteConfig())
        Assert.True(k.ConfigurationExists())

        Dim k2 As New Konfiguracja_RALSAZA(c, 0, 5)
        Assert.False(k2.DefaultData)
        Assert.Equal("DETAL", k2.VStr1)
        Assert.Equal(42, k2.VInt3)
        Assert.True(k2.VBool2)
        Assert.Equal(12.5, k2.VMoney1)
        Assert.Equal(300, k2.VStrL8.Length)
        Assert.False(New Konfiguracja_RALSAZA(c, 1, 5).ConfigurationExists()) ' another settings set

        ' A loaded configuration updates its own row instead of adding another.
        k2.VStr1 = "HURTEX"
        Assert.True(k2.WriteConfig())
        Assert.True(Wspolne_RALSAZA.sql_Select(c, True, dt, "SELECT konf_str1 FROM ralsaza_konfiguracja"))
        Assert.Equal("HURTEX", dt.Rows.Cast(Of DataRow)().Single()("konf_str1"))
        ' A row with a NULL text loads and saves again.
        Assert.True(Wspolne_RALSAZA.sql_Exec(c, True, "UPDATE ralsaza_konfiguracja SET konf_str3=NULL"))
        Using o As New Okna()
            Assert.True(New Konfiguracja_RALSAZA(c, 0, 5).WriteConfig())
            Assert.Empty(o.Komunikaty)
        End Using
    End Sub

    <Fact>
    Public Sub InsIdent_IdentyfikatoryNiePowtarzajaSie()
        Dim a = Wspolne_RALSAZA.tbl_insIdent_max_id(Conn, "tw__Towar", 3)
        Dim b = Wspolne_RALSAZA.tbl_insIdent_max_id(Conn, "tw__Towar", 1)
        Assert.True(a >= 100, "above the seeded ids")
        Assert.Equal(a + 3, b)
        ' A table without a counter row gets one, starting at 1.
        Dim n1 = Wspolne_RALSAZA.tbl_insIdent_max_id(Conn, "ralsaza_nowa", 1)
        Dim n2 = Wspolne_RALSAZA.tbl_insIdent_max_id(Conn, "ralsaza_nowa", 1)
        Assert.Equal(1, n1)
        Assert.Equal(2, n2)
    End Sub

    <Fact>
    Public Sub Odczyt_WartoscIBrakujacaTabela()
        Dim wynik As Object = Nothing
        Assert.True(Wspolne_RALSAZA.sql_Select_Value(Conn, True, wynik, "SELECT kh_Symbol FROM kh__Kontrahent WHERE kh_Id=2", "kh_Symbol"))
        Assert.Equal("HURTEX", wynik)

        Using o As New Okna()
            Dim dt As New DataTable
            Assert.False(Wspolne_RALSAZA.sql_Select(Conn, True, dt, "SELECT * FROM brak_tabeli"))
            Dim tekst = o.Komunikaty.Single()
            Assert.StartsWith("Błąd odczytu danych z bazy SQL.", tekst)
            Assert.Contains("brak_tabeli", tekst)
        End Using
    End Sub
End Class
