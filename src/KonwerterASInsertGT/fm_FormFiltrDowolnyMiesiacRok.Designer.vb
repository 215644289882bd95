<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_FormFiltrDowolnyMiesiacRok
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
        Me.lb_miesiac = New System.Windows.Forms.Label
        Me.cb_miesiac = New System.Windows.Forms.ComboBox
        Me.lb_rok = New System.Windows.Forms.Label
        Me.nm_rok = New System.Windows.Forms.NumericUpDown
        Me.bt_ok = New System.Windows.Forms.Button
        Me.bt_anuluj = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.nm_rok, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb_miesiac
        '
        Me.lb_miesiac.AutoSize = True
        Me.lb_miesiac.Location = New System.Drawing.Point(12, 18)
        Me.lb_miesiac.Name = "lb_miesiac"
        Me.lb_miesiac.Size = New System.Drawing.Size(46, 13)
        Me.lb_miesiac.TabIndex = 0
        Me.lb_miesiac.Text = "Miesiąc:"
        '
        'cb_miesiac
        '
        Me.cb_miesiac.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_miesiac.FormattingEnabled = True
        Me.cb_miesiac.Location = New System.Drawing.Point(64, 15)
        Me.cb_miesiac.MaxDropDownItems = 12
        Me.cb_miesiac.Name = "cb_miesiac"
        Me.cb_miesiac.Size = New System.Drawing.Size(121, 21)
        Me.cb_miesiac.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cb_miesiac, "Miesiąc, którego dokumenty mają być wybrane")
        '
        'lb_rok
        '
        Me.lb_rok.AutoSize = True
        Me.lb_rok.Location = New System.Drawing.Point(191, 18)
        Me.lb_rok.Name = "lb_rok"
        Me.lb_rok.Size = New System.Drawing.Size(30, 13)
        Me.lb_rok.TabIndex = 2
        Me.lb_rok.Text = "Rok:"
        '
        'nm_rok
        '
        Me.nm_rok.Location = New System.Drawing.Point(227, 16)
        Me.nm_rok.Maximum = New Decimal(New Integer() {9998, 0, 0, 0})
        Me.nm_rok.Minimum = New Decimal(New Integer() {1753, 0, 0, 0})
        Me.nm_rok.Name = "nm_rok"
        Me.nm_rok.Size = New System.Drawing.Size(60, 20)
        Me.nm_rok.TabIndex = 3
        Me.nm_rok.Value = New Decimal(New Integer() {2000, 0, 0, 0})
        '
        'bt_ok
        '
        Me.bt_ok.Location = New System.Drawing.Point(131, 52)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 23)
        Me.bt_ok.TabIndex = 4
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_anuluj.Location = New System.Drawing.Point(212, 52)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 23)
        Me.bt_anuluj.TabIndex = 5
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'fm_FormFiltrDowolnyMiesiacRok
        '
        Me.AcceptButton = Me.bt_ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_anuluj
        Me.ClientSize = New System.Drawing.Size(299, 87)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.nm_rok)
        Me.Controls.Add(Me.lb_rok)
        Me.Controls.Add(Me.cb_miesiac)
        Me.Controls.Add(Me.lb_miesiac)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_FormFiltrDowolnyMiesiacRok"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wybór miesiąca"
        CType(Me.nm_rok, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_miesiac As System.Windows.Forms.Label
    Friend WithEvents cb_miesiac As System.Windows.Forms.ComboBox
    Friend WithEvents lb_rok As System.Windows.Forms.Label
    Friend WithEvents nm_rok As System.Windows.Forms.NumericUpDown
    Friend WithEvents bt_ok As System.Windows.Forms.Button
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
