<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_parametry_kh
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_parametry_kh))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tx_KhNazwa = New System.Windows.Forms.Label()
        Me.tx_KhSymbol = New System.Windows.Forms.Label()
        Me.tx_KhAdres = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmb_tw_syn = New System.Windows.Forms.ComboBox()
        Me.cmb_tw_BiC = New System.Windows.Forms.ComboBox()
        Me.tx_ILNOddzial = New System.Windows.Forms.TextBox()
        Me.tx_ILNCentrala = New System.Windows.Forms.TextBox()
        Me.tx_CodeByBuyer = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.bt_edycja = New System.Windows.Forms.Button()
        Me.bt_Wyjdz = New System.Windows.Forms.Button()
        Me.bt_Zapisz = New System.Windows.Forms.Button()
        Me.bt_wybierz = New System.Windows.Forms.Button()
        Me.cmb_kh_EcodVer = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmb_kh_RachBank = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(30, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Nazwa firmy:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label2.Location = New System.Drawing.Point(30, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Symbol:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(30, 106)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Adres:"
        '
        'tx_KhNazwa
        '
        Me.tx_KhNazwa.AutoSize = True
        Me.tx_KhNazwa.Location = New System.Drawing.Point(130, 52)
        Me.tx_KhNazwa.Name = "tx_KhNazwa"
        Me.tx_KhNazwa.Size = New System.Drawing.Size(49, 13)
        Me.tx_KhNazwa.TabIndex = 3
        Me.tx_KhNazwa.Text = "Wypełnij"
        '
        'tx_KhSymbol
        '
        Me.tx_KhSymbol.AutoSize = True
        Me.tx_KhSymbol.Location = New System.Drawing.Point(130, 88)
        Me.tx_KhSymbol.Name = "tx_KhSymbol"
        Me.tx_KhSymbol.Size = New System.Drawing.Size(49, 13)
        Me.tx_KhSymbol.TabIndex = 5
        Me.tx_KhSymbol.Text = "Wypełnij"
        '
        'tx_KhAdres
        '
        Me.tx_KhAdres.AutoSize = True
        Me.tx_KhAdres.Location = New System.Drawing.Point(130, 108)
        Me.tx_KhAdres.Name = "tx_KhAdres"
        Me.tx_KhAdres.Size = New System.Drawing.Size(49, 13)
        Me.tx_KhAdres.TabIndex = 7
        Me.tx_KhAdres.Text = "Wypełnij"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.Location = New System.Drawing.Point(30, 155)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(126, 15)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "GLN/ILN Oddziału:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label5.Location = New System.Drawing.Point(30, 180)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(95, 15)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "CodeByBuyer:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label6.Location = New System.Drawing.Point(30, 205)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(171, 15)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Pole BuyerItemCode tow.:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label7.Location = New System.Drawing.Point(30, 230)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(184, 15)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Sposób synchronizacji tow.:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label8.Location = New System.Drawing.Point(30, 130)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(119, 15)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "GLN/ILN Centrali:"
        '
        'cmb_tw_syn
        '
        Me.cmb_tw_syn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_syn.FormattingEnabled = True
        Me.cmb_tw_syn.Items.AddRange(New Object() {"EAN/Podstawowy Kod Paskowy", "Kod sprzedającego=>Symbol towaru w Subiekcie", "Kod kupującego (FS/KFS/ZK/ZD) lub Kod sprzedającego (FZ/KFZ)=>Pole własne w towarach", "Nie używane u tego kontrahenta", "Kod sprzedającego=>Symbol dostawcy w Subiekcie", "Kod kupującego (FS/KFS/ZK/ZD) lub Kod sprzedającego (FZ/KFZ)=>Symbol towaru", "Kod kupującego (FS/KFS/ZK/ZD) lub Kod sprzedającego (FZ/KFZ)=>Symbol dostawcy w Subie" &
                "kcie"})
        Me.cmb_tw_syn.Location = New System.Drawing.Point(220, 230)
        Me.cmb_tw_syn.Name = "cmb_tw_syn"
        Me.cmb_tw_syn.Size = New System.Drawing.Size(496, 21)
        Me.cmb_tw_syn.TabIndex = 17
        '
        'cmb_tw_BiC
        '
        Me.cmb_tw_BiC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_BiC.FormattingEnabled = True
        Me.cmb_tw_BiC.Location = New System.Drawing.Point(220, 205)
        Me.cmb_tw_BiC.Name = "cmb_tw_BiC"
        Me.cmb_tw_BiC.Size = New System.Drawing.Size(496, 21)
        Me.cmb_tw_BiC.TabIndex = 15
        '
        'tx_ILNOddzial
        '
        Me.tx_ILNOddzial.BackColor = System.Drawing.SystemColors.Window
        Me.tx_ILNOddzial.Location = New System.Drawing.Point(171, 154)
        Me.tx_ILNOddzial.MaxLength = 255
        Me.tx_ILNOddzial.Name = "tx_ILNOddzial"
        Me.tx_ILNOddzial.Size = New System.Drawing.Size(216, 20)
        Me.tx_ILNOddzial.TabIndex = 11
        '
        'tx_ILNCentrala
        '
        Me.tx_ILNCentrala.BackColor = System.Drawing.SystemColors.Window
        Me.tx_ILNCentrala.Location = New System.Drawing.Point(171, 129)
        Me.tx_ILNCentrala.MaxLength = 255
        Me.tx_ILNCentrala.Name = "tx_ILNCentrala"
        Me.tx_ILNCentrala.Size = New System.Drawing.Size(216, 20)
        Me.tx_ILNCentrala.TabIndex = 9
        '
        'tx_CodeByBuyer
        '
        Me.tx_CodeByBuyer.BackColor = System.Drawing.SystemColors.Window
        Me.tx_CodeByBuyer.Location = New System.Drawing.Point(171, 179)
        Me.tx_CodeByBuyer.MaxLength = 255
        Me.tx_CodeByBuyer.Name = "tx_CodeByBuyer"
        Me.tx_CodeByBuyer.Size = New System.Drawing.Size(216, 20)
        Me.tx_CodeByBuyer.TabIndex = 13
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'bt_edycja
        '
        Me.bt_edycja.Enabled = False
        Me.bt_edycja.Image = Global.zentalio.My.Resources.Resources.Edit_16x16
        Me.bt_edycja.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_edycja.Location = New System.Drawing.Point(547, 12)
        Me.bt_edycja.Name = "bt_edycja"
        Me.bt_edycja.Size = New System.Drawing.Size(169, 30)
        Me.bt_edycja.TabIndex = 1
        Me.bt_edycja.Text = "&Edytuj w Subiekt GT"
        Me.bt_edycja.UseVisualStyleBackColor = True
        '
        'bt_Wyjdz
        '
        Me.bt_Wyjdz.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_Wyjdz.Image = Global.zentalio.My.Resources.Resources.Log_Out_16x16
        Me.bt_Wyjdz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Wyjdz.Location = New System.Drawing.Point(602, 320)
        Me.bt_Wyjdz.Name = "bt_Wyjdz"
        Me.bt_Wyjdz.Size = New System.Drawing.Size(103, 30)
        Me.bt_Wyjdz.TabIndex = 23
        Me.bt_Wyjdz.Text = "&Wyjdź"
        Me.bt_Wyjdz.UseVisualStyleBackColor = True
        '
        'bt_Zapisz
        '
        Me.bt_Zapisz.Enabled = False
        Me.bt_Zapisz.Image = Global.zentalio.My.Resources.Resources.Save_16x16
        Me.bt_Zapisz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Zapisz.Location = New System.Drawing.Point(478, 320)
        Me.bt_Zapisz.Name = "bt_Zapisz"
        Me.bt_Zapisz.Size = New System.Drawing.Size(105, 30)
        Me.bt_Zapisz.TabIndex = 22
        Me.bt_Zapisz.Text = "&Zapisz"
        Me.bt_Zapisz.UseVisualStyleBackColor = True
        '
        'bt_wybierz
        '
        Me.bt_wybierz.Image = Global.zentalio.My.Resources.Resources.Find_16x16
        Me.bt_wybierz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_wybierz.Location = New System.Drawing.Point(33, 12)
        Me.bt_wybierz.Name = "bt_wybierz"
        Me.bt_wybierz.Size = New System.Drawing.Size(169, 30)
        Me.bt_wybierz.TabIndex = 0
        Me.bt_wybierz.Text = "&Wybierz kontrahenta"
        Me.bt_wybierz.UseVisualStyleBackColor = True
        '
        'cmb_kh_EcodVer
        '
        Me.cmb_kh_EcodVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kh_EcodVer.FormattingEnabled = True
        Me.cmb_kh_EcodVer.Location = New System.Drawing.Point(220, 255)
        Me.cmb_kh_EcodVer.Name = "cmb_kh_EcodVer"
        Me.cmb_kh_EcodVer.Size = New System.Drawing.Size(496, 21)
        Me.cmb_kh_EcodVer.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label9.Location = New System.Drawing.Point(30, 256)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(117, 15)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Wersja pliku EDI:"
        '
        'cmb_kh_RachBank
        '
        Me.cmb_kh_RachBank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kh_RachBank.FormattingEnabled = True
        Me.cmb_kh_RachBank.Location = New System.Drawing.Point(220, 280)
        Me.cmb_kh_RachBank.Name = "cmb_kh_RachBank"
        Me.cmb_kh_RachBank.Size = New System.Drawing.Size(496, 21)
        Me.cmb_kh_RachBank.TabIndex = 21
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label10.Location = New System.Drawing.Point(30, 281)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(167, 15)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Numer rach. bankowego:"
        '
        'fm_parametry_kh
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_Wyjdz
        Me.ClientSize = New System.Drawing.Size(748, 362)
        Me.Controls.Add(Me.cmb_kh_RachBank)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cmb_kh_EcodVer)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.bt_edycja)
        Me.Controls.Add(Me.tx_CodeByBuyer)
        Me.Controls.Add(Me.tx_ILNCentrala)
        Me.Controls.Add(Me.tx_ILNOddzial)
        Me.Controls.Add(Me.cmb_tw_BiC)
        Me.Controls.Add(Me.cmb_tw_syn)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tx_KhAdres)
        Me.Controls.Add(Me.tx_KhSymbol)
        Me.Controls.Add(Me.tx_KhNazwa)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.bt_Wyjdz)
        Me.Controls.Add(Me.bt_Zapisz)
        Me.Controls.Add(Me.bt_wybierz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "fm_parametry_kh"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Parametry kontrahenta"
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents bt_wybierz As System.Windows.Forms.Button
    Friend WithEvents bt_Zapisz As System.Windows.Forms.Button
    Friend WithEvents bt_Wyjdz As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tx_KhNazwa As System.Windows.Forms.Label
    Friend WithEvents tx_KhSymbol As System.Windows.Forms.Label
    Friend WithEvents tx_KhAdres As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmb_tw_syn As System.Windows.Forms.ComboBox
    Friend WithEvents cmb_tw_BiC As System.Windows.Forms.ComboBox
    Friend WithEvents tx_ILNOddzial As System.Windows.Forms.TextBox
    Friend WithEvents tx_ILNCentrala As System.Windows.Forms.TextBox
    Friend WithEvents tx_CodeByBuyer As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents bt_edycja As System.Windows.Forms.Button
    Friend WithEvents cmb_kh_EcodVer As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmb_kh_RachBank As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
End Class
