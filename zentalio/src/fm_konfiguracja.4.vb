' Part of the configuration dialog. It reads the export directory paths from the XML configuration
' file into shared fields on Form1. When the form loads, it fills every list, checkbox and text
' box from Form1's settings objects (konf, konf2, konf3) and from lookup tables that Form1 already
' holds. The Load handler shows the paths that Load_Initial_XML_Config last stored on Form1. Some
' option lists get change callbacks that warn with a tooltip or show a dependent control. The
' custom-field menu item rebuilds Form1's data and re-runs the Load handler to refresh all
' controls.
Imports System.Data.SqlClient
Imports System.Xml
Partial Public Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

#Region " Zmienne formularza "
    ''' <summary>
    ''' Reads six export directories from the Konfiguracja element of xml_konfig_file into
    ''' Form1.export_xml_* and returns True. If the file fails to load or the expected elements are
    ''' absent, it reports through blad and returns False.
    ''' </summary>
    Friend Function Load_Initial_XML_Config() As Boolean
        Dim xmldoc As New XmlDocument
        Dim xmlnode As XmlNodeList
        Dim xmlchild As XmlNode

        ' The six fields are cleared first, so a failed call never leaves paths behind from an
        ' earlier call.
        Form1.export_xml_ZK = ""
        Form1.export_xml_ZKPotw = ""
        Form1.export_xml_FS = "" : Form1.export_xml_FZ = "" : Form1.export_xml_AW = "" : Form1.export_xml_ZD = ""

        Try
            xmldoc.Load(xml_konfig_file)
        Catch ex As Exception
            blad("Błąd ładowania pliku konfiguracyjnego xml: " & xml_konfig_file, ex)
            Return False
        End Try

        ' GetElementsByTagName searches the whole document, so the first ZENTALIO element found at
        ' any depth is the one used.
        xmlnode = xmldoc.GetElementsByTagName("ZENTALIO")
        xmlchild = find_data_sub_xml(xmlnode(0), "Konfiguracja")

        ' Both the ZENTALIO element and its Konfiguracja child are required. Otherwise the function
        ' returns False and the paths stay empty.
        If xmlnode.Count < 1 Or xmlchild Is Nothing Then
            blad("Podany plik nie jest plikiem konfiguracyjnym programu: " & xml_konfig_file)
            Load_Initial_XML_Config = False
            Exit Function
        End If

        With Form1
            'KSIEGA HANDLOWA !!!!! *****************************************************************************************************************************************************************************
            .export_xml_ZK = find_data_xml(xmlchild, "DIR_Eksport_XML")
            'FAKTURY *****************************************************************************************************************************************************************************
            .export_xml_FS = find_data_xml(xmlchild, "DIR_Eksport_XML_FS")
            .export_xml_ZKPotw = find_data_xml(xmlchild, "DIR_Eksport_XML_POTW_ZAM")
            .export_xml_FZ = find_data_xml(xmlchild, "DIR_Eksport_XML_FZ")
            .export_xml_AW = find_data_xml(xmlchild, "DIR_Eksport_XML_AW")
            .export_xml_ZD = find_data_xml(xmlchild, "DIR_Eksport_XML_ZD")

            ' Empty paths fall back to a related path: ZD takes FS, FZ takes ZK, AW takes ZKPotw.
            ' For example, DIR_Eksport_XML_FS = "D:\fs" with no DIR_Eksport_XML_ZD leaves both FS
            ' and ZD as "D:\fs". If the source path is also empty, the target stays empty.
            If String.IsNullOrEmpty(.export_xml_ZD) AndAlso Not String.IsNullOrEmpty(.export_xml_FS) Then .export_xml_ZD = .export_xml_FS
            If String.IsNullOrEmpty(.export_xml_FZ) AndAlso Not String.IsNullOrEmpty(.export_xml_ZK) Then .export_xml_FZ = .export_xml_ZK
            If String.IsNullOrEmpty(.export_xml_AW) AndAlso Not String.IsNullOrEmpty(.export_xml_ZKPotw) Then .export_xml_AW = .export_xml_ZKPotw
        End With

        Return True
    End Function

    ''' <summary>
    ''' Change callback of cmbM_NumerWZ. The second contractor-feature list is visible only while
    ''' option ID 3 is chosen, which Load selects when konf.VInt9 is positive.
    ''' </summary>
    Private Sub lk_kh_cecha_wz_zmiana()
        lk_kh_cecha_wz2.Visible = cmbM_NumerWZ.WybraneId = 3
    End Sub

    ''' <summary>
    ''' Change callback of cmbM_KFZPrzyczyna. It shows a tooltip warning when the "none" option is
    ''' chosen and Form1.bPodmiotKFZWymagaPrzyczyny is set; the selection itself is left unchanged.
    ''' </summary>
    Private Sub KFZPrzyczynaKorektyZmiana()
        If cmbM_KFZPrzyczyna.WybranaOpcjaBrak AndAlso Form1.bPodmiotKFZWymagaPrzyczyny Then _
            TipShowUni(lk_KFZ_PrzyczynaKorekty, ToolTip1, "Wybranie opcji spowoduje brak możliwosci zapisu korekty. Wymagane jest podanie przyczyny na KFZ")
    End Sub

#End Region

#Region " Load and init form "
    ''' <summary>
    ''' Besides the Load event, mnu_PolaAutomat_Click calls this directly with Nothing arguments.
    ''' For that reason each list is cleared before it is refilled, so a second run does not
    ''' duplicate items.
    ''' </summary>
    Private Sub konfiguracja_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        init_val_xml()

        Dim xmldoc As New XmlDocument
        Dim i, j, k As Integer

        ' The data wrappers are created on the first run and only cleared on later runs, so a
        ' re-run reuses the same objects.
        If cmbD_Flaga Is Nothing Then cmbD_Flaga = New ComboBoxData(cmb_oznaczFlaga) Else cmbD_Flaga.Clear()
        If cmbD_Kategoria Is Nothing Then cmbD_Kategoria = New ComboBoxData(cmb_oznaczKategoria) Else cmbD_Kategoria.Clear()

        If cmbD_Kategoria Is Nothing Then cmbD_Kategoria = New ComboBoxData(Me.cmb_oznaczKategoria) Else cmbD_Kategoria.Clear()

        ' When Form1.Myconn.Navireo is False, konf3.VInt2 is reset to 0 and written out at once,
        ' and the related list and label are disabled. The WybierzOpcjeID(konf3.VInt2) call below
        ' then selects ID 0.
        If Not Form1.Myconn.Navireo Then
            Form1.konf3.VInt2 = 0 : Form1.konf3.WriteConfig()
            lk_NaviKhCh.Enabled = False : lb_NaviKhCh.Enabled = False
        End If


        'Dodanie do listy cech kontrahenta + opcja brak
        If cmbM_KhCechaWZ.Init(lk_kh_cecha_wz2) Then
            ' The last argument is the preselected ID, konf.VInt9. The same value later decides
            ' which WZ-number mode is selected.
            cmbM_KhCechaWZ.Dodaj(Form1.Myconn.SqlConn, "SELECT ckh_Id, ckh_Nazwa FROM dbo.sl_CechaKh ORDER BY ckh_Nazwa", "ckh_Id", "ckh_Nazwa", Form1.konf.VInt9)
        End If
        If cmbM_KhCechaNV.Init(lk_NaviKhCh, , , True, "Nie używaj integracji z Navireo") Then
            ' -2 is passed as the initial ID here; the stored selection konf3.VInt2 is applied
            ' afterwards by WybierzOpcjeID.
            cmbM_KhCechaNV.Dodaj(Form1.Myconn.SqlConn, "SELECT ckh_Id, ckh_Nazwa FROM dbo.sl_CechaKh ORDER BY ckh_Nazwa", "ckh_Id", "ckh_Nazwa", -2)
            cmbM_KhCechaNV.WybierzOpcjeID(Form1.konf3.VInt2)
        End If
        If cmbM_KFZPrzyczyna.Init(lk_KFZ_PrzyczynaKorekty, True, "Użyj powód korekty z dokumentu EDI (dodaj powód do słownika Subiekta)", True, "Nie wypełniaj powodu korekty (może być problem z zapisem dokumentu)") Then
            ' konf2.VMoney5 is converted to Integer and used as the preselected correction-reason
            ' ID. The warning callback is attached only after the list is filled.
            cmbM_KFZPrzyczyna.Dodaj(Form1.Myconn.SqlConn, "SELECT pkr_Id, 'Stała przyczyna - '+pkr_Nazwa as pkr_Nazwa FROM dbo.sl_PrzyczynaKorekty ORDER BY pkr_nazwa", "pkr_Id", "pkr_Nazwa", CType(Form1.konf2.VMoney5, Integer))
            cmbM_KFZPrzyczyna.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf KFZPrzyczynaKorektyZmiana)
        End If

        'Słownik akcji do wykonania na KFZ
        If cmbM_KFZPozycje.Init(lk_KFZ_WczytywanePozycje) Then
            ' The preselected ID is 1 when konf2.VBool2 is True and 2 otherwise. The next list
            ' maps konf2.VBool4 the other way round: True gives 2.
            cmbM_KFZPozycje.Dodaj(New String() {"Wczytuj TYLKO pozycje skorygowane, pozycje nie skorygowane NIE ZOSTANĄ wczytane", "Wczytuj do Subiekta WSZYSTKIE pozycje korekty (skorygowane i nieskorygowane)"}, , CInt(If(Form1.konf2.VBool2, 1, 2)))
        End If
        If cmbM_KFZBrakTowaru.Init(lk_KFZ_BrakTowaru) Then
            cmbM_KFZBrakTowaru.Dodaj(New String() {"Wycofaj skutek magazynowy", "Odłóż skutek magazynowy (wymagany Niebieski PLUS)"}, , CInt(If(Form1.konf2.VBool4, 2, 1)))
        End If

        'Słownik opcji archiwizacji plików xml
        If cmbM_SkasujArch.Init(lk_SkasujArch, , , True, "Pozostaw przesłane pliki XML bez zmian") Then
            cmbM_SkasujArch.Dodaj(New String() {"Skasuj przesłane pliki XML", "Zarchiwizuj przesłane pliki XML"})
            cmbM_SkasujArch.WybierzOpcjeID(Form1.konf3.VInt1)
        End If

        ' True in konf2.VBool3 selects the second item, False the first.
        cmb_towarListaF2.SelectedIndex = If(Form1.konf2.VBool3, 1, 0)

        ch_ZD_WysylajGLNCentraliJakoAdresWysylki.Checked = Form1.konf.VBool9

        If cmbM_NumerWZ.Init(lk_kh_cecha_wz) Then
            cmbM_NumerWZ.Dodaj(New String() {"Nie wysyłaj numeru WZ, wyślij numer FS", "Wyślij numer WZ wszystkim", "Wyślij numer WZ dla kontrahentów o cecha: "})
            cmbM_NumerWZ.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_kh_cecha_wz_zmiana)
            ' Values of konf.VInt9 below -1 are clamped to -1 and saved. Then -1 selects option 2,
            ' 0 selects option 1, and any positive value selects option 3. For example, a stored
            ' 17 selects option 3, and 17 is already preselected in the feature list filled above.
            If Form1.konf.VInt9 < -1 Then Form1.konf.VInt9 = -1 : Form1.konf.WriteConfig()
            If Form1.konf.VInt9 = -1 Then
                cmbM_NumerWZ.WybierzOpcjeID(2)
            ElseIf Form1.konf.VInt9 = 0 Then
                cmbM_NumerWZ.WybierzOpcjeID(1)
            Else
                cmbM_NumerWZ.WybierzOpcjeID(3)
            End If
        End If

        cmb_cbb.Items.Clear()
        cmb_iln_centrala.Items.Clear()
        cmb_iln_global.Items.Clear()
        ' "Nie używane" is added before the custom fields, so in cmb_iln_global the fields sit at
        ' indexes 1 to 8. In cmb_iln_centrala and cmb_iln_oddzial they sit at 0 to 7.
        cmb_iln_global.Items.Add("Nie używane")
        cmb_iln_oddzial.Items.Clear()
        cmb_tw_kod_sprzedawcy.Items.Clear()
        cmb_tw_BiC.Items.Clear()
        cmb_tw_syn.Items.Clear()
        ' Final layout of cmb_tw_kod_sprzedawcy: 0 is the symbol, 1 the barcode, 2 to 9 the
        ' product custom fields, and 10 the supplier symbol added after the loop.
        cmb_tw_kod_sprzedawcy.Items.Add("Symbol towaru")
        cmb_tw_kod_sprzedawcy.Items.Add("Podstawowy Kod Paskowy")

        ' Eight custom fields, indexes 0 to 7. In cmb_tw_BiC and cmb_tw_syn, "Nie używane" is
        ' appended later at index 8, which is why the uniqueness checks only look at indexes below
        ' 8.
        For k = 0 To 7
            cmb_cbb.Items.Add(Form1.KhPolaWlasne(k))
            cmb_iln_centrala.Items.Add(Form1.KhPolaWlasne(k))
            cmb_iln_oddzial.Items.Add(Form1.KhPolaWlasne(k))
            cmb_iln_global.Items.Add(Form1.KhPolaWlasne(k))
            cmb_tw_kod_sprzedawcy.Items.Add(Form1.TwPolaWlasne(k))
            cmb_tw_BiC.Items.Add(Form1.KhPolaWlasne(k))
            cmb_tw_syn.Items.Add(Form1.KhPolaWlasne(k))
        Next
        cmb_tw_kod_sprzedawcy.Items.Add("Symbol dostawcy")

        ' i ends at -1, so the EDI version list has no selection when the table is empty or no
        ' ecg_Id equals konf.VInt10. When several rows match, the last one wins.
        i = 0 : cmb_EdiVer.Items.Clear() : i = -1
        If Not Form1.DTWersjeEDI Is Nothing AndAlso Form1.DTWersjeEDI.Rows.Count > 0 Then
            For k = 0 To Form1.DTWersjeEDI.Rows.Count - 1
                cmb_EdiVer.Items.Add(Form1.DTWersjeEDI.Rows(k).Item("ecg_Wersja"))
                If Form1.DTWersjeEDI.Rows(k).Item("ecg_Id") = Form1.konf.VInt10 Then i = k
            Next
            cmb_EdiVer.SelectedIndex = i
        End If
        cmb_EdiVer.SelectedIndex = i

        cmb_tw_jednoraz.Items.Clear()
        ' Unlike the EDI list, i starts at 0 here. When no ctw_Id matches konf.VMoney1, the first
        ' entry is selected. The lists that follow use the same pattern.
        i = 0
        If Not Form1.towary_ch Is Nothing AndAlso Form1.towary_ch.Rows.Count > 0 Then
            For k = 0 To Form1.towary_ch.Rows.Count - 1
                cmb_tw_jednoraz.Items.Add(Form1.towary_ch.Rows(k).Item("ctw_Nazwa"))
                If Form1.towary_ch.Rows(k).Item("ctw_Id") = Form1.konf.VMoney1 Then i = k
            Next
            cmb_tw_jednoraz.SelectedIndex = i
        End If


        cmb_KFS_Numer_Zwrotu.Items.Clear()
        i = 0
        If Not Form1.DtPolaRozszerzoneKFS Is Nothing AndAlso Form1.DtPolaRozszerzoneKFS.Rows.Count > 0 Then
            For k = 0 To Form1.DtPolaRozszerzoneKFS.Rows.Count - 1
                cmb_KFS_Numer_Zwrotu.Items.Add(Form1.DtPolaRozszerzoneKFS.Rows(k).Item("pwp_Nazwa"))
                If Form1.DtPolaRozszerzoneKFS.Rows(k).Item("pwp_Id") = Form1.konf.VMoney2 Then i = k
            Next
            cmb_KFS_Numer_Zwrotu.SelectedIndex = i
        End If


        cmb_KFS_dt_Dok_Zwrotu.Items.Clear()
        i = 0
        If Not Form1.DtPolaRozszerzoneKFSData Is Nothing AndAlso Form1.DtPolaRozszerzoneKFSData.Rows.Count > 0 Then
            For k = 0 To Form1.DtPolaRozszerzoneKFSData.Rows.Count - 1
                cmb_KFS_dt_Dok_Zwrotu.Items.Add(Form1.DtPolaRozszerzoneKFSData.Rows(k).Item("pwp_Nazwa"))
                If Form1.DtPolaRozszerzoneKFSData.Rows(k).Item("pwp_Id") = Form1.konf.VMoney3 Then i = k
            Next
            cmb_KFS_dt_Dok_Zwrotu.SelectedIndex = i
        End If

        i = 0
        cmb_tw_jm_zbiorcza.Items.Clear()
        If Not Form1.LTwPolaStdRozsz Is Nothing AndAlso Form1.LTwPolaStdRozsz.Count > 0 Then
            For k = 0 To Form1.LTwPolaStdRozsz.Count - 1
                cmb_tw_jm_zbiorcza.Items.Add(Form1.LTwPolaStdRozsz.Item(k).NazwaPola)
                If Form1.LTwPolaStdRozsz.Item(k).IDPola = Form1.konf2.VInt1 Then i = k
            Next
            cmb_tw_jm_zbiorcza.SelectedIndex = i
        End If



        cmb_tw_il_zbiorcza.Items.Clear()
        i = 0
        If Not Form1.DtPolaRozszerzoneTwKwota Is Nothing AndAlso Form1.DtPolaRozszerzoneTwKwota.Rows.Count > 0 Then
            For k = 0 To Form1.DtPolaRozszerzoneTwKwota.Rows.Count - 1
                cmb_tw_il_zbiorcza.Items.Add(Form1.DtPolaRozszerzoneTwKwota.Rows(k).Item("pwp_Nazwa"))
                If Form1.DtPolaRozszerzoneTwKwota.Rows(k).Item("pwp_Id") = Form1.konf2.VInt2 Then i = k
            Next
            cmb_tw_il_zbiorcza.SelectedIndex = i
        End If

        cmb_mag_GLN.Items.Clear()
        i = 0
        ' konf3.VInt4 below -1 is clamped to -1 and saved before it is matched against pwp_Id.
        If Form1.konf3.VInt4 < -1 Then Form1.konf3.VInt4 = -1 : Form1.konf3.WriteConfig()
        If Not Form1.DtPolaRozszerzoneMag Is Nothing AndAlso Form1.DtPolaRozszerzoneMag.Rows.Count > 0 Then
            For k = 0 To Form1.DtPolaRozszerzoneMag.Rows.Count - 1
                cmb_mag_GLN.Items.Add(Form1.DtPolaRozszerzoneMag.Rows(k).Item("pwp_Nazwa"))
                If Form1.DtPolaRozszerzoneMag.Rows(k).Item("pwp_Id") = Form1.konf3.VInt4 Then i = k
            Next
            cmb_mag_GLN.SelectedIndex = i
        End If

        ' Only 0, 1 and 2 are used as stored indexes; anything else selects index 0.
        If Form1.konf2.VInt3 >= 0 AndAlso Form1.konf2.VInt3 <= 2 Then
            cmb_tw_pyt_aktual_symbol.SelectedIndex = Form1.konf2.VInt3
        Else
            cmb_tw_pyt_aktual_symbol.SelectedIndex = 0
        End If


        ' A negative stored ID means the option is off: the checkbox is cleared and no item is
        ' selected. Otherwise the stored ID is selected and the box is checked. Categories below
        ' follow the same rule.
        cmbD_Flaga.Add(Form1.DTFlagiFS, "flg_Id", "flg_Text")
        If Form1.konf2.VInt6 < 0 Then
            ch_oznaczFlaga.Checked = False
            cmbD_Flaga.Unselected()
        Else
            ch_oznaczFlaga.Checked = True
            cmbD_Flaga.SetSelectedID(Form1.konf2.VInt6)
        End If


        cmbD_Kategoria.Add(Form1.DtKat, "kat_Id", "kat_Nazwa")
        If Form1.konf2.VInt7 < 0 Then
            ch_oznaczKategoria.Checked = False
            cmbD_Kategoria.Unselected()
        Else
            ch_oznaczKategoria.Checked = True
            cmbD_Kategoria.SetSelectedID(Form1.konf2.VInt7)
        End If

        ' A retention value is applied only in the range 1 to 720. For example, konf2.VInt8 = 30
        ' checks the ZK box and shows 30, while 0 or 800 leaves both controls as they were.
        If Form1.konf2.VInt8 > 0 AndAlso Form1.konf2.VInt8 < 721 Then ch_kasuj_exp_xml_ZK.Checked = True : num_kasuj_exp_xml_ZK.Value = CDec(Form1.konf2.VInt8)
        If Form1.konf2.VInt9 > 0 AndAlso Form1.konf2.VInt9 < 721 Then ch_kasuj_exp_xml_ZKPotw.Checked = True : num_kasuj_exp_xml_ZKPotw.Value = CDec(Form1.konf2.VInt9)
        If Form1.konf2.VInt10 > 0 AndAlso Form1.konf2.VInt10 < 721 Then ch_kasuj_exp_xml_FS_KFS.Checked = True : num_kasuj_exp_xml_FS_KFS.Value = CDec(Form1.konf2.VInt10)
        If Form1.konf3.VInt8 > 0 AndAlso Form1.konf3.VInt8 < 721 Then ch_kasuj_exp_xml_FZ.Checked = True : num_kasuj_exp_xml_FZ.Value = CDec(Form1.konf3.VInt8)
        If Form1.konf3.VInt9 > 0 AndAlso Form1.konf3.VInt9 < 721 Then ch_kasuj_exp_xml_AW.Checked = True : num_kasuj_exp_xml_AW.Value = CDec(Form1.konf3.VInt9)
        If Form1.konf3.VInt10 > 0 AndAlso Form1.konf3.VInt10 < 721 Then ch_kasuj_exp_xml_ZD.Checked = True : num_kasuj_exp_xml_ZD.Value = CDec(Form1.konf3.VInt10)

        cmb_kh_rach_bank.Items.Clear()
        cmb_kh_Schema.Items.Clear()
        ' i and j are tracked separately because two lists share one source table but keep
        ' different stored IDs, konf2.VInt4 and konf2.VInt5.
        i = 0 : j = 0
        If Not Form1.DtPolaRozszerzoneKhSl Is Nothing AndAlso Form1.DtPolaRozszerzoneKhSl.Rows.Count > 0 Then
            For k = 0 To Form1.DtPolaRozszerzoneKhSl.Rows.Count - 1
                cmb_kh_rach_bank.Items.Add(Form1.DtPolaRozszerzoneKhSl.Rows(k).Item("pwp_Nazwa"))
                cmb_kh_Schema.Items.Add(Form1.DtPolaRozszerzoneKhSl.Rows(k).Item("pwp_Nazwa"))
                If Form1.DtPolaRozszerzoneKhSl.Rows(k).Item("pwp_Id") = Form1.konf2.VInt4 Then i = k
                If Form1.DtPolaRozszerzoneKhSl.Rows(k).Item("pwp_Id") = Form1.konf2.VInt5 Then j = k
            Next
            cmb_kh_rach_bank.SelectedIndex = i
            cmb_kh_Schema.SelectedIndex = j
        End If

        ch_SubDir_exp_xml_PotwZam.Checked = Form1.konf.VBool6
        ch_SubDir_exp_xml_FS_KFS.Checked = Form1.konf.VBool7
        ch_SubDir_exp_xml_AW.Checked = Form1.konf3.VBool6
        ch_SubDir_exp_xml_ZD.Checked = Form1.konf3.VBool7

        cmb_tw_BiC.Items.Add("Nie używane")
        cmb_tw_syn.Items.Add("Nie używane")
        ' Each path box is set to a fixed text and the message queue is processed before the real
        ' paths are assigned. The boxes end up holding Form1's export_xml_* values.
        tx_exp_xml_ZK.Text = "C:\ZENTALIO" : tx_exp_xml_ZKPotw.Text = "C:\ZENTALIO" : tx_exp_xml_FS_KFS.Text = "C:\ZENTALIO" : tx_exp_xml_FZ.Text = "C:\ZENTALIO" : tx_exp_xml_ZD.Text = "C:\ZENTALIO" : tx_exp_xml_AW.Text = "C:\ZENTALIO"
        Application.DoEvents()
        tx_exp_xml_ZK.Text = "" : tx_exp_xml_ZKPotw.Text = "" : tx_exp_xml_FS_KFS.Text = "" : tx_exp_xml_FZ.Text = "" : tx_exp_xml_AW.Text = "" : tx_exp_xml_ZD.Text = ""
        tx_exp_xml_ZK.Text = Form1.export_xml_ZK
        tx_exp_xml_ZKPotw.Text = Form1.export_xml_ZKPotw
        tx_exp_xml_FS_KFS.Text = Form1.export_xml_FS
        tx_exp_xml_FZ.Text = Form1.export_xml_FZ
        tx_exp_xml_AW.Text = Form1.export_xml_AW
        tx_exp_xml_ZD.Text = Form1.export_xml_ZD
        Application.DoEvents()
        ' These stored values go straight into SelectedIndex. The setter throws unless each value
        ' lies between -1 and the item count minus 1 of the lists built above.
        cmb_iln_centrala.SelectedIndex = Form1.konf.VInt4
        cmb_iln_oddzial.SelectedIndex = Form1.konf.VInt5
        ' A negative konf3.VInt3 maps to index 0, the "Nie używane" entry.
        cmb_iln_global.SelectedIndex = If(Form1.konf3.VInt3 < 0, 0, Form1.konf3.VInt3)
        cmb_cbb.SelectedIndex = Form1.konf.VInt6
        cmb_tw_sych_edi.SelectedIndex = Form1.konf.VInt3
        cmb_kh_gt_synchro.SelectedIndex = Form1.konf.VInt2
        cmb_tw_kod_sprzedawcy.SelectedIndex = Form1.konf.VInt1
        cmb_tw_syn.SelectedIndex = Form1.konf.VInt7
        cmb_tw_BiC.SelectedIndex = Form1.konf.VInt8
        tx_NIP_dodatkowe_FS.Text = Form1.konf.VStr2
        tx_NIP_KFS.Text = Form1.konf.VStr3
        tx_GLN_Sprzedawcy.Text = Form1.konf.VStr4
        tx_GIOS_Sprzedawcy.Text = Form1.konf.VStr6
        tx_NIP_NrKrotki.Text = Form1.konf.VStr5
        tx_NIP_PL.Text = Form1.konf.VStr7
        tx_NIP_PKWIU.Text = Form1.konf.VStrL8
        tx_NIP_Puste_Nr_Zam_FS_KFS.Text = Form1.konf.VStrL9
        cmb_ZK_Ceny.SelectedIndex = If(Form1.konf.VBool1, 1, 0)
        cmb_ZK_delivey_place.SelectedIndex = If(Form1.konf.VBool4, 1, 0)
        ch_KFS_PowodKorektyDlaCalegoDokumentu.Checked = Form1.konf.VBool5

        ch_NumerZamOpisPoz.Checked = Form1.konf2.VBool5
        ch_NumerZamUwagi.Checked = Form1.konf2.VBool6

        ' konf.VMoney4 outside 0 to 2 gives index 0. A value of 2 also forces the whole-document
        ' checkbox off and disables it, overriding the konf.VBool5 value set just above.
        If Form1.konf.VMoney4 < 0 OrElse Form1.konf.VMoney4 > 2 Then
            cmb_KFS_PrzyczynaKorekty.SelectedIndex = 0
        Else
            cmb_KFS_PrzyczynaKorekty.SelectedIndex = Form1.konf.VMoney4
            If Form1.konf.VMoney4 = 2 Then       'Domyslny powód korekty
                ch_KFS_PowodKorektyDlaCalegoDokumentu.Checked = False
                ch_KFS_PowodKorektyDlaCalegoDokumentu.Enabled = False
            End If
        End If

        If Form1.konf.VMoney5 < 0 OrElse Form1.konf.VMoney5 > 2 Then
            cmb_KFS_Zam_Nr_Wymagany.SelectedIndex = 0
        Else
            cmb_KFS_Zam_Nr_Wymagany.SelectedIndex = Form1.konf.VMoney5
        End If

        tx_dok_iln_nip.Text = Form1.konf2.VStr1

        tx_tw_iln_nip_skort12ZN.Text = Form1.konf2.VStr2
        ' The short-symbol NIP box and its label become visible only when SprawdzNip returns True
        ' for Form1.KlientNIPdoSkracaniaSymbolu; otherwise their visibility is left unchanged.
        If Wspolne_RALSAZA.SprawdzNip(Form1.Myconn.SqlConn, Form1.KlientNIPdoSkracaniaSymbolu) Then
            tx_tw_iln_nip_skort12ZN.Visible = True
            lb_tw_iln_nip_skort12ZN.Visible = True
        End If


        If Form1.konf2.VMoney1 < 0 OrElse Form1.konf2.VMoney1 > 2 Then
            cmb_dok_iln.SelectedIndex = 0
        Else
            cmb_dok_iln.SelectedIndex = Form1.konf2.VMoney1
        End If

        ' cmb_FZ_serial accepts stored values 0 to 4; anything else selects index 0.
        If Form1.konf2.VMoney2 < 0 OrElse Form1.konf2.VMoney2 > 4 Then
            cmb_FZ_serial.SelectedIndex = 0
        Else
            cmb_FZ_serial.SelectedIndex = Form1.konf2.VMoney2
        End If

        If Form1.konf2.VMoney3 < 0 OrElse Form1.konf2.VMoney3 > 2 Then
            ' When the stored value is out of range, the default depends on
            ' Form1.WersjaUprawenien: below 310 gives index 0, otherwise index 2.
            cmb_tw_CnPkwiu.SelectedIndex = If(Form1.WersjaUprawenien < 310, 0, 2)
        Else
            cmb_tw_CnPkwiu.SelectedIndex = Form1.konf2.VMoney3
        End If

        ch_iln_centralaHQ.Checked = Form1.konf2.VBool1

    End Sub
