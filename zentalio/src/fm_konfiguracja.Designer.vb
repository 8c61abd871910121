Partial Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_konfiguracja))
        Me.lb_exp_xml_ZK = New System.Windows.Forms.Label()
        Me.tx_exp_xml_ZK = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lb_kh_cecha_wz = New System.Windows.Forms.Label()
        Me.tx_GLN_Sprzedawcy = New System.Windows.Forms.TextBox()
        Me.tx_GIOS_Sprzedawcy = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.tx_NIP_PL = New System.Windows.Forms.TextBox()
        Me.tx_dok_iln_nip = New System.Windows.Forms.TextBox()
        Me.tx_NIP_KFS = New System.Windows.Forms.TextBox()
        Me.tx_NIP_dodatkowe_FS = New System.Windows.Forms.TextBox()
        Me.tx_NIP_PKWIU = New System.Windows.Forms.TextBox()
        Me.tx_NIP_NrKrotki = New System.Windows.Forms.TextBox()
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS = New System.Windows.Forms.TextBox()
        Me.lb_NaviKhCh = New System.Windows.Forms.Label()
        Me.tx_tw_iln_nip_skort12ZN = New System.Windows.Forms.TextBox()
        Me.cmb_kh_rach_bank = New System.Windows.Forms.ComboBox()
        Me.bt_tx_xml_ZK = New System.Windows.Forms.Button()
        Me.lb_exp_xml_ZKPotw = New System.Windows.Forms.Label()
        Me.tx_exp_xml_ZKPotw = New System.Windows.Forms.TextBox()
        Me.bt_exp_xml_ZKPotw = New System.Windows.Forms.Button()
        Me.cmb_tw_kod_sprzedawcy = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lb_ZK_Ceny = New System.Windows.Forms.Label()
        Me.cmb_kh_gt_synchro = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmb_tw_sych_edi = New System.Windows.Forms.ComboBox()
        Me.cmb_iln_centrala = New System.Windows.Forms.ComboBox()
        Me.cmb_ZK_Ceny = New System.Windows.Forms.ComboBox()
        Me.cmb_iln_oddzial = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmb_cbb = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cmb_EdiVer = New System.Windows.Forms.ComboBox()
        Me.bt_tx_xml_FS_KFS = New System.Windows.Forms.Button()
        Me.tx_exp_xml_FS_KFS = New System.Windows.Forms.TextBox()
        Me.lb_exp_xml_FS_KFS = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cmb_ZK_delivey_place = New System.Windows.Forms.ComboBox()
        Me.lb_ZK_delivey_place = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.KonfiguracjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_PolaAutomat = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Anuluj = New System.Windows.Forms.ToolStripMenuItem()
        Me.lb_GLN_Sprzedawcy = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.cmb_tw_jednoraz = New System.Windows.Forms.ComboBox()
        Me.pb_kh_cecha_wz = New System.Windows.Forms.PictureBox()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.Zapisz_konfig = New System.Windows.Forms.Button()
        Me.pb_tw_jednoraz = New System.Windows.Forms.PictureBox()
        Me.pb_ZK_delivey_place = New System.Windows.Forms.PictureBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.tbc = New System.Windows.Forms.TabControl()
        Me.tb1 = New System.Windows.Forms.TabPage()
        Me.pb_mag_GLN = New System.Windows.Forms.PictureBox()
        Me.cmb_mag_GLN = New System.Windows.Forms.ComboBox()
        Me.lb_mag_GLN = New System.Windows.Forms.Label()
        Me.num_kasuj_exp_xml_AW = New System.Windows.Forms.NumericUpDown()
        Me.ch_kasuj_exp_xml_AW = New System.Windows.Forms.CheckBox()
        Me.ch_SubDir_exp_xml_AW = New System.Windows.Forms.CheckBox()
        Me.lb_exp_xml_AW = New System.Windows.Forms.Label()
        Me.tx_exp_xml_AW = New System.Windows.Forms.TextBox()
        Me.bt_exp_xml_AW = New System.Windows.Forms.Button()
        Me.num_kasuj_exp_xml_ZD = New System.Windows.Forms.NumericUpDown()
        Me.ch_kasuj_exp_xml_ZD = New System.Windows.Forms.CheckBox()
        Me.ch_SubDir_exp_xml_ZD = New System.Windows.Forms.CheckBox()
        Me.lb_exp_xml_ZD = New System.Windows.Forms.Label()
        Me.tx_exp_xml_ZD = New System.Windows.Forms.TextBox()
        Me.bt_exp_xml_ZD = New System.Windows.Forms.Button()
        Me.num_kasuj_exp_xml_FZ = New System.Windows.Forms.NumericUpDown()
        Me.ch_kasuj_exp_xml_FZ = New System.Windows.Forms.CheckBox()
        Me.tx_exp_xml_FZ = New System.Windows.Forms.TextBox()
        Me.lb_exp_xml_FZ = New System.Windows.Forms.Label()
        Me.bt_exp_xml_FZ = New System.Windows.Forms.Button()
        Me.lk_SkasujArch = New System.Windows.Forms.LinkLabel()
        Me.cmb_towarListaF2 = New System.Windows.Forms.ComboBox()
        Me.lb_towarListaF2 = New System.Windows.Forms.Label()
        Me.cmb_tw_CnPkwiu = New System.Windows.Forms.ComboBox()
        Me.lb_tw_CnPkwiu = New System.Windows.Forms.Label()
        Me.lb_kasujWyslaneFZZK = New System.Windows.Forms.Label()
        Me.num_kasuj_exp_xml_FS_KFS = New System.Windows.Forms.NumericUpDown()
        Me.num_kasuj_exp_xml_ZKPotw = New System.Windows.Forms.NumericUpDown()
        Me.num_kasuj_exp_xml_ZK = New System.Windows.Forms.NumericUpDown()
        Me.ch_kasuj_exp_xml_ZK = New System.Windows.Forms.CheckBox()
        Me.ch_kasuj_exp_xml_ZKPotw = New System.Windows.Forms.CheckBox()
        Me.ch_kasuj_exp_xml_FS_KFS = New System.Windows.Forms.CheckBox()
        Me.ch_SubDir_exp_xml_PotwZam = New System.Windows.Forms.CheckBox()
        Me.ch_SubDir_exp_xml_FS_KFS = New System.Windows.Forms.CheckBox()
        Me.pb_pyt_aktual_symbol = New System.Windows.Forms.PictureBox()
        Me.cmb_tw_pyt_aktual_symbol = New System.Windows.Forms.ComboBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.pb_tw_il_zbiorcza = New System.Windows.Forms.PictureBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.cmb_tw_il_zbiorcza = New System.Windows.Forms.ComboBox()
        Me.pb_tw_jm_zbiorcza = New System.Windows.Forms.PictureBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.cmb_tw_jm_zbiorcza = New System.Windows.Forms.ComboBox()
        Me.pb_tw_kod_sprzedawcy = New System.Windows.Forms.PictureBox()
        Me.pb_tw_sych_edi = New System.Windows.Forms.PictureBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.tb2 = New System.Windows.Forms.TabPage()
        Me.lb_tw_iln_nip_skort12ZN = New System.Windows.Forms.Label()
        Me.pb_iln_global = New System.Windows.Forms.PictureBox()
        Me.lb_iln_global = New System.Windows.Forms.Label()
        Me.cmb_iln_global = New System.Windows.Forms.ComboBox()
        Me.lk_NaviKhCh = New System.Windows.Forms.LinkLabel()
        Me.ch_NumerZamUwagi = New System.Windows.Forms.CheckBox()
        Me.ch_NumerZamOpisPoz = New System.Windows.Forms.CheckBox()
        Me.lb_ZK_info = New System.Windows.Forms.Label()
        Me.lk_kh_cecha_wz2 = New System.Windows.Forms.LinkLabel()
        Me.lk_kh_cecha_wz = New System.Windows.Forms.LinkLabel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmb_tw_BiC = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.cmb_tw_syn = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pb_dok_iln = New System.Windows.Forms.PictureBox()
        Me.lb_dok_iln = New System.Windows.Forms.Label()
        Me.cmb_dok_iln = New System.Windows.Forms.ComboBox()
        Me.lb_dok_iln_nip = New System.Windows.Forms.Label()
        Me.pb_iln_centralaHQ = New System.Windows.Forms.PictureBox()
        Me.ch_iln_centralaHQ = New System.Windows.Forms.CheckBox()
        Me.pb_PL_NIP = New System.Windows.Forms.PictureBox()
        Me.lb_PL_NIP = New System.Windows.Forms.Label()
        Me.pb_kh_Schema = New System.Windows.Forms.PictureBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.cmb_kh_Schema = New System.Windows.Forms.ComboBox()
        Me.pb_kh_rach_bank = New System.Windows.Forms.PictureBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.tb3 = New System.Windows.Forms.TabPage()
        Me.lk_KFZ_BrakTowaru = New System.Windows.Forms.LinkLabel()
        Me.lb_KFZ_BrakTowaru = New System.Windows.Forms.Label()
        Me.lk_KFZ_WczytywanePozycje = New System.Windows.Forms.LinkLabel()
        Me.lb_KFZ_WczytywanePozycje = New System.Windows.Forms.Label()
        Me.lk_KFZ_PrzyczynaKorekty = New System.Windows.Forms.LinkLabel()
        Me.pb_FS_Zam = New System.Windows.Forms.PictureBox()
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS = New System.Windows.Forms.Label()
        Me.pb_NIP_PKWIU = New System.Windows.Forms.PictureBox()
        Me.lb_NIP_PKWIU = New System.Windows.Forms.Label()
        Me.pb_nr_krotki = New System.Windows.Forms.PictureBox()
        Me.lb_NIP_NrKrotki = New System.Windows.Forms.Label()
        Me.cmb_KFS_Numer_Zwrotu = New System.Windows.Forms.ComboBox()
        Me.lb_KFS_Numer_Zwrotu = New System.Windows.Forms.Label()
        Me.pb_KFS_Numer_Zwrotu = New System.Windows.Forms.PictureBox()
        Me.cmb_KFS_dt_Dok_Zwrotu = New System.Windows.Forms.ComboBox()
        Me.lb_KFS_dt_Dok_Zwrotu = New System.Windows.Forms.Label()
        Me.pb_KFS_dt_Dok_Zwrotu = New System.Windows.Forms.PictureBox()
        Me.pb_nip_KFS = New System.Windows.Forms.PictureBox()
        Me.pb_nip_FS = New System.Windows.Forms.PictureBox()
        Me.lb_NIP_KFS = New System.Windows.Forms.Label()
        Me.lb_NIP_dodatkowe_FS = New System.Windows.Forms.Label()
        Me.lb_KFZ_PrzyczynaKorekty = New System.Windows.Forms.Label()
        Me.lb_KFZ_parametry = New System.Windows.Forms.Label()
        Me.lb_FZ_serial = New System.Windows.Forms.Label()
        Me.cmb_FZ_serial = New System.Windows.Forms.ComboBox()
        Me.lb_FZ_Param = New System.Windows.Forms.Label()
        Me.lb_KFS_Zam_Nr_Wymagany = New System.Windows.Forms.Label()
        Me.cmb_KFS_Zam_Nr_Wymagany = New System.Windows.Forms.ComboBox()
        Me.cmb_KFS_PrzyczynaKorekty = New System.Windows.Forms.ComboBox()
        Me.lb_KFS_PrzyczynaKorekty = New System.Windows.Forms.Label()
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu = New System.Windows.Forms.CheckBox()
        Me.lb_KFS_parametry = New System.Windows.Forms.Label()
        Me.lk_StworzKategorie = New System.Windows.Forms.LinkLabel()
        Me.lk_StworzFlage = New System.Windows.Forms.LinkLabel()
        Me.ch_oznaczKategoria = New System.Windows.Forms.CheckBox()
        Me.ch_oznaczFlaga = New System.Windows.Forms.CheckBox()
        Me.cmb_oznaczKategoria = New System.Windows.Forms.ComboBox()
        Me.cmb_oznaczFlaga = New System.Windows.Forms.ComboBox()
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki = New System.Windows.Forms.CheckBox()
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.pb_kh_cecha_wz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_tw_jednoraz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_ZK_delivey_place, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbc.SuspendLayout()
        Me.tb1.SuspendLayout()
        CType(Me.pb_mag_GLN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_kasuj_exp_xml_AW, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_kasuj_exp_xml_ZD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_kasuj_exp_xml_FZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_kasuj_exp_xml_FS_KFS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_kasuj_exp_xml_ZKPotw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.num_kasuj_exp_xml_ZK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_pyt_aktual_symbol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_tw_il_zbiorcza, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_tw_jm_zbiorcza, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_tw_kod_sprzedawcy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_tw_sych_edi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tb2.SuspendLayout()
        CType(Me.pb_iln_global, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_dok_iln, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_iln_centralaHQ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_PL_NIP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_kh_Schema, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_kh_rach_bank, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tb3.SuspendLayout()
        CType(Me.pb_FS_Zam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_NIP_PKWIU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_nr_krotki, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_KFS_Numer_Zwrotu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_KFS_dt_Dok_Zwrotu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_nip_KFS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_nip_FS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb_exp_xml_ZK
        '
        Me.lb_exp_xml_ZK.AutoSize = True
        Me.lb_exp_xml_ZK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_exp_xml_ZK.Location = New System.Drawing.Point(18, 53)
        Me.lb_exp_xml_ZK.Name = "lb_exp_xml_ZK"
        Me.lb_exp_xml_ZK.Size = New System.Drawing.Size(183, 15)
        Me.lb_exp_xml_ZK.TabIndex = 2
        Me.lb_exp_xml_ZK.Text = "Zamówienie od klienta (ZK)"
        '
        'tx_exp_xml_ZK
        '
        Me.tx_exp_xml_ZK.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml_ZK.Location = New System.Drawing.Point(320, 52)
        Me.tx_exp_xml_ZK.MaxLength = 255
        Me.tx_exp_xml_ZK.Name = "tx_exp_xml_ZK"
        Me.tx_exp_xml_ZK.Size = New System.Drawing.Size(403, 20)
        Me.tx_exp_xml_ZK.TabIndex = 3
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ShowAlways = True
        '
        'lb_kh_cecha_wz
        '
        Me.lb_kh_cecha_wz.AutoSize = True
        Me.lb_kh_cecha_wz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_kh_cecha_wz.Location = New System.Drawing.Point(17, 164)
        Me.lb_kh_cecha_wz.Name = "lb_kh_cecha_wz"
        Me.lb_kh_cecha_wz.Size = New System.Drawing.Size(151, 15)
        Me.lb_kh_cecha_wz.TabIndex = 10
        Me.lb_kh_cecha_wz.Text = "Wysyłanie numeru WZ:"
        Me.ToolTip1.SetToolTip(Me.lb_kh_cecha_wz, "Przydzielenie tej cechy kontrahentowi oznacza, że przy eksporcie faktur w polu Des" &
        "patchNumber (numer dostawy) będą podane dane WZ w przypadku, gdy kontrahent posia" &
        "da tą cechę")
        '
        'tx_GLN_Sprzedawcy
        '
        Me.tx_GLN_Sprzedawcy.BackColor = System.Drawing.SystemColors.Window
        Me.tx_GLN_Sprzedawcy.Location = New System.Drawing.Point(298, 316)
        Me.tx_GLN_Sprzedawcy.MaxLength = 255
        Me.tx_GLN_Sprzedawcy.Name = "tx_GLN_Sprzedawcy"
        Me.tx_GLN_Sprzedawcy.Size = New System.Drawing.Size(175, 20)
        Me.tx_GLN_Sprzedawcy.TabIndex = 39
        Me.ToolTip1.SetToolTip(Me.tx_GLN_Sprzedawcy, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_GIOS_Sprzedawcy
        '
        Me.tx_GIOS_Sprzedawcy.BackColor = System.Drawing.SystemColors.Window
        Me.tx_GIOS_Sprzedawcy.Location = New System.Drawing.Point(624, 316)
        Me.tx_GIOS_Sprzedawcy.MaxLength = 255
        Me.tx_GIOS_Sprzedawcy.Name = "tx_GIOS_Sprzedawcy"
        Me.tx_GIOS_Sprzedawcy.Size = New System.Drawing.Size(175, 20)
        Me.tx_GIOS_Sprzedawcy.TabIndex = 41
        Me.ToolTip1.SetToolTip(Me.tx_GIOS_Sprzedawcy, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label33.Location = New System.Drawing.Point(17, 190)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(328, 15)
        Me.Label33.TabIndex = 13
        Me.Label33.Text = "Pole numer rachunku bankowego dla tego klienta:"
        Me.ToolTip1.SetToolTip(Me.Label33, "Przydzielenie tej cechy kontrahentowi oznacza, że przy eksporcie faktur w polu Des" &
        "patchNumber (numer dostawy) będą podane dane WZ w przypadku, gdy kontrahent posia" &
        "da tą cechę")
        '
        'tx_NIP_PL
        '
        Me.tx_NIP_PL.BackColor = System.Drawing.SystemColors.Window
        Me.tx_NIP_PL.Location = New System.Drawing.Point(354, 241)
        Me.tx_NIP_PL.MaxLength = 255
        Me.tx_NIP_PL.Name = "tx_NIP_PL"
        Me.tx_NIP_PL.Size = New System.Drawing.Size(587, 20)
        Me.tx_NIP_PL.TabIndex = 18
        Me.ToolTip1.SetToolTip(Me.tx_NIP_PL, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_dok_iln_nip
        '
        Me.tx_dok_iln_nip.BackColor = System.Drawing.SystemColors.Window
        Me.tx_dok_iln_nip.Location = New System.Drawing.Point(354, 500)
        Me.tx_dok_iln_nip.MaxLength = 255
        Me.tx_dok_iln_nip.Name = "tx_dok_iln_nip"
        Me.tx_dok_iln_nip.Size = New System.Drawing.Size(587, 20)
        Me.tx_dok_iln_nip.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.tx_dok_iln_nip, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_NIP_KFS
        '
        Me.tx_NIP_KFS.BackColor = System.Drawing.SystemColors.Window
        Me.tx_NIP_KFS.Location = New System.Drawing.Point(311, 173)
        Me.tx_NIP_KFS.MaxLength = 255
        Me.tx_NIP_KFS.Name = "tx_NIP_KFS"
        Me.tx_NIP_KFS.Size = New System.Drawing.Size(635, 20)
        Me.tx_NIP_KFS.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.tx_NIP_KFS, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_NIP_dodatkowe_FS
        '
        Me.tx_NIP_dodatkowe_FS.BackColor = System.Drawing.SystemColors.Window
        Me.tx_NIP_dodatkowe_FS.Location = New System.Drawing.Point(355, 319)
        Me.tx_NIP_dodatkowe_FS.MaxLength = 255
        Me.tx_NIP_dodatkowe_FS.Name = "tx_NIP_dodatkowe_FS"
        Me.tx_NIP_dodatkowe_FS.Size = New System.Drawing.Size(591, 20)
        Me.tx_NIP_dodatkowe_FS.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.tx_NIP_dodatkowe_FS, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_NIP_PKWIU
        '
        Me.tx_NIP_PKWIU.BackColor = System.Drawing.SystemColors.Window
        Me.tx_NIP_PKWIU.Location = New System.Drawing.Point(355, 373)
        Me.tx_NIP_PKWIU.MaxLength = 255
        Me.tx_NIP_PKWIU.Name = "tx_NIP_PKWIU"
        Me.tx_NIP_PKWIU.Size = New System.Drawing.Size(591, 20)
        Me.tx_NIP_PKWIU.TabIndex = 25
        Me.ToolTip1.SetToolTip(Me.tx_NIP_PKWIU, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_NIP_NrKrotki
        '
        Me.tx_NIP_NrKrotki.BackColor = System.Drawing.SystemColors.Window
        Me.tx_NIP_NrKrotki.Location = New System.Drawing.Point(355, 347)
        Me.tx_NIP_NrKrotki.MaxLength = 255
        Me.tx_NIP_NrKrotki.Name = "tx_NIP_NrKrotki"
        Me.tx_NIP_NrKrotki.Size = New System.Drawing.Size(591, 20)
        Me.tx_NIP_NrKrotki.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.tx_NIP_NrKrotki, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'tx_NIP_Puste_Nr_Zam_FS_KFS
        '
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS.BackColor = System.Drawing.SystemColors.Window
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS.Location = New System.Drawing.Point(370, 401)
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS.MaxLength = 255
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS.Name = "tx_NIP_Puste_Nr_Zam_FS_KFS"
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS.Size = New System.Drawing.Size(576, 20)
        Me.tx_NIP_Puste_Nr_Zam_FS_KFS.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.tx_NIP_Puste_Nr_Zam_FS_KFS, "Można podać wiele NIP, oddzielonych przecinkami")
        '
        'lb_NaviKhCh
        '
        Me.lb_NaviKhCh.AutoSize = True
        Me.lb_NaviKhCh.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_NaviKhCh.Location = New System.Drawing.Point(17, 268)
        Me.lb_NaviKhCh.Name = "lb_NaviKhCh"
        Me.lb_NaviKhCh.Size = New System.Drawing.Size(497, 15)
        Me.lb_NaviKhCh.TabIndex = 19
        Me.lb_NaviKhCh.Text = "Cecha kontrahenta do automatycznego przesyłania FS/KFS do EDI (Navireo):"
        Me.ToolTip1.SetToolTip(Me.lb_NaviKhCh, "Przydzielenie tej cechy kontrahentowi oznacza, że w przypadku integracji Navireo " &
        "możliwe będzie automatyczne przesyłanie FS/KFS do EDI po zapisie faktury")
        '
        'tx_tw_iln_nip_skort12ZN
        '
        Me.tx_tw_iln_nip_skort12ZN.BackColor = System.Drawing.SystemColors.Window
        Me.tx_tw_iln_nip_skort12ZN.Location = New System.Drawing.Point(469, 622)
        Me.tx_tw_iln_nip_skort12ZN.MaxLength = 255
        Me.tx_tw_iln_nip_skort12ZN.Name = "tx_tw_iln_nip_skort12ZN"
        Me.tx_tw_iln_nip_skort12ZN.Size = New System.Drawing.Size(472, 20)
        Me.tx_tw_iln_nip_skort12ZN.TabIndex = 84
        Me.ToolTip1.SetToolTip(Me.tx_tw_iln_nip_skort12ZN, "Można podać wiele NIP, oddzielonych przecinkami")
        Me.tx_tw_iln_nip_skort12ZN.Visible = False
        '
        'cmb_kh_rach_bank
        '
        Me.cmb_kh_rach_bank.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kh_rach_bank.FormattingEnabled = True
        Me.cmb_kh_rach_bank.Location = New System.Drawing.Point(354, 189)
        Me.cmb_kh_rach_bank.Name = "cmb_kh_rach_bank"
        Me.cmb_kh_rach_bank.Size = New System.Drawing.Size(587, 21)
        Me.cmb_kh_rach_bank.TabIndex = 14
        '
        'bt_tx_xml_ZK
        '
        Me.bt_tx_xml_ZK.Location = New System.Drawing.Point(729, 49)
        Me.bt_tx_xml_ZK.Name = "bt_tx_xml_ZK"
        Me.bt_tx_xml_ZK.Size = New System.Drawing.Size(70, 25)
        Me.bt_tx_xml_ZK.TabIndex = 4
        Me.bt_tx_xml_ZK.Text = "&Przeglądaj"
        Me.bt_tx_xml_ZK.UseVisualStyleBackColor = True
        '
        'lb_exp_xml_ZKPotw
        '
        Me.lb_exp_xml_ZKPotw.AutoSize = True
        Me.lb_exp_xml_ZKPotw.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_exp_xml_ZKPotw.Location = New System.Drawing.Point(18, 83)
        Me.lb_exp_xml_ZKPotw.Name = "lb_exp_xml_ZKPotw"
        Me.lb_exp_xml_ZKPotw.Size = New System.Drawing.Size(235, 15)
        Me.lb_exp_xml_ZKPotw.TabIndex = 7
        Me.lb_exp_xml_ZKPotw.Text = "Potwierdzenie Zamówienia (do ZK):"
        '
        'tx_exp_xml_ZKPotw
        '
        Me.tx_exp_xml_ZKPotw.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml_ZKPotw.Location = New System.Drawing.Point(320, 82)
        Me.tx_exp_xml_ZKPotw.MaxLength = 255
        Me.tx_exp_xml_ZKPotw.Name = "tx_exp_xml_ZKPotw"
        Me.tx_exp_xml_ZKPotw.Size = New System.Drawing.Size(403, 20)
        Me.tx_exp_xml_ZKPotw.TabIndex = 8
        '
        'bt_exp_xml_ZKPotw
        '
        Me.bt_exp_xml_ZKPotw.Location = New System.Drawing.Point(729, 79)
        Me.bt_exp_xml_ZKPotw.Name = "bt_exp_xml_ZKPotw"
        Me.bt_exp_xml_ZKPotw.Size = New System.Drawing.Size(70, 25)
        Me.bt_exp_xml_ZKPotw.TabIndex = 9
        Me.bt_exp_xml_ZKPotw.Text = "Prze&glądaj"
        Me.bt_exp_xml_ZKPotw.UseVisualStyleBackColor = True
        '
        'cmb_tw_kod_sprzedawcy
        '
        Me.cmb_tw_kod_sprzedawcy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_kod_sprzedawcy.FormattingEnabled = True
        Me.cmb_tw_kod_sprzedawcy.Items.AddRange(New Object() {"Kod Towaru", "Podstawowy Kod Paskowy"})
        Me.cmb_tw_kod_sprzedawcy.Location = New System.Drawing.Point(379, 428)
        Me.cmb_tw_kod_sprzedawcy.Name = "cmb_tw_kod_sprzedawcy"
        Me.cmb_tw_kod_sprzedawcy.Size = New System.Drawing.Size(567, 21)
        Me.cmb_tw_kod_sprzedawcy.TabIndex = 48
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label3.Location = New System.Drawing.Point(17, 429)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(355, 15)
        Me.Label3.TabIndex = 47
        Me.Label3.Text = "Kod sprzedawcy (FS,KFS,ZK)/kupującego (FZ/KFZ/ZD):"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label4.Location = New System.Drawing.Point(17, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(319, 15)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Pole do synchronizacji kontrahentów Subiekt GT:"
        '
        'lb_ZK_Ceny
        '
        Me.lb_ZK_Ceny.AutoSize = True
        Me.lb_ZK_Ceny.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_ZK_Ceny.Location = New System.Drawing.Point(29, 527)
        Me.lb_ZK_Ceny.Name = "lb_ZK_Ceny"
        Me.lb_ZK_Ceny.Size = New System.Drawing.Size(137, 15)
        Me.lb_ZK_Ceny.TabIndex = 34
        Me.lb_ZK_Ceny.Text = "Ceny na zamówieniach:"
        '
        'cmb_kh_gt_synchro
        '
        Me.cmb_kh_gt_synchro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kh_gt_synchro.FormattingEnabled = True
        Me.cmb_kh_gt_synchro.Items.AddRange(New Object() {"GLN/ILN Centrali", "GLN/ILN Oddziału - Miejsce dostawy"})
        Me.cmb_kh_gt_synchro.Location = New System.Drawing.Point(354, 36)
        Me.cmb_kh_gt_synchro.Name = "cmb_kh_gt_synchro"
        Me.cmb_kh_gt_synchro.Size = New System.Drawing.Size(587, 21)
        Me.cmb_kh_gt_synchro.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label6.Location = New System.Drawing.Point(17, 456)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(239, 15)
        Me.Label6.TabIndex = 49
        Me.Label6.Text = "Pole do synchronizacji towarów EDI:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label7.Location = New System.Drawing.Point(17, 86)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(240, 15)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Pole GLN/ILN Centrali w Subiekt GT:"
        '
        'cmb_tw_sych_edi
        '
        Me.cmb_tw_sych_edi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_sych_edi.FormattingEnabled = True
        Me.cmb_tw_sych_edi.Items.AddRange(New Object() {"EAN produktu (kod paskowy)", "Kod produktu wg nabywcy (BuyerItemCode)", "Kod produktu wg dostawcy/sprzedawcy (SupplierItemCode)"})
        Me.cmb_tw_sych_edi.Location = New System.Drawing.Point(343, 455)
        Me.cmb_tw_sych_edi.Name = "cmb_tw_sych_edi"
        Me.cmb_tw_sych_edi.Size = New System.Drawing.Size(603, 21)
        Me.cmb_tw_sych_edi.TabIndex = 50
        '
        'cmb_iln_centrala
        '
        Me.cmb_iln_centrala.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_iln_centrala.FormattingEnabled = True
        Me.cmb_iln_centrala.Location = New System.Drawing.Point(354, 85)
        Me.cmb_iln_centrala.Name = "cmb_iln_centrala"
        Me.cmb_iln_centrala.Size = New System.Drawing.Size(587, 21)
        Me.cmb_iln_centrala.TabIndex = 5
        '
        'cmb_ZK_Ceny
        '
        Me.cmb_ZK_Ceny.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_ZK_Ceny.FormattingEnabled = True
        Me.cmb_ZK_Ceny.Items.AddRange(New Object() {"Ceny podane przez zamawiającego w zamówieniu", "Ceny przypisane zamawiającemu w Subiekcie GT - ignoruje ceny podane przez zamawi" &
            "ającego"})
        Me.cmb_ZK_Ceny.Location = New System.Drawing.Point(260, 526)
        Me.cmb_ZK_Ceny.Name = "cmb_ZK_Ceny"
        Me.cmb_ZK_Ceny.Size = New System.Drawing.Size(681, 21)
        Me.cmb_ZK_Ceny.TabIndex = 35
        '
        'cmb_iln_oddzial
        '
        Me.cmb_iln_oddzial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_iln_oddzial.FormattingEnabled = True
        Me.cmb_iln_oddzial.Location = New System.Drawing.Point(354, 111)
        Me.cmb_iln_oddzial.Name = "cmb_iln_oddzial"
        Me.cmb_iln_oddzial.Size = New System.Drawing.Size(587, 21)
        Me.cmb_iln_oddzial.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label8.Location = New System.Drawing.Point(17, 112)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(330, 15)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Pole GLN Oddziału/Miejsce dostawy w Subiekt GT:"
        '
        'cmb_cbb
        '
        Me.cmb_cbb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_cbb.FormattingEnabled = True
        Me.cmb_cbb.Location = New System.Drawing.Point(354, 137)
        Me.cmb_cbb.Name = "cmb_cbb"
        Me.cmb_cbb.Size = New System.Drawing.Size(587, 21)
        Me.cmb_cbb.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label9.Location = New System.Drawing.Point(17, 138)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(216, 15)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Pole CodeByBuyer w Subiekt GT:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.Blue
        Me.Label12.Location = New System.Drawing.Point(17, 291)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(175, 20)
        Me.Label12.TabIndex = 36
        Me.Label12.Text = "Ustawienia globalne:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label14.Location = New System.Drawing.Point(18, 372)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(199, 15)
        Me.Label14.TabIndex = 44
        Me.Label14.Text = "Wersja dokumentu ECOD/EDI:"
        '
        'cmb_EdiVer
        '
        Me.cmb_EdiVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_EdiVer.FormattingEnabled = True
        Me.cmb_EdiVer.Location = New System.Drawing.Point(343, 371)
        Me.cmb_EdiVer.Name = "cmb_EdiVer"
        Me.cmb_EdiVer.Size = New System.Drawing.Size(603, 21)
        Me.cmb_EdiVer.TabIndex = 45
        '
        'bt_tx_xml_FS_KFS
        '
        Me.bt_tx_xml_FS_KFS.Location = New System.Drawing.Point(729, 125)
        Me.bt_tx_xml_FS_KFS.Name = "bt_tx_xml_FS_KFS"
        Me.bt_tx_xml_FS_KFS.Size = New System.Drawing.Size(70, 25)
        Me.bt_tx_xml_FS_KFS.TabIndex = 15
        Me.bt_tx_xml_FS_KFS.Text = "Prze&glądaj"
        Me.bt_tx_xml_FS_KFS.UseVisualStyleBackColor = True
        '
        'tx_exp_xml_FS_KFS
        '
        Me.tx_exp_xml_FS_KFS.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml_FS_KFS.Location = New System.Drawing.Point(320, 128)
        Me.tx_exp_xml_FS_KFS.MaxLength = 255
        Me.tx_exp_xml_FS_KFS.Name = "tx_exp_xml_FS_KFS"
        Me.tx_exp_xml_FS_KFS.Size = New System.Drawing.Size(403, 20)
        Me.tx_exp_xml_FS_KFS.TabIndex = 14
        '
        'lb_exp_xml_FS_KFS
        '
        Me.lb_exp_xml_FS_KFS.AutoSize = True
        Me.lb_exp_xml_FS_KFS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_exp_xml_FS_KFS.Location = New System.Drawing.Point(18, 129)
        Me.lb_exp_xml_FS_KFS.Name = "lb_exp_xml_FS_KFS"
        Me.lb_exp_xml_FS_KFS.Size = New System.Drawing.Size(249, 15)
        Me.lb_exp_xml_FS_KFS.TabIndex = 13
        Me.lb_exp_xml_FS_KFS.Text = "Faktura sprzedaży / Korekta (FS/KFS):"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.Blue
        Me.Label17.Location = New System.Drawing.Point(16, 3)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(216, 20)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "Katalog do eksportu XML:"
        '
        'cmb_ZK_delivey_place
        '
        Me.cmb_ZK_delivey_place.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_ZK_delivey_place.FormattingEnabled = True
        Me.cmb_ZK_delivey_place.Items.AddRange(New Object() {"Zamawiający (Klient) i Płatnik: Ten sam kontrahent w.g. ustawień Pola do synchr. kont" &
            "rahentów", "Zamawiający (Klient): Miejsce dostawy z EDI, Płatnik Zamówienia: Centala Firmy z E" &
            "DI (Płatnik)"})
        Me.cmb_ZK_delivey_place.Location = New System.Drawing.Point(260, 552)
        Me.cmb_ZK_delivey_place.Name = "cmb_ZK_delivey_place"
        Me.cmb_ZK_delivey_place.Size = New System.Drawing.Size(681, 21)
        Me.cmb_ZK_delivey_place.TabIndex = 37
        '
        'lb_ZK_delivey_place
        '
        Me.lb_ZK_delivey_place.AutoSize = True
        Me.lb_ZK_delivey_place.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_ZK_delivey_place.Location = New System.Drawing.Point(29, 553)
        Me.lb_ZK_delivey_place.Name = "lb_ZK_delivey_place"
        Me.lb_ZK_delivey_place.Size = New System.Drawing.Size(203, 15)
        Me.lb_ZK_delivey_place.TabIndex = 36
        Me.lb_ZK_delivey_place.Text = "Zamawiający/Płatnik w ZK Subiekta:"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KonfiguracjaToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1088, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'KonfiguracjaToolStripMenuItem
        '
        Me.KonfiguracjaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_PolaAutomat, Me.ToolStripSeparator1, Me.mnu_Anuluj})
        Me.KonfiguracjaToolStripMenuItem.Name = "KonfiguracjaToolStripMenuItem"
        Me.KonfiguracjaToolStripMenuItem.Size = New System.Drawing.Size(86, 20)
        Me.KonfiguracjaToolStripMenuItem.Text = "&Konfiguracja"
        '
        'mnu_PolaAutomat
        '
        Me.mnu_PolaAutomat.Name = "mnu_PolaAutomat"
        Me.mnu_PolaAutomat.Size = New System.Drawing.Size(257, 22)
        Me.mnu_PolaAutomat.Text = "&Utwórz Pola własne automatycznie"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(254, 6)
        '
        'mnu_Anuluj
        '
        Me.mnu_Anuluj.Name = "mnu_Anuluj"
        Me.mnu_Anuluj.Size = New System.Drawing.Size(257, 22)
        Me.mnu_Anuluj.Text = "&Wyjdź bez zapisywania"
        '
        'lb_GLN_Sprzedawcy
        '
        Me.lb_GLN_Sprzedawcy.AutoSize = True
        Me.lb_GLN_Sprzedawcy.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_GLN_Sprzedawcy.Location = New System.Drawing.Point(18, 317)
        Me.lb_GLN_Sprzedawcy.Name = "lb_GLN_Sprzedawcy"
        Me.lb_GLN_Sprzedawcy.Size = New System.Drawing.Size(85, 15)
        Me.lb_GLN_Sprzedawcy.TabIndex = 37
        Me.lb_GLN_Sprzedawcy.Text = "Sprzedawca"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label21.Location = New System.Drawing.Point(17, 483)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(230, 15)
        Me.Label21.TabIndex = 51
        Me.Label21.Text = "Cecha towaru - towar jednorazowy:"
        '
        'cmb_tw_jednoraz
        '
        Me.cmb_tw_jednoraz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_jednoraz.FormattingEnabled = True
        Me.cmb_tw_jednoraz.Location = New System.Drawing.Point(343, 482)
        Me.cmb_tw_jednoraz.Name = "cmb_tw_jednoraz"
        Me.cmb_tw_jednoraz.Size = New System.Drawing.Size(603, 21)
        Me.cmb_tw_jednoraz.TabIndex = 52
        '
        'pb_kh_cecha_wz
        '
        Me.pb_kh_cecha_wz.Image = My.Resources.Resources.info
        Me.pb_kh_cecha_wz.Location = New System.Drawing.Point(952, 163)
        Me.pb_kh_cecha_wz.Name = "pb_kh_cecha_wz"
        Me.pb_kh_cecha_wz.Size = New System.Drawing.Size(28, 21)
        Me.pb_kh_cecha_wz.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_kh_cecha_wz.TabIndex = 48
        Me.pb_kh_cecha_wz.TabStop = False
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Image = My.Resources.Resources.Cancel_16x16
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(949, 707)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(116, 30)
        Me.bt_anuluj.TabIndex = 2
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'Zapisz_konfig
        '
        Me.Zapisz_konfig.Enabled = False
        Me.Zapisz_konfig.Image = My.Resources.Resources.Save_16x16
        Me.Zapisz_konfig.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Zapisz_konfig.Location = New System.Drawing.Point(768, 707)
        Me.Zapisz_konfig.Name = "Zapisz_konfig"
        Me.Zapisz_konfig.Size = New System.Drawing.Size(116, 30)
        Me.Zapisz_konfig.TabIndex = 1
        Me.Zapisz_konfig.Text = "&Zapisz ustawienia"
        Me.Zapisz_konfig.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Zapisz_konfig.UseVisualStyleBackColor = True
        '
        'pb_tw_jednoraz
        '
        Me.pb_tw_jednoraz.Image = My.Resources.Resources.info
        Me.pb_tw_jednoraz.Location = New System.Drawing.Point(952, 482)
        Me.pb_tw_jednoraz.Name = "pb_tw_jednoraz"
        Me.pb_tw_jednoraz.Size = New System.Drawing.Size(28, 21)
        Me.pb_tw_jednoraz.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_tw_jednoraz.TabIndex = 51
        Me.pb_tw_jednoraz.TabStop = False
        '
        'pb_ZK_delivey_place
        '
        Me.pb_ZK_delivey_place.Image = My.Resources.Resources.info
        Me.pb_ZK_delivey_place.Location = New System.Drawing.Point(952, 552)
        Me.pb_ZK_delivey_place.Name = "pb_ZK_delivey_place"
        Me.pb_ZK_delivey_place.Size = New System.Drawing.Size(28, 21)
        Me.pb_ZK_delivey_place.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_ZK_delivey_place.TabIndex = 53
        Me.pb_ZK_delivey_place.TabStop = False
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label25.Location = New System.Drawing.Point(494, 317)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(124, 15)
        Me.Label25.TabIndex = 40
        Me.Label25.Text = "Numer GIOŚ/BDO:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label26.Location = New System.Drawing.Point(177, 317)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(112, 15)
        Me.Label26.TabIndex = 38
        Me.Label26.Text = "Numer ILN/GLN:"
        '
        'tbc
        '
        Me.tbc.Controls.Add(Me.tb1)
        Me.tbc.Controls.Add(Me.tb2)
        Me.tbc.Controls.Add(Me.tb3)
        Me.tbc.Location = New System.Drawing.Point(12, 27)
        Me.tbc.Name = "tbc"
        Me.tbc.SelectedIndex = 0
        Me.tbc.Size = New System.Drawing.Size(1069, 674)
        Me.tbc.TabIndex = 0
        '
        'tb1
        '
        Me.tb1.Controls.Add(Me.pb_mag_GLN)
        Me.tb1.Controls.Add(Me.cmb_mag_GLN)
        Me.tb1.Controls.Add(Me.lb_mag_GLN)
        Me.tb1.Controls.Add(Me.num_kasuj_exp_xml_AW)
        Me.tb1.Controls.Add(Me.ch_kasuj_exp_xml_AW)
        Me.tb1.Controls.Add(Me.ch_SubDir_exp_xml_AW)
        Me.tb1.Controls.Add(Me.lb_exp_xml_AW)
        Me.tb1.Controls.Add(Me.tx_exp_xml_AW)
        Me.tb1.Controls.Add(Me.bt_exp_xml_AW)
        Me.tb1.Controls.Add(Me.num_kasuj_exp_xml_ZD)
        Me.tb1.Controls.Add(Me.ch_kasuj_exp_xml_ZD)
        Me.tb1.Controls.Add(Me.ch_SubDir_exp_xml_ZD)
        Me.tb1.Controls.Add(Me.lb_exp_xml_ZD)
        Me.tb1.Controls.Add(Me.tx_exp_xml_ZD)
        Me.tb1.Controls.Add(Me.bt_exp_xml_ZD)
        Me.tb1.Controls.Add(Me.num_kasuj_exp_xml_FZ)
        Me.tb1.Controls.Add(Me.ch_kasuj_exp_xml_FZ)
        Me.tb1.Controls.Add(Me.tx_exp_xml_FZ)
        Me.tb1.Controls.Add(Me.lb_exp_xml_FZ)
        Me.tb1.Controls.Add(Me.bt_exp_xml_FZ)
        Me.tb1.Controls.Add(Me.lk_SkasujArch)
        Me.tb1.Controls.Add(Me.cmb_towarListaF2)
        Me.tb1.Controls.Add(Me.lb_towarListaF2)
        Me.tb1.Controls.Add(Me.cmb_tw_CnPkwiu)
        Me.tb1.Controls.Add(Me.lb_tw_CnPkwiu)
        Me.tb1.Controls.Add(Me.lb_kasujWyslaneFZZK)
        Me.tb1.Controls.Add(Me.num_kasuj_exp_xml_FS_KFS)
        Me.tb1.Controls.Add(Me.num_kasuj_exp_xml_ZKPotw)
        Me.tb1.Controls.Add(Me.num_kasuj_exp_xml_ZK)
        Me.tb1.Controls.Add(Me.ch_kasuj_exp_xml_ZK)
        Me.tb1.Controls.Add(Me.ch_kasuj_exp_xml_ZKPotw)
        Me.tb1.Controls.Add(Me.ch_kasuj_exp_xml_FS_KFS)
        Me.tb1.Controls.Add(Me.ch_SubDir_exp_xml_PotwZam)
        Me.tb1.Controls.Add(Me.ch_SubDir_exp_xml_FS_KFS)
        Me.tb1.Controls.Add(Me.pb_pyt_aktual_symbol)
        Me.tb1.Controls.Add(Me.cmb_tw_pyt_aktual_symbol)
        Me.tb1.Controls.Add(Me.Label31)
        Me.tb1.Controls.Add(Me.pb_tw_il_zbiorcza)
        Me.tb1.Controls.Add(Me.Label30)
        Me.tb1.Controls.Add(Me.cmb_tw_il_zbiorcza)
        Me.tb1.Controls.Add(Me.pb_tw_jm_zbiorcza)
        Me.tb1.Controls.Add(Me.Label29)
        Me.tb1.Controls.Add(Me.cmb_tw_jm_zbiorcza)
        Me.tb1.Controls.Add(Me.pb_tw_kod_sprzedawcy)
        Me.tb1.Controls.Add(Me.pb_tw_sych_edi)
        Me.tb1.Controls.Add(Me.Label27)
        Me.tb1.Controls.Add(Me.Label17)
        Me.tb1.Controls.Add(Me.Label26)
        Me.tb1.Controls.Add(Me.tx_exp_xml_ZK)
        Me.tb1.Controls.Add(Me.Label25)
        Me.tb1.Controls.Add(Me.lb_exp_xml_ZK)
        Me.tb1.Controls.Add(Me.tx_GIOS_Sprzedawcy)
        Me.tb1.Controls.Add(Me.bt_tx_xml_ZK)
        Me.tb1.Controls.Add(Me.lb_exp_xml_ZKPotw)
        Me.tb1.Controls.Add(Me.tx_exp_xml_ZKPotw)
        Me.tb1.Controls.Add(Me.pb_tw_jednoraz)
        Me.tb1.Controls.Add(Me.bt_exp_xml_ZKPotw)
        Me.tb1.Controls.Add(Me.lb_exp_xml_FS_KFS)
        Me.tb1.Controls.Add(Me.tx_exp_xml_FS_KFS)
        Me.tb1.Controls.Add(Me.bt_tx_xml_FS_KFS)
        Me.tb1.Controls.Add(Me.Label21)
        Me.tb1.Controls.Add(Me.cmb_tw_jednoraz)
        Me.tb1.Controls.Add(Me.Label12)
        Me.tb1.Controls.Add(Me.cmb_tw_kod_sprzedawcy)
        Me.tb1.Controls.Add(Me.Label3)
        Me.tb1.Controls.Add(Me.Label6)
        Me.tb1.Controls.Add(Me.cmb_tw_sych_edi)
        Me.tb1.Controls.Add(Me.cmb_EdiVer)
        Me.tb1.Controls.Add(Me.lb_GLN_Sprzedawcy)
        Me.tb1.Controls.Add(Me.Label14)
        Me.tb1.Controls.Add(Me.tx_GLN_Sprzedawcy)
        Me.tb1.Location = New System.Drawing.Point(4, 22)
        Me.tb1.Name = "tb1"
        Me.tb1.Padding = New System.Windows.Forms.Padding(3)
        Me.tb1.Size = New System.Drawing.Size(1061, 648)
        Me.tb1.TabIndex = 0
        Me.tb1.Text = "Ustawienia cz. 1"
        Me.tb1.UseVisualStyleBackColor = True
        '
        'pb_mag_GLN
        '
        Me.pb_mag_GLN.Image = My.Resources.Resources.info
        Me.pb_mag_GLN.Location = New System.Drawing.Point(952, 343)
        Me.pb_mag_GLN.Name = "pb_mag_GLN"
        Me.pb_mag_GLN.Size = New System.Drawing.Size(28, 21)
        Me.pb_mag_GLN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_mag_GLN.TabIndex = 70
        Me.pb_mag_GLN.TabStop = False
        '
        'cmb_mag_GLN
        '
        Me.cmb_mag_GLN.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_mag_GLN.FormattingEnabled = True
        Me.cmb_mag_GLN.Location = New System.Drawing.Point(427, 343)
        Me.cmb_mag_GLN.Name = "cmb_mag_GLN"
        Me.cmb_mag_GLN.Size = New System.Drawing.Size(519, 21)
        Me.cmb_mag_GLN.TabIndex = 43
        '
        'lb_mag_GLN
        '
        Me.lb_mag_GLN.AutoSize = True
        Me.lb_mag_GLN.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_mag_GLN.Location = New System.Drawing.Point(18, 344)
        Me.lb_mag_GLN.Name = "lb_mag_GLN"
        Me.lb_mag_GLN.Size = New System.Drawing.Size(392, 15)
        Me.lb_mag_GLN.TabIndex = 42
        Me.lb_mag_GLN.Text = "Pole z numerem GLN/ILN magazynu (dla firm z oddziałami):"
        '
        'num_kasuj_exp_xml_AW
        '
        Me.num_kasuj_exp_xml_AW.Enabled = False
        Me.num_kasuj_exp_xml_AW.Location = New System.Drawing.Point(990, 251)
        Me.num_kasuj_exp_xml_AW.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        Me.num_kasuj_exp_xml_AW.Name = "num_kasuj_exp_xml_AW"
        Me.num_kasuj_exp_xml_AW.Size = New System.Drawing.Size(59, 20)
        Me.num_kasuj_exp_xml_AW.TabIndex = 35
        Me.num_kasuj_exp_xml_AW.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ch_kasuj_exp_xml_AW
        '
        Me.ch_kasuj_exp_xml_AW.AutoSize = True
        Me.ch_kasuj_exp_xml_AW.Location = New System.Drawing.Point(820, 252)
        Me.ch_kasuj_exp_xml_AW.Name = "ch_kasuj_exp_xml_AW"
        Me.ch_kasuj_exp_xml_AW.Size = New System.Drawing.Size(172, 17)
        Me.ch_kasuj_exp_xml_AW.TabIndex = 34
        Me.ch_kasuj_exp_xml_AW.Text = "Archiwizuj pliki starsze niż (dni):"
        Me.ch_kasuj_exp_xml_AW.UseVisualStyleBackColor = True
        '
        'ch_SubDir_exp_xml_AW
        '
        Me.ch_SubDir_exp_xml_AW.AutoSize = True
        Me.ch_SubDir_exp_xml_AW.Location = New System.Drawing.Point(320, 274)
        Me.ch_SubDir_exp_xml_AW.Name = "ch_SubDir_exp_xml_AW"
        Me.ch_SubDir_exp_xml_AW.Size = New System.Drawing.Size(192, 17)
        Me.ch_SubDir_exp_xml_AW.TabIndex = 32
        Me.ch_SubDir_exp_xml_AW.Text = "Twórz podkatalog z symbolem firmy"
        Me.ch_SubDir_exp_xml_AW.UseVisualStyleBackColor = True
        '
        'lb_exp_xml_AW
        '
        Me.lb_exp_xml_AW.AutoSize = True
        Me.lb_exp_xml_AW.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_exp_xml_AW.Location = New System.Drawing.Point(18, 251)
        Me.lb_exp_xml_AW.Name = "lb_exp_xml_AW"
        Me.lb_exp_xml_AW.Size = New System.Drawing.Size(178, 15)
        Me.lb_exp_xml_AW.TabIndex = 30
        Me.lb_exp_xml_AW.Text = "Awizo dostawy (do FS/WZ):"
        '
        'tx_exp_xml_AW
        '
        Me.tx_exp_xml_AW.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml_AW.Location = New System.Drawing.Point(320, 250)
        Me.tx_exp_xml_AW.MaxLength = 255
        Me.tx_exp_xml_AW.Name = "tx_exp_xml_AW"
        Me.tx_exp_xml_AW.Size = New System.Drawing.Size(403, 20)
        Me.tx_exp_xml_AW.TabIndex = 31
        '
        'bt_exp_xml_AW
        '
        Me.bt_exp_xml_AW.Location = New System.Drawing.Point(729, 247)
        Me.bt_exp_xml_AW.Name = "bt_exp_xml_AW"
        Me.bt_exp_xml_AW.Size = New System.Drawing.Size(70, 25)
        Me.bt_exp_xml_AW.TabIndex = 33
        Me.bt_exp_xml_AW.Text = "Prze&glądaj"
        Me.bt_exp_xml_AW.UseVisualStyleBackColor = True
        '
        'num_kasuj_exp_xml_ZD
        '
        Me.num_kasuj_exp_xml_ZD.Enabled = False
        Me.num_kasuj_exp_xml_ZD.Location = New System.Drawing.Point(990, 205)
        Me.num_kasuj_exp_xml_ZD.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        Me.num_kasuj_exp_xml_ZD.Name = "num_kasuj_exp_xml_ZD"
        Me.num_kasuj_exp_xml_ZD.Size = New System.Drawing.Size(59, 20)
        Me.num_kasuj_exp_xml_ZD.TabIndex = 29
        Me.num_kasuj_exp_xml_ZD.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ch_kasuj_exp_xml_ZD
        '
        Me.ch_kasuj_exp_xml_ZD.AutoSize = True
        Me.ch_kasuj_exp_xml_ZD.Location = New System.Drawing.Point(820, 206)
        Me.ch_kasuj_exp_xml_ZD.Name = "ch_kasuj_exp_xml_ZD"
        Me.ch_kasuj_exp_xml_ZD.Size = New System.Drawing.Size(172, 17)
        Me.ch_kasuj_exp_xml_ZD.TabIndex = 28
        Me.ch_kasuj_exp_xml_ZD.Text = "Archiwizuj pliki starsze niż (dni):"
        Me.ch_kasuj_exp_xml_ZD.UseVisualStyleBackColor = True
        '
        'ch_SubDir_exp_xml_ZD
        '
        Me.ch_SubDir_exp_xml_ZD.AutoSize = True
        Me.ch_SubDir_exp_xml_ZD.Location = New System.Drawing.Point(320, 228)
        Me.ch_SubDir_exp_xml_ZD.Name = "ch_SubDir_exp_xml_ZD"
        Me.ch_SubDir_exp_xml_ZD.Size = New System.Drawing.Size(192, 17)
        Me.ch_SubDir_exp_xml_ZD.TabIndex = 26
        Me.ch_SubDir_exp_xml_ZD.Text = "Twórz podkatalog z symbolem firmy"
        Me.ch_SubDir_exp_xml_ZD.UseVisualStyleBackColor = True
        '
        'lb_exp_xml_ZD
        '
        Me.lb_exp_xml_ZD.AutoSize = True
        Me.lb_exp_xml_ZD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_exp_xml_ZD.Location = New System.Drawing.Point(18, 205)
        Me.lb_exp_xml_ZD.Name = "lb_exp_xml_ZD"
        Me.lb_exp_xml_ZD.Size = New System.Drawing.Size(203, 15)
        Me.lb_exp_xml_ZD.TabIndex = 24
        Me.lb_exp_xml_ZD.Text = "Zamówienie do dostawcy (ZD):"
        '
        'tx_exp_xml_ZD
        '
        Me.tx_exp_xml_ZD.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml_ZD.Location = New System.Drawing.Point(320, 204)
        Me.tx_exp_xml_ZD.MaxLength = 255
        Me.tx_exp_xml_ZD.Name = "tx_exp_xml_ZD"
        Me.tx_exp_xml_ZD.Size = New System.Drawing.Size(403, 20)
        Me.tx_exp_xml_ZD.TabIndex = 25
        '
        'bt_exp_xml_ZD
        '
        Me.bt_exp_xml_ZD.Location = New System.Drawing.Point(729, 201)
        Me.bt_exp_xml_ZD.Name = "bt_exp_xml_ZD"
        Me.bt_exp_xml_ZD.Size = New System.Drawing.Size(70, 25)
        Me.bt_exp_xml_ZD.TabIndex = 27
        Me.bt_exp_xml_ZD.Text = "Prze&glądaj"
        Me.bt_exp_xml_ZD.UseVisualStyleBackColor = True
        '
        'num_kasuj_exp_xml_FZ
        '
        Me.num_kasuj_exp_xml_FZ.Enabled = False
        Me.num_kasuj_exp_xml_FZ.Location = New System.Drawing.Point(990, 175)
        Me.num_kasuj_exp_xml_FZ.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        Me.num_kasuj_exp_xml_FZ.Name = "num_kasuj_exp_xml_FZ"
        Me.num_kasuj_exp_xml_FZ.Size = New System.Drawing.Size(59, 20)
        Me.num_kasuj_exp_xml_FZ.TabIndex = 23
        Me.num_kasuj_exp_xml_FZ.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ch_kasuj_exp_xml_FZ
        '
        Me.ch_kasuj_exp_xml_FZ.AutoSize = True
        Me.ch_kasuj_exp_xml_FZ.Location = New System.Drawing.Point(820, 176)
        Me.ch_kasuj_exp_xml_FZ.Name = "ch_kasuj_exp_xml_FZ"
        Me.ch_kasuj_exp_xml_FZ.Size = New System.Drawing.Size(172, 17)
        Me.ch_kasuj_exp_xml_FZ.TabIndex = 22
        Me.ch_kasuj_exp_xml_FZ.Text = "Archiwizuj pliki starsze niż (dni):"
        Me.ch_kasuj_exp_xml_FZ.UseVisualStyleBackColor = True
        '
        'tx_exp_xml_FZ
        '
        Me.tx_exp_xml_FZ.BackColor = System.Drawing.SystemColors.Window
        Me.tx_exp_xml_FZ.Location = New System.Drawing.Point(320, 174)
        Me.tx_exp_xml_FZ.MaxLength = 255
        Me.tx_exp_xml_FZ.Name = "tx_exp_xml_FZ"
        Me.tx_exp_xml_FZ.Size = New System.Drawing.Size(403, 20)
        Me.tx_exp_xml_FZ.TabIndex = 20
        '
        'lb_exp_xml_FZ
        '
        Me.lb_exp_xml_FZ.AutoSize = True
        Me.lb_exp_xml_FZ.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_exp_xml_FZ.Location = New System.Drawing.Point(18, 175)
        Me.lb_exp_xml_FZ.Name = "lb_exp_xml_FZ"
        Me.lb_exp_xml_FZ.Size = New System.Drawing.Size(139, 15)
        Me.lb_exp_xml_FZ.TabIndex = 19
        Me.lb_exp_xml_FZ.Text = "Faktura zakupu (FZ):"
        '
        'bt_exp_xml_FZ
        '
        Me.bt_exp_xml_FZ.Location = New System.Drawing.Point(729, 171)
        Me.bt_exp_xml_FZ.Name = "bt_exp_xml_FZ"
        Me.bt_exp_xml_FZ.Size = New System.Drawing.Size(70, 25)
        Me.bt_exp_xml_FZ.TabIndex = 21
        Me.bt_exp_xml_FZ.Text = "&Przeglądaj"
        Me.bt_exp_xml_FZ.UseVisualStyleBackColor = True
        '
        'lk_SkasujArch
        '
        Me.lk_SkasujArch.AutoSize = True
        Me.lk_SkasujArch.LinkColor = System.Drawing.Color.Black
        Me.lk_SkasujArch.Location = New System.Drawing.Point(320, 27)
        Me.lk_SkasujArch.Name = "lk_SkasujArch"
        Me.lk_SkasujArch.Size = New System.Drawing.Size(76, 13)
        Me.lk_SkasujArch.TabIndex = 1
        Me.lk_SkasujArch.TabStop = True
        Me.lk_SkasujArch.Text = "Wybierz Opcje"
        '
        'cmb_towarListaF2
        '
        Me.cmb_towarListaF2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_towarListaF2.FormattingEnabled = True
        Me.cmb_towarListaF2.Items.AddRange(New Object() {"Lista towarów F2 mechanizmem programu Subiekt/Navireo", "Lista towarów F2 mechanizmem programu ECOD"})
        Me.cmb_towarListaF2.Location = New System.Drawing.Point(343, 618)
        Me.cmb_towarListaF2.Name = "cmb_towarListaF2"
        Me.cmb_towarListaF2.Size = New System.Drawing.Size(603, 21)
        Me.cmb_towarListaF2.TabIndex = 62
        '
        'lb_towarListaF2
        '
        Me.lb_towarListaF2.AutoSize = True
        Me.lb_towarListaF2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_towarListaF2.Location = New System.Drawing.Point(18, 618)
        Me.lb_towarListaF2.Name = "lb_towarListaF2"
        Me.lb_towarListaF2.Size = New System.Drawing.Size(287, 15)
        Me.lb_towarListaF2.TabIndex = 61
        Me.lb_towarListaF2.Text = "Rodzaj listy towarów wywoływanej przez F2:"
        '
        'cmb_tw_CnPkwiu
        '
        Me.cmb_tw_CnPkwiu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_CnPkwiu.FormattingEnabled = True
        Me.cmb_tw_CnPkwiu.Items.AddRange(New Object() {"Zawsze kod PKWiU", "Zawsze kod CN", "CN dla towarów, PKWiU dla usług"})
        Me.cmb_tw_CnPkwiu.Location = New System.Drawing.Point(343, 590)
        Me.cmb_tw_CnPkwiu.Name = "cmb_tw_CnPkwiu"
        Me.cmb_tw_CnPkwiu.Size = New System.Drawing.Size(603, 21)
        Me.cmb_tw_CnPkwiu.TabIndex = 60
        '
        'lb_tw_CnPkwiu
        '
        Me.lb_tw_CnPkwiu.AutoSize = True
        Me.lb_tw_CnPkwiu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_tw_CnPkwiu.Location = New System.Drawing.Point(17, 591)
        Me.lb_tw_CnPkwiu.Name = "lb_tw_CnPkwiu"
        Me.lb_tw_CnPkwiu.Size = New System.Drawing.Size(282, 15)
        Me.lb_tw_CnPkwiu.TabIndex = 59
        Me.lb_tw_CnPkwiu.Text = "Rodzaj przekazywanego kodu (PKWiU/CN):"
        '
        'lb_kasujWyslaneFZZK
        '
        Me.lb_kasujWyslaneFZZK.AutoSize = True
        Me.lb_kasujWyslaneFZZK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_kasujWyslaneFZZK.Location = New System.Drawing.Point(17, 27)
        Me.lb_kasujWyslaneFZZK.Name = "lb_kasujWyslaneFZZK"
        Me.lb_kasujWyslaneFZZK.Size = New System.Drawing.Size(152, 15)
        Me.lb_kasujWyslaneFZZK.TabIndex = 0
        Me.lb_kasujWyslaneFZZK.Text = "Dokumenty ZK/FZ/KFZ:"
        '
        'num_kasuj_exp_xml_FS_KFS
        '
        Me.num_kasuj_exp_xml_FS_KFS.Enabled = False
        Me.num_kasuj_exp_xml_FS_KFS.Location = New System.Drawing.Point(990, 129)
        Me.num_kasuj_exp_xml_FS_KFS.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        Me.num_kasuj_exp_xml_FS_KFS.Name = "num_kasuj_exp_xml_FS_KFS"
        Me.num_kasuj_exp_xml_FS_KFS.Size = New System.Drawing.Size(59, 20)
        Me.num_kasuj_exp_xml_FS_KFS.TabIndex = 18
        Me.num_kasuj_exp_xml_FS_KFS.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'num_kasuj_exp_xml_ZKPotw
        '
        Me.num_kasuj_exp_xml_ZKPotw.Enabled = False
        Me.num_kasuj_exp_xml_ZKPotw.Location = New System.Drawing.Point(990, 83)
        Me.num_kasuj_exp_xml_ZKPotw.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        Me.num_kasuj_exp_xml_ZKPotw.Name = "num_kasuj_exp_xml_ZKPotw"
        Me.num_kasuj_exp_xml_ZKPotw.Size = New System.Drawing.Size(59, 20)
        Me.num_kasuj_exp_xml_ZKPotw.TabIndex = 12
        Me.num_kasuj_exp_xml_ZKPotw.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'num_kasuj_exp_xml_ZK
        '
        Me.num_kasuj_exp_xml_ZK.Enabled = False
        Me.num_kasuj_exp_xml_ZK.Location = New System.Drawing.Point(990, 53)
        Me.num_kasuj_exp_xml_ZK.Maximum = New Decimal(New Integer() {720, 0, 0, 0})
        Me.num_kasuj_exp_xml_ZK.Name = "num_kasuj_exp_xml_ZK"
        Me.num_kasuj_exp_xml_ZK.Size = New System.Drawing.Size(59, 20)
        Me.num_kasuj_exp_xml_ZK.TabIndex = 6
        Me.num_kasuj_exp_xml_ZK.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ch_kasuj_exp_xml_ZK
        '
        Me.ch_kasuj_exp_xml_ZK.AutoSize = True
        Me.ch_kasuj_exp_xml_ZK.Location = New System.Drawing.Point(820, 54)
        Me.ch_kasuj_exp_xml_ZK.Name = "ch_kasuj_exp_xml_ZK"
        Me.ch_kasuj_exp_xml_ZK.Size = New System.Drawing.Size(172, 17)
        Me.ch_kasuj_exp_xml_ZK.TabIndex = 5
        Me.ch_kasuj_exp_xml_ZK.Text = "Archiwizuj pliki starsze niż (dni):"
        Me.ch_kasuj_exp_xml_ZK.UseVisualStyleBackColor = True
        '
        'ch_kasuj_exp_xml_ZKPotw
        '
        Me.ch_kasuj_exp_xml_ZKPotw.AutoSize = True
        Me.ch_kasuj_exp_xml_ZKPotw.Location = New System.Drawing.Point(820, 84)
        Me.ch_kasuj_exp_xml_ZKPotw.Name = "ch_kasuj_exp_xml_ZKPotw"
        Me.ch_kasuj_exp_xml_ZKPotw.Size = New System.Drawing.Size(172, 17)
        Me.ch_kasuj_exp_xml_ZKPotw.TabIndex = 11
        Me.ch_kasuj_exp_xml_ZKPotw.Text = "Archiwizuj pliki starsze niż (dni):"
        Me.ch_kasuj_exp_xml_ZKPotw.UseVisualStyleBackColor = True
        '
        'ch_kasuj_exp_xml_FS_KFS
        '
        Me.ch_kasuj_exp_xml_FS_KFS.AutoSize = True
        Me.ch_kasuj_exp_xml_FS_KFS.Location = New System.Drawing.Point(820, 130)
        Me.ch_kasuj_exp_xml_FS_KFS.Name = "ch_kasuj_exp_xml_FS_KFS"
        Me.ch_kasuj_exp_xml_FS_KFS.Size = New System.Drawing.Size(172, 17)
        Me.ch_kasuj_exp_xml_FS_KFS.TabIndex = 17
        Me.ch_kasuj_exp_xml_FS_KFS.Text = "Archiwizuj pliki starsze niż (dni):"
        Me.ch_kasuj_exp_xml_FS_KFS.UseVisualStyleBackColor = True
        '
        'ch_SubDir_exp_xml_PotwZam
        '
        Me.ch_SubDir_exp_xml_PotwZam.AutoSize = True
        Me.ch_SubDir_exp_xml_PotwZam.Location = New System.Drawing.Point(320, 106)
        Me.ch_SubDir_exp_xml_PotwZam.Name = "ch_SubDir_exp_xml_PotwZam"
        Me.ch_SubDir_exp_xml_PotwZam.Size = New System.Drawing.Size(192, 17)
        Me.ch_SubDir_exp_xml_PotwZam.TabIndex = 10
        Me.ch_SubDir_exp_xml_PotwZam.Text = "Twórz podkatalog z symbolem firmy"
        Me.ch_SubDir_exp_xml_PotwZam.UseVisualStyleBackColor = True
        '
        'ch_SubDir_exp_xml_FS_KFS
        '
        Me.ch_SubDir_exp_xml_FS_KFS.AutoSize = True
        Me.ch_SubDir_exp_xml_FS_KFS.Location = New System.Drawing.Point(320, 152)
        Me.ch_SubDir_exp_xml_FS_KFS.Name = "ch_SubDir_exp_xml_FS_KFS"
        Me.ch_SubDir_exp_xml_FS_KFS.Size = New System.Drawing.Size(192, 17)
        Me.ch_SubDir_exp_xml_FS_KFS.TabIndex = 16
        Me.ch_SubDir_exp_xml_FS_KFS.Text = "Twórz podkatalog z symbolem firmy"
        Me.ch_SubDir_exp_xml_FS_KFS.UseVisualStyleBackColor = True
        '
        'pb_pyt_aktual_symbol
        '
        Me.pb_pyt_aktual_symbol.Image = My.Resources.Resources.info
        Me.pb_pyt_aktual_symbol.Location = New System.Drawing.Point(952, 563)
        Me.pb_pyt_aktual_symbol.Name = "pb_pyt_aktual_symbol"
        Me.pb_pyt_aktual_symbol.Size = New System.Drawing.Size(28, 21)
        Me.pb_pyt_aktual_symbol.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_pyt_aktual_symbol.TabIndex = 69
        Me.pb_pyt_aktual_symbol.TabStop = False
        '
        'cmb_tw_pyt_aktual_symbol
        '
        Me.cmb_tw_pyt_aktual_symbol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_pyt_aktual_symbol.FormattingEnabled = True
        Me.cmb_tw_pyt_aktual_symbol.Items.AddRange(New Object() {"Pytaj o zgodę na aktualizację", "Aktualizuj bez pytania", "Nigdy nie aktualizuj, nie pytaj"})
        Me.cmb_tw_pyt_aktual_symbol.Location = New System.Drawing.Point(427, 563)
        Me.cmb_tw_pyt_aktual_symbol.Name = "cmb_tw_pyt_aktual_symbol"
        Me.cmb_tw_pyt_aktual_symbol.Size = New System.Drawing.Size(519, 21)
        Me.cmb_tw_pyt_aktual_symbol.TabIndex = 58
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label31.Location = New System.Drawing.Point(17, 564)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(404, 15)
        Me.Label31.TabIndex = 57
        Me.Label31.Text = "Potwierdzanie aktualizacji kodów (EAN/Symbol/CodeByBuyer):"
        '
        'pb_tw_il_zbiorcza
        '
        Me.pb_tw_il_zbiorcza.Image = My.Resources.Resources.info
        Me.pb_tw_il_zbiorcza.Location = New System.Drawing.Point(952, 536)
        Me.pb_tw_il_zbiorcza.Name = "pb_tw_il_zbiorcza"
        Me.pb_tw_il_zbiorcza.Size = New System.Drawing.Size(28, 21)
        Me.pb_tw_il_zbiorcza.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_tw_il_zbiorcza.TabIndex = 66
        Me.pb_tw_il_zbiorcza.TabStop = False
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label30.Location = New System.Drawing.Point(17, 537)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(304, 15)
        Me.Label30.TabIndex = 55
        Me.Label30.Text = "Pole z ilością szt detalicznych w szt. zbiorczej:"
        '
        'cmb_tw_il_zbiorcza
        '
        Me.cmb_tw_il_zbiorcza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_il_zbiorcza.FormattingEnabled = True
        Me.cmb_tw_il_zbiorcza.Location = New System.Drawing.Point(343, 536)
        Me.cmb_tw_il_zbiorcza.Name = "cmb_tw_il_zbiorcza"
        Me.cmb_tw_il_zbiorcza.Size = New System.Drawing.Size(603, 21)
        Me.cmb_tw_il_zbiorcza.TabIndex = 56
        '
        'pb_tw_jm_zbiorcza
        '
        Me.pb_tw_jm_zbiorcza.Image = My.Resources.Resources.info
        Me.pb_tw_jm_zbiorcza.Location = New System.Drawing.Point(952, 509)
        Me.pb_tw_jm_zbiorcza.Name = "pb_tw_jm_zbiorcza"
        Me.pb_tw_jm_zbiorcza.Size = New System.Drawing.Size(28, 21)
        Me.pb_tw_jm_zbiorcza.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_tw_jm_zbiorcza.TabIndex = 63
        Me.pb_tw_jm_zbiorcza.TabStop = False
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label29.Location = New System.Drawing.Point(17, 510)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(328, 15)
        Me.Label29.TabIndex = 53
        Me.Label29.Text = "Pole z jednostką miary detaliczną w szt. zbiorczej:"
        '
        'cmb_tw_jm_zbiorcza
        '
        Me.cmb_tw_jm_zbiorcza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_jm_zbiorcza.FormattingEnabled = True
        Me.cmb_tw_jm_zbiorcza.Location = New System.Drawing.Point(366, 509)
        Me.cmb_tw_jm_zbiorcza.Name = "cmb_tw_jm_zbiorcza"
        Me.cmb_tw_jm_zbiorcza.Size = New System.Drawing.Size(580, 21)
        Me.cmb_tw_jm_zbiorcza.TabIndex = 54
        '
        'pb_tw_kod_sprzedawcy
        '
        Me.pb_tw_kod_sprzedawcy.Image = My.Resources.Resources.info
        Me.pb_tw_kod_sprzedawcy.Location = New System.Drawing.Point(952, 429)
        Me.pb_tw_kod_sprzedawcy.Name = "pb_tw_kod_sprzedawcy"
        Me.pb_tw_kod_sprzedawcy.Size = New System.Drawing.Size(28, 21)
        Me.pb_tw_kod_sprzedawcy.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_tw_kod_sprzedawcy.TabIndex = 59
        Me.pb_tw_kod_sprzedawcy.TabStop = False
        '
        'pb_tw_sych_edi
        '
        Me.pb_tw_sych_edi.Image = My.Resources.Resources.info
        Me.pb_tw_sych_edi.Location = New System.Drawing.Point(952, 450)
        Me.pb_tw_sych_edi.Name = "pb_tw_sych_edi"
        Me.pb_tw_sych_edi.Size = New System.Drawing.Size(28, 21)
        Me.pb_tw_sych_edi.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_tw_sych_edi.TabIndex = 58
        Me.pb_tw_sych_edi.TabStop = False
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label27.ForeColor = System.Drawing.Color.Blue
        Me.Label27.Location = New System.Drawing.Point(16, 403)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(173, 20)
        Me.Label27.TabIndex = 46
        Me.Label27.Text = "Ustawienia towarów:"
        '
        'tb2
        '
        Me.tb2.Controls.Add(Me.lb_tw_iln_nip_skort12ZN)
        Me.tb2.Controls.Add(Me.tx_tw_iln_nip_skort12ZN)
        Me.tb2.Controls.Add(Me.pb_iln_global)
        Me.tb2.Controls.Add(Me.lb_iln_global)
        Me.tb2.Controls.Add(Me.cmb_iln_global)
        Me.tb2.Controls.Add(Me.lk_NaviKhCh)
        Me.tb2.Controls.Add(Me.lb_NaviKhCh)
        Me.tb2.Controls.Add(Me.ch_NumerZamUwagi)
        Me.tb2.Controls.Add(Me.ch_NumerZamOpisPoz)
        Me.tb2.Controls.Add(Me.lb_ZK_info)
        Me.tb2.Controls.Add(Me.lk_kh_cecha_wz2)
        Me.tb2.Controls.Add(Me.lk_kh_cecha_wz)
        Me.tb2.Controls.Add(Me.Label13)
        Me.tb2.Controls.Add(Me.cmb_tw_BiC)
        Me.tb2.Controls.Add(Me.Label11)
        Me.tb2.Controls.Add(Me.cmb_tw_syn)
        Me.tb2.Controls.Add(Me.Label10)
        Me.tb2.Controls.Add(Me.pb_dok_iln)
        Me.tb2.Controls.Add(Me.lb_dok_iln)
        Me.tb2.Controls.Add(Me.cmb_dok_iln)
        Me.tb2.Controls.Add(Me.lb_dok_iln_nip)
        Me.tb2.Controls.Add(Me.tx_dok_iln_nip)
        Me.tb2.Controls.Add(Me.pb_iln_centralaHQ)
        Me.tb2.Controls.Add(Me.ch_iln_centralaHQ)
        Me.tb2.Controls.Add(Me.pb_PL_NIP)
        Me.tb2.Controls.Add(Me.lb_PL_NIP)
        Me.tb2.Controls.Add(Me.tx_NIP_PL)
        Me.tb2.Controls.Add(Me.pb_kh_Schema)
        Me.tb2.Controls.Add(Me.Label34)
        Me.tb2.Controls.Add(Me.cmb_kh_Schema)
        Me.tb2.Controls.Add(Me.pb_kh_rach_bank)
        Me.tb2.Controls.Add(Me.Label33)
        Me.tb2.Controls.Add(Me.cmb_kh_rach_bank)
        Me.tb2.Controls.Add(Me.Label32)
        Me.tb2.Controls.Add(Me.Label7)
        Me.tb2.Controls.Add(Me.cmb_iln_centrala)
        Me.tb2.Controls.Add(Me.Label28)
        Me.tb2.Controls.Add(Me.lb_ZK_Ceny)
        Me.tb2.Controls.Add(Me.cmb_ZK_Ceny)
        Me.tb2.Controls.Add(Me.Label4)
        Me.tb2.Controls.Add(Me.cmb_kh_gt_synchro)
        Me.tb2.Controls.Add(Me.Label8)
        Me.tb2.Controls.Add(Me.cmb_iln_oddzial)
        Me.tb2.Controls.Add(Me.pb_ZK_delivey_place)
        Me.tb2.Controls.Add(Me.Label9)
        Me.tb2.Controls.Add(Me.cmb_cbb)
        Me.tb2.Controls.Add(Me.pb_kh_cecha_wz)
        Me.tb2.Controls.Add(Me.lb_kh_cecha_wz)
        Me.tb2.Controls.Add(Me.lb_ZK_delivey_place)
        Me.tb2.Controls.Add(Me.cmb_ZK_delivey_place)
        Me.tb2.Location = New System.Drawing.Point(4, 22)
        Me.tb2.Name = "tb2"
        Me.tb2.Padding = New System.Windows.Forms.Padding(3)
        Me.tb2.Size = New System.Drawing.Size(1061, 648)
        Me.tb2.TabIndex = 1
        Me.tb2.Text = "Ustawienia cz. 2"
        Me.tb2.UseVisualStyleBackColor = True
        '
        'lb_tw_iln_nip_skort12ZN
        '
        Me.lb_tw_iln_nip_skort12ZN.AutoSize = True
        Me.lb_tw_iln_nip_skort12ZN.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_tw_iln_nip_skort12ZN.Location = New System.Drawing.Point(29, 623)
        Me.lb_tw_iln_nip_skort12ZN.Name = "lb_tw_iln_nip_skort12ZN"
        Me.lb_tw_iln_nip_skort12ZN.Size = New System.Drawing.Size(434, 15)
        Me.lb_tw_iln_nip_skort12ZN.TabIndex = 83
        Me.lb_tw_iln_nip_skort12ZN.Text = "NIPy firm ze skracaniem symbolu z widących zer i uzupełnianiem (12 znaków):"
        Me.lb_tw_iln_nip_skort12ZN.Visible = False
        '
        'pb_iln_global
        '
        Me.pb_iln_global.Image = My.Resources.Resources.info
        Me.pb_iln_global.Location = New System.Drawing.Point(952, 293)
        Me.pb_iln_global.Name = "pb_iln_global"
        Me.pb_iln_global.Size = New System.Drawing.Size(28, 21)
        Me.pb_iln_global.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_iln_global.TabIndex = 82
        Me.pb_iln_global.TabStop = False
        '
        'lb_iln_global
        '
        Me.lb_iln_global.AutoSize = True
        Me.lb_iln_global.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_iln_global.Location = New System.Drawing.Point(17, 294)
        Me.lb_iln_global.Name = "lb_iln_global"
        Me.lb_iln_global.Size = New System.Drawing.Size(365, 15)
        Me.lb_iln_global.TabIndex = 21
        Me.lb_iln_global.Text = "Pole GLN Globalny dla formatu EdiFact (do sekcji UBN):"
        '
        'cmb_iln_global
        '
        Me.cmb_iln_global.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_iln_global.FormattingEnabled = True
        Me.cmb_iln_global.Location = New System.Drawing.Point(388, 293)
        Me.cmb_iln_global.Name = "cmb_iln_global"
        Me.cmb_iln_global.Size = New System.Drawing.Size(553, 21)
        Me.cmb_iln_global.TabIndex = 22
        '
        'lk_NaviKhCh
        '
        Me.lk_NaviKhCh.AutoSize = True
        Me.lk_NaviKhCh.LinkColor = System.Drawing.Color.Black
        Me.lk_NaviKhCh.Location = New System.Drawing.Point(520, 270)
        Me.lk_NaviKhCh.MaximumSize = New System.Drawing.Size(260, 0)
        Me.lk_NaviKhCh.Name = "lk_NaviKhCh"
        Me.lk_NaviKhCh.Size = New System.Drawing.Size(79, 13)
        Me.lk_NaviKhCh.TabIndex = 20
        Me.lk_NaviKhCh.TabStop = True
        Me.lk_NaviKhCh.Text = "Wybierz Cechę"
        '
        'ch_NumerZamUwagi
        '
        Me.ch_NumerZamUwagi.AutoSize = True
        Me.ch_NumerZamUwagi.Location = New System.Drawing.Point(31, 602)
        Me.ch_NumerZamUwagi.Name = "ch_NumerZamUwagi"
        Me.ch_NumerZamUwagi.Size = New System.Drawing.Size(382, 17)
        Me.ch_NumerZamUwagi.TabIndex = 39
        Me.ch_NumerZamUwagi.Text = "Wczytuj numer zamówienia klienta dodatkowo do uwag do dokumentu (ZK)"
        Me.ch_NumerZamUwagi.UseVisualStyleBackColor = True
        '
        'ch_NumerZamOpisPoz
        '
        Me.ch_NumerZamOpisPoz.AutoSize = True
        Me.ch_NumerZamOpisPoz.Location = New System.Drawing.Point(31, 579)
        Me.ch_NumerZamOpisPoz.Name = "ch_NumerZamOpisPoz"
        Me.ch_NumerZamOpisPoz.Size = New System.Drawing.Size(695, 17)
        Me.ch_NumerZamOpisPoz.TabIndex = 38
        Me.ch_NumerZamOpisPoz.Text = "Wczytuj numer zamówienia klienta dodatkowo do opisu pozycji, przy generowaniu fak" &
    "tury pobieraj numer zamówienia z opisu pozycji jesli pusty"
        Me.ch_NumerZamOpisPoz.UseVisualStyleBackColor = True
        '
        'lb_ZK_info
        '
        Me.lb_ZK_info.AutoSize = True
        Me.lb_ZK_info.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_ZK_info.Location = New System.Drawing.Point(17, 477)
        Me.lb_ZK_info.Name = "lb_ZK_info"
        Me.lb_ZK_info.Size = New System.Drawing.Size(327, 15)
        Me.lb_ZK_info.TabIndex = 31
        Me.lb_ZK_info.Text = "Parametry wczytywanych Zamówień od Klienta ZK:"
        '
        'lk_kh_cecha_wz2
        '
        Me.lk_kh_cecha_wz2.AutoSize = True
        Me.lk_kh_cecha_wz2.LinkColor = System.Drawing.Color.Black
        Me.lk_kh_cecha_wz2.Location = New System.Drawing.Point(415, 166)
        Me.lk_kh_cecha_wz2.MaximumSize = New System.Drawing.Size(355, 0)
        Me.lk_kh_cecha_wz2.Name = "lk_kh_cecha_wz2"
        Me.lk_kh_cecha_wz2.Size = New System.Drawing.Size(79, 13)
        Me.lk_kh_cecha_wz2.TabIndex = 12
        Me.lk_kh_cecha_wz2.TabStop = True
        Me.lk_kh_cecha_wz2.Text = "Wybierz Cechę"
        '
        'lk_kh_cecha_wz
        '
        Me.lk_kh_cecha_wz.AutoSize = True
        Me.lk_kh_cecha_wz.LinkColor = System.Drawing.Color.Black
        Me.lk_kh_cecha_wz.Location = New System.Drawing.Point(188, 166)
        Me.lk_kh_cecha_wz.Name = "lk_kh_cecha_wz"
        Me.lk_kh_cecha_wz.Size = New System.Drawing.Size(76, 13)
        Me.lk_kh_cecha_wz.TabIndex = 11
        Me.lk_kh_cecha_wz.TabStop = True
        Me.lk_kh_cecha_wz.Text = "Wybierz Opcję"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Blue
        Me.Label13.Location = New System.Drawing.Point(16, 335)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(458, 20)
        Me.Label13.TabIndex = 23
        Me.Label13.Text = "Ustawienia indywidualne kontrahenta (nieobowiazkowe):"
        '
        'cmb_tw_BiC
        '
        Me.cmb_tw_BiC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_BiC.FormattingEnabled = True
        Me.cmb_tw_BiC.Location = New System.Drawing.Point(371, 358)
        Me.cmb_tw_BiC.Name = "cmb_tw_BiC"
        Me.cmb_tw_BiC.Size = New System.Drawing.Size(570, 21)
        Me.cmb_tw_BiC.TabIndex = 25
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label11.Location = New System.Drawing.Point(17, 386)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(349, 15)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "Sposób synchronizacji towarów przy komunikacji EDI:"
        '
        'cmb_tw_syn
        '
        Me.cmb_tw_syn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_tw_syn.FormattingEnabled = True
        Me.cmb_tw_syn.Location = New System.Drawing.Point(371, 385)
        Me.cmb_tw_syn.Name = "cmb_tw_syn"
        Me.cmb_tw_syn.Size = New System.Drawing.Size(570, 21)
        Me.cmb_tw_syn.TabIndex = 27
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label10.Location = New System.Drawing.Point(17, 359)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(188, 15)
        Me.Label10.TabIndex = 24
        Me.Label10.Text = "BuyerItemCode w towarach :"
        '
        'pb_dok_iln
        '
        Me.pb_dok_iln.Image = My.Resources.Resources.info
        Me.pb_dok_iln.Location = New System.Drawing.Point(952, 439)
        Me.pb_dok_iln.Name = "pb_dok_iln"
        Me.pb_dok_iln.Size = New System.Drawing.Size(28, 21)
        Me.pb_dok_iln.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_dok_iln.TabIndex = 81
        Me.pb_dok_iln.TabStop = False
        '
        'lb_dok_iln
        '
        Me.lb_dok_iln.AutoSize = True
        Me.lb_dok_iln.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_dok_iln.Location = New System.Drawing.Point(17, 439)
        Me.lb_dok_iln.Name = "lb_dok_iln"
        Me.lb_dok_iln.Size = New System.Drawing.Size(230, 15)
        Me.lb_dok_iln.TabIndex = 29
        Me.lb_dok_iln.Text = "Numery ILN/GLN do FS/KFS/Awizo:"
        '
        'cmb_dok_iln
        '
        Me.cmb_dok_iln.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_dok_iln.FormattingEnabled = True
        Me.cmb_dok_iln.Items.AddRange(New Object() {"Pobieraj z danych kontrahentów (płatnik/odbiorca)", "Pobieraj z danych dokumentu wczytanego zamówienia (jeśli istnieje)", "Pobieraj z danych dokumentu wczytanego zamówienia (tylko dla podanych NIPów)"})
        Me.cmb_dok_iln.Location = New System.Drawing.Point(260, 438)
        Me.cmb_dok_iln.Name = "cmb_dok_iln"
        Me.cmb_dok_iln.Size = New System.Drawing.Size(681, 21)
        Me.cmb_dok_iln.TabIndex = 30
        '
        'lb_dok_iln_nip
        '
        Me.lb_dok_iln_nip.AutoSize = True
        Me.lb_dok_iln_nip.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_dok_iln_nip.Location = New System.Drawing.Point(29, 501)
        Me.lb_dok_iln_nip.Name = "lb_dok_iln_nip"
        Me.lb_dok_iln_nip.Size = New System.Drawing.Size(218, 15)
        Me.lb_dok_iln_nip.TabIndex = 32
        Me.lb_dok_iln_nip.Text = "NIPy firm z pobieraniem ILN/GLN z ZK:"
        '
        'pb_iln_centralaHQ
        '
        Me.pb_iln_centralaHQ.Image = My.Resources.Resources.info
        Me.pb_iln_centralaHQ.Location = New System.Drawing.Point(952, 62)
        Me.pb_iln_centralaHQ.Name = "pb_iln_centralaHQ"
        Me.pb_iln_centralaHQ.Size = New System.Drawing.Size(28, 21)
        Me.pb_iln_centralaHQ.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_iln_centralaHQ.TabIndex = 76
        Me.pb_iln_centralaHQ.TabStop = False
        '
        'ch_iln_centralaHQ
        '
        Me.ch_iln_centralaHQ.AutoSize = True
        Me.ch_iln_centralaHQ.Location = New System.Drawing.Point(354, 62)
        Me.ch_iln_centralaHQ.Name = "ch_iln_centralaHQ"
        Me.ch_iln_centralaHQ.Size = New System.Drawing.Size(373, 17)
        Me.ch_iln_centralaHQ.TabIndex = 3
        Me.ch_iln_centralaHQ.Text = "Używaj ILN/GLN Buyer HeadQuater jeśli dostępne jako ILN/GLN Centrali"
        Me.ch_iln_centralaHQ.UseVisualStyleBackColor = True
        '
        'pb_PL_NIP
        '
        Me.pb_PL_NIP.Image = My.Resources.Resources.info
        Me.pb_PL_NIP.Location = New System.Drawing.Point(952, 241)
        Me.pb_PL_NIP.Name = "pb_PL_NIP"
        Me.pb_PL_NIP.Size = New System.Drawing.Size(28, 21)
        Me.pb_PL_NIP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_PL_NIP.TabIndex = 67
        Me.pb_PL_NIP.TabStop = False
        '
        'lb_PL_NIP
        '
        Me.lb_PL_NIP.AutoSize = True
        Me.lb_PL_NIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_PL_NIP.Location = New System.Drawing.Point(17, 242)
        Me.lb_PL_NIP.Name = "lb_PL_NIP"
        Me.lb_PL_NIP.Size = New System.Drawing.Size(241, 15)
        Me.lb_PL_NIP.TabIndex = 17
        Me.lb_PL_NIP.Text = "NIPy firm z dorabianiem PL do NIPu:"
        '
        'pb_kh_Schema
        '
        Me.pb_kh_Schema.Image = My.Resources.Resources.info
        Me.pb_kh_Schema.Location = New System.Drawing.Point(952, 215)
        Me.pb_kh_Schema.Name = "pb_kh_Schema"
        Me.pb_kh_Schema.Size = New System.Drawing.Size(28, 21)
        Me.pb_kh_Schema.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_kh_Schema.TabIndex = 64
        Me.pb_kh_Schema.TabStop = False
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label34.Location = New System.Drawing.Point(17, 216)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(238, 15)
        Me.Label34.TabIndex = 15
        Me.Label34.Text = "Pole Wersja pliku EDI w Subiekt GT:"
        '
        'cmb_kh_Schema
        '
        Me.cmb_kh_Schema.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kh_Schema.FormattingEnabled = True
        Me.cmb_kh_Schema.Location = New System.Drawing.Point(354, 215)
        Me.cmb_kh_Schema.Name = "cmb_kh_Schema"
        Me.cmb_kh_Schema.Size = New System.Drawing.Size(587, 21)
        Me.cmb_kh_Schema.TabIndex = 16
        '
        'pb_kh_rach_bank
        '
        Me.pb_kh_rach_bank.Image = My.Resources.Resources.info
        Me.pb_kh_rach_bank.Location = New System.Drawing.Point(952, 189)
        Me.pb_kh_rach_bank.Name = "pb_kh_rach_bank"
        Me.pb_kh_rach_bank.Size = New System.Drawing.Size(28, 21)
        Me.pb_kh_rach_bank.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_kh_rach_bank.TabIndex = 63
        Me.pb_kh_rach_bank.TabStop = False
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label32.ForeColor = System.Drawing.Color.Blue
        Me.Label32.Location = New System.Drawing.Point(16, 16)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(216, 20)
        Me.Label32.TabIndex = 0
        Me.Label32.Text = "Ustawienia kontrahentów:"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label28.ForeColor = System.Drawing.Color.Blue
        Me.Label28.Location = New System.Drawing.Point(16, 414)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(263, 20)
        Me.Label28.TabIndex = 28
        Me.Label28.Text = "Ustawienia dokumentów (cz. 1):"
        '
        'tb3
        '
        Me.tb3.Controls.Add(Me.lk_KFZ_BrakTowaru)
        Me.tb3.Controls.Add(Me.lb_KFZ_BrakTowaru)
        Me.tb3.Controls.Add(Me.lk_KFZ_WczytywanePozycje)
        Me.tb3.Controls.Add(Me.lb_KFZ_WczytywanePozycje)
        Me.tb3.Controls.Add(Me.lk_KFZ_PrzyczynaKorekty)
        Me.tb3.Controls.Add(Me.tx_NIP_Puste_Nr_Zam_FS_KFS)
        Me.tb3.Controls.Add(Me.pb_FS_Zam)
        Me.tb3.Controls.Add(Me.lb_NIP_Puste_Nr_Zam_FS_KFS)
        Me.tb3.Controls.Add(Me.tx_NIP_PKWIU)
        Me.tb3.Controls.Add(Me.tx_NIP_NrKrotki)
        Me.tb3.Controls.Add(Me.pb_NIP_PKWIU)
        Me.tb3.Controls.Add(Me.lb_NIP_PKWIU)
        Me.tb3.Controls.Add(Me.pb_nr_krotki)
        Me.tb3.Controls.Add(Me.lb_NIP_NrKrotki)
        Me.tb3.Controls.Add(Me.cmb_KFS_Numer_Zwrotu)
        Me.tb3.Controls.Add(Me.lb_KFS_Numer_Zwrotu)
        Me.tb3.Controls.Add(Me.pb_KFS_Numer_Zwrotu)
        Me.tb3.Controls.Add(Me.cmb_KFS_dt_Dok_Zwrotu)
        Me.tb3.Controls.Add(Me.lb_KFS_dt_Dok_Zwrotu)
        Me.tb3.Controls.Add(Me.pb_KFS_dt_Dok_Zwrotu)
        Me.tb3.Controls.Add(Me.pb_nip_KFS)
        Me.tb3.Controls.Add(Me.pb_nip_FS)
        Me.tb3.Controls.Add(Me.lb_NIP_KFS)
        Me.tb3.Controls.Add(Me.tx_NIP_KFS)
        Me.tb3.Controls.Add(Me.lb_NIP_dodatkowe_FS)
        Me.tb3.Controls.Add(Me.tx_NIP_dodatkowe_FS)
        Me.tb3.Controls.Add(Me.lb_KFZ_PrzyczynaKorekty)
        Me.tb3.Controls.Add(Me.lb_KFZ_parametry)
        Me.tb3.Controls.Add(Me.lb_FZ_serial)
        Me.tb3.Controls.Add(Me.cmb_FZ_serial)
        Me.tb3.Controls.Add(Me.lb_FZ_Param)
        Me.tb3.Controls.Add(Me.lb_KFS_Zam_Nr_Wymagany)
        Me.tb3.Controls.Add(Me.cmb_KFS_Zam_Nr_Wymagany)
        Me.tb3.Controls.Add(Me.cmb_KFS_PrzyczynaKorekty)
        Me.tb3.Controls.Add(Me.lb_KFS_PrzyczynaKorekty)
        Me.tb3.Controls.Add(Me.ch_KFS_PowodKorektyDlaCalegoDokumentu)
        Me.tb3.Controls.Add(Me.lb_KFS_parametry)
        Me.tb3.Controls.Add(Me.lk_StworzKategorie)
        Me.tb3.Controls.Add(Me.lk_StworzFlage)
        Me.tb3.Controls.Add(Me.ch_oznaczKategoria)
        Me.tb3.Controls.Add(Me.ch_oznaczFlaga)
        Me.tb3.Controls.Add(Me.cmb_oznaczKategoria)
        Me.tb3.Controls.Add(Me.cmb_oznaczFlaga)
        Me.tb3.Controls.Add(Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki)
        Me.tb3.Controls.Add(Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki)
        Me.tb3.Controls.Add(Me.Label35)
        Me.tb3.Location = New System.Drawing.Point(4, 22)
        Me.tb3.Name = "tb3"
        Me.tb3.Size = New System.Drawing.Size(1061, 648)
        Me.tb3.TabIndex = 2
        Me.tb3.Text = "Ustawienia cz. 3"
        Me.tb3.UseVisualStyleBackColor = True
        '
        'lk_KFZ_BrakTowaru
        '
        Me.lk_KFZ_BrakTowaru.AutoSize = True
        Me.lk_KFZ_BrakTowaru.LinkColor = System.Drawing.Color.Black
        Me.lk_KFZ_BrakTowaru.Location = New System.Drawing.Point(340, 284)
        Me.lk_KFZ_BrakTowaru.MaximumSize = New System.Drawing.Size(560, 0)
        Me.lk_KFZ_BrakTowaru.Name = "lk_KFZ_BrakTowaru"
        Me.lk_KFZ_BrakTowaru.Size = New System.Drawing.Size(188, 13)
        Me.lk_KFZ_BrakTowaru.TabIndex = 19
        Me.lk_KFZ_BrakTowaru.TabStop = True
        Me.lk_KFZ_BrakTowaru.Text = "Wybierz co w przypadku braku towaru"
        '
        'lb_KFZ_BrakTowaru
        '
        Me.lb_KFZ_BrakTowaru.AutoSize = True
        Me.lb_KFZ_BrakTowaru.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFZ_BrakTowaru.Location = New System.Drawing.Point(35, 282)
        Me.lb_KFZ_BrakTowaru.Name = "lb_KFZ_BrakTowaru"
        Me.lb_KFZ_BrakTowaru.Size = New System.Drawing.Size(299, 15)
        Me.lb_KFZ_BrakTowaru.TabIndex = 18
        Me.lb_KFZ_BrakTowaru.Text = "W przypadku braku towaru na stanie przy zapisie KFZ:"
        '
        'lk_KFZ_WczytywanePozycje
        '
        Me.lk_KFZ_WczytywanePozycje.AutoSize = True
        Me.lk_KFZ_WczytywanePozycje.LinkColor = System.Drawing.Color.Black
        Me.lk_KFZ_WczytywanePozycje.Location = New System.Drawing.Point(308, 258)
        Me.lk_KFZ_WczytywanePozycje.MaximumSize = New System.Drawing.Size(560, 0)
        Me.lk_KFZ_WczytywanePozycje.Name = "lk_KFZ_WczytywanePozycje"
        Me.lk_KFZ_WczytywanePozycje.Size = New System.Drawing.Size(145, 13)
        Me.lk_KFZ_WczytywanePozycje.TabIndex = 17
        Me.lk_KFZ_WczytywanePozycje.TabStop = True
        Me.lk_KFZ_WczytywanePozycje.Text = "Wybierz wczytywane pozycje"
        '
        'lb_KFZ_WczytywanePozycje
        '
        Me.lb_KFZ_WczytywanePozycje.AutoSize = True
        Me.lb_KFZ_WczytywanePozycje.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFZ_WczytywanePozycje.Location = New System.Drawing.Point(36, 256)
        Me.lb_KFZ_WczytywanePozycje.Name = "lb_KFZ_WczytywanePozycje"
        Me.lb_KFZ_WczytywanePozycje.Size = New System.Drawing.Size(161, 15)
        Me.lb_KFZ_WczytywanePozycje.TabIndex = 16
        Me.lb_KFZ_WczytywanePozycje.Text = "Wczytywane pozycje korekty:"
        '
        'lk_KFZ_PrzyczynaKorekty
        '
        Me.lk_KFZ_PrzyczynaKorekty.AutoSize = True
        Me.lk_KFZ_PrzyczynaKorekty.LinkColor = System.Drawing.Color.Black
        Me.lk_KFZ_PrzyczynaKorekty.Location = New System.Drawing.Point(308, 231)
        Me.lk_KFZ_PrzyczynaKorekty.MaximumSize = New System.Drawing.Size(560, 0)
        Me.lk_KFZ_PrzyczynaKorekty.Name = "lk_KFZ_PrzyczynaKorekty"
        Me.lk_KFZ_PrzyczynaKorekty.Size = New System.Drawing.Size(156, 13)
        Me.lk_KFZ_PrzyczynaKorekty.TabIndex = 15
        Me.lk_KFZ_PrzyczynaKorekty.TabStop = True
        Me.lk_KFZ_PrzyczynaKorekty.Text = "Wybierz przyczynę korekty KFZ"
        '
        'pb_FS_Zam
        '
        Me.pb_FS_Zam.Image = My.Resources.Resources.info
        Me.pb_FS_Zam.Location = New System.Drawing.Point(952, 401)
        Me.pb_FS_Zam.Name = "pb_FS_Zam"
        Me.pb_FS_Zam.Size = New System.Drawing.Size(28, 21)
        Me.pb_FS_Zam.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_FS_Zam.TabIndex = 112
        Me.pb_FS_Zam.TabStop = False
        '
        'lb_NIP_Puste_Nr_Zam_FS_KFS
        '
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.AutoSize = True
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.Location = New System.Drawing.Point(18, 402)
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.Name = "lb_NIP_Puste_Nr_Zam_FS_KFS"
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.Size = New System.Drawing.Size(346, 15)
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.TabIndex = 26
        Me.lb_NIP_Puste_Nr_Zam_FS_KFS.Text = "NIPy firm z pustym numerem zamówienia do FS/KFS:"
        '
        'pb_NIP_PKWIU
        '
        Me.pb_NIP_PKWIU.Image = My.Resources.Resources.info
        Me.pb_NIP_PKWIU.Location = New System.Drawing.Point(952, 373)
        Me.pb_NIP_PKWIU.Name = "pb_NIP_PKWIU"
        Me.pb_NIP_PKWIU.Size = New System.Drawing.Size(28, 21)
        Me.pb_NIP_PKWIU.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_NIP_PKWIU.TabIndex = 105
        Me.pb_NIP_PKWIU.TabStop = False
        '
        'lb_NIP_PKWIU
        '
        Me.lb_NIP_PKWIU.AutoSize = True
        Me.lb_NIP_PKWIU.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_NIP_PKWIU.Location = New System.Drawing.Point(18, 374)
        Me.lb_NIP_PKWIU.Name = "lb_NIP_PKWIU"
        Me.lb_NIP_PKWIU.Size = New System.Drawing.Size(315, 15)
        Me.lb_NIP_PKWIU.TabIndex = 24
        Me.lb_NIP_PKWIU.Text = "NIPy firm ze specjalnym formatowaniem PKWiU:"
        '
        'pb_nr_krotki
        '
        Me.pb_nr_krotki.Image = My.Resources.Resources.info
        Me.pb_nr_krotki.Location = New System.Drawing.Point(952, 347)
        Me.pb_nr_krotki.Name = "pb_nr_krotki"
        Me.pb_nr_krotki.Size = New System.Drawing.Size(28, 21)
        Me.pb_nr_krotki.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_nr_krotki.TabIndex = 104
        Me.pb_nr_krotki.TabStop = False
        '
        'lb_NIP_NrKrotki
        '
        Me.lb_NIP_NrKrotki.AutoSize = True
        Me.lb_NIP_NrKrotki.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_NIP_NrKrotki.Location = New System.Drawing.Point(18, 348)
        Me.lb_NIP_NrKrotki.Name = "lb_NIP_NrKrotki"
        Me.lb_NIP_NrKrotki.Size = New System.Drawing.Size(308, 15)
        Me.lb_NIP_NrKrotki.TabIndex = 22
        Me.lb_NIP_NrKrotki.Text = "NIPy firm ze skróconymi numerami FS,WZ,KFS:"
        '
        'cmb_KFS_Numer_Zwrotu
        '
        Me.cmb_KFS_Numer_Zwrotu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_KFS_Numer_Zwrotu.FormattingEnabled = True
        Me.cmb_KFS_Numer_Zwrotu.Location = New System.Drawing.Point(311, 121)
        Me.cmb_KFS_Numer_Zwrotu.Name = "cmb_KFS_Numer_Zwrotu"
        Me.cmb_KFS_Numer_Zwrotu.Size = New System.Drawing.Size(635, 21)
        Me.cmb_KFS_Numer_Zwrotu.TabIndex = 8
        '
        'lb_KFS_Numer_Zwrotu
        '
        Me.lb_KFS_Numer_Zwrotu.AutoSize = True
        Me.lb_KFS_Numer_Zwrotu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFS_Numer_Zwrotu.Location = New System.Drawing.Point(36, 122)
        Me.lb_KFS_Numer_Zwrotu.Name = "lb_KFS_Numer_Zwrotu"
        Me.lb_KFS_Numer_Zwrotu.Size = New System.Drawing.Size(244, 15)
        Me.lb_KFS_Numer_Zwrotu.TabIndex = 7
        Me.lb_KFS_Numer_Zwrotu.Text = "Numer dowodu zwrotu (KFS) - pole własne:"
        '
        'pb_KFS_Numer_Zwrotu
        '
        Me.pb_KFS_Numer_Zwrotu.Image = My.Resources.Resources.info
        Me.pb_KFS_Numer_Zwrotu.Location = New System.Drawing.Point(952, 121)
        Me.pb_KFS_Numer_Zwrotu.Name = "pb_KFS_Numer_Zwrotu"
        Me.pb_KFS_Numer_Zwrotu.Size = New System.Drawing.Size(28, 21)
        Me.pb_KFS_Numer_Zwrotu.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_KFS_Numer_Zwrotu.TabIndex = 96
        Me.pb_KFS_Numer_Zwrotu.TabStop = False
        '
        'cmb_KFS_dt_Dok_Zwrotu
        '
        Me.cmb_KFS_dt_Dok_Zwrotu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_KFS_dt_Dok_Zwrotu.FormattingEnabled = True
        Me.cmb_KFS_dt_Dok_Zwrotu.Location = New System.Drawing.Point(311, 147)
        Me.cmb_KFS_dt_Dok_Zwrotu.Name = "cmb_KFS_dt_Dok_Zwrotu"
        Me.cmb_KFS_dt_Dok_Zwrotu.Size = New System.Drawing.Size(635, 21)
        Me.cmb_KFS_dt_Dok_Zwrotu.TabIndex = 10
        '
        'lb_KFS_dt_Dok_Zwrotu
        '
        Me.lb_KFS_dt_Dok_Zwrotu.AutoSize = True
        Me.lb_KFS_dt_Dok_Zwrotu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFS_dt_Dok_Zwrotu.Location = New System.Drawing.Point(36, 148)
        Me.lb_KFS_dt_Dok_Zwrotu.Name = "lb_KFS_dt_Dok_Zwrotu"
        Me.lb_KFS_dt_Dok_Zwrotu.Size = New System.Drawing.Size(232, 15)
        Me.lb_KFS_dt_Dok_Zwrotu.TabIndex = 9
        Me.lb_KFS_dt_Dok_Zwrotu.Text = "Data dowodu zwrotu (KFS) - pole własne:"
        '
        'pb_KFS_dt_Dok_Zwrotu
        '
        Me.pb_KFS_dt_Dok_Zwrotu.Image = My.Resources.Resources.info
        Me.pb_KFS_dt_Dok_Zwrotu.Location = New System.Drawing.Point(952, 147)
        Me.pb_KFS_dt_Dok_Zwrotu.Name = "pb_KFS_dt_Dok_Zwrotu"
        Me.pb_KFS_dt_Dok_Zwrotu.Size = New System.Drawing.Size(28, 21)
        Me.pb_KFS_dt_Dok_Zwrotu.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_KFS_dt_Dok_Zwrotu.TabIndex = 97
        Me.pb_KFS_dt_Dok_Zwrotu.TabStop = False
        '
        'pb_nip_KFS
        '
        Me.pb_nip_KFS.Image = My.Resources.Resources.info
        Me.pb_nip_KFS.Location = New System.Drawing.Point(952, 173)
        Me.pb_nip_KFS.Name = "pb_nip_KFS"
        Me.pb_nip_KFS.Size = New System.Drawing.Size(28, 21)
        Me.pb_nip_KFS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_nip_KFS.TabIndex = 95
        Me.pb_nip_KFS.TabStop = False
        '
        'pb_nip_FS
        '
        Me.pb_nip_FS.Image = My.Resources.Resources.info
        Me.pb_nip_FS.Location = New System.Drawing.Point(952, 319)
        Me.pb_nip_FS.Name = "pb_nip_FS"
        Me.pb_nip_FS.Size = New System.Drawing.Size(28, 21)
        Me.pb_nip_FS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pb_nip_FS.TabIndex = 94
        Me.pb_nip_FS.TabStop = False
        '
        'lb_NIP_KFS
        '
        Me.lb_NIP_KFS.AutoSize = True
        Me.lb_NIP_KFS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_NIP_KFS.Location = New System.Drawing.Point(36, 174)
        Me.lb_NIP_KFS.Name = "lb_NIP_KFS"
        Me.lb_NIP_KFS.Size = New System.Drawing.Size(245, 15)
        Me.lb_NIP_KFS.TabIndex = 11
        Me.lb_NIP_KFS.Text = "NIPy firm z ustawieniami dodatkowymi KFS:"
        '
        'lb_NIP_dodatkowe_FS
        '
        Me.lb_NIP_dodatkowe_FS.AutoSize = True
        Me.lb_NIP_dodatkowe_FS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_NIP_dodatkowe_FS.Location = New System.Drawing.Point(18, 320)
        Me.lb_NIP_dodatkowe_FS.Name = "lb_NIP_dodatkowe_FS"
        Me.lb_NIP_dodatkowe_FS.Size = New System.Drawing.Size(277, 15)
        Me.lb_NIP_dodatkowe_FS.TabIndex = 20
        Me.lb_NIP_dodatkowe_FS.Text = "NIPy firm z ustawieniami dodatkowymi FS:"
        '
        'lb_KFZ_PrzyczynaKorekty
        '
        Me.lb_KFZ_PrzyczynaKorekty.AutoSize = True
        Me.lb_KFZ_PrzyczynaKorekty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFZ_PrzyczynaKorekty.Location = New System.Drawing.Point(35, 229)
        Me.lb_KFZ_PrzyczynaKorekty.Name = "lb_KFZ_PrzyczynaKorekty"
        Me.lb_KFZ_PrzyczynaKorekty.Size = New System.Drawing.Size(105, 15)
        Me.lb_KFZ_PrzyczynaKorekty.TabIndex = 14
        Me.lb_KFZ_PrzyczynaKorekty.Text = "Przyczyna korekty:"
        '
        'lb_KFZ_parametry
        '
        Me.lb_KFZ_parametry.AutoSize = True
        Me.lb_KFZ_parametry.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFZ_parametry.Location = New System.Drawing.Point(18, 206)
        Me.lb_KFZ_parametry.Name = "lb_KFZ_parametry"
        Me.lb_KFZ_parametry.Size = New System.Drawing.Size(268, 15)
        Me.lb_KFZ_parametry.TabIndex = 13
        Me.lb_KFZ_parametry.Text = "Parametry otrzymywanych korekt zakupu:"
        '
        'lb_FZ_serial
        '
        Me.lb_FZ_serial.AutoSize = True
        Me.lb_FZ_serial.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_FZ_serial.Location = New System.Drawing.Point(35, 546)
        Me.lb_FZ_serial.Name = "lb_FZ_serial"
        Me.lb_FZ_serial.Size = New System.Drawing.Size(164, 15)
        Me.lb_FZ_serial.TabIndex = 37
        Me.lb_FZ_serial.Text = "Obsługa numerów seryjnych:"
        '
        'cmb_FZ_serial
        '
        Me.cmb_FZ_serial.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_FZ_serial.FormattingEnabled = True
        Me.cmb_FZ_serial.Items.AddRange(New Object() {"Brak obsługi numerów seryjnych", "Wpisz numer seryjny jako kod dostawy (wymagany niebieski plus)", "Wpisz numer seryjny do opisu pozycji", "Zaktualizuj numer seryjny w opisie towaru", "Zaktualizuj numer seryjny w uwagach towaru"})
        Me.cmb_FZ_serial.Location = New System.Drawing.Point(262, 545)
        Me.cmb_FZ_serial.Name = "cmb_FZ_serial"
        Me.cmb_FZ_serial.Size = New System.Drawing.Size(684, 21)
        Me.cmb_FZ_serial.TabIndex = 38
        '
        'lb_FZ_Param
        '
        Me.lb_FZ_Param.AutoSize = True
        Me.lb_FZ_Param.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_FZ_Param.Location = New System.Drawing.Point(17, 526)
        Me.lb_FZ_Param.Name = "lb_FZ_Param"
        Me.lb_FZ_Param.Size = New System.Drawing.Size(166, 15)
        Me.lb_FZ_Param.TabIndex = 36
        Me.lb_FZ_Param.Text = "Parametry faktur zakupu:"
        '
        'lb_KFS_Zam_Nr_Wymagany
        '
        Me.lb_KFS_Zam_Nr_Wymagany.AutoSize = True
        Me.lb_KFS_Zam_Nr_Wymagany.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFS_Zam_Nr_Wymagany.Location = New System.Drawing.Point(36, 96)
        Me.lb_KFS_Zam_Nr_Wymagany.Name = "lb_KFS_Zam_Nr_Wymagany"
        Me.lb_KFS_Zam_Nr_Wymagany.Size = New System.Drawing.Size(147, 15)
        Me.lb_KFS_Zam_Nr_Wymagany.TabIndex = 5
        Me.lb_KFS_Zam_Nr_Wymagany.Text = "Numer/Data zamówienia:"
        '
        'cmb_KFS_Zam_Nr_Wymagany
        '
        Me.cmb_KFS_Zam_Nr_Wymagany.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_KFS_Zam_Nr_Wymagany.FormattingEnabled = True
        Me.cmb_KFS_Zam_Nr_Wymagany.Items.AddRange(New Object() {"Wymagaj podania numeru/daty zamówienia", "Wymagaj numeru/daty zamówienia, gdy brak uzupełnij jako słowo brak", "Nie wymagaj podania numeru/daty zamówienia, pozostawiaj puste"})
        Me.cmb_KFS_Zam_Nr_Wymagany.Location = New System.Drawing.Point(311, 95)
        Me.cmb_KFS_Zam_Nr_Wymagany.Name = "cmb_KFS_Zam_Nr_Wymagany"
        Me.cmb_KFS_Zam_Nr_Wymagany.Size = New System.Drawing.Size(635, 21)
        Me.cmb_KFS_Zam_Nr_Wymagany.TabIndex = 6
        '
        'cmb_KFS_PrzyczynaKorekty
        '
        Me.cmb_KFS_PrzyczynaKorekty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_KFS_PrzyczynaKorekty.FormattingEnabled = True
        Me.cmb_KFS_PrzyczynaKorekty.Items.AddRange(New Object() {"Nie pobieraj z Subiekta przyczyny korekty", "Pobierz przyczynę korekty z Podtytułu Korekty", "Pobierz przyczynę korekty z pozycji korekty (przyczyna korekty)"})
        Me.cmb_KFS_PrzyczynaKorekty.Location = New System.Drawing.Point(311, 69)
        Me.cmb_KFS_PrzyczynaKorekty.Name = "cmb_KFS_PrzyczynaKorekty"
        Me.cmb_KFS_PrzyczynaKorekty.Size = New System.Drawing.Size(635, 21)
        Me.cmb_KFS_PrzyczynaKorekty.TabIndex = 4
        '
        'lb_KFS_PrzyczynaKorekty
        '
        Me.lb_KFS_PrzyczynaKorekty.AutoSize = True
        Me.lb_KFS_PrzyczynaKorekty.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFS_PrzyczynaKorekty.Location = New System.Drawing.Point(36, 70)
        Me.lb_KFS_PrzyczynaKorekty.Name = "lb_KFS_PrzyczynaKorekty"
        Me.lb_KFS_PrzyczynaKorekty.Size = New System.Drawing.Size(105, 15)
        Me.lb_KFS_PrzyczynaKorekty.TabIndex = 3
        Me.lb_KFS_PrzyczynaKorekty.Text = "Przyczyna korekty:"
        '
        'ch_KFS_PowodKorektyDlaCalegoDokumentu
        '
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.AutoSize = True
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.Location = New System.Drawing.Point(311, 45)
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.Name = "ch_KFS_PowodKorektyDlaCalegoDokumentu"
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.Size = New System.Drawing.Size(246, 17)
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.TabIndex = 2
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.Text = "Powód korekty wspólny dla calego dokumentu"
        Me.ch_KFS_PowodKorektyDlaCalegoDokumentu.UseVisualStyleBackColor = True
        '
        'lb_KFS_parametry
        '
        Me.lb_KFS_parametry.AutoSize = True
        Me.lb_KFS_parametry.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_KFS_parametry.Location = New System.Drawing.Point(18, 45)
        Me.lb_KFS_parametry.Name = "lb_KFS_parametry"
        Me.lb_KFS_parametry.Size = New System.Drawing.Size(261, 15)
        Me.lb_KFS_parametry.TabIndex = 1
        Me.lb_KFS_parametry.Text = "Parametry wysyłanych korekt sprzedaży:"
        '
        'lk_StworzKategorie
        '
        Me.lk_StworzKategorie.AutoSize = True
        Me.lk_StworzKategorie.LinkColor = System.Drawing.Color.Black
        Me.lk_StworzKategorie.Location = New System.Drawing.Point(656, 456)
        Me.lk_StworzKategorie.Name = "lk_StworzKategorie"
        Me.lk_StworzKategorie.Size = New System.Drawing.Size(172, 13)
        Me.lk_StworzKategorie.TabIndex = 33
        Me.lk_StworzKategorie.TabStop = True
        Me.lk_StworzKategorie.Text = "Stworz Kategorię Wyeksportowany"
        '
        'lk_StworzFlage
        '
        Me.lk_StworzFlage.AutoSize = True
        Me.lk_StworzFlage.LinkColor = System.Drawing.Color.Black
        Me.lk_StworzFlage.Location = New System.Drawing.Point(656, 430)
        Me.lk_StworzFlage.Name = "lk_StworzFlage"
        Me.lk_StworzFlage.Size = New System.Drawing.Size(198, 13)
        Me.lk_StworzFlage.TabIndex = 30
        Me.lk_StworzFlage.TabStop = True
        Me.lk_StworzFlage.Text = "Stworz Flagę Weksportowany dokument"
        '
        'ch_oznaczKategoria
        '
        Me.ch_oznaczKategoria.AutoSize = True
        Me.ch_oznaczKategoria.Location = New System.Drawing.Point(20, 455)
        Me.ch_oznaczKategoria.Name = "ch_oznaczKategoria"
        Me.ch_oznaczKategoria.Size = New System.Drawing.Size(233, 17)
        Me.ch_oznaczKategoria.TabIndex = 31
        Me.ch_oznaczKategoria.Text = "Oznacz kategorią wygenerowany dokument"
        Me.ch_oznaczKategoria.UseVisualStyleBackColor = True
        '
        'ch_oznaczFlaga
        '
        Me.ch_oznaczFlaga.AutoSize = True
        Me.ch_oznaczFlaga.Location = New System.Drawing.Point(20, 429)
        Me.ch_oznaczFlaga.Name = "ch_oznaczFlaga"
        Me.ch_oznaczFlaga.Size = New System.Drawing.Size(279, 17)
        Me.ch_oznaczFlaga.TabIndex = 28
        Me.ch_oznaczFlaga.Text = "Oznacz flagą wygenerowany dokument (FS/KFS/ZD)"
        Me.ch_oznaczFlaga.UseVisualStyleBackColor = True
        '
        'cmb_oznaczKategoria
        '
        Me.cmb_oznaczKategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_oznaczKategoria.Enabled = False
        Me.cmb_oznaczKategoria.FormattingEnabled = True
        Me.cmb_oznaczKategoria.Location = New System.Drawing.Point(310, 453)
        Me.cmb_oznaczKategoria.Name = "cmb_oznaczKategoria"
        Me.cmb_oznaczKategoria.Size = New System.Drawing.Size(340, 21)
        Me.cmb_oznaczKategoria.TabIndex = 32
        '
        'cmb_oznaczFlaga
        '
        Me.cmb_oznaczFlaga.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_oznaczFlaga.Enabled = False
        Me.cmb_oznaczFlaga.FormattingEnabled = True
        Me.cmb_oznaczFlaga.Location = New System.Drawing.Point(310, 427)
        Me.cmb_oznaczFlaga.Name = "cmb_oznaczFlaga"
        Me.cmb_oznaczFlaga.Size = New System.Drawing.Size(340, 21)
        Me.cmb_oznaczFlaga.TabIndex = 29
        '
        'ch_ZD_WysylajGLNCentraliJakoAdresWysylki
        '
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.AutoSize = True
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.Location = New System.Drawing.Point(310, 498)
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.Name = "ch_ZD_WysylajGLNCentraliJakoAdresWysylki"
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.Size = New System.Drawing.Size(364, 17)
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.TabIndex = 35
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.Text = "Dodaj GLN Centrali klienta jako miejsce wysyłki zamówienia (Ship From)"
        Me.ch_ZD_WysylajGLNCentraliJakoAdresWysylki.UseVisualStyleBackColor = True
        '
        'lb_ZD_WysylajGLNCentraliJakoAdresWysylki
        '
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.AutoSize = True
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.Location = New System.Drawing.Point(17, 498)
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.Name = "lb_ZD_WysylajGLNCentraliJakoAdresWysylki"
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.Size = New System.Drawing.Size(215, 15)
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.TabIndex = 34
        Me.lb_ZD_WysylajGLNCentraliJakoAdresWysylki.Text = "Parametr wysyłki dokumentu ZD:"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label35.ForeColor = System.Drawing.Color.Blue
        Me.Label35.Location = New System.Drawing.Point(16, 16)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(263, 20)
        Me.Label35.TabIndex = 0
        Me.Label35.Text = "Ustawienia dokumentów (cz. 2):"
        '
        'fm_konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1088, 749)
        Me.Controls.Add(Me.tbc)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.Zapisz_konfig)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_konfiguracja"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Konfiguracja ustawień programu"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.pb_kh_cecha_wz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_tw_jednoraz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_ZK_delivey_place, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbc.ResumeLayout(False)
        Me.tb1.ResumeLayout(False)
        Me.tb1.PerformLayout()
        CType(Me.pb_mag_GLN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_kasuj_exp_xml_AW, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_kasuj_exp_xml_ZD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_kasuj_exp_xml_FZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_kasuj_exp_xml_FS_KFS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_kasuj_exp_xml_ZKPotw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.num_kasuj_exp_xml_ZK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_pyt_aktual_symbol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_tw_il_zbiorcza, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_tw_jm_zbiorcza, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_tw_kod_sprzedawcy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_tw_sych_edi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tb2.ResumeLayout(False)
        Me.tb2.PerformLayout()
        CType(Me.pb_iln_global, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_dok_iln, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_iln_centralaHQ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_PL_NIP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_kh_Schema, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_kh_rach_bank, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tb3.ResumeLayout(False)
        Me.tb3.PerformLayout()
        CType(Me.pb_FS_Zam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_NIP_PKWIU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_nr_krotki, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_KFS_Numer_Zwrotu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_KFS_dt_Dok_Zwrotu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_nip_KFS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_nip_FS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
