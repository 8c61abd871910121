<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_ZalozPolaWlasne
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ch_cechaWZ = New System.Windows.Forms.CheckBox()
        Me.ch_gln_centrali = New System.Windows.Forms.CheckBox()
        Me.ch_gln_oddzialu = New System.Windows.Forms.CheckBox()
        Me.ch_cbb = New System.Windows.Forms.CheckBox()
        Me.ch_kh_bic = New System.Windows.Forms.CheckBox()
        Me.ch_synTw = New System.Windows.Forms.CheckBox()
        Me.ch_kfs_zwrdok = New System.Windows.Forms.CheckBox()
        Me.ch_kh_rb = New System.Windows.Forms.CheckBox()
        Me.ch_tw_jm_detal = New System.Windows.Forms.CheckBox()
        Me.ch_tw_il_detal = New System.Windows.Forms.CheckBox()
        Me.ch_kfs_zwr_dt = New System.Windows.Forms.CheckBox()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.bt_utworz = New System.Windows.Forms.Button()
        Me.ch_tw_jm_detal_rozszerzone = New System.Windows.Forms.CheckBox()
        Me.ch_kh_ecodVer = New System.Windows.Forms.CheckBox()
        Me.ch_mag_gln = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(489, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Wybierz pola własne które chcesz założyć/cechy do dodania"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(244, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Zalecane jest pozostawienie domyślnych ustawień"
        '
        'ch_cechaWZ
        '
        Me.ch_cechaWZ.AutoSize = True
        Me.ch_cechaWZ.Checked = True
        Me.ch_cechaWZ.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_cechaWZ.Location = New System.Drawing.Point(16, 72)
        Me.ch_cechaWZ.Name = "ch_cechaWZ"
        Me.ch_cechaWZ.Size = New System.Drawing.Size(632, 17)
        Me.ch_cechaWZ.TabIndex = 2
        Me.ch_cechaWZ.Text = "Cecha kontrahenta do oznaczania konieczności wysyłki Numeru WZ zamiast wysyłki Num" & _
    "er FS jako numer dokumentu dostawy"
        Me.ch_cechaWZ.UseVisualStyleBackColor = True
        '
        'ch_gln_centrali
        '
        Me.ch_gln_centrali.AutoSize = True
        Me.ch_gln_centrali.Checked = True
        Me.ch_gln_centrali.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_gln_centrali.Location = New System.Drawing.Point(16, 95)
        Me.ch_gln_centrali.Name = "ch_gln_centrali"
        Me.ch_gln_centrali.Size = New System.Drawing.Size(241, 17)
        Me.ch_gln_centrali.TabIndex = 3
        Me.ch_gln_centrali.Text = "Pole własne kontrahentów: GLN/ILN Centrali"
        Me.ch_gln_centrali.UseVisualStyleBackColor = True
        '
        'ch_gln_oddzialu
        '
        Me.ch_gln_oddzialu.AutoSize = True
        Me.ch_gln_oddzialu.Checked = True
        Me.ch_gln_oddzialu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_gln_oddzialu.Location = New System.Drawing.Point(16, 118)
        Me.ch_gln_oddzialu.Name = "ch_gln_oddzialu"
        Me.ch_gln_oddzialu.Size = New System.Drawing.Size(249, 17)
        Me.ch_gln_oddzialu.TabIndex = 4
        Me.ch_gln_oddzialu.Text = "Pole własne kontrahentów: GLN/ILN Oddziału"
        Me.ch_gln_oddzialu.UseVisualStyleBackColor = True
        '
        'ch_cbb
        '
        Me.ch_cbb.AutoSize = True
        Me.ch_cbb.Checked = True
        Me.ch_cbb.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_cbb.Location = New System.Drawing.Point(16, 141)
        Me.ch_cbb.Name = "ch_cbb"
        Me.ch_cbb.Size = New System.Drawing.Size(223, 17)
        Me.ch_cbb.TabIndex = 5
        Me.ch_cbb.Text = "Pole własne kontrahentów: CodeByBuyer"
        Me.ch_cbb.UseVisualStyleBackColor = True
        '
        'ch_kh_bic
        '
        Me.ch_kh_bic.AutoSize = True
        Me.ch_kh_bic.Checked = True
        Me.ch_kh_bic.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_kh_bic.Location = New System.Drawing.Point(16, 164)
        Me.ch_kh_bic.Name = "ch_kh_bic"
        Me.ch_kh_bic.Size = New System.Drawing.Size(231, 17)
        Me.ch_kh_bic.TabIndex = 6
        Me.ch_kh_bic.Text = "Pole własne kontrahentów: Kontrahent BIC"
        Me.ch_kh_bic.UseVisualStyleBackColor = True
        '
        'ch_synTw
        '
        Me.ch_synTw.AutoSize = True
        Me.ch_synTw.Checked = True
        Me.ch_synTw.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_synTw.Location = New System.Drawing.Point(16, 187)
        Me.ch_synTw.Name = "ch_synTw"
        Me.ch_synTw.Size = New System.Drawing.Size(249, 17)
        Me.ch_synTw.TabIndex = 7
        Me.ch_synTw.Text = "Pole własne kontrahentów: Synchronizacja Tw"
        Me.ch_synTw.UseVisualStyleBackColor = True
        '
        'ch_kfs_zwrdok
        '
        Me.ch_kfs_zwrdok.AutoSize = True
        Me.ch_kfs_zwrdok.Checked = True
        Me.ch_kfs_zwrdok.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_kfs_zwrdok.Location = New System.Drawing.Point(16, 302)
        Me.ch_kfs_zwrdok.Name = "ch_kfs_zwrdok"
        Me.ch_kfs_zwrdok.Size = New System.Drawing.Size(307, 17)
        Me.ch_kfs_zwrdok.TabIndex = 13
        Me.ch_kfs_zwrdok.Text = "Pole własne KFS: Nr Dokumentu Zwrotu (pole rozszerzone)"
        Me.ch_kfs_zwrdok.UseVisualStyleBackColor = True
        '
        'ch_kh_rb
        '
        Me.ch_kh_rb.AutoSize = True
        Me.ch_kh_rb.Checked = True
        Me.ch_kh_rb.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_kh_rb.Location = New System.Drawing.Point(16, 210)
        Me.ch_kh_rb.Name = "ch_kh_rb"
        Me.ch_kh_rb.Size = New System.Drawing.Size(448, 17)
        Me.ch_kh_rb.TabIndex = 8
        Me.ch_kh_rb.Text = "Pole własne kontrahentów: Nr Rachunku Bankowego dla kontrahenta (pole rozszerzone)" & _
    ""
        Me.ch_kh_rb.UseVisualStyleBackColor = True
        '
        'ch_tw_jm_detal
        '
        Me.ch_tw_jm_detal.AutoSize = True
        Me.ch_tw_jm_detal.Location = New System.Drawing.Point(16, 256)
        Me.ch_tw_jm_detal.Name = "ch_tw_jm_detal"
        Me.ch_tw_jm_detal.Size = New System.Drawing.Size(335, 17)
        Me.ch_tw_jm_detal.TabIndex = 10
        Me.ch_tw_jm_detal.Text = "Pole własne towarów: Jednostka miary detaliczna w szt. zbiorczej"
        Me.ch_tw_jm_detal.UseVisualStyleBackColor = True
        '
        'ch_tw_il_detal
        '
        Me.ch_tw_il_detal.AutoSize = True
        Me.ch_tw_il_detal.Location = New System.Drawing.Point(16, 279)
        Me.ch_tw_il_detal.Name = "ch_tw_il_detal"
        Me.ch_tw_il_detal.Size = New System.Drawing.Size(390, 17)
        Me.ch_tw_il_detal.TabIndex = 12
        Me.ch_tw_il_detal.Text = "Pole własne towarów: Ilość szt detalicznych w jm zbiorczej (pole rozszerzone)"
        Me.ch_tw_il_detal.UseVisualStyleBackColor = True
        '
        'ch_kfs_zwr_dt
        '
        Me.ch_kfs_zwr_dt.AutoSize = True
        Me.ch_kfs_zwr_dt.Checked = True
        Me.ch_kfs_zwr_dt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_kfs_zwr_dt.Location = New System.Drawing.Point(16, 323)
        Me.ch_kfs_zwr_dt.Name = "ch_kfs_zwr_dt"
        Me.ch_kfs_zwr_dt.Size = New System.Drawing.Size(319, 17)
        Me.ch_kfs_zwr_dt.TabIndex = 14
        Me.ch_kfs_zwr_dt.Text = "Pole własne KFS: Data Dokumentu Zwrotu (pole rozszerzone)"
        Me.ch_kfs_zwr_dt.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Image = My.Resources.Resources.Cancel_16x16
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(523, 151)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(125, 30)
        Me.bt_anuluj.TabIndex = 17
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'bt_utworz
        '
        Me.bt_utworz.Image = My.Resources.Resources.Check_16x161
        Me.bt_utworz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_utworz.Location = New System.Drawing.Point(523, 115)
        Me.bt_utworz.Name = "bt_utworz"
        Me.bt_utworz.Size = New System.Drawing.Size(125, 30)
        Me.bt_utworz.TabIndex = 16
        Me.bt_utworz.Text = "&Utwórz pola/cechy"
        Me.bt_utworz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_utworz.UseVisualStyleBackColor = True
        '
        'ch_tw_jm_detal_rozszerzone
        '
        Me.ch_tw_jm_detal_rozszerzone.AutoSize = True
        Me.ch_tw_jm_detal_rozszerzone.Location = New System.Drawing.Point(357, 256)
        Me.ch_tw_jm_detal_rozszerzone.Name = "ch_tw_jm_detal_rozszerzone"
        Me.ch_tw_jm_detal_rozszerzone.Size = New System.Drawing.Size(164, 17)
        Me.ch_tw_jm_detal_rozszerzone.TabIndex = 11
        Me.ch_tw_jm_detal_rozszerzone.Text = "Utwórz jako pole rozszerzone"
        Me.ch_tw_jm_detal_rozszerzone.UseVisualStyleBackColor = True
        '
        'ch_kh_ecodVer
        '
        Me.ch_kh_ecodVer.AutoSize = True
        Me.ch_kh_ecodVer.Checked = True
        Me.ch_kh_ecodVer.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ch_kh_ecodVer.Location = New System.Drawing.Point(16, 233)
        Me.ch_kh_ecodVer.Name = "ch_kh_ecodVer"
        Me.ch_kh_ecodVer.Size = New System.Drawing.Size(339, 17)
        Me.ch_kh_ecodVer.TabIndex = 9
        Me.ch_kh_ecodVer.Text = "Pole własne kontrahentów: Wersja Pliku ECOD (pole rozszerzone)"
        Me.ch_kh_ecodVer.UseVisualStyleBackColor = True
        '
        'ch_mag_gln
        '
        Me.ch_mag_gln.AutoSize = True
        Me.ch_mag_gln.Location = New System.Drawing.Point(16, 346)
        Me.ch_mag_gln.Name = "ch_mag_gln"
        Me.ch_mag_gln.Size = New System.Drawing.Size(335, 17)
        Me.ch_mag_gln.TabIndex = 15
        Me.ch_mag_gln.Text = "Pole własne GLN/ILN Magazynu (do zamowień ZD/ZK/FZ/KFZ)"
        Me.ch_mag_gln.UseVisualStyleBackColor = True
        '
        'fm_ZalozPolaWlasne
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(696, 371)
        Me.Controls.Add(Me.ch_mag_gln)
        Me.Controls.Add(Me.ch_kh_ecodVer)
        Me.Controls.Add(Me.ch_tw_jm_detal_rozszerzone)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_utworz)
        Me.Controls.Add(Me.ch_kfs_zwr_dt)
        Me.Controls.Add(Me.ch_tw_il_detal)
        Me.Controls.Add(Me.ch_tw_jm_detal)
        Me.Controls.Add(Me.ch_kh_rb)
        Me.Controls.Add(Me.ch_kfs_zwrdok)
        Me.Controls.Add(Me.ch_synTw)
        Me.Controls.Add(Me.ch_kh_bic)
        Me.Controls.Add(Me.ch_cbb)
        Me.Controls.Add(Me.ch_gln_oddzialu)
        Me.Controls.Add(Me.ch_gln_centrali)
        Me.Controls.Add(Me.ch_cechaWZ)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "fm_ZalozPolaWlasne"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zakładanie Pól Własnych w Subiekt GT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ch_cechaWZ As System.Windows.Forms.CheckBox
    Friend WithEvents ch_gln_centrali As System.Windows.Forms.CheckBox
    Friend WithEvents ch_gln_oddzialu As System.Windows.Forms.CheckBox
    Friend WithEvents ch_cbb As System.Windows.Forms.CheckBox
    Friend WithEvents ch_synTw As System.Windows.Forms.CheckBox
    Friend WithEvents ch_kfs_zwrdok As System.Windows.Forms.CheckBox
    Friend WithEvents ch_kh_bic As System.Windows.Forms.CheckBox
    Friend WithEvents ch_kh_rb As System.Windows.Forms.CheckBox
    Friend WithEvents ch_tw_jm_detal As System.Windows.Forms.CheckBox
    Friend WithEvents ch_tw_il_detal As System.Windows.Forms.CheckBox
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents bt_utworz As System.Windows.Forms.Button
    Friend WithEvents ch_kfs_zwr_dt As System.Windows.Forms.CheckBox
    Friend WithEvents ch_tw_jm_detal_rozszerzone As System.Windows.Forms.CheckBox
    Friend WithEvents ch_kh_ecodVer As System.Windows.Forms.CheckBox
    Friend WithEvents ch_mag_gln As System.Windows.Forms.CheckBox
End Class
