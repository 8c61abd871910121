' Designer-generated half of a Windows Forms form that declares its label, text box, button, combo
' box and picture box controls alongside public fields other code can read or assign.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

    'Wymagane przez projektanta
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers elsewhere in the partial class attach to these controls through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents lb_exp_xml_ZD As System.Windows.Forms.Label
    Friend WithEvents tx_exp_xml_ZD As System.Windows.Forms.TextBox
    Friend WithEvents bt_exp_xml_ZD As System.Windows.Forms.Button
    Friend WithEvents lb_tw_iln_nip_skort12ZN As System.Windows.Forms.Label
    Friend WithEvents tx_tw_iln_nip_skort12ZN As System.Windows.Forms.TextBox
    Friend WithEvents cmb_mag_GLN As System.Windows.Forms.ComboBox
    Friend WithEvents lb_mag_GLN As System.Windows.Forms.Label
    Friend WithEvents pb_mag_GLN As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Declared as Byte, so it holds only values 0 through 255.
    ''' </summary>
    Public konfig As Byte
    Public xml_konfig_dir As String
    Public xml_konfig_file As String
    Friend cmbD_Flaga As ComboBoxData
    Friend cmbD_Kategoria As ComboBoxData
End Class
