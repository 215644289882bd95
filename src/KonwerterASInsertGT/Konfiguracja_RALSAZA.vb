' Keeps one row of settings in the ralsaza_konfiguracja table for each pair of program id and
' configuration id: ten integers, ten flags, five money values and ten texts. The constructor
' selects the row for the two ids and copies its columns into the public properties through
' rewrite_values; when that select fails, it calls init_dt to create the table and add an
' ins_ident entry for it. Callers then change properties and call WriteConfig, which first inserts
' a bare key row when RKonfId is still -1 and then updates every column, all in one transaction.
' Pinitialized, set by the constructor, decides whether WriteConfig may run at all.
' ConfigurationExists repeats the constructor's select without loading anything.
Imports System.Data.SqlClient


Public Class Konfiguracja_RALSAZA
    ''' <summary>
    ''' Set True by each constructor branch except the one where init_dt fails; while False,
    ''' WriteConfig returns False at once.
    ''' </summary>
    Private Pinitialized As Boolean = False
    ''' <summary>
    ''' Connection taken from the constructor; WriteConfig uses it unless the caller passes another
    ''' one for that call.
    ''' </summary>
    Private PMyConnection As SqlClient.SqlConnection
    ''' <summary>
    ''' PrgId matches konf_prgId and KonfId matches konf_konfId; both are -1 only when
    ''' initialisation failed.
    ''' </summary>
    Private PrgId As Integer = -1
    Private KonfId As Integer = -1
    ''' <summary>
    ''' konf_id of the stored row, or -1 while no row exists, so that the next WriteConfig inserts
    ''' one before updating.
    ''' </summary>
    Private RKonfId As Integer = -1

    ''' <summary>
    ''' Stays True until a row is loaded or a save commits, so callers can tell the property values
    ''' are the initial ones rather than stored ones.
    ''' </summary>
    Public Property DefaultData As Boolean = True
    Public Property VBool1 As Boolean = False
    Public Property VBool2 As Boolean = False
    Public Property VBool3 As Boolean = False
    Public Property VBool4 As Boolean = False
    Public Property VBool5 As Boolean = False
    Public Property VBool6 As Boolean = False
    Public Property VBool7 As Boolean = False
    Public Property VBool8 As Boolean = False
    Public Property VBool9 As Boolean = False
    Public Property VBool10 As Boolean = False
    ''' <summary>
    ''' After a load, a NULL text column leaves the property as Nothing, not "".
    ''' </summary>
    Public Property VStr1 As String = ""
    Public Property VStr2 As String = ""
    Public Property VStr3 As String = ""
    Public Property VStr4 As String = ""
    Public Property VStr5 As String = ""
    Public Property VStr6 As String = ""
    Public Property VStr7 As String = ""
    Public Property VStrL8 As String = ""
    Public Property VStrL9 As String = ""
    Public Property VStrL10 As String = ""

    ''' <summary>
    ''' -65535 holds only until a load. rewrite_values turns a NULL integer or money column into 0,
    ''' so after loading, a NULL and a stored 0 read the same.
    ''' </summary>
    Public Property VInt1 As Integer = -65535
    Public Property VInt2 As Integer = -65535
    Public Property VInt3 As Integer = -65535
    Public Property VInt4 As Integer = -65535
    Public Property VInt5 As Integer = -65535
    Public Property VInt6 As Integer = -65535
    Public Property VInt7 As Integer = -65535
    Public Property VInt8 As Integer = -65535
    Public Property VInt9 As Integer = -65535
    Public Property VInt10 As Integer = -65535


    Public Property VMoney1 As Double = -65535
    Public Property VMoney2 As Double = -65535
    Public Property VMoney3 As Double = -65535
    Public Property VMoney4 As Double = -65535
    Public Property VMoney5 As Double = -65535


    ''' <summary>
    ''' Returns True only when the optional insert, the update and the commit all succeed. A passed
    ''' connection is used for this call only. BeginTransaction needs an open connection; if it
    ''' throws, the error is reported and False is returned with nothing written.
    ''' </summary>
    Public Function WriteConfig(Optional ByVal SQLConnection As SqlClient.SqlConnection = Nothing) As Boolean

        Dim MyConn As SqlClient.SqlConnection
        Dim Curr_gkonf_id, NewId As Integer
        Dim MyTrans As SqlClient.SqlTransaction = Nothing
        Dim wynik As Boolean = True
        If Not Pinitialized Then Return False

        If SQLConnection Is Nothing Then
            MyConn = PMyConnection
        Else
            MyConn = SQLConnection
        End If
        ' Remembers RKonfId so that a failed save can put back -1; the next call then inserts
        ' again instead of updating a key whose insert was rolled back.
        Curr_gkonf_id = RKonfId
        Try
            MyTrans = MyConn.BeginTransaction()
        Catch ex As Exception
            blad("Błąd rozpoczęcia transakcji SQL", ex, Nothing, Nothing)
            Return False
        End Try

        ' The new row holds only the three ids. Every other column stays NULL until the UPDATE
        ' below fills it in the same transaction. A key of zero or less from tbl_insIdent_max_id
        ' stops the save.
        If RKonfId = -1 Then
            ' dodajemy configurację

            NewId = tbl_insIdent_max_id(MyConn, "ralsaza_konfiguracja", 1, MyTrans)
            If NewId > 0 Then
                If sql_Exec(MyConn, True, "INSERT INTO ralsaza_konfiguracja (konf_id, konf_prgId, konf_konfId) VALUES (" & _
                            NewId.ToString & "," & _
                            PrgId.ToString & "," & _
                            KonfId.ToString & ")", "Błąd dodania konfiguracji programu", MyTrans, Nothing, 1500) Then
                    ' Set before the commit so that the UPDATE's WHERE targets the new row; the
                    ' rollback branch undoes it.
                    RKonfId = NewId
                Else
                    wynik = False
                End If
            Else
                wynik = False
            End If
        End If


        ' Integers and flags are written into the SQL text as literals, while money and text
        ' values go in as parameters. For example, VInt1 left at -65535 and VBool1 True give
        ' "konf_int1=-65535" and "konf_bool1=1".
        If wynik Then
            Dim stm As String

            'update konfig
            stm = "UPDATE dbo.ralsaza_konfiguracja SET " & _
            "konf_int1=" & VInt1.ToString & ", " & _
            "konf_int2=" & VInt2.ToString & ", " & _
            "konf_int3=" & VInt3.ToString & ", " & _
            "konf_int4=" & VInt4.ToString & ", " & _
            "konf_int5=" & VInt5.ToString & ", " & _
            "konf_int6=" & VInt6.ToString & ", " & _
            "konf_int7=" & VInt7.ToString & ", " & _
            "konf_int8=" & VInt8.ToString & ", " & _
            "konf_int9=" & VInt9.ToString & ", " & _
            "konf_int10=" & VInt10.ToString & ", "

            stm += " konf_bool1=" + IIf(VBool1, "1", "0") + _
            ", konf_bool2=" + IIf(VBool2, "1", "0") + _
            ", konf_bool3=" + IIf(VBool3, "1", "0") + _
            ", konf_bool4=" + IIf(VBool4, "1", "0") + _
            ", konf_bool5=" + IIf(VBool5, "1", "0") + ", "

            stm += " konf_bool6=" + IIf(VBool6, "1", "0") + _
            ", konf_bool7=" + IIf(VBool7, "1", "0") + _
            ", konf_bool8=" + IIf(VBool8, "1", "0") + _
            ", konf_bool9=" + IIf(VBool9, "1", "0") + _
            ", konf_bool10=" + IIf(VBool10, "1", "0") + ", "

            stm = stm & " konf_money1=@m1" & _
            ", konf_money2=@m2" & _
            ", konf_money3=@m3" & _
            ", konf_money4=@m4" & _
            ", konf_money5=@m5" & ", "

            stm = stm & " konf_str1=@vc1," & _
            " konf_str2=@vc2," & _
            " konf_str3=@vc3," & _
            " konf_str4=@vc4," & _
            " konf_str5=@vc5," & _
            " konf_str6=@vc6," & _
            " konf_str7=@vc7," & _
            " konf_strL8=@vc8," & _
            " konf_strL9=@vc9," & _
            " konf_strL10=@vc10" & _
            " WHERE konf_id=" & RKonfId.ToString & " AND konf_prgId=" & PrgId.ToString

            Try
                Dim cmdIns As SqlCommand = New SqlCommand
                ' A text that is Nothing (a NULL column loaded) is saved as "". Values are trimmed
                ' and cut to the column sizes, 255 or 5000 characters, so an over-long text is
                ' shortened rather than rejected.
                cmdIns.Parameters.Add("@vc1", SqlDbType.VarChar).Value = Left(Trim(VStr1), 255)
                cmdIns.Parameters.Add("@vc2", SqlDbType.VarChar).Value = Left(Trim(VStr2), 255)
                cmdIns.Parameters.Add("@vc3", SqlDbType.VarChar).Value = Left(Trim(VStr3), 255)
                cmdIns.Parameters.Add("@vc4", SqlDbType.VarChar).Value = Left(Trim(VStr4), 255)
                cmdIns.Parameters.Add("@vc5", SqlDbType.VarChar).Value = Left(Trim(VStr5), 255)
                cmdIns.Parameters.Add("@vc6", SqlDbType.VarChar).Value = Left(Trim(VStr6), 255)
                cmdIns.Parameters.Add("@vc7", SqlDbType.VarChar).Value = Left(Trim(VStr7), 255)
                cmdIns.Parameters.Add("@vc8", SqlDbType.VarChar).Value = Left(Trim(VStrL8), 5000)
                cmdIns.Parameters.Add("@vc9", SqlDbType.VarChar).Value = Left(Trim(VStrL9), 5000)
                cmdIns.Parameters.Add("@vc10", SqlDbType.VarChar).Value = Left(Trim(VStrL10), 5000)
                ' Money values are sent as Float into money columns, and SQL Server converts them
                ' on the way in. A value never set is saved as -65535.
                cmdIns.Parameters.Add("@m1", SqlDbType.Float).Value = VMoney1
                cmdIns.Parameters.Add("@m2", SqlDbType.Float).Value = VMoney2
                cmdIns.Parameters.Add("@m3", SqlDbType.Float).Value = VMoney3
                cmdIns.Parameters.Add("@m4", SqlDbType.Float).Value = VMoney4
                cmdIns.Parameters.Add("@m5", SqlDbType.Float).Value = VMoney5

                cmdIns.Transaction = MyTrans
                cmdIns.Connection = MyConn
                ' This update gets 1800 seconds, while the helper calls in this class are given
                ' 1500.
                cmdIns.CommandTimeout = 1800
                cmdIns.CommandType = CommandType.Text

                cmdIns.CommandText = stm
                cmdIns.ExecuteNonQuery()
                cmdIns.Dispose()
            Catch ex As Exception
                blad("Błąd zapisu konfiguracji SQL", ex, Nothing, Nothing)
                wynik = False
            End Try
        End If
        ' Only a committed save clears DefaultData. An exception from Commit or Rollback turns the
        ' result into False.
        Try
            If wynik Then
                MyTrans.Commit()
                DefaultData = False
            Else
                RKonfId = Curr_gkonf_id
                MyTrans.Rollback()
            End If
        Catch ex As Exception
            wynik = False
        End Try

        Return wynik
    End Function

    ''' <summary>
    ''' Uses the connection and ids stored by the constructor. True when at least one row matches; a
    ''' failed select also gives False, so it cannot be told apart from a missing row.
    ''' </summary>
    Public Function ConfigurationExists() As Boolean
        Dim dt As New DataTable
        Dim wynik As Boolean = False

        If sql_Select(PMyConnection, True, dt, "SELECT *, konf_bool9 as tmp1 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=" & PrgId.ToString & " and konf_konfId=" & KonfId.ToString, Nothing, Nothing, 1500) Then
            If dt.Rows.Count >= 1 Then
                wynik = True
            End If
        End If

        Return wynik
    End Function

    ''' <summary>
    ''' The ids arrive as Byte values, so they range from 0 to 255. If no row matches, the object
    ''' starts empty and the first save inserts one. If a row matches, its values are loaded. If the
    ''' select fails, the table is created when it is missing; an existing table is left as it is.
    ''' </summary>
    Sub New(ByVal pmyconn As SqlClient.SqlConnection, ByVal IdParam As Byte, ByVal IdProgram As Byte)
        ' konstruktor
        Dim dt As New DataTable

        ' IdProgram is matched against konf_prgId and IdParam against konf_konfId; note that the
        ' parameter order is the reverse of the column order. A select that succeeds with no rows
        ' and one that returns a row both leave the object usable. Only a select error leads to
        ' init_dt.
        If sql_Select(pmyconn, True, dt, "SELECT *, konf_bool9 as tmp1 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=" & IdProgram.ToString & " and konf_konfId=" & IdParam.ToString, Nothing, Nothing, 1500) Then
            If dt.Rows.Count < 1 Then
                PMyConnection = pmyconn
                Pinitialized = True
                PrgId = IdProgram
                KonfId = IdParam
                RKonfId = -1
            Else
                PrgId = IdProgram
                KonfId = IdParam
                PMyConnection = pmyconn
                Pinitialized = True
                ' rewrite_values also sets RKonfId from konf_id, so the next WriteConfig updates
                ' this row instead of inserting.
                rewrite_values(dt)
            End If
        Else
            If init_dt(pmyconn) Then
                PMyConnection = pmyconn
                Pinitialized = True
                PrgId = IdProgram
                KonfId = IdParam
                RKonfId = -1
            Else
                ' Leaves the object unusable: WriteConfig returns False. ConfigurationExists still
                ' runs its select, but with the ids set to -1.
                PMyConnection = Nothing
                Pinitialized = False
                PrgId = -1
                KonfId = -1
                RKonfId = -1
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reads only the first row, so any further rows matching the same ids are ignored. NULL
    ''' columns become 0 for integers and money, False for flags and Nothing for texts. An empty
    ''' table changes nothing, not even DefaultData.
    ''' </summary>
    Private Sub rewrite_values(ByVal dt As DataTable)
        If dt.Rows.Count > 0 Then
            Dim dr As DataRow = dt.Rows(0)
            DefaultData = False
            RKonfId = CInt(dr("konf_id"))
            If Not IsDBNull(dr("konf_int1")) Then VInt1 = CInt(dr("konf_int1")) Else VInt1 = 0
            If Not IsDBNull(dr("konf_int2")) Then VInt2 = CInt(dr("konf_int2")) Else VInt2 = 0
            If Not IsDBNull(dr("konf_int3")) Then VInt3 = CInt(dr("konf_int3")) Else VInt3 = 0
            If Not IsDBNull(dr("konf_int4")) Then VInt4 = CInt(dr("konf_int4")) Else VInt4 = 0
            If Not IsDBNull(dr("konf_int5")) Then VInt5 = CInt(dr("konf_int5")) Else VInt5 = 0
            If Not IsDBNull(dr("konf_int6")) Then VInt6 = CInt(dr("konf_int6")) Else VInt6 = 0
            If Not IsDBNull(dr("konf_int7")) Then VInt7 = CInt(dr("konf_int7")) Else VInt7 = 0
            If Not IsDBNull(dr("konf_int8")) Then VInt8 = CInt(dr("konf_int8")) Else VInt8 = 0
            If Not IsDBNull(dr("konf_int9")) Then VInt9 = CInt(dr("konf_int9")) Else VInt9 = 0
            If Not IsDBNull(dr("konf_int10")) Then VInt10 = CInt(dr("konf_int10")) Else VInt10 = 0

            If Not IsDBNull(dr("konf_str1")) Then VStr1 = CStr(dr("konf_str1")) Else VStr1 = Nothing
            If Not IsDBNull(dr("konf_str2")) Then VStr2 = CStr(dr("konf_str2")) Else VStr2 = Nothing
            If Not IsDBNull(dr("konf_str3")) Then VStr3 = CStr(dr("konf_str3")) Else VStr3 = Nothing
            If Not IsDBNull(dr("konf_str4")) Then VStr4 = CStr(dr("konf_str4")) Else VStr4 = Nothing
            If Not IsDBNull(dr("konf_str5")) Then VStr5 = CStr(dr("konf_str5")) Else VStr5 = Nothing
            If Not IsDBNull(dr("konf_str6")) Then VStr6 = CStr(dr("konf_str6")) Else VStr6 = Nothing
            If Not IsDBNull(dr("konf_str7")) Then VStr7 = CStr(dr("konf_str7")) Else VStr7 = Nothing
            If Not IsDBNull(dr("konf_strL8")) Then VStrL8 = CStr(dr("konf_strL8")) Else VStrL8 = Nothing
            If Not IsDBNull(dr("konf_strL9")) Then VStrL9 = CStr(dr("konf_strL9")) Else VStrL9 = Nothing
            If Not IsDBNull(dr("konf_strL10")) Then VStrL10 = CStr(dr("konf_strL10")) Else VStrL10 = Nothing

            If Not IsDBNull(dr("konf_bool1")) Then VBool1 = CBool(dr("konf_bool1")) Else VBool1 = False
            If Not IsDBNull(dr("konf_bool2")) Then VBool2 = CBool(dr("konf_bool2")) Else VBool2 = False
            If Not IsDBNull(dr("konf_bool3")) Then VBool3 = CBool(dr("konf_bool3")) Else VBool3 = False
            If Not IsDBNull(dr("konf_bool4")) Then VBool4 = CBool(dr("konf_bool4")) Else VBool4 = False
            If Not IsDBNull(dr("konf_bool5")) Then VBool5 = CBool(dr("konf_bool5")) Else VBool5 = False
            If Not IsDBNull(dr("konf_bool6")) Then VBool6 = CBool(dr("konf_bool6")) Else VBool6 = False
            If Not IsDBNull(dr("konf_bool7")) Then VBool7 = CBool(dr("konf_bool7")) Else VBool7 = False
            If Not IsDBNull(dr("konf_bool8")) Then VBool8 = CBool(dr("konf_bool8")) Else VBool8 = False
            If Not IsDBNull(dr("konf_bool9")) Then VBool9 = CBool(dr("konf_bool9")) Else VBool9 = False
            If Not IsDBNull(dr("konf_bool10")) Then VBool10 = CBool(dr("konf_bool10")) Else VBool10 = False

            If Not IsDBNull(dr("konf_money1")) Then VMoney1 = CDbl(dr("konf_money1")) Else VMoney1 = 0
            If Not IsDBNull(dr("konf_money2")) Then VMoney2 = CDbl(dr("konf_money2")) Else VMoney2 = 0
            If Not IsDBNull(dr("konf_money3")) Then VMoney3 = CDbl(dr("konf_money3")) Else VMoney3 = 0
            If Not IsDBNull(dr("konf_money4")) Then VMoney4 = CDbl(dr("konf_money4")) Else VMoney4 = 0
            If Not IsDBNull(dr("konf_money5")) Then VMoney5 = CDbl(dr("konf_money5")) Else VMoney5 = 0

        End If
    End Sub

    ''' <summary>
    ''' Works on the passed connection in its own transaction, which needs an open connection. It
    ''' builds up to three statements: create the table, add its primary key, and, when ins_ident
    ''' has no entry for the table, add one.
    ''' </summary>
    Private Function init_dt(ByVal mycon As SqlClient.SqlConnection) As Boolean
        ' zwraca TRUE dla powodzenia i FALSE dla błędu przy tworzeniu

        Dim stms(-1) As String
        Dim tmp_trans As SqlClient.SqlTransaction
        Dim wynik As Boolean = False
        Dim dt2 As New DataTable

        ' Resizes the empty array to two slots, indexes 0 and 1, for the create and key
        ' statements. A third slot is added below only when needed.
        ReDim Preserve stms(1)
        tmp_trans = mycon.BeginTransaction()

        ' The table is created only when it is missing: an existing one keeps its rows, its key
        ' statement then fails and the whole batch is rolled back.
        stms(0) = "if not exists (select * from sysobjects where id = object_id('[dbo].[ralsaza_konfiguracja]') and xtype = 'U')" & vbNewLine
        stms(0) &= "CREATE TABLE [dbo].[ralsaza_konfiguracja] ("
        stms(0) &= "[konf_id] [int] NOT NULL , "
        stms(0) &= "[konf_prgId] [int] NOT NULL , "
        stms(0) &= "[konf_konfId] [int] NOT NULL , "
        stms(0) &= "[konf_int1] [int] NULL , "
        stms(0) &= "[konf_int2] [int] NULL , "
        stms(0) &= "[konf_int3] [int] NULL , "
        stms(0) &= "[konf_int4] [int] NULL , "
        stms(0) &= "[konf_int5] [int] NULL , "
        stms(0) &= "[konf_int6] [int] NULL , "
        stms(0) &= "[konf_int7] [int] NULL , "
        stms(0) &= "[konf_int8] [int] NULL , "
        stms(0) &= "[konf_int9] [int] NULL , "
        stms(0) &= "[konf_int10] [int] NULL , "
        stms(0) &= "[konf_money1] [money] NULL , "
        stms(0) &= "[konf_money2] [money] NULL , "
        stms(0) &= "[konf_money3] [money] NULL , "
        stms(0) &= "[konf_money4] [money] NULL , "
        stms(0) &= "[konf_money5] [money] NULL , "
        stms(0) &= "[konf_bool1] [bit] NULL , "
        stms(0) &= "[konf_bool2] [bit] NULL , "
        stms(0) &= "[konf_bool3] [bit] NULL , "
        stms(0) &= "[konf_bool4] [bit] NULL , "
        stms(0) &= "[konf_bool5] [bit] NULL , "
        stms(0) &= "[konf_bool6] [bit] NULL , "
        stms(0) &= "[konf_bool7] [bit] NULL , "
        stms(0) &= "[konf_bool8] [bit] NULL , "
        stms(0) &= "[konf_bool9] [bit] NULL , "
        stms(0) &= "[konf_bool10] [bit] NULL , "
        stms(0) &= "[konf_str1] [varchar] (255) NULL , "
        stms(0) &= "[konf_str2] [varchar] (255) NULL , "
        stms(0) &= "[konf_str3] [varchar] (255) NULL , "
        stms(0) &= "[konf_str4] [varchar] (255) NULL , "
        stms(0) &= "[konf_str5] [varchar] (255) NULL , "
        stms(0) &= "[konf_str6] [varchar] (255) NULL , "
        stms(0) &= "[konf_str7] [varchar] (255) NULL , "
        stms(0) &= "[konf_strL8] [varchar] (5000) NULL , "
        stms(0) &= "[konf_strL9] [varchar] (5000) NULL , "
        stms(0) &= "[konf_strL10] [varchar] (5000) NULL "
        stms(0) &= ") ON [PRIMARY]" & vbNewLine

        stms(1) = "ALTER TABLE [dbo].[ralsaza_konfiguracja] ADD" & vbNewLine
        stms(1) &= "CONSTRAINT [PK___gkonf_id] PRIMARY KEY  CLUSTERED ([konf_id])  ON [PRIMARY]" & vbNewLine

        ' The lookup runs inside the same transaction. If it fails, no ins_ident statement is
        ' added and the create and key statements still run.
        If sql_Select(mycon, True, dt2, "SELECT * FROM [dbo].[ins_ident] WHERE ido_nazwa='ralsaza_konfiguracja'", "Bład sprawdzania ID", tmp_trans, 1500) Then
            If dt2.Rows.Count = 0 Then
                ReDim Preserve stms(2)
                stms(2) = "INSERT INTO [dbo].[ins_ident] (ido_wartosc, ido_nazwa, ido_minIdValue) VALUES (1, 'ralsaza_konfiguracja', 0)"
            End If
        End If

        ' The array is run as one batch of work inside tmp_trans. Its Boolean result alone decides
        ' between commit and rollback.
        wynik = sql_Exec(mycon, True, stms, "Błąd tworzenia tabel konfiguracji", tmp_trans, Nothing, 1500)

        ' An exception from Commit or Rollback makes the method report failure, and the
        ' constructor then leaves the object uninitialised.
        Try
            If wynik Then
                tmp_trans.Commit()
            Else
                tmp_trans.Rollback()
            End If
        Catch ex As Exception
            wynik = False
        End Try

        Return wynik
    End Function

End Class
