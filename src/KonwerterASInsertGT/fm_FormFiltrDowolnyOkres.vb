''' <summary>
''' The "any period" dialog of GT_WyborDaty. The caller sets DataOd and DataDo (or keeps today),
''' calls InitForm and ShowDialog, and reads the dates and NazwaLink only when CzyOK is True.
''' </summary>
Public Class fm_FormFiltrDowolnyOkres
    Public DataOd As Date = Today
    Public DataDo As Date = Today
    Public CzyOK As Boolean = False
    Public NazwaLink As String = ""

    ''' <summary>
    ''' Its one caller passes False: whole days, as the date pickers show them.
    ''' </summary>
    Public Sub InitForm(ByVal WyborGodzin As Boolean)
        dt_od.Value = DataOd
        dt_do.Value = DataDo
        CzyOK = False
    End Sub

    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_ok.Click
        DataOd = dt_od.Value.Date
        DataDo = dt_do.Value.Date
        NazwaLink = dt2str(DataOd) & " - " & dt2str(DataDo)
        CzyOK = True
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        Me.Close()
    End Sub
End Class
