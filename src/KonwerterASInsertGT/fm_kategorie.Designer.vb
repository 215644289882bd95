<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_kategorie
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_kategorie))
        Me.bt_zamknij = New System.Windows.Forms.Button
        Me.dgv = New System.Windows.Forms.DataGridView
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.KopiujDoSchowkaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DrukujKategorieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PodgladWydrukuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'bt_zamknij
        '
        Me.bt_zamknij.Location = New System.Drawing.Point(511, 666)
        Me.bt_zamknij.Name = "bt_zamknij"
        Me.bt_zamknij.Size = New System.Drawing.Size(75, 23)
        Me.bt_zamknij.TabIndex = 0
        Me.bt_zamknij.Text = "&Zamknij"
        Me.bt_zamknij.UseVisualStyleBackColor = True
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeColumns = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgv.Location = New System.Drawing.Point(1, 12)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(621, 648)
        Me.dgv.TabIndex = 1
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KopiujDoSchowkaToolStripMenuItem, Me.DrukujKategorieToolStripMenuItem, Me.PodgladWydrukuToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(175, 70)
        '
        'KopiujDoSchowkaToolStripMenuItem
        '
        Me.KopiujDoSchowkaToolStripMenuItem.Name = "KopiujDoSchowkaToolStripMenuItem"
        Me.KopiujDoSchowkaToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.KopiujDoSchowkaToolStripMenuItem.Text = "&Kopiuj do schowka"
        '
        'DrukujKategorieToolStripMenuItem
        '
        Me.DrukujKategorieToolStripMenuItem.Name = "DrukujKategorieToolStripMenuItem"
        Me.DrukujKategorieToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.DrukujKategorieToolStripMenuItem.Text = "&Drukuj kategorie"
        '
        'PodgladWydrukuToolStripMenuItem
        '
        Me.PodgladWydrukuToolStripMenuItem.Name = "PodgladWydrukuToolStripMenuItem"
        Me.PodgladWydrukuToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.PodgladWydrukuToolStripMenuItem.Text = "&Podgląd Wydruku"
        '
        'fm_kategorie
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(626, 701)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.bt_zamknij)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fm_kategorie"
        Me.Text = "Kategorie na zaznaczonych dokumentach"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents bt_zamknij As System.Windows.Forms.Button
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents KopiujDoSchowkaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DrukujKategorieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PodgladWydrukuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
