''' <summary>
''' The "any period" dialog of GT_WyborDaty. The caller sets DataOd and DataDo (or keeps today),
''' calls InitForm and ShowDialog, and reads the dates and NazwaLink only when CzyOK is True.
''' </summary>
Public Class fm_FormFiltrDowolnyOkres
    Public DataOd As Date = Today
    Public DataDo As Date = Today
    Public CzyOK As Boolean = False
    Public NazwaLink As String = ""

    Private LWyborGodzin As Boolean = False

    ''' <summary>
    ''' False asks for whole days, True also for the hours and minutes of both ends.
    ''' </summary>
    Public Sub InitForm(ByVal WyborGodzin As Boolean)
        LWyborGodzin = WyborGodzin
        dt_od.CustomFormat = If(WyborGodzin, "yyyy/MM/dd HH:mm", "yyyy/MM/dd")
        dt_do.CustomFormat = dt_od.CustomFormat
        dt_od.Value = DataOd
        dt_do.Value = DataDo
        CzyOK = False
    End Sub

    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_ok.Click
        Dim Od As Date = If(LWyborGodzin, dt_od.Value, dt_od.Value.Date)
        Dim Do_ As Date = If(LWyborGodzin, dt_do.Value, dt_do.Value.Date)
        ' A reversed period would select nothing, so the dialog stays open until it is put right.
        If Od > Do_ Then
            TipShowUni(Me.dt_do, Me.ToolTip1, "Koniec okresu jest wcześniejszy niż jego początek", True)
            Exit Sub
        End If
        DataOd = Od
        DataDo = Do_
        If LWyborGodzin Then
            NazwaLink = dt2str(DataOd) & " " & DataOd.ToString("HH:mm") & " - " & dt2str(DataDo) & " " & DataDo.ToString("HH:mm")
        Else
            NazwaLink = dt2str(DataOd) & " - " & dt2str(DataDo)
        End If
        CzyOK = True
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        Me.Close()
    End Sub
End Class
