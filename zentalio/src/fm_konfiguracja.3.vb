Imports Microsoft.Win32
Imports System.Xml
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO

Partial Public Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True by the Cancel menu item just before the form closes, so a caller can tell an
    ''' explicit cancel from other ways of closing the form.
    ''' </summary>
    Friend AnulowanyZapis As Boolean = False
    ''' <summary>
    ''' Each ComboMenuBox is created with the form but is only bound to its link label and filled in
    ''' konfiguracja_Load. WriteConfigkey reads their WybraneId, so Load must have run before
    ''' saving.
    ''' </summary>
    Dim cmbM_NumerWZ As New ComboMenuBox
    Dim cmbM_KhCechaWZ As New ComboMenuBox
    Dim cmbM_KFZPrzyczyna As New ComboMenuBox
    Dim cmbM_KFZPozycje As New ComboMenuBox
    Dim cmbM_KFZBrakTowaru As New ComboMenuBox
    Dim cmbM_SkasujArch As New ComboMenuBox
    Dim cmbM_KhCechaNV As New ComboMenuBox

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds a new XML document that holds only the six folder paths and copies every other
    ''' setting from the controls into Form1.konf, konf2 and konf3. It saves the file, then writes
    ''' the three setting sets to the database, and returns False if either step fails.
    ''' </summary>
    Private Function WriteConfigkey() As Boolean

        Dim xmldoc As New XmlDocument
        Dim elem As XmlElement
        Dim Ok As Boolean = True

        'dodanie elementu głównego
        elem = xmldoc.AppendChild(xmldoc.CreateElement("ZENTALIO"))
        ' elem now points at Konfiguracja. Load_Initial_XML_Config rejects a file that lacks this
        ' ZENTALIO/Konfiguracja nesting.
        elem = elem.AppendChild(xmldoc.CreateElement("Konfiguracja"))

        '----------------------------- Katalogi ----------------------------------------------

        elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML")).AppendChild(xmldoc.CreateCDataSection(tx_exp_xml_ZK.Text.Trim))
        ' These element names must match the ones read back in Load_Initial_XML_Config. CDATA
        ' keeps paths containing characters such as & or < readable as plain text.
        elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_FS")).AppendChild(xmldoc.CreateCDataSection(tx_exp_xml_FS_KFS.Text.Trim))
        elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_POTW_ZAM")).AppendChild(xmldoc.CreateCDataSection(tx_exp_xml_ZKPotw.Text.Trim))
        elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_FZ")).AppendChild(xmldoc.CreateCDataSection(tx_exp_xml_FZ.Text.Trim))
        elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_AW")).AppendChild(xmldoc.CreateCDataSection(tx_exp_xml_AW.Text.Trim))
        elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_ZD")).AppendChild(xmldoc.CreateCDataSection(tx_exp_xml_ZD.Text.Trim))

        '----------------------------- Definicje Pól (arg1, arg2) ----------------------------------------------

        Form1.konf.VInt1 = cmb_tw_kod_sprzedawcy.SelectedIndex
        ' These lists are stored as raw positions, not ids, and konfiguracja_Load assigns them
        ' straight back to SelectedIndex, so adding or reordering items changes what a saved value
        ' means.
        Form1.konf.VInt2 = cmb_kh_gt_synchro.SelectedIndex
        Form1.konf.VInt3 = cmb_tw_sych_edi.SelectedIndex
        Form1.konf.VInt4 = cmb_iln_centrala.SelectedIndex
        Form1.konf.VInt5 = cmb_iln_oddzial.SelectedIndex
        Form1.konf.VInt6 = cmb_cbb.SelectedIndex
        Form1.konf.VInt7 = cmb_tw_syn.SelectedIndex
        Form1.konf.VInt8 = cmb_tw_BiC.SelectedIndex

        ' Option 1 (send the FS number) is stored as 0 and option 2 (WZ number to all) as -1.
        ' Option 3 stores the chosen contractor feature id, so feature 17 is saved as 17. Load
        ' maps these values back the same way.
        If cmbM_NumerWZ.WybraneId = 1 Then
            Form1.konf.VInt9 = 0
        ElseIf cmbM_NumerWZ.WybraneId = 2 Then
            Form1.konf.VInt9 = -1
        Else
            Form1.konf.VInt9 = cmbM_KhCechaWZ.WybraneId
        End If

        If cmb_tw_jednoraz.SelectedIndex >= 0 Then
            ' A list position maps to a table row because Load adds the items in row order. The
            ' row's ctw_Id is stored, not the position.
            Form1.konf.VMoney1 = Form1.towary_ch.Rows(cmb_tw_jednoraz.SelectedIndex)("ctw_Id")
        End If
        ' Unlike the guarded lookups around them, these read the row at SelectedIndex directly, so
        ' the KFS lists and the EDI version list need a selection when saving.
        Form1.konf.VMoney2 = Form1.DtPolaRozszerzoneKFS.Rows(cmb_KFS_Numer_Zwrotu.SelectedIndex)("pwp_Id")
        Form1.konf.VMoney3 = Form1.DtPolaRozszerzoneKFSData.Rows(cmb_KFS_dt_Dok_Zwrotu.SelectedIndex)("pwp_Id")
        Form1.konf.VMoney4 = cmb_KFS_PrzyczynaKorekty.SelectedIndex
        Form1.konf.VMoney5 = cmb_KFS_Zam_Nr_Wymagany.SelectedIndex
        Form1.konf.VInt10 = Form1.DTWersjeEDI.Rows(cmb_EdiVer.SelectedIndex)("ecg_id")

        ' Any position other than 0 saves True. Load sets index 1 for True and 0 for False.
        Form1.konf.VBool1 = IIf(cmb_ZK_Ceny.SelectedIndex = 0, False, True)
        Form1.konf.VBool2 = IIf(cmb_EdiVer.SelectedIndex = 0, False, True)
        Form1.konf.VBool4 = IIf(cmb_ZK_delivey_place.SelectedIndex = 0, False, True)
        Form1.konf.VBool5 = ch_KFS_PowodKorektyDlaCalegoDokumentu.Checked
        Form1.konf.VBool6 = ch_SubDir_exp_xml_PotwZam.Checked
        Form1.konf.VBool7 = ch_SubDir_exp_xml_FS_KFS.Checked
        Form1.konf.VBool9 = ch_ZD_WysylajGLNCentraliJakoAdresWysylki.Checked

        ' NIP-like fields are normalised by trimming and then removing every space, dash and "PL"
        ' wherever it occurs, so " PL 123-456-78-90 " becomes "1234567890".
        Form1.konf.VStr2 = tx_NIP_dodatkowe_FS.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")
        Form1.konf.VStr3 = tx_NIP_KFS.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")
        ' The seller GLN is stored as typed, without trimming or normalisation.
        Form1.konf.VStr4 = tx_GLN_Sprzedawcy.Text
        Form1.konf.VStr5 = tx_NIP_NrKrotki.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")
        Form1.konf.VStr6 = tx_GIOS_Sprzedawcy.Text.Trim
        Form1.konf.VStr7 = tx_NIP_PL.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")
        Form1.konf.VStrL8 = tx_NIP_PKWIU.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")
        Form1.konf.VStrL9 = tx_NIP_Puste_Nr_Zam_FS_KFS.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")

        ' With no selection 0 is stored. Otherwise the IDPola of the entry at that position is
        ' stored, since Load fills the list in LTwPolaStdRozsz order.
        If cmb_tw_jm_zbiorcza.SelectedIndex < 0 Then
            Form1.konf2.VInt1 = 0
        Else
            Form1.konf2.VInt1 = Form1.LTwPolaStdRozsz(cmb_tw_jm_zbiorcza.SelectedIndex).IDPola
        End If

        If cmb_tw_il_zbiorcza.SelectedIndex < 0 Then
            Form1.konf2.VInt2 = 0
        Else
            Form1.konf2.VInt2 = Form1.DtPolaRozszerzoneTwKwota.Rows(cmb_tw_il_zbiorcza.SelectedIndex)("pwp_Id")
        End If

        Form1.konf2.VInt3 = cmb_tw_pyt_aktual_symbol.SelectedIndex

        Form1.konf2.VInt4 = Form1.DtPolaRozszerzoneKhSl.Rows(cmb_kh_rach_bank.SelectedIndex)("pwp_Id")
        Form1.konf2.VInt5 = Form1.DtPolaRozszerzoneKhSl.Rows(cmb_kh_Schema.SelectedIndex)("pwp_Id")
        ' A cleared checkbox stores -1. Load treats any negative id as marking switched off and
        ' unselects the list.
        Form1.konf2.VInt6 = If(ch_oznaczFlaga.Checked, cmbD_Flaga.SelectedId, -1)
        Form1.konf2.VInt7 = If(ch_oznaczKategoria.Checked, cmbD_Kategoria.SelectedId, -1)
        ' Retention values use -1 for off. Load only restores values from 1 to 720, so any other
        ' value comes back unchecked.
        Form1.konf2.VInt8 = IIf(ch_kasuj_exp_xml_ZK.Checked, num_kasuj_exp_xml_ZK.Value, -1)
        Form1.konf2.VInt9 = IIf(ch_kasuj_exp_xml_ZKPotw.Checked, num_kasuj_exp_xml_ZKPotw.Value, -1)
        Form1.konf2.VInt10 = IIf(ch_kasuj_exp_xml_FS_KFS.Checked, num_kasuj_exp_xml_FS_KFS.Value, -1)

        Form1.konf2.VBool1 = ch_iln_centralaHQ.Checked
        ' Here option 1 maps to True, but on the missing-goods line below option 2 maps to True.
        ' Load mirrors this inverted pairing.
        Form1.konf2.VBool2 = (cmbM_KFZPozycje.WybraneId = 1)
        Form1.konf2.VBool3 = cmb_towarListaF2.SelectedIndex = 1
        Form1.konf2.VBool4 = (cmbM_KFZBrakTowaru.WybraneId = 2)
        Form1.konf2.VBool5 = ch_NumerZamOpisPoz.Checked
        Form1.konf2.VBool6 = ch_NumerZamUwagi.Checked

        Form1.konf2.VMoney1 = cmb_dok_iln.SelectedIndex
        Form1.konf2.VMoney2 = cmb_FZ_serial.SelectedIndex
        Form1.konf2.VMoney3 = cmb_tw_CnPkwiu.SelectedIndex
        Form1.konf2.VMoney5 = cmbM_KFZPrzyczyna.WybraneId()
        ' The NIP is kept only for option 2 of the document ILN list; any other choice clears it.
        If cmb_dok_iln.SelectedIndex = 2 Then
            Form1.konf2.VStr1 = tx_dok_iln_nip.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")
        Else
            Form1.konf2.VStr1 = ""
        End If
        Form1.konf2.VStr2 = tx_tw_iln_nip_skort12ZN.Text.Trim.Replace(" ", "").Replace("-", "").Replace("PL", "")


        ' Menu ids are stored as they are and restored with WybierzOpcjeID in Load.
        Form1.konf3.VInt1 = cmbM_SkasujArch.WybraneId()
        Form1.konf3.VInt2 = cmbM_KhCechaNV.WybraneId()
        Form1.konf3.VInt3 = cmb_iln_global.SelectedIndex
        ' When no warehouse field is selected, -1 is stored. Load also rewrites any value below -1
        ' to -1.
        If cmb_mag_GLN.SelectedIndex < 0 Then
            Form1.konf3.VInt4 = -1
        Else
            Form1.konf3.VInt4 = Form1.DtPolaRozszerzoneMag.Rows(cmb_mag_GLN.SelectedIndex)("pwp_Id")
        End If
        Form1.konf3.VInt8 = IIf(ch_kasuj_exp_xml_FZ.Checked, num_kasuj_exp_xml_FZ.Value, -1)
        Form1.konf3.VInt9 = IIf(ch_kasuj_exp_xml_AW.Checked, num_kasuj_exp_xml_AW.Value, -1)
        Form1.konf3.VInt10 = IIf(ch_kasuj_exp_xml_ZD.Checked, num_kasuj_exp_xml_ZD.Value, -1)

        Form1.konf3.VBool6 = ch_SubDir_exp_xml_AW.Checked
        Form1.konf3.VBool7 = ch_SubDir_exp_xml_ZD.Checked

        '***************************************************************************************
        'zapiasanie pliku *.xml
        Try
            ' If the file cannot be saved, the database write is skipped, so the database keeps
            ' its previous settings even though the konf fields in memory have already changed.
            xmldoc.Save(xml_konfig_file)
        Catch ex As Exception
            blad("Blad zapisu pliku konfiguracyjnego: " & xml_konfig_file, ex, Nothing, Nothing)
            Ok = False
        End Try

        '--------------------------------------------------------------------------------
        If Ok = True Then
            ' OrElse stops at the first failure, so if konf cannot be written, konf2 and konf3 are
            ' not attempted.
            If Not Form1.konf.WriteConfig(Nothing, Nothing) OrElse Not Form1.konf2.WriteConfig(Nothing, Nothing) OrElse Not Form1.konf3.WriteConfig(Nothing, Nothing) Then
                blad("Blad zapisu konfiguracji w bazie danych", Nothing, Nothing, Nothing)
                Ok = False
            End If
        End If
        '********************************************************************************

        Form1.export_xml_ZK = tx_exp_xml_ZK.Text.Trim
        Form1.export_xml_ZKPotw = tx_exp_xml_ZKPotw.Text.Trim
        Form1.export_xml_FS = tx_exp_xml_FS_KFS.Text.Trim
        Form1.export_xml_FZ = tx_exp_xml_FZ.Text.Trim
        Form1.export_xml_AW = tx_exp_xml_AW.Text.Trim
        Form1.export_xml_ZD = tx_exp_xml_ZD.Text.Trim


        ' The Form1 export paths above are updated from the text boxes whether or not the save
        ' succeeded.
        Return Ok
    End Function

    ''' <summary>
    ''' Sets the shared xml_konfig_dir and xml_konfig_file and makes sure both folder levels exist,
    ''' so it must run before any read or write of the file. Only the literal is lowered, which
    ''' gives the file name zentalio_DIR.xml.
    ''' </summary>
    Friend Sub init_val_xml()
        xml_konfig_dir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA\ZENTALIO"
        xml_konfig_file = xml_konfig_dir & "\" & "ZENTALIO".ToLower & "_DIR.xml"

        ' The parent folder is created first. If that fails, the error is reported and End stops
        ' the whole application.
        If Not Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA") Then
            Try
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA")
            Catch ex As Exception
                blad("Blad tworzenia katalogu plikow konfiguracyjnych: " & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA", ex, Nothing, Nothing)
                End
            End Try
        End If
        ' Access rules are only changed when the application folder is created here; an existing
        ' folder keeps its current rights.
        If Not Directory.Exists(xml_konfig_dir) Then
            Try
                Dim di As DirectoryInfo = Directory.CreateDirectory(xml_konfig_dir)
                ' Get a DirectorySecurity object that represents  the  current security settings.
                Dim dSecurity As DirectorySecurity = di.GetAccessControl

                ' Add the FileSystemAccessRule to the security settings.
                With dSecurity
                    Dim everyone As New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing)
                    ' The rule allows full control for the world SID. Through both inherit flags
                    ' it also applies to subfolders and files created inside, so every local user
                    ' can write the shared configuration file.
                    Dim accessRule As FileSystemAccessRule = New FileSystemAccessRule(everyone, FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow)
                    .AddAccessRule(accessRule)
                End With
                ' Set the new access settings.
                di.SetAccessControl(dSecurity)
            Catch ex As PlatformNotSupportedException
                ' No access lists on this platform (Mono): the folder stays as it was created.
            Catch ex As Exception
                blad("Blad tworzenia katalogu plikow konfiguracyjnych: " & xml_konfig_dir, ex, Nothing, Nothing)
                End
            End Try
        End If

    End Sub

    ''' <summary>
    ''' When the configuration file does not exist, creates it with every folder set to the current
    ''' user's Desktop, sets Form1.NowaKonfiguracja and calls reg_przelaczanie. Ok keeps its default
    ''' False when the file already exists, so True means a new file was created and saved.
    ''' </summary>
    Public Function init_xml() As Boolean
        Dim xmldoc As New XmlDocument
        Dim Ok As Boolean

        init_val_xml()

        If Not File.Exists(xml_konfig_file) Then
            Dim elem As XmlElement
            elem = xmldoc.AppendChild(xmldoc.CreateElement("ZENTALIO")).AppendChild(xmldoc.CreateElement("Konfiguracja"))
            Ok = True

            elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML")).AppendChild(xmldoc.CreateCDataSection(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_FS")).AppendChild(xmldoc.CreateCDataSection(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_POTW_ZAM")).AppendChild(xmldoc.CreateCDataSection(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_FZ")).AppendChild(xmldoc.CreateCDataSection(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_AW")).AppendChild(xmldoc.CreateCDataSection(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            elem.AppendChild(xmldoc.CreateElement("DIR_Eksport_XML_ZD")).AppendChild(xmldoc.CreateCDataSection(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))

            Form1.NowaKonfiguracja = True

            '***************************************************************************************
            'zapiasanie pliku *.xml
            Try
                xmldoc.Save(xml_konfig_file)
            Catch ex As Exception
                blad("Blad zapisu pliku konfiguracyjnego: " & xml_konfig_file, ex, Nothing, Nothing)
                Ok = False
            End Try
            '********************************************************************************

            reg_przelaczanie()
        End If

        Return Ok

    End Function

    ''' <summary>
    ''' Sets two foreground-window values for the current user to 0. Any failure, including a
    ''' missing key, is swallowed and only reflected in the result, which init_xml does not use.
    ''' </summary>
    Private Function reg_przelaczanie()
        Dim Ok As Boolean = True

        Try
            Using regKey1 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Control Panel\\Desktop", True)
                regKey1.SetValue("ForegroundFlashCount", 0)
                regKey1.SetValue("ForegroundLockTimeout", 0)
            End Using
        Catch ex As Exception
            Ok = False
        End Try

        Return Ok

    End Function


    ''' <summary>
    ''' Opens a folder picker that starts at the field's current folder when that folder exists,
    ''' writes the chosen path back, recolours the field and refreshes the save button. A cancelled
    ''' dialog leaves the text unchanged but still recolours the field.
    ''' </summary>
    Private Sub BrowseDir(ByVal OpisKatalogu As String, ByVal tx_PoleTextowe As TextBox)
        Dim pwd As New FolderBrowserDialog

        pwd.ShowNewFolderButton = True
        pwd.Description = OpisKatalogu
        pwd.RootFolder = System.Environment.SpecialFolder.MyComputer

        Try
            If Not String.IsNullOrEmpty(tx_PoleTextowe.Text) AndAlso IO.Directory.Exists(tx_PoleTextowe.Text) Then
                pwd.SelectedPath = tx_PoleTextowe.Text
            End If
        Catch ex As Exception
        End Try

        If pwd.ShowDialog = Windows.Forms.DialogResult.OK And pwd.SelectedPath.Length > 0 Then
            tx_PoleTextowe.Text = pwd.SelectedPath.Trim
        End If
        Try
            ' White means the folder exists and pink means it does not. spr_zapis reads these
            ' colours, so the background holds the validation state. An exception, for example
            ' from an overlong path, also sets pink and shows a tooltip.
            tx_PoleTextowe.BackColor = IIf(System.IO.Directory.Exists(tx_PoleTextowe.Text.Trim), Color.White, Color.LightPink)
        Catch ex As Exception
            tx_PoleTextowe.BackColor = Color.LightPink
            TipShowUni(tx_PoleTextowe, ToolTip1, "Zbyt długi katalog", True, 1.5D)
        End Try

        spr_zapis()
    End Sub

    Private Sub txtChanged(ByVal tx_PoleTextowe As TextBox)
        Try
            tx_PoleTextowe.BackColor = IIf(System.IO.Directory.Exists(tx_PoleTextowe.Text.Trim), Color.White, Color.LightPink)
        Catch ex As Exception
            tx_PoleTextowe.BackColor = Color.LightPink
            TipShowUni(tx_PoleTextowe, ToolTip1, "Zbyt długi katalog", True, 1.5D)
        End Try
        spr_zapis()

    End Sub

    Private Sub bt_tx_xml_FS_KFS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_tx_xml_FS_KFS.Click
        BrowseDir("Wybierz katalog do eksportu plików XML (Faktury sprzedaży/Korekty)", tx_exp_xml_FS_KFS)
    End Sub

    Private Sub bt_tx_xml_ZK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_tx_xml_ZK.Click
        BrowseDir("Wybierz katalog do importu plików XML (Zamówienia od klienta)", tx_exp_xml_ZK)
    End Sub

    Private Sub bt_exp_xml_ZKPotw_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_exp_xml_ZKPotw.Click
        BrowseDir("Wybierz katalog do eksportu plików XML (Potwierdzenia Zamówień)", tx_exp_xml_ZKPotw)
    End Sub

    Private Sub bt_exp_xml_FZ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_exp_xml_FZ.Click
        BrowseDir("Wybierz katalog do importu plików XML (Faktury zakupu/Korekty)", tx_exp_xml_FZ)
    End Sub

    Private Sub bt_exp_xml_AW_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_exp_xml_AW.Click
        BrowseDir("Wybierz katalog do eksportu plików XML (Awizo Dostawy)", tx_exp_xml_AW)
    End Sub

    Private Sub bt_exp_xml_ZD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bt_exp_xml_ZD.Click
        BrowseDir("Wybierz katalog do eksportu plików XML (Zamówienia do dostawcy)", tx_exp_xml_ZD)
    End Sub

    ''' <summary>
    ''' The save item is enabled only when all six folder fields are white, meaning each folder
    ''' existed when it was last checked.
    ''' </summary>
    Private Sub spr_zapis()
        If tx_exp_xml_ZKPotw.BackColor = Color.White AndAlso
            tx_exp_xml_ZK.BackColor = Color.White AndAlso
            tx_exp_xml_FS_KFS.BackColor = Color.White AndAlso
            tx_exp_xml_ZD.BackColor = Color.White AndAlso
            tx_exp_xml_FZ.BackColor = Color.White AndAlso
            tx_exp_xml_AW.BackColor = Color.White Then


            Zapisz_konfig.Enabled = True
        Else
            Zapisz_konfig.Enabled = False
        End If
    End Sub

    Private Sub tx_exp_xml_ZK_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tx_exp_xml_ZK.TextChanged
        ' A non-empty ZK folder is copied into every other folder field that is still blank. Each
        ' assignment fires that field's own TextChanged handler, which colours it and rechecks the
        ' save button.
        If Not String.IsNullOrEmpty(tx_exp_xml_ZK.Text.Trim) Then

            If String.IsNullOrEmpty(tx_exp_xml_FS_KFS.Text.Trim) Then
                tx_exp_xml_FS_KFS.Text = tx_exp_xml_ZK.Text
            End If

            If String.IsNullOrEmpty(tx_exp_xml_ZKPotw.Text.Trim) Then
                tx_exp_xml_ZKPotw.Text = tx_exp_xml_ZK.Text
            End If

            If String.IsNullOrEmpty(tx_exp_xml_FZ.Text.Trim) Then
                tx_exp_xml_FZ.Text = tx_exp_xml_ZK.Text
            End If

            If String.IsNullOrEmpty(tx_exp_xml_AW.Text.Trim) Then
                tx_exp_xml_AW.Text = tx_exp_xml_ZK.Text
            End If

            If String.IsNullOrEmpty(tx_exp_xml_ZD.Text.Trim) Then
                tx_exp_xml_ZD.Text = tx_exp_xml_ZK.Text
            End If

        End If
        txtChanged(tx_exp_xml_ZK)
    End Sub

    Private Sub tx_exp_xml_ZKPotw_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tx_exp_xml_ZKPotw.TextChanged
        txtChanged(tx_exp_xml_ZKPotw)
    End Sub

    Private Sub tx_exp_xml_FS_KFS_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tx_exp_xml_FS_KFS.TextChanged
        txtChanged(tx_exp_xml_FS_KFS)
    End Sub

    Private Sub tx_exp_xml_FZ_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tx_exp_xml_FZ.TextChanged
        txtChanged(tx_exp_xml_FZ)
    End Sub

    Private Sub tx_exp_xml_AW_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tx_exp_xml_AW.TextChanged
        txtChanged(tx_exp_xml_AW)
    End Sub

    Private Sub tx_exp_xml_ZD_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tx_exp_xml_ZD.TextChanged
        txtChanged(tx_exp_xml_ZD)
    End Sub

    ''' <summary>
    ''' Compares direct child names case-insensitively and does not stop at the first match, so the
    ''' last matching child wins. Returns an empty string for a null node, a node with no children
    ''' or no match. InnerText of an element holding CDATA gives the stored path.
    ''' </summary>
    Public Function find_data_xml(ByVal xml As XmlNode, ByVal co As String) As String
        Dim i As Integer
        Dim node As XmlNode
        Dim rv As String = ""

        If Not xml Is Nothing AndAlso xml.ChildNodes.Count >= 1 Then

            For i = 0 To xml.ChildNodes.Count - 1
                node = xml.ChildNodes(i)

                If node.Name.ToUpper = co.ToUpper Then
                    rv = node.InnerText
                End If

            Next
        End If

        Return rv
    End Function

    ''' <summary>
    ''' Uses the same search as find_data_xml but returns the last matching child node itself, or
    ''' Nothing when there is no match.
    ''' </summary>
    Public Function find_data_sub_xml(ByVal xml As XmlNode, ByVal co As String) As XmlNode
        Dim i As Integer
        Dim rv As XmlNode = Nothing

        If Not xml Is Nothing AndAlso xml.ChildNodes.Count >= 1 Then

            For i = 0 To xml.ChildNodes.Count - 1
                If xml.ChildNodes(i).Name.ToUpper = co.ToUpper Then
                    rv = xml.ChildNodes(i)
                End If
            Next
        End If

        Return rv
    End Function

End Class
