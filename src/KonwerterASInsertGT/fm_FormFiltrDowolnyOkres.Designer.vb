<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_FormFiltrDowolnyOkres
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
        Me.lb_od = New System.Windows.Forms.Label
        Me.dt_od = New System.Windows.Forms.DateTimePicker
        Me.lb_do = New System.Windows.Forms.Label
        Me.dt_do = New System.Windows.Forms.DateTimePicker
        Me.bt_ok = New System.Windows.Forms.Button
        Me.bt_anuluj = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lb_od
        '
        Me.lb_od.AutoSize = True
        Me.lb_od.Location = New System.Drawing.Point(12, 18)
        Me.lb_od.Name = "lb_od"
        Me.lb_od.Size = New System.Drawing.Size(24, 13)
        Me.lb_od.TabIndex = 0
        Me.lb_od.Text = "Od:"
        '
        'dt_od
        '
        Me.dt_od.CustomFormat = "yyyy/MM/dd"
        Me.dt_od.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dt_od.Location = New System.Drawing.Point(42, 15)
        Me.dt_od.Name = "dt_od"
        Me.dt_od.Size = New System.Drawing.Size(120, 20)
        Me.dt_od.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.dt_od, "Pierwszy dzień okresu")
        '
        'lb_do
        '
        Me.lb_do.AutoSize = True
        Me.lb_do.Location = New System.Drawing.Point(175, 18)
        Me.lb_do.Name = "lb_do"
        Me.lb_do.Size = New System.Drawing.Size(24, 13)
        Me.lb_do.TabIndex = 2
        Me.lb_do.Text = "Do:"
        '
        'dt_do
        '
        Me.dt_do.CustomFormat = "yyyy/MM/dd"
        Me.dt_do.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dt_do.Location = New System.Drawing.Point(205, 15)
        Me.dt_do.Name = "dt_do"
        Me.dt_do.Size = New System.Drawing.Size(120, 20)
        Me.dt_do.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.dt_do, "Ostatni dzień okresu")
        '
        'bt_ok
        '
        Me.bt_ok.Location = New System.Drawing.Point(169, 52)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 23)
        Me.bt_ok.TabIndex = 4
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_anuluj.Location = New System.Drawing.Point(250, 52)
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
        'fm_FormFiltrDowolnyOkres
        '
        Me.AcceptButton = Me.bt_ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_anuluj
        Me.ClientSize = New System.Drawing.Size(337, 87)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.dt_do)
        Me.Controls.Add(Me.lb_do)
        Me.Controls.Add(Me.dt_od)
        Me.Controls.Add(Me.lb_od)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_FormFiltrDowolnyOkres"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Wybór okresu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_od As System.Windows.Forms.Label
    Friend WithEvents dt_od As System.Windows.Forms.DateTimePicker
    Friend WithEvents lb_do As System.Windows.Forms.Label
    Friend WithEvents dt_do As System.Windows.Forms.DateTimePicker
    Friend WithEvents bt_ok As System.Windows.Forms.Button
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
