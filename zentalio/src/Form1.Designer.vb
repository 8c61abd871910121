Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DaneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_konfiguracja = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ZmienBazeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.KontrahenciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UstawDaneKontrahentaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstrukcjaObsługiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_oprg = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lb_status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.PGbar = New System.Windows.Forms.ToolStripProgressBar()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.RB_ZK_IN = New System.Windows.Forms.RadioButton()
        Me.RB_ZK_POTW_OUT = New System.Windows.Forms.RadioButton()
        Me.RB_FS_OUT = New System.Windows.Forms.RadioButton()
        Me.RB_KFS_OUT = New System.Windows.Forms.RadioButton()
        Me.RB_AW_Wysylka = New System.Windows.Forms.RadioButton()
        Me.RB_ZD_OUT = New System.Windows.Forms.RadioButton()
        Me.RB_FZ_IN = New System.Windows.Forms.RadioButton()
        Me.RB_KFZ_IN = New System.Windows.Forms.RadioButton()
        Me.lb_magazyn = New System.Windows.Forms.Label()
        Me.lk_Magazyn = New System.Windows.Forms.LinkLabel()
        Me.lk_OdswiezKonfigurcja = New System.Windows.Forms.LinkLabel()
        Me.lb_werDemo = New System.Windows.Forms.Label()
        Me.pic_NowaWersja = New System.Windows.Forms.PictureBox()
        Me.PanelRight = New System.Windows.Forms.Panel()
        Me.bt_dodaj = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.bt_DodajZbiorczo = New System.Windows.Forms.Button()
        Me.bt_usun = New System.Windows.Forms.Button()
        Me.lb_Awizo_NaPodstawie = New System.Windows.Forms.Label()
        Me.RB_Awizo_FS = New System.Windows.Forms.RadioButton()
        Me.RB_Awizo_WZ = New System.Windows.Forms.RadioButton()
        Me.lb_GenEPP = New System.Windows.Forms.Label()
        Me.bt_generuj = New System.Windows.Forms.Button()
        Me.bt_end = New System.Windows.Forms.Button()
        Me.PanelDown = New System.Windows.Forms.Panel()
        Me.gr_dodatkowe = New System.Windows.Forms.GroupBox()
        Me.lb_DodZamNR = New System.Windows.Forms.Label()
        Me.tx_DodZamNR = New System.Windows.Forms.TextBox()
        Me.lb_DodZamDt = New System.Windows.Forms.Label()
        Me.dt_DodZamDt = New System.Windows.Forms.DateTimePicker()
        Me.lb_DodEd1 = New System.Windows.Forms.Label()
        Me.lb_DodWZNR = New System.Windows.Forms.Label()
        Me.tx_DodWZNR = New System.Windows.Forms.TextBox()
        Me.lb_DodWZDt = New System.Windows.Forms.Label()
        Me.dt_DodWZDt = New System.Windows.Forms.DateTimePicker()
        Me.lb_DodEd2 = New System.Windows.Forms.Label()
        Me.lb_DodDokZwrotNr = New System.Windows.Forms.Label()
        Me.tx_DodDokZwrotNr = New System.Windows.Forms.TextBox()
        Me.lb_DodDokZwrotDt = New System.Windows.Forms.Label()
        Me.dt_DodDokZwrotDt = New System.Windows.Forms.DateTimePicker()
        Me.lb_DodEd3 = New System.Windows.Forms.Label()
        Me.lb_DodPowodKorekty = New System.Windows.Forms.Label()
        Me.tx_DodPowodKorekty = New System.Windows.Forms.TextBox()
        Me.lb_DodPowodKorekty_F2 = New System.Windows.Forms.Label()
        Me.pic_Przeczytaj = New System.Windows.Forms.PictureBox()
        Me.ch_DodKFS_PrzyczKorSubiekt = New System.Windows.Forms.CheckBox()
        Me.ch_DodKFS_WspolnyPowodKorekty = New System.Windows.Forms.CheckBox()
        Me.bt_DodatkoweEdytuj = New System.Windows.Forms.Button()
        Me.bt_DodatkoweAnuluj = New System.Windows.Forms.Button()
        Me.PanelGrid = New System.Windows.Forms.Panel()
        Me.dt1 = New System.Windows.Forms.DateTimePicker()
        Me.dt2 = New System.Windows.Forms.DateTimePicker()
        Me.dt3 = New System.Windows.Forms.DateTimePicker()
        Me.DGVdane = New System.Windows.Forms.DataGridView()
        Me.DaneGridMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuDaneGrid_F3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDaneGrid_F4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDaneGrid_F5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        CType(Me.pic_NowaWersja, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRight.SuspendLayout()
        Me.PanelDown.SuspendLayout()
        Me.gr_dodatkowe.SuspendLayout()
        CType(Me.pic_Przeczytaj, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelGrid.SuspendLayout()
        CType(Me.DGVdane, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DaneGridMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DaneToolStripMenuItem, Me.KontrahenciToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1100, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DaneToolStripMenuItem
        '
        Me.DaneToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_konfiguracja, Me.ToolStripSeparator1, Me.ZmienBazeToolStripMenuItem, Me.ToolStripSeparator3, Me.mnu_exit})
        Me.DaneToolStripMenuItem.Name = "DaneToolStripMenuItem"
        Me.DaneToolStripMenuItem.Size = New System.Drawing.Size(45, 20)
        Me.DaneToolStripMenuItem.Text = "&Dane"
        '
        'mnu_konfiguracja
        '
        Me.mnu_konfiguracja.Name = "mnu_konfiguracja"
        Me.mnu_konfiguracja.Size = New System.Drawing.Size(180, 22)
        Me.mnu_konfiguracja.Text = "&Konfiguracja"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(177, 6)
        '
        'ZmienBazeToolStripMenuItem
        '
        Me.ZmienBazeToolStripMenuItem.Name = "ZmienBazeToolStripMenuItem"
        Me.ZmienBazeToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ZmienBazeToolStripMenuItem.Text = "&Zmień bazę danych"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(177, 6)
        '
        'mnu_exit
        '
        Me.mnu_exit.Name = "mnu_exit"
        Me.mnu_exit.Size = New System.Drawing.Size(180, 22)
        Me.mnu_exit.Text = "&Wyjście"
        '
        'KontrahenciToolStripMenuItem
        '
        Me.KontrahenciToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UstawDaneKontrahentaToolStripMenuItem})
        Me.KontrahenciToolStripMenuItem.Name = "KontrahenciToolStripMenuItem"
        Me.KontrahenciToolStripMenuItem.Size = New System.Drawing.Size(79, 20)
        Me.KontrahenciToolStripMenuItem.Text = "&Kontrahenci"
        '
        'UstawDaneKontrahentaToolStripMenuItem
        '
        Me.UstawDaneKontrahentaToolStripMenuItem.Name = "UstawDaneKontrahentaToolStripMenuItem"
        Me.UstawDaneKontrahentaToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.UstawDaneKontrahentaToolStripMenuItem.Text = "&Ustaw dane EDI kontrahenta"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InstrukcjaObsługiToolStripMenuItem, Me.ToolStripSeparator2, Me.mnu_oprg})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "&Pomoc"
        '
        'InstrukcjaObsługiToolStripMenuItem
        '
        Me.InstrukcjaObsługiToolStripMenuItem.Name = "InstrukcjaObsługiToolStripMenuItem"
        Me.InstrukcjaObsługiToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.InstrukcjaObsługiToolStripMenuItem.Text = "&Instrukcja obsługi"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(177, 6)
        '
        'mnu_oprg
        '
        Me.mnu_oprg.Name = "mnu_oprg"
        Me.mnu_oprg.Size = New System.Drawing.Size(180, 22)
        Me.mnu_oprg.Text = "&O programie"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lb_status, Me.PGbar})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 618)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1100, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lb_status
        '
        Me.lb_status.Name = "lb_status"
        Me.lb_status.Size = New System.Drawing.Size(883, 17)
        Me.lb_status.Spring = True
        Me.lb_status.Text = "Nie zalogowano"
        Me.lb_status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PGbar
        '
        Me.PGbar.Name = "PGbar"
        Me.PGbar.Size = New System.Drawing.Size(200, 16)
        Me.PGbar.Visible = False
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.RB_ZK_IN)
        Me.PanelTop.Controls.Add(Me.RB_ZK_POTW_OUT)
        Me.PanelTop.Controls.Add(Me.RB_FS_OUT)
        Me.PanelTop.Controls.Add(Me.RB_KFS_OUT)
        Me.PanelTop.Controls.Add(Me.RB_AW_Wysylka)
        Me.PanelTop.Controls.Add(Me.RB_ZD_OUT)
        Me.PanelTop.Controls.Add(Me.RB_FZ_IN)
        Me.PanelTop.Controls.Add(Me.RB_KFZ_IN)
        Me.PanelTop.Controls.Add(Me.lb_magazyn)
        Me.PanelTop.Controls.Add(Me.lk_Magazyn)
        Me.PanelTop.Controls.Add(Me.lk_OdswiezKonfigurcja)
        Me.PanelTop.Controls.Add(Me.lb_werDemo)
        Me.PanelTop.Controls.Add(Me.pic_NowaWersja)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 24)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1100, 62)
        Me.PanelTop.TabIndex = 1
        '
        'RB_ZK_IN
        '
        Me.RB_ZK_IN.AutoCheck = False
        Me.RB_ZK_IN.AutoSize = True
        Me.RB_ZK_IN.Location = New System.Drawing.Point(12, 9)
        Me.RB_ZK_IN.Name = "RB_ZK_IN"
        Me.RB_ZK_IN.Size = New System.Drawing.Size(128, 17)
        Me.RB_ZK_IN.TabIndex = 0
        Me.RB_ZK_IN.Text = "Odbiór zamówień (ZK)"
        Me.ToolTip1.SetToolTip(Me.RB_ZK_IN, "Wczytanie zamówień z plików EDI do Subiekta")
        Me.RB_ZK_IN.UseVisualStyleBackColor = True
        '
        'RB_ZK_POTW_OUT
        '
        Me.RB_ZK_POTW_OUT.AutoCheck = False
        Me.RB_ZK_POTW_OUT.AutoSize = True
        Me.RB_ZK_POTW_OUT.Location = New System.Drawing.Point(172, 9)
        Me.RB_ZK_POTW_OUT.Name = "RB_ZK_POTW_OUT"
        Me.RB_ZK_POTW_OUT.Size = New System.Drawing.Size(163, 17)
        Me.RB_ZK_POTW_OUT.TabIndex = 1
        Me.RB_ZK_POTW_OUT.Text = "Potwierdzenia zamówień (ZK)"
        Me.RB_ZK_POTW_OUT.UseVisualStyleBackColor = True
        '
        'RB_FS_OUT
        '
        Me.RB_FS_OUT.AutoCheck = False
        Me.RB_FS_OUT.AutoSize = True
        Me.RB_FS_OUT.Location = New System.Drawing.Point(362, 9)
        Me.RB_FS_OUT.Name = "RB_FS_OUT"
        Me.RB_FS_OUT.Size = New System.Drawing.Size(115, 17)
        Me.RB_FS_OUT.TabIndex = 2
        Me.RB_FS_OUT.Text = "Wysyłka faktur (FS)"
        Me.RB_FS_OUT.UseVisualStyleBackColor = True
        '
        'RB_KFS_OUT
        '
        Me.RB_KFS_OUT.AutoCheck = False
        Me.RB_KFS_OUT.AutoSize = True
        Me.RB_KFS_OUT.Location = New System.Drawing.Point(512, 9)
        Me.RB_KFS_OUT.Name = "RB_KFS_OUT"
        Me.RB_KFS_OUT.Size = New System.Drawing.Size(125, 17)
        Me.RB_KFS_OUT.TabIndex = 3
        Me.RB_KFS_OUT.Text = "Wysyłka korekt (KFS)"
        Me.RB_KFS_OUT.UseVisualStyleBackColor = True
        '
        'RB_AW_Wysylka
        '
        Me.RB_AW_Wysylka.AutoCheck = False
        Me.RB_AW_Wysylka.AutoSize = True
        Me.RB_AW_Wysylka.Location = New System.Drawing.Point(672, 9)
        Me.RB_AW_Wysylka.Name = "RB_AW_Wysylka"
        Me.RB_AW_Wysylka.Size = New System.Drawing.Size(113, 17)
        Me.RB_AW_Wysylka.TabIndex = 4
        Me.RB_AW_Wysylka.Text = "Awizo wysyłki (AW)"
        Me.RB_AW_Wysylka.UseVisualStyleBackColor = True
        '
        'RB_ZD_OUT
        '
        Me.RB_ZD_OUT.AutoCheck = False
        Me.RB_ZD_OUT.AutoSize = True
        Me.RB_ZD_OUT.Location = New System.Drawing.Point(12, 35)
        Me.RB_ZD_OUT.Name = "RB_ZD_OUT"
        Me.RB_ZD_OUT.Size = New System.Drawing.Size(133, 17)
        Me.RB_ZD_OUT.TabIndex = 5
        Me.RB_ZD_OUT.Text = "Wysyłka zamówień (ZD)"
        Me.ToolTip1.SetToolTip(Me.RB_ZD_OUT, "Wysyłka zamówień do dostawcy")
        Me.RB_ZD_OUT.UseVisualStyleBackColor = True
        '
        'RB_FZ_IN
        '
        Me.RB_FZ_IN.AutoCheck = False
        Me.RB_FZ_IN.AutoSize = True
        Me.RB_FZ_IN.Location = New System.Drawing.Point(172, 35)
        Me.RB_FZ_IN.Name = "RB_FZ_IN"
        Me.RB_FZ_IN.Size = New System.Drawing.Size(146, 17)
        Me.RB_FZ_IN.TabIndex = 6
        Me.RB_FZ_IN.Text = "Odbiór faktur zakupu (FZ)"
        Me.RB_FZ_IN.UseVisualStyleBackColor = True
        '
        'RB_KFZ_IN
        '
        Me.RB_KFZ_IN.AutoCheck = False
        Me.RB_KFZ_IN.AutoSize = True
        Me.RB_KFZ_IN.Location = New System.Drawing.Point(362, 35)
        Me.RB_KFZ_IN.Name = "RB_KFZ_IN"
        Me.RB_KFZ_IN.Size = New System.Drawing.Size(152, 17)
        Me.RB_KFZ_IN.TabIndex = 7
        Me.RB_KFZ_IN.Text = "Odbiór korekt zakupu (KFZ)"
        Me.RB_KFZ_IN.UseVisualStyleBackColor = True
        '
        'lb_magazyn
        '
        Me.lb_magazyn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lb_magazyn.AutoSize = True
        Me.lb_magazyn.Location = New System.Drawing.Point(850, 11)
        Me.lb_magazyn.Name = "lb_magazyn"
        Me.lb_magazyn.Size = New System.Drawing.Size(54, 13)
        Me.lb_magazyn.TabIndex = 8
        Me.lb_magazyn.Text = "Magazyn:"
        '
        'lk_Magazyn
        '
        Me.lk_Magazyn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lk_Magazyn.AutoSize = True
        Me.lk_Magazyn.Location = New System.Drawing.Point(910, 11)
        Me.lk_Magazyn.Name = "lk_Magazyn"
        Me.lk_Magazyn.Size = New System.Drawing.Size(62, 13)
        Me.lk_Magazyn.TabIndex = 9
        Me.lk_Magazyn.TabStop = True
        Me.lk_Magazyn.Text = "(magazyn)"
        Me.ToolTip1.SetToolTip(Me.lk_Magazyn, "Magazyn, na którym program zapisuje dokumenty")
        '
        'lk_OdswiezKonfigurcja
        '
        Me.lk_OdswiezKonfigurcja.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lk_OdswiezKonfigurcja.AutoSize = True
        Me.lk_OdswiezKonfigurcja.Location = New System.Drawing.Point(850, 37)
        Me.lk_OdswiezKonfigurcja.Name = "lk_OdswiezKonfigurcja"
        Me.lk_OdswiezKonfigurcja.Size = New System.Drawing.Size(111, 13)
        Me.lk_OdswiezKonfigurcja.TabIndex = 10
        Me.lk_OdswiezKonfigurcja.TabStop = True
        Me.lk_OdswiezKonfigurcja.Text = "Odśwież konfigurację"
        Me.ToolTip1.SetToolTip(Me.lk_OdswiezKonfigurcja, "Ponowne wczytanie słowników i konfiguracji z bazy")
        '
        'lb_werDemo
        '
        Me.lb_werDemo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lb_werDemo.AutoSize = True
        Me.lb_werDemo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_werDemo.ForeColor = System.Drawing.Color.Red
        Me.lb_werDemo.Location = New System.Drawing.Point(990, 37)
        Me.lb_werDemo.Name = "lb_werDemo"
        Me.lb_werDemo.Size = New System.Drawing.Size(88, 13)
        Me.lb_werDemo.TabIndex = 11
        Me.lb_werDemo.Text = "WERSJA DEMO"
        Me.lb_werDemo.Visible = False
        '
        'pic_NowaWersja
        '
        Me.pic_NowaWersja.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic_NowaWersja.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pic_NowaWersja.Location = New System.Drawing.Point(1066, 5)
        Me.pic_NowaWersja.Name = "pic_NowaWersja"
        Me.pic_NowaWersja.Size = New System.Drawing.Size(24, 24)
        Me.pic_NowaWersja.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic_NowaWersja.TabIndex = 12
        Me.pic_NowaWersja.TabStop = False
        Me.pic_NowaWersja.Visible = False
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.bt_dodaj)
        Me.PanelRight.Controls.Add(Me.bt_DodajZbiorczo)
        Me.PanelRight.Controls.Add(Me.bt_usun)
        Me.PanelRight.Controls.Add(Me.lb_Awizo_NaPodstawie)
        Me.PanelRight.Controls.Add(Me.RB_Awizo_FS)
        Me.PanelRight.Controls.Add(Me.RB_Awizo_WZ)
        Me.PanelRight.Controls.Add(Me.lb_GenEPP)
        Me.PanelRight.Controls.Add(Me.bt_generuj)
        Me.PanelRight.Controls.Add(Me.bt_end)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.Location = New System.Drawing.Point(900, 86)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(200, 532)
        Me.PanelRight.TabIndex = 3
        '
        'bt_dodaj
        '
        Me.bt_dodaj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_dodaj.ImageIndex = 0
        Me.bt_dodaj.ImageList = Me.ImageList1
        Me.bt_dodaj.Location = New System.Drawing.Point(10, 8)
        Me.bt_dodaj.Name = "bt_dodaj"
        Me.bt_dodaj.Size = New System.Drawing.Size(180, 40)
        Me.bt_dodaj.TabIndex = 0
        Me.bt_dodaj.Text = "&Dodaj"
        Me.bt_dodaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_dodaj.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.Add("Find_16x16", My.Resources.Resources.Find_16x16)
        Me.ImageList1.Images.Add("Cancel_16x16", My.Resources.Resources.Cancel_16x16)
        Me.ImageList1.Images.Add("Check_16x16", My.Resources.Resources.Check_16x16)
        Me.ImageList1.Images.Add("Log_Out_16x16", My.Resources.Resources.Log_Out_16x16)
        Me.ImageList1.Images.Add("Edit_16x16", My.Resources.Resources.Edit_16x16)
        Me.ImageList1.Images.Add("Cancel_16x16_2", My.Resources.Resources.Cancel_16x16)
        Me.ImageList1.Images.Add("Save_16x16", My.Resources.Resources.Save_16x16)
        '
        'bt_DodajZbiorczo
        '
        Me.bt_DodajZbiorczo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_DodajZbiorczo.ImageIndex = 0
        Me.bt_DodajZbiorczo.ImageList = Me.ImageList1
        Me.bt_DodajZbiorczo.Location = New System.Drawing.Point(10, 52)
        Me.bt_DodajZbiorczo.Name = "bt_DodajZbiorczo"
        Me.bt_DodajZbiorczo.Size = New System.Drawing.Size(180, 40)
        Me.bt_DodajZbiorczo.TabIndex = 1
        Me.bt_DodajZbiorczo.Text = "Dodaj z &katalogu zbiorczo"
        Me.bt_DodajZbiorczo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_DodajZbiorczo.UseVisualStyleBackColor = True
        '
        'bt_usun
        '
        Me.bt_usun.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_usun.ImageIndex = 1
        Me.bt_usun.ImageList = Me.ImageList1
        Me.bt_usun.Location = New System.Drawing.Point(10, 96)
        Me.bt_usun.Name = "bt_usun"
        Me.bt_usun.Size = New System.Drawing.Size(180, 40)
        Me.bt_usun.TabIndex = 2
        Me.bt_usun.Text = "&Usuń"
        Me.bt_usun.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_usun.UseVisualStyleBackColor = True
        '
        'lb_Awizo_NaPodstawie
        '
        Me.lb_Awizo_NaPodstawie.AutoSize = True
        Me.lb_Awizo_NaPodstawie.Location = New System.Drawing.Point(10, 146)
        Me.lb_Awizo_NaPodstawie.Name = "lb_Awizo_NaPodstawie"
        Me.lb_Awizo_NaPodstawie.Size = New System.Drawing.Size(104, 13)
        Me.lb_Awizo_NaPodstawie.TabIndex = 3
        Me.lb_Awizo_NaPodstawie.Text = "Awizo na podstawie:"
        Me.lb_Awizo_NaPodstawie.Visible = False
        '
        'RB_Awizo_FS
        '
        Me.RB_Awizo_FS.AutoSize = True
        Me.RB_Awizo_FS.Checked = True
        Me.RB_Awizo_FS.Location = New System.Drawing.Point(18, 164)
        Me.RB_Awizo_FS.Name = "RB_Awizo_FS"
        Me.RB_Awizo_FS.Size = New System.Drawing.Size(84, 17)
        Me.RB_Awizo_FS.TabIndex = 4
        Me.RB_Awizo_FS.TabStop = True
        Me.RB_Awizo_FS.Text = "faktur (FS)"
        Me.RB_Awizo_FS.UseVisualStyleBackColor = True
        Me.RB_Awizo_FS.Visible = False
        '
        'RB_Awizo_WZ
        '
        Me.RB_Awizo_WZ.AutoSize = True
        Me.RB_Awizo_WZ.Location = New System.Drawing.Point(18, 186)
        Me.RB_Awizo_WZ.Name = "RB_Awizo_WZ"
        Me.RB_Awizo_WZ.Size = New System.Drawing.Size(107, 17)
        Me.RB_Awizo_WZ.TabIndex = 5
        Me.RB_Awizo_WZ.Text = "dokumentów WZ"
        Me.RB_Awizo_WZ.UseVisualStyleBackColor = True
        Me.RB_Awizo_WZ.Visible = False
        '
        'lb_GenEPP
        '
        Me.lb_GenEPP.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_GenEPP.ForeColor = System.Drawing.Color.Red
        Me.lb_GenEPP.Location = New System.Drawing.Point(10, 212)
        Me.lb_GenEPP.Name = "lb_GenEPP"
        Me.lb_GenEPP.Size = New System.Drawing.Size(180, 34)
        Me.lb_GenEPP.TabIndex = 6
        Me.lb_GenEPP.Text = "Dane nie zostały jeszcze wygenerowane"
        Me.lb_GenEPP.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lb_GenEPP.Visible = False
        '
        'bt_generuj
        '
        Me.bt_generuj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_generuj.ImageIndex = 2
        Me.bt_generuj.ImageList = Me.ImageList1
        Me.bt_generuj.Location = New System.Drawing.Point(10, 250)
        Me.bt_generuj.Name = "bt_generuj"
        Me.bt_generuj.Size = New System.Drawing.Size(180, 40)
        Me.bt_generuj.TabIndex = 7
        Me.bt_generuj.Text = "&Generuj"
        Me.bt_generuj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_generuj.UseVisualStyleBackColor = True
        '
        'bt_end
        '
        Me.bt_end.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bt_end.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_end.ImageIndex = 3
        Me.bt_end.ImageList = Me.ImageList1
        Me.bt_end.Location = New System.Drawing.Point(10, 484)
        Me.bt_end.Name = "bt_end"
        Me.bt_end.Size = New System.Drawing.Size(180, 40)
        Me.bt_end.TabIndex = 8
        Me.bt_end.Text = "&Zakończ"
        Me.bt_end.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_end.UseVisualStyleBackColor = True
        '
        'PanelDown
        '
        Me.PanelDown.Controls.Add(Me.gr_dodatkowe)
        Me.PanelDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelDown.Location = New System.Drawing.Point(0, 458)
        Me.PanelDown.Name = "PanelDown"
        Me.PanelDown.Padding = New System.Windows.Forms.Padding(8, 0, 0, 4)
        Me.PanelDown.Size = New System.Drawing.Size(900, 160)
        Me.PanelDown.TabIndex = 4
        '
        'gr_dodatkowe
        '
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodZamNR)
        Me.gr_dodatkowe.Controls.Add(Me.tx_DodZamNR)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodZamDt)
        Me.gr_dodatkowe.Controls.Add(Me.dt_DodZamDt)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodEd1)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodWZNR)
        Me.gr_dodatkowe.Controls.Add(Me.tx_DodWZNR)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodWZDt)
        Me.gr_dodatkowe.Controls.Add(Me.dt_DodWZDt)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodEd2)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodDokZwrotNr)
        Me.gr_dodatkowe.Controls.Add(Me.tx_DodDokZwrotNr)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodDokZwrotDt)
        Me.gr_dodatkowe.Controls.Add(Me.dt_DodDokZwrotDt)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodEd3)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodPowodKorekty)
        Me.gr_dodatkowe.Controls.Add(Me.tx_DodPowodKorekty)
        Me.gr_dodatkowe.Controls.Add(Me.lb_DodPowodKorekty_F2)
        Me.gr_dodatkowe.Controls.Add(Me.pic_Przeczytaj)
        Me.gr_dodatkowe.Controls.Add(Me.ch_DodKFS_PrzyczKorSubiekt)
        Me.gr_dodatkowe.Controls.Add(Me.ch_DodKFS_WspolnyPowodKorekty)
        Me.gr_dodatkowe.Controls.Add(Me.bt_DodatkoweEdytuj)
        Me.gr_dodatkowe.Controls.Add(Me.bt_DodatkoweAnuluj)
        Me.gr_dodatkowe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gr_dodatkowe.Location = New System.Drawing.Point(8, 0)
        Me.gr_dodatkowe.Name = "gr_dodatkowe"
        Me.gr_dodatkowe.Size = New System.Drawing.Size(892, 156)
        Me.gr_dodatkowe.TabIndex = 0
        Me.gr_dodatkowe.TabStop = False
        Me.gr_dodatkowe.Text = "Dane dodatkowe dokumentu"
        '
        'lb_DodZamNR
        '
        Me.lb_DodZamNR.AutoSize = True
        Me.lb_DodZamNR.Location = New System.Drawing.Point(10, 22)
        Me.lb_DodZamNR.Name = "lb_DodZamNR"
        Me.lb_DodZamNR.Size = New System.Drawing.Size(80, 13)
        Me.lb_DodZamNR.TabIndex = 0
        Me.lb_DodZamNR.Text = "Nr zamówienia:"
        '
        'tx_DodZamNR
        '
        Me.tx_DodZamNR.Location = New System.Drawing.Point(118, 19)
        Me.tx_DodZamNR.MaxLength = 35
        Me.tx_DodZamNR.Name = "tx_DodZamNR"
        Me.tx_DodZamNR.ReadOnly = True
        Me.tx_DodZamNR.Size = New System.Drawing.Size(160, 20)
        Me.tx_DodZamNR.TabIndex = 1
        '
        'lb_DodZamDt
        '
        Me.lb_DodZamDt.AutoSize = True
        Me.lb_DodZamDt.Location = New System.Drawing.Point(300, 22)
        Me.lb_DodZamDt.Name = "lb_DodZamDt"
        Me.lb_DodZamDt.Size = New System.Drawing.Size(91, 13)
        Me.lb_DodZamDt.TabIndex = 2
        Me.lb_DodZamDt.Text = "Data zamówienia:"
        '
        'dt_DodZamDt
        '
        Me.dt_DodZamDt.Enabled = False
        Me.dt_DodZamDt.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dt_DodZamDt.Location = New System.Drawing.Point(410, 19)
        Me.dt_DodZamDt.Name = "dt_DodZamDt"
        Me.dt_DodZamDt.Size = New System.Drawing.Size(110, 20)
        Me.dt_DodZamDt.TabIndex = 3
        '
        'lb_DodEd1
        '
        Me.lb_DodEd1.AutoSize = True
        Me.lb_DodEd1.ForeColor = System.Drawing.Color.Red
        Me.lb_DodEd1.Location = New System.Drawing.Point(526, 22)
        Me.lb_DodEd1.Name = "lb_DodEd1"
        Me.lb_DodEd1.Size = New System.Drawing.Size(39, 13)
        Me.lb_DodEd1.TabIndex = 4
        Me.lb_DodEd1.Text = "edycja"
        Me.lb_DodEd1.Visible = False
        '
        'lb_DodWZNR
        '
        Me.lb_DodWZNR.AutoSize = True
        Me.lb_DodWZNR.Location = New System.Drawing.Point(10, 48)
        Me.lb_DodWZNR.Name = "lb_DodWZNR"
        Me.lb_DodWZNR.Size = New System.Drawing.Size(77, 13)
        Me.lb_DodWZNR.TabIndex = 5
        Me.lb_DodWZNR.Text = "Nr WZ / awizo:"
        '
        'tx_DodWZNR
        '
        Me.tx_DodWZNR.Location = New System.Drawing.Point(118, 45)
        Me.tx_DodWZNR.MaxLength = 35
        Me.tx_DodWZNR.Name = "tx_DodWZNR"
        Me.tx_DodWZNR.ReadOnly = True
        Me.tx_DodWZNR.Size = New System.Drawing.Size(160, 20)
        Me.tx_DodWZNR.TabIndex = 6
        '
        'lb_DodWZDt
        '
        Me.lb_DodWZDt.AutoSize = True
        Me.lb_DodWZDt.Location = New System.Drawing.Point(300, 48)
        Me.lb_DodWZDt.Name = "lb_DodWZDt"
        Me.lb_DodWZDt.Size = New System.Drawing.Size(94, 13)
        Me.lb_DodWZDt.TabIndex = 7
        Me.lb_DodWZDt.Text = "Data WZ / wysyłki:"
        '
        'dt_DodWZDt
        '
        Me.dt_DodWZDt.Enabled = False
        Me.dt_DodWZDt.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dt_DodWZDt.Location = New System.Drawing.Point(410, 45)
        Me.dt_DodWZDt.Name = "dt_DodWZDt"
        Me.dt_DodWZDt.Size = New System.Drawing.Size(110, 20)
        Me.dt_DodWZDt.TabIndex = 8
        '
        'lb_DodEd2
        '
        Me.lb_DodEd2.AutoSize = True
        Me.lb_DodEd2.ForeColor = System.Drawing.Color.Red
        Me.lb_DodEd2.Location = New System.Drawing.Point(526, 48)
        Me.lb_DodEd2.Name = "lb_DodEd2"
        Me.lb_DodEd2.Size = New System.Drawing.Size(39, 13)
        Me.lb_DodEd2.TabIndex = 9
        Me.lb_DodEd2.Text = "edycja"
        Me.lb_DodEd2.Visible = False
        '
        'lb_DodDokZwrotNr
        '
        Me.lb_DodDokZwrotNr.AutoSize = True
        Me.lb_DodDokZwrotNr.Enabled = False
        Me.lb_DodDokZwrotNr.Location = New System.Drawing.Point(10, 74)
        Me.lb_DodDokZwrotNr.Name = "lb_DodDokZwrotNr"
        Me.lb_DodDokZwrotNr.Size = New System.Drawing.Size(83, 13)
        Me.lb_DodDokZwrotNr.TabIndex = 10
        Me.lb_DodDokZwrotNr.Text = "Nr dok. zwrotu:"
        '
        'tx_DodDokZwrotNr
        '
        Me.tx_DodDokZwrotNr.Enabled = False
        Me.tx_DodDokZwrotNr.Location = New System.Drawing.Point(118, 71)
        Me.tx_DodDokZwrotNr.MaxLength = 35
        Me.tx_DodDokZwrotNr.Name = "tx_DodDokZwrotNr"
        Me.tx_DodDokZwrotNr.ReadOnly = True
        Me.tx_DodDokZwrotNr.Size = New System.Drawing.Size(160, 20)
        Me.tx_DodDokZwrotNr.TabIndex = 11
        '
        'lb_DodDokZwrotDt
        '
        Me.lb_DodDokZwrotDt.AutoSize = True
        Me.lb_DodDokZwrotDt.Enabled = False
        Me.lb_DodDokZwrotDt.Location = New System.Drawing.Point(300, 74)
        Me.lb_DodDokZwrotDt.Name = "lb_DodDokZwrotDt"
        Me.lb_DodDokZwrotDt.Size = New System.Drawing.Size(94, 13)
        Me.lb_DodDokZwrotDt.TabIndex = 12
        Me.lb_DodDokZwrotDt.Text = "Data dok. zwrotu:"
        '
        'dt_DodDokZwrotDt
        '
        Me.dt_DodDokZwrotDt.Enabled = False
        Me.dt_DodDokZwrotDt.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dt_DodDokZwrotDt.Location = New System.Drawing.Point(410, 71)
        Me.dt_DodDokZwrotDt.Name = "dt_DodDokZwrotDt"
        Me.dt_DodDokZwrotDt.Size = New System.Drawing.Size(110, 20)
        Me.dt_DodDokZwrotDt.TabIndex = 13
        '
        'lb_DodEd3
        '
        Me.lb_DodEd3.AutoSize = True
        Me.lb_DodEd3.ForeColor = System.Drawing.Color.Red
        Me.lb_DodEd3.Location = New System.Drawing.Point(526, 74)
        Me.lb_DodEd3.Name = "lb_DodEd3"
        Me.lb_DodEd3.Size = New System.Drawing.Size(39, 13)
        Me.lb_DodEd3.TabIndex = 14
        Me.lb_DodEd3.Text = "edycja"
        Me.lb_DodEd3.Visible = False
        '
        'lb_DodPowodKorekty
        '
        Me.lb_DodPowodKorekty.AutoSize = True
        Me.lb_DodPowodKorekty.Enabled = False
        Me.lb_DodPowodKorekty.Location = New System.Drawing.Point(10, 100)
        Me.lb_DodPowodKorekty.Name = "lb_DodPowodKorekty"
        Me.lb_DodPowodKorekty.Size = New System.Drawing.Size(81, 13)
        Me.lb_DodPowodKorekty.TabIndex = 15
        Me.lb_DodPowodKorekty.Text = "Powód korekty:"
        '
        'tx_DodPowodKorekty
        '
        Me.tx_DodPowodKorekty.Enabled = False
        Me.tx_DodPowodKorekty.Location = New System.Drawing.Point(118, 97)
        Me.tx_DodPowodKorekty.MaxLength = 35
        Me.tx_DodPowodKorekty.Name = "tx_DodPowodKorekty"
        Me.tx_DodPowodKorekty.ReadOnly = True
        Me.tx_DodPowodKorekty.Size = New System.Drawing.Size(160, 20)
        Me.tx_DodPowodKorekty.TabIndex = 16
        '
        'lb_DodPowodKorekty_F2
        '
        Me.lb_DodPowodKorekty_F2.AutoSize = True
        Me.lb_DodPowodKorekty_F2.ForeColor = System.Drawing.Color.Blue
        Me.lb_DodPowodKorekty_F2.Location = New System.Drawing.Point(284, 100)
        Me.lb_DodPowodKorekty_F2.Name = "lb_DodPowodKorekty_F2"
        Me.lb_DodPowodKorekty_F2.Size = New System.Drawing.Size(90, 13)
        Me.lb_DodPowodKorekty_F2.TabIndex = 17
        Me.lb_DodPowodKorekty_F2.Text = "F2 - lista kodów"
        Me.lb_DodPowodKorekty_F2.Visible = False
        '
        'pic_Przeczytaj
        '
        Me.pic_Przeczytaj.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pic_Przeczytaj.Image = My.Resources.Resources.info
        Me.pic_Przeczytaj.Location = New System.Drawing.Point(380, 98)
        Me.pic_Przeczytaj.Name = "pic_Przeczytaj"
        Me.pic_Przeczytaj.Size = New System.Drawing.Size(16, 16)
        Me.pic_Przeczytaj.TabIndex = 18
        Me.pic_Przeczytaj.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pic_Przeczytaj, "Przeczytaj: wymagania odbiorcy dotyczące korekt")
        Me.pic_Przeczytaj.Visible = False
        '
        'ch_DodKFS_PrzyczKorSubiekt
        '
        Me.ch_DodKFS_PrzyczKorSubiekt.AutoSize = True
        Me.ch_DodKFS_PrzyczKorSubiekt.Enabled = False
        Me.ch_DodKFS_PrzyczKorSubiekt.Location = New System.Drawing.Point(580, 21)
        Me.ch_DodKFS_PrzyczKorSubiekt.Name = "ch_DodKFS_PrzyczKorSubiekt"
        Me.ch_DodKFS_PrzyczKorSubiekt.Size = New System.Drawing.Size(195, 17)
        Me.ch_DodKFS_PrzyczKorSubiekt.TabIndex = 19
        Me.ch_DodKFS_PrzyczKorSubiekt.Text = "Powód korekty z pozycji dokumentu"
        Me.ch_DodKFS_PrzyczKorSubiekt.UseVisualStyleBackColor = True
        '
        'ch_DodKFS_WspolnyPowodKorekty
        '
        Me.ch_DodKFS_WspolnyPowodKorekty.AutoSize = True
        Me.ch_DodKFS_WspolnyPowodKorekty.Enabled = False
        Me.ch_DodKFS_WspolnyPowodKorekty.Location = New System.Drawing.Point(580, 47)
        Me.ch_DodKFS_WspolnyPowodKorekty.Name = "ch_DodKFS_WspolnyPowodKorekty"
        Me.ch_DodKFS_WspolnyPowodKorekty.Size = New System.Drawing.Size(212, 17)
        Me.ch_DodKFS_WspolnyPowodKorekty.TabIndex = 20
        Me.ch_DodKFS_WspolnyPowodKorekty.Text = "Wspólny powód korekty dla dokumentu"
        Me.ch_DodKFS_WspolnyPowodKorekty.UseVisualStyleBackColor = True
        '
        'bt_DodatkoweEdytuj
        '
        Me.bt_DodatkoweEdytuj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_DodatkoweEdytuj.ImageIndex = 4
        Me.bt_DodatkoweEdytuj.ImageList = Me.ImageList1
        Me.bt_DodatkoweEdytuj.Location = New System.Drawing.Point(580, 88)
        Me.bt_DodatkoweEdytuj.Name = "bt_DodatkoweEdytuj"
        Me.bt_DodatkoweEdytuj.Size = New System.Drawing.Size(100, 30)
        Me.bt_DodatkoweEdytuj.TabIndex = 21
        Me.bt_DodatkoweEdytuj.Text = "&Edytuj"
        Me.bt_DodatkoweEdytuj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_DodatkoweEdytuj.UseVisualStyleBackColor = True
        '
        'bt_DodatkoweAnuluj
        '
        Me.bt_DodatkoweAnuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_DodatkoweAnuluj.ImageIndex = 5
        Me.bt_DodatkoweAnuluj.ImageList = Me.ImageList1
        Me.bt_DodatkoweAnuluj.Location = New System.Drawing.Point(690, 88)
        Me.bt_DodatkoweAnuluj.Name = "bt_DodatkoweAnuluj"
        Me.bt_DodatkoweAnuluj.Size = New System.Drawing.Size(100, 30)
        Me.bt_DodatkoweAnuluj.TabIndex = 22
        Me.bt_DodatkoweAnuluj.Text = "&Anuluj"
        Me.bt_DodatkoweAnuluj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.bt_DodatkoweAnuluj.UseVisualStyleBackColor = True
        Me.bt_DodatkoweAnuluj.Visible = False
        '
        'PanelGrid
        '
        Me.PanelGrid.Controls.Add(Me.dt1)
        Me.PanelGrid.Controls.Add(Me.dt2)
        Me.PanelGrid.Controls.Add(Me.dt3)
        Me.PanelGrid.Controls.Add(Me.DGVdane)
        Me.PanelGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGrid.Location = New System.Drawing.Point(0, 86)
        Me.PanelGrid.Name = "PanelGrid"
        Me.PanelGrid.Padding = New System.Windows.Forms.Padding(8, 0, 0, 8)
        Me.PanelGrid.Size = New System.Drawing.Size(900, 372)
        Me.PanelGrid.TabIndex = 2
        '
        'dt1
        '
        Me.dt1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dt1.Location = New System.Drawing.Point(20, 30)
        Me.dt1.Name = "dt1"
        Me.dt1.Size = New System.Drawing.Size(100, 20)
        Me.dt1.TabIndex = 1
        Me.dt1.Visible = False
        '
        'dt2
        '
        Me.dt2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dt2.Location = New System.Drawing.Point(130, 30)
        Me.dt2.Name = "dt2"
        Me.dt2.Size = New System.Drawing.Size(100, 20)
        Me.dt2.TabIndex = 2
        Me.dt2.Visible = False
        '
        'dt3
        '
        Me.dt3.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dt3.Location = New System.Drawing.Point(240, 30)
        Me.dt3.Name = "dt3"
        Me.dt3.Size = New System.Drawing.Size(100, 20)
        Me.dt3.TabIndex = 3
        Me.dt3.Visible = False
        '
        'DGVdane
        '
        Me.DGVdane.AllowUserToAddRows = False
        Me.DGVdane.AllowUserToDeleteRows = False
        Me.DGVdane.AllowUserToResizeRows = False
        Me.DGVdane.BackgroundColor = System.Drawing.Color.White
        Me.DGVdane.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVdane.ContextMenuStrip = Me.DaneGridMenuStrip1
        Me.DGVdane.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVdane.Location = New System.Drawing.Point(8, 0)
        Me.DGVdane.Name = "DGVdane"
        Me.DGVdane.RowHeadersWidth = 24
        Me.DGVdane.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGVdane.Size = New System.Drawing.Size(892, 364)
        Me.DGVdane.TabIndex = 0
        '
        'DaneGridMenuStrip1
        '
        Me.DaneGridMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuDaneGrid_F3, Me.MenuDaneGrid_F4, Me.MenuDaneGrid_F5})
        Me.DaneGridMenuStrip1.Name = "DaneGridMenuStrip1"
        Me.DaneGridMenuStrip1.Size = New System.Drawing.Size(220, 70)
        '
        'MenuDaneGrid_F3
        '
        Me.MenuDaneGrid_F3.Name = "MenuDaneGrid_F3"
        Me.MenuDaneGrid_F3.ShortcutKeyDisplayString = "F3"
        Me.MenuDaneGrid_F3.Size = New System.Drawing.Size(219, 22)
        Me.MenuDaneGrid_F3.Text = "Pokaż dokument"
        '
        'MenuDaneGrid_F4
        '
        Me.MenuDaneGrid_F4.Name = "MenuDaneGrid_F4"
        Me.MenuDaneGrid_F4.ShortcutKeyDisplayString = "F4"
        Me.MenuDaneGrid_F4.Size = New System.Drawing.Size(219, 22)
        Me.MenuDaneGrid_F4.Text = "Dane EDI płatnika"
        '
        'MenuDaneGrid_F5
        '
        Me.MenuDaneGrid_F5.Name = "MenuDaneGrid_F5"
        Me.MenuDaneGrid_F5.ShortcutKeyDisplayString = "F5"
        Me.MenuDaneGrid_F5.Size = New System.Drawing.Size(219, 22)
        Me.MenuDaneGrid_F5.Text = "Dane EDI odbiorcy"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 640)
        Me.Controls.Add(Me.PanelGrid)
        Me.Controls.Add(Me.PanelDown)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(900, 560)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ECOD GT"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        CType(Me.pic_NowaWersja, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRight.ResumeLayout(False)
        Me.PanelRight.PerformLayout()
        Me.PanelDown.ResumeLayout(False)
        Me.gr_dodatkowe.ResumeLayout(False)
        Me.gr_dodatkowe.PerformLayout()
        CType(Me.pic_Przeczytaj, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelGrid.ResumeLayout(False)
        CType(Me.DGVdane, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DaneGridMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


    Friend WithEvents bt_generuj As System.Windows.Forms.Button
    Friend WithEvents bt_end As System.Windows.Forms.Button

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DaneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PomocToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_oprg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_konfiguracja As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents DGVdane As System.Windows.Forms.DataGridView
    Friend WithEvents lb_werDemo As System.Windows.Forms.Label
    Friend WithEvents bt_dodaj As System.Windows.Forms.Button
    Friend WithEvents bt_usun As System.Windows.Forms.Button
    Friend WithEvents lb_GenEPP As System.Windows.Forms.Label
    Friend WithEvents RB_ZK_IN As System.Windows.Forms.RadioButton
    Friend WithEvents RB_FS_OUT As System.Windows.Forms.RadioButton
    Friend WithEvents RB_ZK_POTW_OUT As System.Windows.Forms.RadioButton
    Friend WithEvents lk_OdswiezKonfigurcja As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_magazyn As System.Windows.Forms.Label
    Friend WithEvents RB_KFS_OUT As System.Windows.Forms.RadioButton
    Friend WithEvents dt2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents dt1 As System.Windows.Forms.DateTimePicker
    Private WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents KontrahenciToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UstawDaneKontrahentaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstrukcjaObsługiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dt3 As System.Windows.Forms.DateTimePicker
    Friend WithEvents RB_ZD_OUT As System.Windows.Forms.RadioButton
    Friend WithEvents RB_FZ_IN As System.Windows.Forms.RadioButton
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lb_status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PGbar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ZmienBazeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents gr_dodatkowe As System.Windows.Forms.GroupBox
    Friend WithEvents bt_DodatkoweEdytuj As System.Windows.Forms.Button
    Friend WithEvents lb_DodZamDt As System.Windows.Forms.Label
    Friend WithEvents tx_DodZamNR As System.Windows.Forms.TextBox
    Friend WithEvents lb_DodZamNR As System.Windows.Forms.Label
    Friend WithEvents dt_DodZamDt As System.Windows.Forms.DateTimePicker
    Friend WithEvents tx_DodWZNR As System.Windows.Forms.TextBox
    Friend WithEvents lb_DodWZNR As System.Windows.Forms.Label
    Friend WithEvents tx_DodDokZwrotNr As System.Windows.Forms.TextBox
    Friend WithEvents dt_DodDokZwrotDt As System.Windows.Forms.DateTimePicker
    Friend WithEvents lb_DodDokZwrotDt As System.Windows.Forms.Label
    Friend WithEvents tx_DodPowodKorekty As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents bt_DodatkoweAnuluj As System.Windows.Forms.Button
    Friend WithEvents lb_DodEd1 As System.Windows.Forms.Label
End Class
