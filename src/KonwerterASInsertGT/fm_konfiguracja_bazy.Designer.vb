<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_konfiguracja_bazy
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
        Me.tx_serwer = New System.Windows.Forms.TextBox
        Me.rb_WinAuth = New System.Windows.Forms.RadioButton
        Me.rb_SqlAuth = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.tx_login = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.tx_haslo = New System.Windows.Forms.TextBox
        Me.bt_PobierzBazy = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.cb_bazy = New System.Windows.Forms.ComboBox
        Me.bt_ok = New System.Windows.Forms.Button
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
        Me.Label1.Text = "Serwer SQL:"
        '
        'tx_serwer
        '
        Me.tx_serwer.Location = New System.Drawing.Point(150, 12)
        Me.tx_serwer.Name = "tx_serwer"
        Me.tx_serwer.Size = New System.Drawing.Size(258, 20)
        Me.tx_serwer.TabIndex = 1
        '
        'rb_WinAuth
        '
        Me.rb_WinAuth.AutoSize = True
        Me.rb_WinAuth.Location = New System.Drawing.Point(150, 40)
        Me.rb_WinAuth.Name = "rb_WinAuth"
        Me.rb_WinAuth.Size = New System.Drawing.Size(150, 17)
        Me.rb_WinAuth.TabIndex = 2
        Me.rb_WinAuth.Text = "Uwierzytelnianie Windows"
        Me.rb_WinAuth.UseVisualStyleBackColor = True
        '
        'rb_SqlAuth
        '
        Me.rb_SqlAuth.AutoSize = True
        Me.rb_SqlAuth.Checked = True
        Me.rb_SqlAuth.Location = New System.Drawing.Point(150, 63)
        Me.rb_SqlAuth.Name = "rb_SqlAuth"
        Me.rb_SqlAuth.Size = New System.Drawing.Size(160, 17)
        Me.rb_SqlAuth.TabIndex = 3
        Me.rb_SqlAuth.TabStop = True
        Me.rb_SqlAuth.Text = "Uwierzytelnianie SQL Server"
        Me.rb_SqlAuth.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Login:"
        '
        'tx_login
        '
        Me.tx_login.Location = New System.Drawing.Point(150, 89)
        Me.tx_login.Name = "tx_login"
        Me.tx_login.Size = New System.Drawing.Size(258, 20)
        Me.tx_login.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Hasło:"
        '
        'tx_haslo
        '
        Me.tx_haslo.Location = New System.Drawing.Point(150, 115)
        Me.tx_haslo.Name = "tx_haslo"
        Me.tx_haslo.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tx_haslo.Size = New System.Drawing.Size(258, 20)
        Me.tx_haslo.TabIndex = 7
        '
        'bt_PobierzBazy
        '
        Me.bt_PobierzBazy.Location = New System.Drawing.Point(150, 141)
        Me.bt_PobierzBazy.Name = "bt_PobierzBazy"
        Me.bt_PobierzBazy.Size = New System.Drawing.Size(258, 23)
        Me.bt_PobierzBazy.TabIndex = 8
        Me.bt_PobierzBazy.Text = "&Pobierz listę baz danych"
        Me.bt_PobierzBazy.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 175)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(121, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Baza danych (podmiot):"
        '
        'cb_bazy
        '
        Me.cb_bazy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_bazy.FormattingEnabled = True
        Me.cb_bazy.Location = New System.Drawing.Point(150, 172)
        Me.cb_bazy.Name = "cb_bazy"
        Me.cb_bazy.Size = New System.Drawing.Size(258, 21)
        Me.cb_bazy.TabIndex = 10
        '
        'bt_ok
        '
        Me.bt_ok.Location = New System.Drawing.Point(252, 210)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 23)
        Me.bt_ok.TabIndex = 11
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Location = New System.Drawing.Point(333, 210)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 23)
        Me.bt_anuluj.TabIndex = 12
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'fm_konfiguracja_bazy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 245)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.cb_bazy)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.bt_PobierzBazy)
        Me.Controls.Add(Me.tx_haslo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tx_login)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.rb_SqlAuth)
        Me.Controls.Add(Me.rb_WinAuth)
        Me.Controls.Add(Me.tx_serwer)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_konfiguracja_bazy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Wybór bazy danych Insert GT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tx_serwer As System.Windows.Forms.TextBox
    Friend WithEvents rb_WinAuth As System.Windows.Forms.RadioButton
    Friend WithEvents rb_SqlAuth As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tx_login As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tx_haslo As System.Windows.Forms.TextBox
    Friend WithEvents bt_PobierzBazy As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cb_bazy As System.Windows.Forms.ComboBox
    Friend WithEvents bt_ok As System.Windows.Forms.Button
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
