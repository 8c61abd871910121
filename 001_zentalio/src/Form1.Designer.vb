Partial Class Form1
    Inherits System.Windows.Forms.Form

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
