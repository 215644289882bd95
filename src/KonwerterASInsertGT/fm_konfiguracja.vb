''' <summary>
''' Edits one setting, Form1.konf.VStr1, which is loaded into tx_symbol when the form opens. On
''' save, the trimmed text is stored and written with WriteConfig only if
''' Form1.SprawdzKontrahentaDetalicznego accepts it. Otherwise the form stays open and shows a
''' tooltip message on the save button, while cancel closes without saving.
''' </summary>
Public Class fm_konfiguracja

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        Me.Close()
    End Sub

    Private Sub fm_konfiguracja_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.tx_symbol.Text = Form1.konf.VStr1
    End Sub

    Private Sub bt_zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_zapisz.Click

        If Form1.SprawdzKontrahentaDetalicznego(Me.tx_symbol.Text.Trim) Then
            Form1.konf.VStr1 = Me.tx_symbol.Text.Trim
            Form1.konf.WriteConfig(Nothing)
            Me.Close()
        Else
            TipShowUni(Me.bt_zapisz, Me.ToolTip1, "Brak takiego kontrahenta", True)
        End If

    End Sub
End Class
