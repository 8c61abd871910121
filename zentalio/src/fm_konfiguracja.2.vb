' Validates and saves the settings form, and converts an older XML configuration file into the
' current layout. The save handler checks selections in a fixed order. On the first failure it
' switches to the offending tab and shows a tooltip or error. Only when every check passes does it
' call reg_przelaczanie and WriteConfigkey and close the form with OK.
' ZaladujXMLDIR_Konfiguracje_Stara renames a legacy file to the _DIR.xml name and points the
' shared xml_konfig_dir and xml_konfig_file at it. konwersja_konfiguracji_xml_paramgt reads the
' file in xml_konfig_file, validates its numeric fields through txtval, copies them into
' Form1.konf and rewrites the file with export directories only.
Imports System.Windows.Forms
Imports ADODB
Imports System.Xml
Imports System.IO
Imports fenrerex.Wspolne_RALSAZA
Partial Public Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every check returns early on failure, so the form stays open, DialogResult is not set and
    ''' nothing is written.
    ''' </summary>
    Private Sub Zapisz_konfig_Click(sender As System.Object, e As System.EventArgs) Handles Zapisz_konfig.Click
        If ch_oznaczFlaga.Checked Then
            If cmb_oznaczFlaga.SelectedIndex < 0 Then
                tbc.SelectTab(tb3)
                TipShowUni(cmb_oznaczFlaga, ToolTip1, "Wybierz flagę", True, 1.5D)
                Return
            End If
        End If
        If ch_oznaczKategoria.Checked Then
            If cmb_oznaczKategoria.SelectedIndex < 0 Then
                tbc.SelectTab(tb3)
                TipShowUni(cmb_oznaczKategoria, ToolTip1, "Wybierz kategorię", True, 1.5D)
                Return
            End If
        End If
        ' Indices of 8 and above skip this check. Below 8, the BiC field must differ from the
        ' buyer-code field, both ILN fields and the synonym field; for example BiC 3 with synonym
        ' 3 is rejected.
        If cmb_tw_BiC.SelectedIndex < 8 Then
            If cmb_tw_BiC.SelectedIndex = cmb_cbb.SelectedIndex Or cmb_tw_BiC.SelectedIndex = cmb_iln_centrala.SelectedIndex Or cmb_tw_BiC.SelectedIndex = cmb_iln_oddzial.SelectedIndex Or cmb_tw_BiC.SelectedIndex = cmb_tw_syn.SelectedIndex Then
                tbc.SelectTab(tb2)
                TipShowUni(cmb_tw_BiC, ToolTip1, "Pola własne nie są unikatowe", True, 1.5D)
                Return
            End If
        End If
        If cmb_tw_syn.SelectedIndex < 8 Then
            If cmb_tw_syn.SelectedIndex = cmb_cbb.SelectedIndex Or cmb_tw_syn.SelectedIndex = cmb_iln_centrala.SelectedIndex Or cmb_tw_syn.SelectedIndex = cmb_iln_oddzial.SelectedIndex Or cmb_tw_syn.SelectedIndex = cmb_tw_BiC.SelectedIndex Then
                tbc.SelectTab(tb2)
                TipShowUni(cmb_tw_syn, ToolTip1, "Pola własne nie są unikatowe", True, 1.5D)
                Return
            End If
        End If
        ' There is no index threshold here, so the ILN selections are compared with cmb_cbb at any
        ' index, including 8 and above.
        If cmb_iln_centrala.SelectedIndex = cmb_cbb.SelectedIndex Or cmb_iln_oddzial.SelectedIndex = cmb_cbb.SelectedIndex Then
            tbc.SelectTab(tb2)
            TipShowUni(cmb_iln_centrala, ToolTip1, "Pola własne nie są unikatowe", True, 1.5D)
            Return
        End If
        If tx_GLN_Sprzedawcy.Text.Trim.Length = 0 Then
            tbc.SelectTab(tb1)
            TipShowUni(tx_GLN_Sprzedawcy, ToolTip1, "Ustaw numer ILN/GLN", True, 1.5D)
            Return
        End If
        If cmb_KFS_PrzyczynaKorekty.SelectedIndex < 0 Then
            tbc.SelectTab(tb3)
            TipShowUni(cmb_KFS_PrzyczynaKorekty, ToolTip1, "Ustaw sposób pobierania przyczyny korekty", True, 1.5D)
            Return
        End If

        ' The row is picked by the combo's position, so cmb_EdiVer items must be in the same order
        ' as the DTWersjeEDI rows. Rows with ecg_id above 4 are refused unless the permission
        ' level is at least 320 or the program runs in demo mode.
        If Form1.DTWersjeEDI.Rows(cmb_EdiVer.SelectedIndex).Item("ecg_id") > 4 AndAlso (Form1.WersjaUprawenien < 320 And Not Form1.Demo) Then
            tbc.SelectTab(tb1)
            blad("Możliwość obsługi formatu EANCOM97/EDIFACT D.96A wymaga zakupienia" & Environment.NewLine & "nowej wersji programu ECOD GT." & Environment.NewLine & "Zmiany nie zostały zapisane.", Nothing, Nothing, Nothing)
            Return
        ElseIf cmb_tw_il_zbiorcza.SelectedIndex > 0 AndAlso cmb_tw_jm_zbiorcza.SelectedIndex = 0 Then
            tbc.SelectTab(tb1)
            blad("Wybranie obsługi ilości towarów w jednostce zbiorczej wymaga ustawienia pola zawierającego jednostkę zbiorczą." & Environment.NewLine & "Zmiany nie zostały zapisane.", Nothing, Nothing, Nothing)
            cmb_tw_il_zbiorcza.SelectedIndex = 0
            cmb_tw_jm_zbiorcza.SelectedIndex = 0
            Return
        End If

        ' Runs only after every check has passed. AnulowanyZapis False lets callers tell a save
        ' from bt_anuluj, which sets it True.
        reg_przelaczanie()
        WriteConfigkey()

        Me.DialogResult = DialogResult.OK
        AnulowanyZapis = False
        Me.Close()
    End Sub
    Private Sub bt_anuluj_Click(sender As System.Object, e As System.EventArgs) Handles bt_anuluj.Click
        Me.DialogResult = DialogResult.Cancel
        AnulowanyZapis = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Parses liczbareg with Val into the ByRef byte and returns whether the value fits 0..max; on
    ''' failure liczba is 0. Val reads leading digits and gives 0 for an empty or non-numeric
    ''' string, so a missing element counts as a valid 0. For example, "12" with max 10 gives 0 and
    ''' False, and "7" with max 7 gives 7 and True. "-1" or "300" cannot convert to Byte, so they
    ''' throw and also give 0 and False.
    ''' </summary>
    Private Function txtval(ByRef liczba As Byte, liczbareg As String, max As Byte) As Boolean
        Dim tv As Boolean = True

        Try
            liczba = Val(liczbareg)
            If liczba > max Then
                liczba = 0
                tv = False
            End If
        Catch ex As Exception
            liczba = 0
            tv = False
        End Try
        Return tv
    End Function
    ''' <summary>
    ''' Looks for the older zentalio.xml under the common application data folder and returns its
    ''' DIR_Eksport_XML value. It returns an empty string when the file, the ZENTALIO/Konfiguracja
    ''' node or the value is missing.
    ''' </summary>
    Friend Function ZaladujXMLDIR_Konfiguracje_Stara() As String
        Dim XDoc As XmlDocument = New XmlDocument
        Dim XNodeL As XmlNodeList
        Dim XNode As XmlNode
        Dim wynik As String = ""
        Dim KonfStaryPlikGT14 As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA\ZENTALIO" & "\" & "ZENTALIO".ToLower & ".xml"
        Try
            If File.Exists(KonfStaryPlikGT14) Then
                XDoc.Load(KonfStaryPlikGT14)
                XNodeL = XDoc.GetElementsByTagName("ZENTALIO")
                XNode = find_data_sub_xml(XNodeL.Item(0), "Konfiguracja")
                If XNodeL.Count >= 1 And XNode IsNot Nothing Then wynik = find_data_xml(XNode, "DIR_Eksport_XML")
                ' Only a non-empty directory triggers the rename. The shared fields are set before
                ' File.Move, so if the move throws (for example because zentalio_DIR.xml already
                ' exists), the fields still point at the new name and the directory value is still
                ' returned.
                If wynik.Length > 0 Then
                    xml_konfig_dir = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\RALSAZA\ZENTALIO"
                    xml_konfig_file = xml_konfig_dir & "\" & "ZENTALIO".ToLower & "_DIR.xml"
                    System.IO.File.Move(KonfStaryPlikGT14, xml_konfig_file)
                End If
            End If
        Catch ex As Exception
        End Try

        Return wynik
    End Function

    ''' <summary>
    ''' Returns True only when the file was rewritten and Form1.konf.WriteConfig succeeded. A load
    ''' failure or a missing Konfiguracja node shows an error and returns False. Invalid numbers or
    ''' a bad directory return False without a message, because ECODCZY keeps its default.
    ''' </summary>
    Public Function konwersja_konfiguracji_xml_paramgt() As Boolean
        Dim XDoc As XmlDocument
        Dim XNodeL As XmlNodeList
        Dim XNode As XmlNode
        Dim XDoc_Zapis As XmlDocument = New XmlDocument
        ' Despite its name, this flag stays True only while every field passes txtval; any failure
        ' clears it and blocks the conversion below.
        Dim CZY_BLEDY_W_DANYCH As Boolean = True
        Dim xml_konfig_dirs, gtsynchro, gtkhsynchro, ecodtwsynchro, khILNC, khILNO, khODBCTW, khODBKH, gtceny, TW_ODBCTW, TW_BuyerCode, EcodVerXML, FMInterOUT As String
        Dim bGTTW, bGTKH, bECODIIP, bKHPB, bKHPC, bKHPOB, bKHPOD, bTW_ODBCTW, bTW_BuyerCode, bEcodVerXML As Byte
        Dim GTCZY, ECODCZY As Boolean
        XDoc = New XmlDocument

        Try
            XDoc.Load(xml_konfig_file)
        Catch ex As Exception
            blad("Błąd ładowania pliku konfiguracyjnego xml:     " & xml_konfig_file, ex, Nothing, Nothing)
            Return False
        End Try

        XNodeL = XDoc.GetElementsByTagName("ZENTALIO")
        XNode = find_data_sub_xml(XNodeL.Item(0), "Konfiguracja")
        If XNodeL.Count < 1 Or XNode Is Nothing Then
            blad("Podany plik nie jest plikiem konfiguracyjnym programu: " & xml_konfig_file, Nothing, Nothing, Nothing)
            Return False
        End If

        xml_konfig_dirs = find_data_xml(XNode, "DIR_Eksport_XML")

        gtsynchro = find_data_xml(XNode, "GT_TW_Synchronizacja")
        gtkhsynchro = find_data_xml(XNode, "GT_KH_Synchronizacja")
        ecodtwsynchro = find_data_xml(XNode, "ECOD_TW_Synch")
        khILNC = find_data_xml(XNode, "KH_Pole_ILNCentrala")
        khILNO = find_data_xml(XNode, "KH_Pole_ILNOdbiorca")
        khODBCTW = find_data_xml(XNode, "KH_Pole_CodeByBuyer")
        gtceny = find_data_xml(XNode, "GT_ceny_zamowienia")

        TW_ODBCTW = find_data_xml(XNode, "KH_Pole_TW_Synch")
        TW_BuyerCode = find_data_xml(XNode, "KH_Pole_TW_BuyerCode")

        EcodVerXML = find_data_xml(XNode, "ECOD_Version")

        ' Upper bounds per field are: GT_TW_Synchronizacja 10, GT_KH_Synchronizacja 1,
        ' ECOD_TW_Synch 5, the three KH fields 7, the two TW fields 8, and GT_ceny_zamowienia and
        ' ECOD_Version 1.
        GTCZY = txtval(bGTTW, gtsynchro, 10)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bGTKH, gtkhsynchro, 1)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bECODIIP, ecodtwsynchro, 5)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bKHPB, khODBCTW, 7)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bKHPC, khILNC, 7)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bKHPOB, khILNO, 7)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bKHPOD, gtceny, 1)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bTW_ODBCTW, TW_ODBCTW, 8)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bTW_BuyerCode, TW_BuyerCode, 8)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If
        GTCZY = txtval(bEcodVerXML, EcodVerXML, 1)
        If Not GTCZY Then
            CZY_BLEDY_W_DANYCH = False
        End If

        Try

            ' A path shorter than three characters, or one that does not exist, leaves everything
            ' unchanged; And evaluates all three operands.
            If (xml_konfig_dirs.Trim.Length >= 3 And Directory.Exists(xml_konfig_dirs.Trim) And CZY_BLEDY_W_DANYCH) Then
                With Form1
                    ' The single old directory becomes the export target for all six document
                    ' kinds, matching the six DIR elements written below.
                    .export_xml_ZK = xml_konfig_dirs
                    .export_xml_FS = xml_konfig_dirs
                    .export_xml_ZKPotw = xml_konfig_dirs
                    .export_xml_FZ = xml_konfig_dirs
                    .export_xml_ZD = xml_konfig_dirs
                    .export_xml_AW = xml_konfig_dirs
                End With
                ECODCZY = True
                XNode = New XmlDocument
                ' The new document holds only the root ZENTALIO with the child Konfiguracja. The
                ' numeric settings are not written back to XML; they move into Form1.konf.
                Dim xConfig As XmlElement = XDoc_Zapis.AppendChild(XDoc_Zapis.CreateElement("ZENTALIO")).AppendChild(XDoc_Zapis.CreateElement("Konfiguracja"))

                xConfig.AppendChild(XDoc_Zapis.CreateElement("DIR_Eksport_XML")).AppendChild(XDoc_Zapis.CreateCDataSection(xml_konfig_dirs))
                xConfig.AppendChild(XDoc_Zapis.CreateElement("DIR_Eksport_XML_FS")).AppendChild(XDoc_Zapis.CreateCDataSection(xml_konfig_dirs))
                xConfig.AppendChild(XDoc_Zapis.CreateElement("DIR_Eksport_XML_POTW_ZAM")).AppendChild(XDoc_Zapis.CreateCDataSection(xml_konfig_dirs))
                xConfig.AppendChild(XDoc_Zapis.CreateElement("DIR_Eksport_XML_FZ")).AppendChild(XDoc_Zapis.CreateCDataSection(xml_konfig_dirs))
                xConfig.AppendChild(XDoc_Zapis.CreateElement("DIR_Eksport_XML_AW")).AppendChild(XDoc_Zapis.CreateCDataSection(xml_konfig_dirs))
                xConfig.AppendChild(XDoc_Zapis.CreateElement("DIR_Eksport_XML_ZD")).AppendChild(XDoc_Zapis.CreateCDataSection(xml_konfig_dirs))

                ' The field mapping is not positional: KH_Pole_ILNCentrala goes to VInt4,
                ' KH_Pole_ILNOdbiorca to VInt5 and KH_Pole_CodeByBuyer to VInt6, and VInt9 is not
                ' set.
                Form1.konf.VInt1 = bGTTW
                Form1.konf.VInt2 = bGTKH
                Form1.konf.VInt3 = bECODIIP
                Form1.konf.VInt4 = bKHPC
                Form1.konf.VInt5 = bKHPOB
                Form1.konf.VInt6 = bKHPB

                Form1.konf.VInt7 = bTW_ODBCTW
                Form1.konf.VInt8 = bTW_BuyerCode
                Form1.konf.VInt10 = bEcodVerXML
                ' The two 0/1 fields become booleans, so GT_ceny_zamowienia 1 gives VBool1 True.
                ' ECOD_Version is kept both as VInt10 and as VBool2.
                Form1.konf.VBool1 = IIf(bKHPOD = 0, False, True)
                Form1.konf.VBool2 = IIf(bEcodVerXML = 0, False, True)
                ' The file is overwritten before WriteConfig runs, so when the database write
                ' fails the file is already in the directory-only form while the function returns
                ' False.
                XDoc_Zapis.Save(xml_konfig_file)
                If ECODCZY Then
                    If Not Form1.konf.WriteConfig(Nothing, Nothing) Then
                        blad("Blad zapisu konfiguracji w bazie danych", Nothing, Nothing, Nothing)
                        ECODCZY = False
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception during the rewrite, including a failed Save, is reported and yields
            ' False.
            blad("Blad zapisu pliku konfiguracyjnego: " & xml_konfig_file, ex, Nothing, Nothing)
            ECODCZY = False
        End Try
        Return ECODCZY
    End Function


End Class