#End Region


    ''' <summary>
    ''' Shows a tooltip when the chosen custom field index equals the one used by cmb_cbb, either
    ''' ILN list, or cmb_tw_syn. Index 8 and above ("Nie używane") skips the check. It only warns
    ''' and does not revert the choice.
    ''' </summary>
    Private Sub cb_tw_BiC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_tw_BiC.SelectedIndexChanged
        If cmb_tw_BiC.SelectedIndex < 8 Then
            If (cmb_tw_BiC.SelectedIndex = cmb_cbb.SelectedIndex) _
               Or (cmb_tw_BiC.SelectedIndex = cmb_iln_centrala.SelectedIndex) _
               Or (cmb_tw_BiC.SelectedIndex = cmb_iln_oddzial.SelectedIndex) _
                Or (cmb_tw_BiC.SelectedIndex = cmb_tw_syn.SelectedIndex) Then
                TipShowUni(cmb_tw_BiC, ToolTip1, "Musi być wybrane unikatowe pole własne !")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same check for cmb_tw_syn, compared against cmb_cbb, both ILN lists and cmb_tw_BiC.
    ''' </summary>
    Private Sub cb_tw_syn_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_tw_syn.SelectedIndexChanged
        If cmb_tw_syn.SelectedIndex < 8 Then
            If (cmb_tw_syn.SelectedIndex = cmb_cbb.SelectedIndex) _
                Or (cmb_tw_syn.SelectedIndex = cmb_iln_centrala.SelectedIndex) _
                Or (cmb_tw_syn.SelectedIndex = cmb_iln_oddzial.SelectedIndex) _
                Or (cmb_tw_syn.SelectedIndex = cmb_tw_BiC.SelectedIndex) Then
                TipShowUni(cmb_tw_syn, ToolTip1, "Musi być wybrane unikatowe pole własne !")
            End If
        End If
    End Sub

    ''' <summary>
    ''' When konf.VBool3 is set, the user must confirm, and answering No aborts. Otherwise the
    ''' fields are created, Form1 reloads its data with argument 1, and the Load handler re-runs so
    ''' the lists include the new fields.
    ''' </summary>
    Private Sub mnu_PolaAutomat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_PolaAutomat.Click
        If Form1.konf.VBool3 Then
            If MsgBox("Pola własne były już prawdopodobnie zakładane. Czy założyć ponownie ?", MsgBoxStyle.YesNo, "Pytanie pola własne") = MsgBoxResult.No Then Exit Sub
        End If
        Form1.ZalozPolaWlasne(False)

        Form1.load_initial_data(1)

        konfiguracja_Load(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Sets DialogResult to Cancel and AnulowanyZapis before closing, so both mark the dialog as
    ''' cancelled for whoever reads them.
    ''' </summary>
    Private Sub mnu_Anuluj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Anuluj.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        AnulowanyZapis = True
        Close()
    End Sub

End Class
