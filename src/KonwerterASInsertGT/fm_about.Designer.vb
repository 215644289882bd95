<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_about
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
        Me.lb_nazwa = New System.Windows.Forms.Label
        Me.lb_wersja = New System.Windows.Forms.Label
        Me.lb_licencja = New System.Windows.Forms.Label
        Me.lb_nip = New System.Windows.Forms.Label
        Me.bt_ok = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lb_nazwa
        '
        Me.lb_nazwa.AutoSize = True
        Me.lb_nazwa.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_nazwa.Location = New System.Drawing.Point(12, 15)
        Me.lb_nazwa.Name = "lb_nazwa"
        Me.lb_nazwa.Size = New System.Drawing.Size(250, 20)
        Me.lb_nazwa.TabIndex = 0
        Me.lb_nazwa.Text = "Konwerter"
        '
        'lb_wersja
        '
        Me.lb_wersja.AutoSize = True
        Me.lb_wersja.Location = New System.Drawing.Point(14, 45)
        Me.lb_wersja.Name = "lb_wersja"
        Me.lb_wersja.Size = New System.Drawing.Size(43, 13)
        Me.lb_wersja.TabIndex = 1
        Me.lb_wersja.Text = "Wersja:"
        '
        'lb_licencja
        '
        Me.lb_licencja.AutoSize = True
        Me.lb_licencja.Location = New System.Drawing.Point(14, 78)
        Me.lb_licencja.Name = "lb_licencja"
        Me.lb_licencja.Size = New System.Drawing.Size(72, 13)
        Me.lb_licencja.TabIndex = 2
        Me.lb_licencja.Text = "Licencja dla:"
        '
        'lb_nip
        '
        Me.lb_nip.AutoSize = True
        Me.lb_nip.Location = New System.Drawing.Point(14, 98)
        Me.lb_nip.Name = "lb_nip"
        Me.lb_nip.Size = New System.Drawing.Size(28, 13)
        Me.lb_nip.TabIndex = 3
        Me.lb_nip.Text = "NIP:"
        '
        'bt_ok
        '
        Me.bt_ok.Location = New System.Drawing.Point(297, 150)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 23)
        Me.bt_ok.TabIndex = 5
        Me.bt_ok.Text = "OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'fm_about
        '
        Me.AcceptButton = Me.bt_ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_ok
        Me.ClientSize = New System.Drawing.Size(384, 185)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.lb_nip)
        Me.Controls.Add(Me.lb_licencja)
        Me.Controls.Add(Me.lb_wersja)
        Me.Controls.Add(Me.lb_nazwa)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_about"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "O programie"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_nazwa As System.Windows.Forms.Label
    Friend WithEvents lb_wersja As System.Windows.Forms.Label
    Friend WithEvents lb_licencja As System.Windows.Forms.Label
    Friend WithEvents lb_nip As System.Windows.Forms.Label
    Friend WithEvents bt_ok As System.Windows.Forms.Button
End Class
