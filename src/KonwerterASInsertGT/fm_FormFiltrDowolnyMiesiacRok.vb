''' <summary>
''' The "any month" and "any year" dialog of GT_WyborDaty. The caller sets WybranyMiesiac, calls
''' InitForm and ShowDialog, and reads WybranyMiesiac and NazwaLink only when CzyOK is True.
''' </summary>
Public Class fm_FormFiltrDowolnyMiesiacRok
    Public WybranyMiesiac As Date = Today
    Public CzyOK As Boolean = False
    Public NazwaLink As String = ""

    ' Nominative forms, as the link shows a month on its own ("grudzień 2026").
    Private ReadOnly NazwyMiesiecy() As String = {"styczeń", "luty", "marzec", "kwiecień", "maj", "czerwiec", _
                                                  "lipiec", "sierpień", "wrzesień", "październik", "listopad", "grudzień"}
    Private LWyborMiesiaca As Boolean = True

    ''' <summary>
    ''' True asks for a month of a year, False for a year only; both start at WybranyMiesiac.
    ''' </summary>
    Public Sub InitForm(ByVal WyborMiesiaca As Boolean)
        LWyborMiesiaca = WyborMiesiaca
        cb_miesiac.Items.Clear()
        cb_miesiac.Items.AddRange(NazwyMiesiecy)
        cb_miesiac.SelectedIndex = WybranyMiesiac.Month - 1
        nm_rok.Value = WybranyMiesiac.Year
        lb_miesiac.Visible = WyborMiesiaca
        cb_miesiac.Visible = WyborMiesiaca
        If Not WyborMiesiaca Then
            ' The year takes the place of the hidden month.
            lb_rok.Left = lb_miesiac.Left
            nm_rok.Left = cb_miesiac.Left
        End If
        Me.Text = If(WyborMiesiaca, "Wybór miesiąca", "Wybór roku")
        CzyOK = False
    End Sub

    Private Sub bt_ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_ok.Click
        Dim Rok As Integer = CInt(nm_rok.Value)
        If LWyborMiesiaca Then
            WybranyMiesiac = New Date(Rok, cb_miesiac.SelectedIndex + 1, 1)
            NazwaLink = NazwyMiesiecy(cb_miesiac.SelectedIndex) & " " & Rok.ToString
        Else
            WybranyMiesiac = New Date(Rok, 1, 1)
            NazwaLink = "rok " & Rok.ToString
        End If
        CzyOK = True
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        Me.Close()
    End Sub
End Class
