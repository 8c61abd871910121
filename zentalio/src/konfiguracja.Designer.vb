<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class konfiguracja
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(konfiguracja))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tx_xml = New System.Windows.Forms.TextBox()
        Me.Zapisz_konfig = New System.Windows.Forms.Button()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.bt_tx_xml = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tx_exp_xml = New System.Windows.Forms.TextBox()
        Me.bt_exp_xml = New System.Windows.Forms.Button()
        Me.cb_tw_gt = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cb_kh_gt = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cb_tw_ec = New System.Windows.Forms.ComboBox()
        Me.cb_iln_c = New System.Windows.Forms.ComboBox()
        Me.cb_zam_ceny = New System.Windows.Forms.ComboBox()
        Me.cb_iln_o = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cb_cbb = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cb_tw_syn = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cb_tw_BiC = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cb_ecodver = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(204, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Plik konfiguracyjny Subiekt GT:"
        '
        'tx_xml
        '
        Me.tx_xml.BackColor = System.Drawing.SystemColors.Window
        Me.tx_xml.Location = New System.Drawing.Point(225, 19)
        Me.tx_xml.MaxLength = 255
        Me.tx_xml.Name = "tx_xml"
        Me.tx_xml.Size = New System.Drawing.Size(342, 20)
        Me.tx_xml.TabIndex = 1
        '
        'Zapisz_konfig
        '
        Me.Zapisz_konfig.Enabled = False
        Me.Zapisz_konfig.Location = New System.Drawing.Point(114, 490)
        Me.Zapisz_konfig.Name = "Zapisz_konfig"
        Me.Zapisz_konfig.Size = New System.Drawing.Size(129, 30)
        Me.Zapisz_konfig.TabIndex = 28
        Me.Zapisz_konfig.Text = "&Zapisz ustawienia"
        Me.Zapisz_konfig.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Location = New System.Drawing.Point(438, 490)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(129, 30)
        Me.bt_anuluj.TabIndex = 29
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ShowAlways = True
        '
        'bt_tx_xml
        '
        Me.bt_tx_xml.Location = New System.Drawing.Point(573, 19)
        Me.bt_tx_xml.Name = "bt_tx_xml"
        Me.bt_tx_xml.Size = New System.Drawing.Size(91, 20)
        Me.bt_tx_xml.TabIndex = 2
        Me.bt_tx_xml.Text = "&Przeglądaj"
        Me.bt_tx_xml.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(172, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Katalog do eksportu XML:"
        '
        'tx_exp_xml
        '
        Me.tx_exp_xml.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml.Location = New System.Drawing.Point(225, 53)
        Me.tx_exp_xml.MaxLength = 255
        Me.tx_exp_xml.Name = "tx_exp_xml"
        Me.tx_exp_xml.Size = New System.Drawing.Size(342, 20)
        Me.tx_exp_xml.TabIndex = 4
        '
        'bt_exp_xml
        '
        Me.bt_exp_xml.Location = New System.Drawing.Point(574, 54)
        Me.bt_exp_xml.Name = "bt_exp_xml"
        Me.bt_exp_xml.Size = New System.Drawing.Size(91, 20)
        Me.bt_exp_xml.TabIndex = 5
        Me.bt_exp_xml.Text = "Prze&glądaj"
        Me.bt_exp_xml.UseVisualStyleBackColor = True
        '
        'cb_tw_gt
        '
        Me.cb_tw_gt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_tw_gt.FormattingEnabled = True
        Me.cb_tw_gt.Items.AddRange(New Object() {"Kod Towaru", "Podstawowy Kod Paskowy"})
        Me.cb_tw_gt.Location = New System.Drawing.Point(344, 157)
        Me.cb_tw_gt.Name = "cb_tw_gt"
        Me.cb_tw_gt.Size = New System.Drawing.Size(320, 21)
        Me.cb_tw_gt.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(15, 157)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(286, 15)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Pole do synchronizacji towarów Subiekt GT:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 217)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(319, 15)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Pole do synchronizacji kontrahentów Subiekt GT:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label5.Location = New System.Drawing.Point(15, 337)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(158, 15)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Ceny na zamówieniach:"
        '
        'cb_kh_gt
        '
        Me.cb_kh_gt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_kh_gt.FormattingEnabled = True
        Me.cb_kh_gt.Items.AddRange(New Object() {"ILN Centrali", "ILN Oddziału - Miejsce dostawy"})
        Me.cb_kh_gt.Location = New System.Drawing.Point(344, 217)
        Me.cb_kh_gt.Name = "cb_kh_gt"
        Me.cb_kh_gt.Size = New System.Drawing.Size(320, 21)
        Me.cb_kh_gt.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 187)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(254, 15)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Pole do synchronizacji towarów ECOD:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label7.Location = New System.Drawing.Point(15, 247)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(208, 15)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Pole ILN Centrali w Subiekt GT:"
        '
        'cb_tw_ec
        '
        Me.cb_tw_ec.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_tw_ec.FormattingEnabled = True
        Me.cb_tw_ec.Items.AddRange(New Object() {"EAN produktu (kod paskowy)", "Kod produktu u kupującego", "Kod produktu u sprzedawcy"})
        Me.cb_tw_ec.Location = New System.Drawing.Point(344, 187)
        Me.cb_tw_ec.Name = "cb_tw_ec"
        Me.cb_tw_ec.Size = New System.Drawing.Size(320, 21)
        Me.cb_tw_ec.TabIndex = 12
        '
        'cb_iln_c
        '
        Me.cb_iln_c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_iln_c.FormattingEnabled = True
        Me.cb_iln_c.Items.AddRange(New Object() {"ILN Centrali", "ILN Oddziału"})
        Me.cb_iln_c.Location = New System.Drawing.Point(344, 247)
        Me.cb_iln_c.Name = "cb_iln_c"
        Me.cb_iln_c.Size = New System.Drawing.Size(320, 21)
        Me.cb_iln_c.TabIndex = 16
        '
        'cb_zam_ceny
        '
        Me.cb_zam_ceny.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_zam_ceny.FormattingEnabled = True
        Me.cb_zam_ceny.Items.AddRange(New Object() {"Ceny podane przez zamawiającego w zamówieniu", "Ceny przypisane zamawiającemu w Subiekcie GT - ignoruje ceny podane przez z" & _
                        "amawiającego"})
        Me.cb_zam_ceny.Location = New System.Drawing.Point(193, 337)
        Me.cb_zam_ceny.Name = "cb_zam_ceny"
        Me.cb_zam_ceny.Size = New System.Drawing.Size(471, 21)
        Me.cb_zam_ceny.TabIndex = 22
        '
        'cb_iln_o
        '
        Me.cb_iln_o.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_iln_o.FormattingEnabled = True
        Me.cb_iln_o.Items.AddRange(New Object() {"ILN Centrali", "ILN Oddziału"})
        Me.cb_iln_o.Location = New System.Drawing.Point(344, 277)
        Me.cb_iln_o.Name = "cb_iln_o"
        Me.cb_iln_o.Size = New System.Drawing.Size(320, 21)
        Me.cb_iln_o.TabIndex = 18
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label8.Location = New System.Drawing.Point(15, 277)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(324, 15)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Pole ILN Oddziału/Miejsce dostawy w Subiekt GT:"
        '
        'cb_cbb
        '
        Me.cb_cbb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_cbb.FormattingEnabled = True
        Me.cb_cbb.Items.AddRange(New Object() {"ILN Centrali", "ILN Oddziału"})
        Me.cb_cbb.Location = New System.Drawing.Point(344, 307)
        Me.cb_cbb.Name = "cb_cbb"
        Me.cb_cbb.Size = New System.Drawing.Size(320, 21)
        Me.cb_cbb.TabIndex = 20
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 307)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(216, 15)
        Me.Label9.TabIndex = 19
        Me.Label9.Text = "Pole CodeByBuyer w Subiekt GT:"
        '
        'cb_tw_syn
        '
        Me.cb_tw_syn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_tw_syn.FormattingEnabled = True
        Me.cb_tw_syn.Location = New System.Drawing.Point(344, 438)
        Me.cb_tw_syn.Name = "cb_tw_syn"
        Me.cb_tw_syn.Size = New System.Drawing.Size(320, 21)
        Me.cb_tw_syn.TabIndex = 27
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label10.Location = New System.Drawing.Point(15, 408)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(188, 15)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "BuyerItemCode w towarach :"
        '
        'cb_tw_BiC
        '
        Me.cb_tw_BiC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_tw_BiC.FormattingEnabled = True
        Me.cb_tw_BiC.Location = New System.Drawing.Point(344, 408)
        Me.cb_tw_BiC.Name = "cb_tw_BiC"
        Me.cb_tw_BiC.Size = New System.Drawing.Size(320, 21)
        Me.cb_tw_BiC.TabIndex = 25
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label11.Location = New System.Drawing.Point(15, 438)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(322, 15)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "Sposób synchronizacji towarów przy zamowieniu:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label12.Location = New System.Drawing.Point(15, 95)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(153, 16)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Ustawienia globalne:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label13.Location = New System.Drawing.Point(15, 373)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(395, 16)
        Me.Label13.TabIndex = 23
        Me.Label13.Text = "Ustawienia indywidualne kontrahenta (nieobowiazkowe):"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label14.Location = New System.Drawing.Point(15, 127)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(172, 15)
        Me.Label14.TabIndex = 7
        Me.Label14.Text = "Wersja dokumentu ECOD:"
        '
        'cb_ecodver
        '
        Me.cb_ecodver.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_ecodver.FormattingEnabled = True
        Me.cb_ecodver.Items.AddRange(New Object() {"Wersja dla branży branży elektro-technicznej", "Wersja standardowa"})
        Me.cb_ecodver.Location = New System.Drawing.Point(344, 127)
        Me.cb_ecodver.Name = "cb_ecodver"
        Me.cb_ecodver.Size = New System.Drawing.Size(320, 21)
        Me.cb_ecodver.TabIndex = 8
        '
        'konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(692, 543)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.cb_ecodver)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.cb_tw_BiC)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.cb_tw_syn)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cb_cbb)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cb_iln_o)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cb_zam_ceny)
        Me.Controls.Add(Me.cb_iln_c)
        Me.Controls.Add(Me.cb_tw_ec)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cb_kh_gt)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cb_tw_gt)
        Me.Controls.Add(Me.bt_exp_xml)
        Me.Controls.Add(Me.tx_exp_xml)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.bt_tx_xml)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tx_xml)
        Me.Controls.Add(Me.Zapisz_konfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "konfiguracja"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Konfiguracja ustawień programu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tx_xml As System.Windows.Forms.TextBox
    Friend WithEvents Zapisz_konfig As System.Windows.Forms.Button
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents bt_tx_xml As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tx_exp_xml As System.Windows.Forms.TextBox
    Friend WithEvents bt_exp_xml As System.Windows.Forms.Button
    Friend WithEvents cb_tw_gt As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cb_kh_gt As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cb_tw_ec As System.Windows.Forms.ComboBox
    Friend WithEvents cb_iln_c As System.Windows.Forms.ComboBox
    Friend WithEvents cb_zam_ceny As System.Windows.Forms.ComboBox
    Friend WithEvents cb_iln_o As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cb_cbb As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cb_tw_syn As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cb_tw_BiC As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cb_ecodver As System.Windows.Forms.ComboBox
End Class
