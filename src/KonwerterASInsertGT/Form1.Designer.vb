Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lb_status = New System.Windows.Forms.ToolStripStatusLabel
        Me.pg1 = New System.Windows.Forms.ToolStripProgressBar
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.ProgramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.KonfiguracjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.WyjścieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OProgramieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Label9 = New System.Windows.Forms.Label
        Me.tx_as_import_file = New System.Windows.Forms.TextBox
        Me.bt_przegladaj_AS = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.tx_insert_eksport_file = New System.Windows.Forms.TextBox
        Me.bt_przegladaj_EPP = New System.Windows.Forms.Button
        Me.bt_Wczytaj_Plik_AS = New System.Windows.Forms.Button
        Me.bt_PrzerwijImport = New System.Windows.Forms.Button
        Me.lb_wygeneruj = New System.Windows.Forms.Label
        Me.lb_demo = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lk_zaznacz = New System.Windows.Forms.LinkLabel
        Me.lk_odznacz = New System.Windows.Forms.LinkLabel
        Me.lk_ZaznaczOkres = New System.Windows.Forms.LinkLabel
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnl_Okres = New System.Windows.Forms.FlowLayoutPanel
        Me.lk_WybierzOkres = New System.Windows.Forms.LinkLabel
        Me.mnu_WyborOkres = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.dgv2 = New System.Windows.Forms.DataGridView
        Me.bt_PokazKategorie = New System.Windows.Forms.Button
        Me.bt_GenerujEPP = New System.Windows.Forms.Button
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.pnl_Okres.SuspendLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lb_status, Me.pg1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 578)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(900, 22)
        Me.StatusStrip1.TabIndex = 20
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lb_status
        '
        Me.lb_status.Name = "lb_status"
        Me.lb_status.Size = New System.Drawing.Size(683, 17)
        Me.lb_status.Spring = True
        Me.lb_status.Text = ""
        Me.lb_status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pg1
        '
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(200, 16)
        Me.pg1.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgramToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(900, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ProgramToolStripMenuItem
        '
        Me.ProgramToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KonfiguracjaToolStripMenuItem, Me.ToolStripSeparator1, Me.WyjścieToolStripMenuItem})
        Me.ProgramToolStripMenuItem.Name = "ProgramToolStripMenuItem"
        Me.ProgramToolStripMenuItem.Size = New System.Drawing.Size(65, 20)
        Me.ProgramToolStripMenuItem.Text = "&Program"
        '
        'KonfiguracjaToolStripMenuItem
        '
        Me.KonfiguracjaToolStripMenuItem.Name = "KonfiguracjaToolStripMenuItem"
        Me.KonfiguracjaToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.KonfiguracjaToolStripMenuItem.Text = "&Konfiguracja"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        'WyjścieToolStripMenuItem
        '
        Me.WyjścieToolStripMenuItem.Name = "WyjścieToolStripMenuItem"
        Me.WyjścieToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.WyjścieToolStripMenuItem.Text = "&Wyjście"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OProgramieToolStripMenuItem})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "Po&moc"
        '
        'OProgramieToolStripMenuItem
        '
        Me.OProgramieToolStripMenuItem.Name = "OProgramieToolStripMenuItem"
        Me.OProgramieToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OProgramieToolStripMenuItem.Text = "&O programie"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 39)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(136, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Plik eksportu AutoStacji (XML):"
        '
        'tx_as_import_file
        '
        Me.tx_as_import_file.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_as_import_file.Location = New System.Drawing.Point(190, 36)
        Me.tx_as_import_file.Name = "tx_as_import_file"
        Me.tx_as_import_file.Size = New System.Drawing.Size(602, 20)
        Me.tx_as_import_file.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.tx_as_import_file, "Plik XML z eksportem dokumentów z AutoStacji")
        '
        'bt_przegladaj_AS
        '
        Me.bt_przegladaj_AS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_przegladaj_AS.Location = New System.Drawing.Point(798, 34)
        Me.bt_przegladaj_AS.Name = "bt_przegladaj_AS"
        Me.bt_przegladaj_AS.Size = New System.Drawing.Size(90, 23)
        Me.bt_przegladaj_AS.TabIndex = 3
        Me.bt_przegladaj_AS.Text = "Przeglą&daj..."
        Me.bt_przegladaj_AS.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Plik EPP dla Insert GT:"
        '
        'tx_insert_eksport_file
        '
        Me.tx_insert_eksport_file.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_insert_eksport_file.Location = New System.Drawing.Point(190, 65)
        Me.tx_insert_eksport_file.Name = "tx_insert_eksport_file"
        Me.tx_insert_eksport_file.Size = New System.Drawing.Size(602, 20)
        Me.tx_insert_eksport_file.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.tx_insert_eksport_file, "Plik EPP do zaczytania w Insert GT (Rewizor)")
        '
        'bt_przegladaj_EPP
        '
        Me.bt_przegladaj_EPP.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_przegladaj_EPP.Location = New System.Drawing.Point(798, 63)
        Me.bt_przegladaj_EPP.Name = "bt_przegladaj_EPP"
        Me.bt_przegladaj_EPP.Size = New System.Drawing.Size(90, 23)
        Me.bt_przegladaj_EPP.TabIndex = 6
        Me.bt_przegladaj_EPP.Text = "P&rzeglądaj..."
        Me.bt_przegladaj_EPP.UseVisualStyleBackColor = True
        '
        'bt_Wczytaj_Plik_AS
        '
        Me.bt_Wczytaj_Plik_AS.Location = New System.Drawing.Point(12, 96)
        Me.bt_Wczytaj_Plik_AS.Name = "bt_Wczytaj_Plik_AS"
        Me.bt_Wczytaj_Plik_AS.Size = New System.Drawing.Size(170, 28)
        Me.bt_Wczytaj_Plik_AS.TabIndex = 7
        Me.bt_Wczytaj_Plik_AS.Text = "&Wczytaj plik AutoStacji"
        Me.bt_Wczytaj_Plik_AS.UseVisualStyleBackColor = True
        '
        'bt_PrzerwijImport
        '
        Me.bt_PrzerwijImport.Location = New System.Drawing.Point(190, 96)
        Me.bt_PrzerwijImport.Name = "bt_PrzerwijImport"
        Me.bt_PrzerwijImport.Size = New System.Drawing.Size(120, 28)
        Me.bt_PrzerwijImport.TabIndex = 8
        Me.bt_PrzerwijImport.Text = "&Przerwij import"
        Me.bt_PrzerwijImport.UseVisualStyleBackColor = True
        Me.bt_PrzerwijImport.Visible = False
        '
        'lb_wygeneruj
        '
        Me.lb_wygeneruj.AutoSize = True
        Me.lb_wygeneruj.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_wygeneruj.ForeColor = System.Drawing.Color.Red
        Me.lb_wygeneruj.Location = New System.Drawing.Point(320, 104)
        Me.lb_wygeneruj.Name = "lb_wygeneruj"
        Me.lb_wygeneruj.Size = New System.Drawing.Size(250, 13)
        Me.lb_wygeneruj.TabIndex = 9
        Me.lb_wygeneruj.Text = "Nie są wygenerowane dane do Rewizora !!!"
        Me.lb_wygeneruj.Visible = False
        '
        'lb_demo
        '
        Me.lb_demo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lb_demo.AutoSize = True
        Me.lb_demo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_demo.ForeColor = System.Drawing.Color.Red
        Me.lb_demo.Location = New System.Drawing.Point(700, 103)
        Me.lb_demo.Name = "lb_demo"
        Me.lb_demo.Size = New System.Drawing.Size(188, 16)
        Me.lb_demo.TabIndex = 10
        Me.lb_demo.Text = "WERSJA DEMONSTRACYJNA"
        Me.lb_demo.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 136)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Dokumenty AutoStacji:"
        '
        'lk_zaznacz
        '
        Me.lk_zaznacz.AutoSize = True
        Me.lk_zaznacz.Location = New System.Drawing.Point(190, 136)
        Me.lk_zaznacz.Name = "lk_zaznacz"
        Me.lk_zaznacz.Size = New System.Drawing.Size(95, 13)
        Me.lk_zaznacz.TabIndex = 12
        Me.lk_zaznacz.TabStop = True
        Me.lk_zaznacz.Text = "Zaznacz wszystkie"
        '
        'lk_odznacz
        '
        Me.lk_odznacz.AutoSize = True
        Me.lk_odznacz.Location = New System.Drawing.Point(300, 136)
        Me.lk_odznacz.Name = "lk_odznacz"
        Me.lk_odznacz.Size = New System.Drawing.Size(95, 13)
        Me.lk_odznacz.TabIndex = 13
        Me.lk_odznacz.TabStop = True
        Me.lk_odznacz.Text = "Odznacz wszystkie"
        '
        'lk_ZaznaczOkres
        '
        Me.lk_ZaznaczOkres.AutoSize = True
        Me.lk_ZaznaczOkres.Location = New System.Drawing.Point(420, 136)
        Me.lk_ZaznaczOkres.Name = "lk_ZaznaczOkres"
        Me.lk_ZaznaczOkres.Size = New System.Drawing.Size(111, 13)
        Me.lk_ZaznaczOkres.TabIndex = 14
        Me.lk_ZaznaczOkres.TabStop = True
        Me.lk_ZaznaczOkres.Text = "Zaznacz z okresu"
        Me.ToolTip1.SetToolTip(Me.lk_ZaznaczOkres, "Zaznacza dokumenty wystawione w wybranym okresie")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(540, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Okres:"
        '
        'pnl_Okres
        '
        Me.pnl_Okres.AutoSize = True
        Me.pnl_Okres.Controls.Add(Me.lk_WybierzOkres)
        Me.pnl_Okres.Location = New System.Drawing.Point(580, 130)
        Me.pnl_Okres.Name = "pnl_Okres"
        Me.pnl_Okres.Size = New System.Drawing.Size(120, 26)
        Me.pnl_Okres.TabIndex = 16
        Me.pnl_Okres.WrapContents = False
        '
        'lk_WybierzOkres
        '
        Me.lk_WybierzOkres.AutoSize = True
        Me.lk_WybierzOkres.Location = New System.Drawing.Point(3, 6)
        Me.lk_WybierzOkres.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.lk_WybierzOkres.Name = "lk_WybierzOkres"
        Me.lk_WybierzOkres.Size = New System.Drawing.Size(74, 13)
        Me.lk_WybierzOkres.TabIndex = 0
        Me.lk_WybierzOkres.TabStop = True
        Me.lk_WybierzOkres.Text = "wybierz okres"
        '
        'mnu_WyborOkres
        '
        Me.mnu_WyborOkres.Name = "mnu_WyborOkres"
        Me.mnu_WyborOkres.Size = New System.Drawing.Size(61, 4)
        '
        'dgv2
        '
        Me.dgv2.AllowUserToAddRows = False
        Me.dgv2.AllowUserToDeleteRows = False
        Me.dgv2.AllowUserToResizeRows = False
        Me.dgv2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv2.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgv2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv2.Location = New System.Drawing.Point(12, 160)
        Me.dgv2.Name = "dgv2"
        Me.dgv2.RowHeadersVisible = False
        Me.dgv2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv2.Size = New System.Drawing.Size(876, 370)
        Me.dgv2.TabIndex = 17
        '
        'bt_PokazKategorie
        '
        Me.bt_PokazKategorie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bt_PokazKategorie.Location = New System.Drawing.Point(12, 540)
        Me.bt_PokazKategorie.Name = "bt_PokazKategorie"
        Me.bt_PokazKategorie.Size = New System.Drawing.Size(170, 28)
        Me.bt_PokazKategorie.TabIndex = 18
        Me.bt_PokazKategorie.Text = "Pokaż &kategorie"
        Me.ToolTip1.SetToolTip(Me.bt_PokazKategorie, "Kategorie (szablony) zaznaczonych dokumentów")
        Me.bt_PokazKategorie.UseVisualStyleBackColor = True
        '
        'bt_GenerujEPP
        '
        Me.bt_GenerujEPP.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_GenerujEPP.Location = New System.Drawing.Point(718, 540)
        Me.bt_GenerujEPP.Name = "bt_GenerujEPP"
        Me.bt_GenerujEPP.Size = New System.Drawing.Size(170, 28)
        Me.bt_GenerujEPP.TabIndex = 19
        Me.bt_GenerujEPP.Text = "&Generuj plik EPP"
        Me.ToolTip1.SetToolTip(Me.bt_GenerujEPP, "Zapisuje zaznaczone dokumenty do pliku EPP")
        Me.bt_GenerujEPP.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 600)
        Me.Controls.Add(Me.bt_GenerujEPP)
        Me.Controls.Add(Me.bt_PokazKategorie)
        Me.Controls.Add(Me.dgv2)
        Me.Controls.Add(Me.pnl_Okres)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lk_ZaznaczOkres)
        Me.Controls.Add(Me.lk_odznacz)
        Me.Controls.Add(Me.lk_zaznacz)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lb_demo)
        Me.Controls.Add(Me.lb_wygeneruj)
        Me.Controls.Add(Me.bt_PrzerwijImport)
        Me.Controls.Add(Me.bt_Wczytaj_Plik_AS)
        Me.Controls.Add(Me.bt_przegladaj_EPP)
        Me.Controls.Add(Me.tx_insert_eksport_file)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.bt_przegladaj_AS)
        Me.Controls.Add(Me.tx_as_import_file)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(700, 450)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Konwerter AutoStacja->Insert GT"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.pnl_Okres.ResumeLayout(False)
        Me.pnl_Okres.PerformLayout()
        CType(Me.dgv2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
