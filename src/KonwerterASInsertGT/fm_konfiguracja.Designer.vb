<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_konfiguracja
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_konfiguracja))
        Me.bt_anuluj = New System.Windows.Forms.Button
        Me.bt_zapisz = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.tx_symbol = New System.Windows.Forms.TextBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Location = New System.Drawing.Point(498, 68)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 23)
        Me.bt_anuluj.TabIndex = 3
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'bt_zapisz
        '
        Me.bt_zapisz.Location = New System.Drawing.Point(383, 68)
        Me.bt_zapisz.Name = "bt_zapisz"
        Me.bt_zapisz.Size = New System.Drawing.Size(75, 23)
        Me.bt_zapisz.TabIndex = 2
        Me.bt_zapisz.Text = "&Zapisz"
        Me.bt_zapisz.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kontrahent detaliczny Insert GT (Symbol):"
        '
        'tx_symbol
        '
        Me.tx_symbol.Location = New System.Drawing.Point(221, 28)
        Me.tx_symbol.Name = "tx_symbol"
        Me.tx_symbol.Size = New System.Drawing.Size(352, 20)
        Me.tx_symbol.TabIndex = 1
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'fm_konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(585, 102)
        Me.Controls.Add(Me.tx_symbol)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.bt_zapisz)
        Me.Controls.Add(Me.bt_anuluj)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fm_konfiguracja"
        Me.Text = "Konfiguracja programu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents bt_zapisz As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tx_symbol As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
