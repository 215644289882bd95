'SKELETON - to be written
Partial Public Class Form1
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lb_status = New System.Windows.Forms.ToolStripStatusLabel
        Me.pg1 = New System.Windows.Forms.ToolStripProgressBar
        Me.dgv2 = New System.Windows.Forms.DataGridView
        Me.lk_WybierzOkres = New System.Windows.Forms.LinkLabel
        Me.mnu_WyborOkres = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.lb_demo = New System.Windows.Forms.Label
        Me.lb_wygeneruj = New System.Windows.Forms.Label
        Me.tx_as_import_file = New System.Windows.Forms.TextBox
        Me.tx_insert_eksport_file = New System.Windows.Forms.TextBox
        Me.bt_PrzerwijImport = New System.Windows.Forms.Button
        Me.bt_Wczytaj_Plik_AS = New System.Windows.Forms.Button
        Me.bt_GenerujEPP = New System.Windows.Forms.Button
        Me.bt_PokazKategorie = New System.Windows.Forms.Button
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lb_status, Me.pg1})
        Me.Controls.Add(Me.dgv2)
        Me.Controls.Add(Me.lk_WybierzOkres)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.tx_as_import_file)
        Me.Controls.Add(Me.tx_insert_eksport_file)
        Me.Controls.Add(Me.bt_GenerujEPP)
        Me.Controls.Add(Me.bt_PokazKategorie)
    End Sub
End Class
