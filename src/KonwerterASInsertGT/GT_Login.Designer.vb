<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GT_Login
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.cb_uzytkownik = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tx_haslo = New System.Windows.Forms.TextBox
        Me.bt_zaloguj = New System.Windows.Forms.Button
        Me.bt_anuluj = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Użytkownik:"
        '
        'cb_uzytkownik
        '
        Me.cb_uzytkownik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_uzytkownik.FormattingEnabled = True
        Me.cb_uzytkownik.Location = New System.Drawing.Point(90, 12)
        Me.cb_uzytkownik.Name = "cb_uzytkownik"
        Me.cb_uzytkownik.Size = New System.Drawing.Size(240, 21)
        Me.cb_uzytkownik.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Hasło:"
        '
        'tx_haslo
        '
        Me.tx_haslo.Location = New System.Drawing.Point(90, 40)
        Me.tx_haslo.Name = "tx_haslo"
        Me.tx_haslo.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tx_haslo.Size = New System.Drawing.Size(240, 20)
        Me.tx_haslo.TabIndex = 3
        '
        'bt_zaloguj
        '
        Me.bt_zaloguj.Location = New System.Drawing.Point(174, 75)
        Me.bt_zaloguj.Name = "bt_zaloguj"
        Me.bt_zaloguj.Size = New System.Drawing.Size(75, 23)
        Me.bt_zaloguj.TabIndex = 4
        Me.bt_zaloguj.Text = "&Zaloguj"
        Me.bt_zaloguj.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Location = New System.Drawing.Point(255, 75)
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
        'GT_Login
        '
        Me.AcceptButton = Me.bt_zaloguj
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 110)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_zaloguj)
        Me.Controls.Add(Me.tx_haslo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cb_uzytkownik)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GT_Login"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Logowanie do Insert GT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cb_uzytkownik As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tx_haslo As System.Windows.Forms.TextBox
    Friend WithEvents bt_zaloguj As System.Windows.Forms.Button
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
