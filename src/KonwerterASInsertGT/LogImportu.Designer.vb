<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogImportu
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
        Me.lb_opis = New System.Windows.Forms.Label
        Me.pg1 = New System.Windows.Forms.ProgressBar
        Me.tx_log = New System.Windows.Forms.TextBox
        Me.bt_PrzerwijImport = New System.Windows.Forms.Button
        Me.bt_zamknij = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lb_opis
        '
        Me.lb_opis.AutoSize = True
        Me.lb_opis.Location = New System.Drawing.Point(12, 12)
        Me.lb_opis.Name = "lb_opis"
        Me.lb_opis.Size = New System.Drawing.Size(46, 13)
        Me.lb_opis.TabIndex = 0
        Me.lb_opis.Text = "Import..."
        '
        'pg1
        '
        Me.pg1.Location = New System.Drawing.Point(12, 32)
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(576, 20)
        Me.pg1.TabIndex = 1
        '
        'tx_log
        '
        Me.tx_log.BackColor = System.Drawing.SystemColors.Window
        Me.tx_log.Location = New System.Drawing.Point(12, 60)
        Me.tx_log.Multiline = True
        Me.tx_log.Name = "tx_log"
        Me.tx_log.ReadOnly = True
        Me.tx_log.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tx_log.Size = New System.Drawing.Size(576, 300)
        Me.tx_log.TabIndex = 2
        Me.tx_log.TabStop = False
        '
        'bt_PrzerwijImport
        '
        Me.bt_PrzerwijImport.Location = New System.Drawing.Point(388, 368)
        Me.bt_PrzerwijImport.Name = "bt_PrzerwijImport"
        Me.bt_PrzerwijImport.Size = New System.Drawing.Size(110, 23)
        Me.bt_PrzerwijImport.TabIndex = 3
        Me.bt_PrzerwijImport.Text = "&Przerwij import"
        Me.bt_PrzerwijImport.UseVisualStyleBackColor = True
        '
        'bt_zamknij
        '
        Me.bt_zamknij.Location = New System.Drawing.Point(513, 368)
        Me.bt_zamknij.Name = "bt_zamknij"
        Me.bt_zamknij.Size = New System.Drawing.Size(75, 23)
        Me.bt_zamknij.TabIndex = 4
        Me.bt_zamknij.Text = "&Zamknij"
        Me.bt_zamknij.UseVisualStyleBackColor = True
        '
        'LogImportu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 402)
        Me.Controls.Add(Me.bt_zamknij)
        Me.Controls.Add(Me.bt_PrzerwijImport)
        Me.Controls.Add(Me.tx_log)
        Me.Controls.Add(Me.pg1)
        Me.Controls.Add(Me.lb_opis)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "LogImportu"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import danych z AutoStacji"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_opis As System.Windows.Forms.Label
    Friend WithEvents pg1 As System.Windows.Forms.ProgressBar
    Friend WithEvents tx_log As System.Windows.Forms.TextBox
    Friend WithEvents bt_PrzerwijImport As System.Windows.Forms.Button
    Friend WithEvents bt_zamknij As System.Windows.Forms.Button
End Class
