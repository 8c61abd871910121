' Manages the program's XML configuration file under the common application data folder, and the
' dialog form that edits it. init_xml sets the file path, writes a default file on first run and
' then runs ReadConfigKey. ReadConfigKey loads and range-checks each value, then either copies
' valid values into shared fields of Form1 or opens a fresh instance of this form preloaded with
' them. The form's Save button checks that the chosen custom fields do not collide; WriteConfigkey
' then rewrites the whole file and the same Form1 fields. Also holds XML lookup helpers, a
' reversible text encoding pair and a tooltip helper.
Imports Microsoft
Imports System
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Threading.Thread
Imports System.Diagnostics.Process
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient


''' <summary>
''' The form is both the editor and the owner of the loading logic: ReadConfigKey runs on one
''' instance and, when needed, shows a second instance as the dialog.
''' </summary>
Public Class konfiguracja

    '#### Zmienne konfigu
    Public konfig As Byte
    ''' <summary>
    ''' Folder that holds the configuration file, set by init_val_xml.
    ''' </summary>
    Public xml_konfig_dir As String
    ''' <summary>
    ''' Full path of the configuration file; ReadConfigKey and WriteConfigkey both use it, so
    ''' init_val_xml must have run on the same instance first.
    ''' </summary>
    Public xml_konfig_file As String


    Private Sub Zapisz_konfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zapisz_konfig.Click
        Dim spr As Boolean = True


        ' Index 8 in cb_tw_BiC and cb_tw_syn is the "not used" entry, so only indices 0 to 7 name
        ' a real custom field. All these lists are filled from Form1.KhPolaWlasne in the same
        ' order, so equal indices mean the same field. For example, cb_tw_BiC at 2 with cb_cbb at
        ' 2 blocks saving, while both combos at 8 do not.
        If cb_tw_BiC.SelectedIndex < 8 Then
            If cb_tw_BiC.SelectedIndex = cb_cbb.SelectedIndex Or cb_tw_BiC.SelectedIndex = cb_iln_c.SelectedIndex Or cb_tw_BiC.SelectedIndex = cb_iln_o.SelectedIndex Or cb_tw_BiC.SelectedIndex = cb_tw_syn.SelectedIndex Then
                spr = False
            End If
        End If

        ' The same test from the other list, so a clash between cb_tw_syn and any of the three
        ' contractor fields is also caught.
        If cb_tw_syn.SelectedIndex < 8 Then
            If cb_tw_syn.SelectedIndex = cb_cbb.SelectedIndex Or cb_tw_syn.SelectedIndex = cb_iln_c.SelectedIndex Or cb_tw_syn.SelectedIndex = cb_iln_o.SelectedIndex Or cb_tw_syn.SelectedIndex = cb_tw_BiC.SelectedIndex Then
                spr = False
            End If
        End If

        If spr = False Then
            tipshow(Zapisz_konfig, "Pola własne nie są unikatowe")
            Exit Sub
        End If

        ' The desktop registry values are set first, then the file and the Form1 fields are
        ' written, and only then does the dialog close with OK, which ReadConfigKey treats as
        ' acceptance.
        reg_przelaczanie()
        WriteConfigkey()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bt_anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_anuluj.Click
        ' A Cancel result makes ReadConfigKey stop the program in modes 0 and 2, or return False
        ' in mode 1.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Parses text into a Byte and checks it against max; it zeroes the value and returns False
    ''' when the value is too large or the conversion fails. Val reads leading digits, so "12" with
    ''' max 9 gives 0 and False, "abc" or "" gives 0 and True, and "300" overflows the Byte, lands
    ''' in Catch and gives 0 and False.
    ''' </summary>
    Private Function txtval(ByRef liczba As Byte, ByVal liczbareg As String, ByVal max As Byte) As Boolean
        Dim spr As Boolean = True
        Try
            liczba = Val(liczbareg)
            If liczba > max Then
                liczba = 0
                spr = False
            End If
        Catch ex As Exception
            liczba = 0
            spr = False
        End Try
        Return spr
    End Function


    ''' <summary>
    ''' Modes 0 and 1 read the file; any other value, such as 2, starts from the current Form1
    ''' values instead. In mode 0, fully valid values go straight into Form1; otherwise, and always
    ''' in the other modes, the edit dialog is shown. Returns False when any value was out of range
    ''' or when the dialog was cancelled in mode 1.
    ''' </summary>
    Public Function ReadConfigKey(ByVal rodzaj As Byte) As Boolean
        '0 - konfiguracja w czasie działania programu
        '1 - konfiguracja w czasie instalacji programu - pytanie o wartosci konfiguracji

        Dim spr As Boolean = True
        Dim nodes As XmlNodeList
        Dim nodes_k As XmlNode
        Dim stxmlGT As String
        Dim expxmlGT As String
        Dim gt_tw As Byte
        Dim gt_kh As Byte
        Dim ec_tw As Byte
        Dim gt_cbb As Byte
        Dim gt_ilnc As Byte
        Dim gt_ilno As Byte
        Dim gt_tw_syn As Byte
        Dim gt_tw_bic As Byte
        Dim zam As Byte
        Dim xmlgtczas As String
        Dim xmlgtwd As String
        Dim xmlgtwrsd As String
        Dim xmlgtckh As String
        Dim xmlgtwrsdsd As String
        Dim xmlgtcbb As String
        Dim xmlgtzam_c As String
        Dim xmlgtkh As String
        Dim xmlgtwr_kh As String
        Dim xmlgtrodz As String
        Dim ecodver As Byte

        Dim xml As XmlDocument = New XmlDocument
        Dim konf As konfiguracja


        konfig = rodzaj
        ' These defaults equal the ones init_xml writes. In modes 0 and 1 each one is overwritten
        ' by txtval, which stores 0 on bad input rather than keeping the default.
        stxmlGT = ""
        expxmlGT = ""
        gt_tw = 1
        gt_kh = 0
        ec_tw = 0
        gt_cbb = 2
        gt_ilnc = 0
        gt_ilno = 1
        zam = 0
        gt_tw_bic = 8 'nie używane
        gt_tw_syn = 8 'nie używane
        xmlgtczas = ""
        xmlgtwd = ""
        xmlgtwrsd = ""
        xmlgtckh = ""
        xmlgtwrsdsd = ""
        xmlgtcbb = ""
        xmlgtzam_c = ""
        xmlgtkh = ""
        xmlgtwr_kh = ""
        xmlgtrodz = ""
        ecodver = 0

        If rodzaj = 0 Or rodzaj = 1 Then
            Try
                xml.Load(xml_konfig_file)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd ładowania pliku konfiguracyjnego xml: " & xml_konfig_file, ex)
                End
            End Try
            ' The file must have a ZENTALIO element whose direct child Konfiguracja holds the
            ' settings; if it does not, the error is reported and End stops the application.
            nodes = xml.GetElementsByTagName("ZENTALIO")
            nodes_k = find_data_sub_xml(nodes(0), "Konfiguracja")
            If nodes.Count < 1 Or nodes_k Is Nothing Then
                Wspolne_RALSAZA.blad("Podany plik nie jest plikiem konfiguracyjnym programu: " & xml_konfig_file, Nothing)
                End
            End If
            ' Each setting is looked up by element name, case-insensitively. A missing element
            ' yields an empty string, which txtval turns into 0.
            stxmlGT = find_data_xml(nodes_k, "SubiektGT_Startup_XML")
            expxmlGT = find_data_xml(nodes_k, "DIR_Eksport_XML")
            xmlgtczas = find_data_xml(nodes_k, "GT_TW_Synchronizacja")
            xmlgtwd = find_data_xml(nodes_k, "GT_KH_Synchronizacja")
            xmlgtwrsd = find_data_xml(nodes_k, "ECOD_TW_Synch")
            xmlgtckh = find_data_xml(nodes_k, "KH_Pole_ILNCentrala")
            xmlgtwrsdsd = find_data_xml(nodes_k, "KH_Pole_ILNOdbiorca")
            xmlgtcbb = find_data_xml(nodes_k, "KH_Pole_CodeByBuyer")
            xmlgtzam_c = find_data_xml(nodes_k, "GT_ceny_zamowienia")
            xmlgtkh = find_data_xml(nodes_k, "KH_Pole_TW_Synch")
            xmlgtwr_kh = find_data_xml(nodes_k, "KH_Pole_TW_BuyerCode")
            xmlgtrodz = find_data_xml(nodes_k, "ECOD_Version")

            ' The upper limits match the dialog lists: 9 for the product list (two fixed entries
            ' plus eight custom fields), 7 for contractor custom fields, 8 where index 8 means not
            ' used, 5 for ec_tw, and 1 for two-choice options.
            If Not txtval(gt_tw, xmlgtczas, 9) Then
                spr = False
            End If
            If Not txtval(gt_kh, xmlgtwd, 1) Then
                spr = False
            End If
            If Not txtval(ec_tw, xmlgtwrsd, 5) Then
                spr = False
            End If

            If Not txtval(gt_cbb, xmlgtcbb, 7) Then
                spr = False
            End If
            If Not txtval(gt_ilnc, xmlgtckh, 7) Then
                spr = False
            End If
            If Not txtval(gt_ilno, xmlgtwrsdsd, 7) Then
                spr = False
            End If
            If Not txtval(zam, xmlgtzam_c, 1) Then
                spr = False
            End If
            If Not txtval(gt_tw_syn, xmlgtkh, 8) Then
                spr = False
            End If
            If Not txtval(gt_tw_bic, xmlgtwr_kh, 8) Then
                spr = False
            End If
            If Not txtval(ecodver, xmlgtrodz, 1) Then
                spr = False
            End If
        Else
            ' Reopens the dialog showing what the running program currently uses.
            stxmlGT = Form1.startup_xml
            expxmlGT = Form1.export_xml
            gt_tw = Form1.gt_tw
            gt_kh = Form1.gt_kh
            ec_tw = Form1.ec_tw
            gt_cbb = Form1.gt_cbb
            gt_ilnc = Form1.gt_ilnc
            gt_ilno = Form1.gt_ilno
            zam = Form1.zam
            gt_tw_bic = Form1.gt_tw_bic
            gt_tw_syn = Form1.gt_tw_syn
            ecodver = Form1.ecodver
        End If

        ' Silent acceptance needs mode 0, both paths at least three characters long after
        ' trimming, an existing startup file and export folder, and every number in range. For
        ' example, a deleted export folder sends mode 0 into the dialog.
        If rodzaj = 0 AndAlso (stxmlGT.Trim.Length >= 3 And expxmlGT.Trim.Length >= 3 And _
            System.IO.File.Exists(stxmlGT.Trim) And System.IO.Directory.Exists(expxmlGT.Trim) And spr = True) Then
            Form1.startup_xml = stxmlGT
            Form1.export_xml = expxmlGT
            Form1.gt_tw = gt_tw
            Form1.gt_kh = gt_kh
            Form1.ec_tw = ec_tw
            Form1.gt_cbb = gt_cbb
            Form1.gt_ilnc = gt_ilnc
            Form1.gt_ilno = gt_ilno
            Form1.zam = zam
            Form1.gt_tw_bic = gt_tw_bic
            Form1.gt_tw_syn = gt_tw_syn
            Form1.ecodver = ecodver
        Else
            ' A new instance serves as the dialog. Its Load handler sets its own file path, so its
            ' Save writes to the same file this instance read.
            konf = New konfiguracja
            konf.cb_cbb.Items.Clear()
            konf.cb_iln_c.Items.Clear()
            konf.cb_iln_o.Items.Clear()
            konf.cb_tw_gt.Items.Clear()
            konf.cb_tw_BiC.Items.Clear()
            konf.cb_tw_syn.Items.Clear()

            konf.cb_tw_gt.Items.Add("Symbol towaru")
            konf.cb_tw_gt.Items.Add("Podstawowy Kod Paskowy")

            Dim i As Byte
            ' Eight custom fields, indices 0 to 7, in the same order in every list. cb_tw_gt is
            ' offset by its two fixed entries, so its field entries sit at 2 to 9.
            For i = 0 To 7
                konf.cb_cbb.Items.Add(Form1.KhPolaWlasne(i))
                konf.cb_iln_c.Items.Add(Form1.KhPolaWlasne(i))
                konf.cb_iln_o.Items.Add(Form1.KhPolaWlasne(i))
                konf.cb_tw_gt.Items.Add(Form1.TwPolaWlasne(i))
                konf.cb_tw_BiC.Items.Add(Form1.KhPolaWlasne(i))
                konf.cb_tw_syn.Items.Add(Form1.KhPolaWlasne(i))
            Next
            ' Index 8 in these two lists means no field is used, which matches the default of 8.
            konf.cb_tw_BiC.Items.Add("Nie używane")
            konf.cb_tw_syn.Items.Add("Nie używane")

            konf.tx_xml.Text = stxmlGT
            konf.tx_exp_xml.Text = expxmlGT
            ' In modes 0 and 1, the txtval limits keep the file values inside each list's item
            ' range.
            konf.cb_iln_c.SelectedIndex = gt_ilnc
            konf.cb_iln_o.SelectedIndex = gt_ilno
            konf.cb_cbb.SelectedIndex = gt_cbb
            konf.cb_tw_ec.SelectedIndex = ec_tw
            konf.cb_kh_gt.SelectedIndex = gt_kh
            konf.cb_tw_gt.SelectedIndex = gt_tw
            konf.cb_tw_syn.SelectedIndex = gt_tw_syn
            konf.cb_tw_BiC.SelectedIndex = gt_tw_bic
            konf.cb_ecodver.SelectedIndex = ecodver
            konf.cb_zam_ceny.SelectedIndex = zam
            ' Blocks until the dialog closes. When it returns OK, its Save handler has already
            ' written the file and Form1.
            Dim ok As DialogResult = konf.ShowDialog(Me)
            ' Cancelling ends the program in modes 0 and 2: the dialog is disposed and End stops
            ' execution. In mode 1 the result is just False.
            If ok = DialogResult.Cancel Or ok = DialogResult.Abort Then
                If rodzaj = 0 Or rodzaj = 2 Then
                    konf.Dispose()
                    End
                End If
                spr = False
            End If
            konf.Dispose()
        End If
        ReadConfigKey = spr
    End Function


    ''' <summary>
    ''' Builds a new document from the dialog controls, using the same element names ReadConfigKey
    ''' reads, and replaces the whole file. Paths go into CDATA sections so characters such as &amp;
    ''' are kept as typed; numbers are the selected indices. Form1 is updated even when saving
    ''' fails, so the running program uses the new values; the return value reports only the save.
    ''' </summary>
    Private Function WriteConfigkey() As Boolean
        Dim xml_s As XmlDocument = New XmlDocument
        Dim xml_elemek As XmlElement
        Dim xml_element As XmlElement

        Dim spr As Boolean

        xml_elemek = xml_s.AppendChild(xml_s.CreateElement("ZENTALIO"))
        xml_element = xml_elemek.AppendChild(xml_s.CreateElement("Konfiguracja"))
        spr = True

        xml_element.AppendChild(xml_s.CreateElement("SubiektGT_Startup_XML")).AppendChild(xml_s.CreateCDataSection(tx_xml.Text.Trim))
        xml_element.AppendChild(xml_s.CreateElement("DIR_Eksport_XML")).AppendChild(xml_s.CreateCDataSection(tx_exp_xml.Text.Trim))
        xml_element.AppendChild(xml_s.CreateElement("GT_TW_Synchronizacja")).AppendChild(xml_s.CreateTextNode(cb_tw_gt.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("GT_KH_Synchronizacja")).AppendChild(xml_s.CreateTextNode(cb_kh_gt.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("GT_ceny_zamowienia")).AppendChild(xml_s.CreateTextNode(cb_zam_ceny.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("ECOD_TW_Synch")).AppendChild(xml_s.CreateTextNode(cb_tw_ec.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("KH_Pole_ILNCentrala")).AppendChild(xml_s.CreateTextNode(cb_iln_c.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("KH_Pole_ILNOdbiorca")).AppendChild(xml_s.CreateTextNode(cb_iln_o.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("KH_Pole_CodeByBuyer")).AppendChild(xml_s.CreateTextNode(cb_cbb.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("KH_Pole_TW_Synch")).AppendChild(xml_s.CreateTextNode(cb_tw_syn.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("KH_Pole_TW_BuyerCode")).AppendChild(xml_s.CreateTextNode(cb_tw_BiC.SelectedIndex.ToString))
        xml_element.AppendChild(xml_s.CreateElement("ECOD_Version")).AppendChild(xml_s.CreateTextNode(cb_ecodver.SelectedIndex.ToString))

        Try
            xml_s.Save(xml_konfig_file)
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Blad zapisu pliku konfiguracyjnego: " & xml_konfig_file, Nothing)
            spr = False
        End Try

        Form1.startup_xml = tx_xml.Text.Trim
        Form1.export_xml = tx_exp_xml.Text.Trim
        Form1.gt_tw = cb_tw_gt.SelectedIndex
        Form1.gt_kh = cb_kh_gt.SelectedIndex
        Form1.ec_tw = cb_tw_ec.SelectedIndex
        Form1.gt_cbb = cb_cbb.SelectedIndex
        Form1.gt_ilnc = cb_iln_c.SelectedIndex
        Form1.gt_ilno = cb_iln_o.SelectedIndex
        Form1.zam = cb_zam_ceny.SelectedIndex
        Form1.gt_tw_bic = cb_tw_BiC.SelectedIndex
        Form1.gt_tw_syn = cb_tw_syn.SelectedIndex
        Form1.ecodver = cb_ecodver.SelectedIndex

        WriteConfigkey = spr
    End Function


    ''' <summary>
    ''' Fills the two path fields used by ReadConfigKey, WriteConfigkey and init_xml. It runs from
    ''' init_xml and from the form's Load handler.
    ''' </summary>
    Private Sub init_val_xml()

        ' Produces CommonApplicationData\RALSAZA\ZENTALIO\zentalio.xml. The parent folder is created
        ' first. A failure at either level ends the application.
        xml_konfig_dir = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                                  "\RALSAZA\" & "ZENTALIO"
        xml_konfig_file = xml_konfig_dir & "\" & "ZENTALIO".ToLower & ".xml"

        If Not System.IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                                      "\RALSAZA") Then
            Try
                System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                                      "\RALSAZA")
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Blad tworzenia katalogu plikow konfiguracyjnych: " & System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
                                      "\RALSAZA", ex)
                End
            End Try
        End If
        If Not System.IO.Directory.Exists(xml_konfig_dir) Then
            Try
                System.IO.Directory.CreateDirectory(xml_konfig_dir)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Blad tworzenia katalogu plikow konfiguracyjnych: " & xml_konfig_dir, ex)
                End
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the file was missing and a default file was written and saved; when
    ''' the file already exists, nothing happens and False is returned. On first run,
    ''' ReadConfigKey(0) loads the defaults (opening the dialog if the default paths do not exist),
    ''' and ReadConfigKey(1) then always opens the dialog.
    ''' </summary>
    Public Function init_xml() As Boolean
        Dim xml_ls As XmlDocument = New XmlDocument
        Dim xml_lelementy As XmlElement
        Dim xml_lelement As XmlElement
        Dim init_konf As Boolean


        init_val_xml()

        If Not System.IO.File.Exists(xml_konfig_file) Then
            xml_lelementy = xml_ls.AppendChild(xml_ls.CreateElement("ZENTALIO"))
            xml_lelement = xml_lelementy.AppendChild(xml_ls.CreateElement("Konfiguracja"))
            init_konf = True
            ' The startup file path defaults to a location under CommonApplicationData and the
            ' export folder defaults to the desktop; the numbers match the defaults in
            ' ReadConfigKey.
            xml_lelement.AppendChild(xml_ls.CreateElement("SubiektGT_Startup_XML")).AppendChild(xml_ls.CreateCDataSection(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\InsERT\InsERT GT\Subiekt.xml"))
            xml_lelement.AppendChild(xml_ls.CreateElement("DIR_Eksport_XML")).AppendChild(xml_ls.CreateCDataSection(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
            xml_lelement.AppendChild(xml_ls.CreateElement("GT_TW_Synchronizacja")).AppendChild(xml_ls.CreateTextNode("1"))
            xml_lelement.AppendChild(xml_ls.CreateElement("GT_KH_Synchronizacja")).AppendChild(xml_ls.CreateTextNode("0"))
            xml_lelement.AppendChild(xml_ls.CreateElement("GT_ceny_zamowienia")).AppendChild(xml_ls.CreateTextNode("0"))
            xml_lelement.AppendChild(xml_ls.CreateElement("ECOD_TW_Synch")).AppendChild(xml_ls.CreateTextNode("0"))
            xml_lelement.AppendChild(xml_ls.CreateElement("KH_Pole_ILNCentrala")).AppendChild(xml_ls.CreateTextNode("0"))
            xml_lelement.AppendChild(xml_ls.CreateElement("KH_Pole_ILNOdbiorca")).AppendChild(xml_ls.CreateTextNode("1"))
            xml_lelement.AppendChild(xml_ls.CreateElement("KH_Pole_CodeByBuyer")).AppendChild(xml_ls.CreateTextNode("2"))
            xml_lelement.AppendChild(xml_ls.CreateElement("KH_Pole_TW_Synch")).AppendChild(xml_ls.CreateTextNode("8"))
            xml_lelement.AppendChild(xml_ls.CreateElement("KH_Pole_TW_BuyerCode")).AppendChild(xml_ls.CreateTextNode("8"))
            xml_lelement.AppendChild(xml_ls.CreateElement("ECOD_Version")).AppendChild(xml_ls.CreateTextNode("0"))

            Try
                xml_ls.Save(xml_konfig_file)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Blad zapisu pliku konfiguracyjnego: " & xml_konfig_file, ex)
                init_konf = False
            End Try
            ' First run applies the same desktop registry values the Save button applies, then
            ' reads in mode 0 and then mode 1.
            reg_przelaczanie()
            ReadConfigKey(0)
            ReadConfigKey(1)
        End If
        init_xml = init_konf
    End Function

    ''' <summary>
    ''' Output begins with two characters whose code difference is the input length after cutting to
    ''' 40, followed by two characters per character of the padded input. Input shorter than 20 is
    ''' padded with random capitals, so the output has at least 42 characters.
    ''' </summary>
    Private Function passcode(ByVal ps As String) As String 'funkcja kodująca hasło
        'na wejsciu tekst o rozmiarze max 40 znakow
        'na wyjsciu tekst 2-krotny - pierwsza cyfra mowi ile znakow pochodzi z tekstu 
        'poprzedzonych bajtem ktory nie wymaga kodowania, reszta znakow to bajty tymczasowe

        Dim l As Byte, l1 As Byte, l2 As Byte, k As Byte
        Dim i As Short
        Dim los As New Random
        Dim ps1 As String

        If ps.Length > 40 Then ps1 = ps.Substring(0, 40) Else ps1 = ps
        i = los.Next(65, 70)
        passcode = Chr(i) & Chr(i + ps1.Length)
        While ps1.Length < 20
            ps1 = ps1 & Chr(los.Next(65, 90))
        End While
        ' Each code l is split as l1 = 32 + l - k and l2 = 32 + k with a random k, so that l = l1
        ' + l2 - 64. For example, with "ab" and i = 66 the prefix is "B" (66) and "D" (68); 'a'
        ' (97) with k = 70 becomes ';' (59) and 'f' (102).
        For i = 0 To ps1.Length - 1
            l = Asc(ps1.Substring(i, 1))
            ' Each band's k range keeps l1 within Byte range. For example, codes 65 to 89 take k
            ' from 33 to 56, giving l1 from 41 to 88; codes of 90 and above take k from 65 to 89,
            ' giving an l1 of at least 33.
            If l < 32 Then k = 0
            If l >= 32 And l < 65 Then k = los.Next(0, 30)
            If l >= 65 And l < 90 Then k = los.Next(33, 57)
            If l >= 90 Then k = los.Next(65, 90)
            l1 = 32 + l - k
            l2 = 32 + k
            passcode = passcode & Chr(l1)
            passcode = passcode & Chr(l2)
        Next
    End Function

    ''' <summary>
    ''' Reverses passcode. It takes the length from the first two characters, then rebuilds each
    ''' character as (l1 - 32) + (l2 - 32), reading only that many pairs so the padding is dropped.
    ''' Continuing the example, "B" and "D" give length 2, and ';' with 'f' gives 27 + 70 = 97,
    ''' which is 'a'. Input under three characters, or too short for the stated number of pairs,
    ''' yields an empty string.
    ''' </summary>
    Public Function passdecode(ByVal ps As String) As String 'funkcja dekodująca hasło
        'na wejsciu tekst zaszyfrowany przez funkcje passcode
        'na wyjsciu tekst odkodowany

        Dim l As Byte, l1 As Byte, l2 As Byte, k As Byte, l3 As Byte
        Dim i As Short
        Dim los As New Random

        If ps.Length < 3 Then passdecode = "" : Exit Function
        passdecode = ""
        l3 = Asc(ps.Substring(1, 1)) - Asc(ps.Substring(0, 1))
        i = 2
        If ps.Length < l3 * 2 + 2 Then passdecode = "" : Exit Function
        While passdecode.Length < l3
            l1 = Asc(ps.Substring(i, 1))
            l2 = Asc(ps.Substring(i + 1, 1))
            k = l2 - 32
            l = l1 - 32 + k
            passdecode = passdecode & Chr(l)
            i = i + 2
        End While
    End Function

    ''' <summary>
    ''' Sets ForegroundFlashCount and ForegroundLockTimeout to 0 under the current user's Control
    ''' Panel\Desktop key. Any failure, including a key that cannot be opened, is caught and returns
    ''' False; the key is closed in Finally when it was opened.
    ''' </summary>
    Private Function reg_przelaczanie()
        Dim reg As Microsoft.Win32.RegistryKey = Nothing
        Dim spr As Boolean = True
        Try
            reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Control Panel\\Desktop", True)
            reg.SetValue("ForegroundFlashCount", 0)
            reg.SetValue("ForegroundLockTimeout", 0)
        Catch ex As Exception
            spr = False
        Finally
            If reg IsNot Nothing Then reg.Close()
        End Try
        Return spr
    End Function


    Public Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Dodaj wszelkie inicjowanie po wywołaniu metody InitializeComponent().

    End Sub

    ''' <summary>
    ''' Starts browsing in the folder of the current file if that file exists, otherwise in C:\.
    ''' Assigning Text also fires tx_xml_TextChanged, so the field colour and the Save button state
    ''' are refreshed.
    ''' </summary>
    Private Sub bt_tx_xml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_tx_xml.Click
        Dim opd As OpenFileDialog = New OpenFileDialog()

        opd.InitialDirectory = IIf(System.IO.File.Exists(tx_xml.Text.Trim), _
                                   System.IO.Path.GetDirectoryName(tx_xml.Text), _
                                   "C:\")

        opd.Title = "Wskaż plik konfiguracyjny dla Subiekta GT"
        opd.Filter = "Pliki xml (*.xml)|*.xml|Wszystkie pliki (*.*)|*.*"
        opd.FilterIndex = 1
        opd.RestoreDirectory = True

        If opd.ShowDialog() = DialogResult.OK And opd.FileName.Length > 0 Then
            tx_xml.Text = opd.FileName
        End If

        opd.Dispose()

        tx_xml.BackColor = IIf(System.IO.File.Exists(tx_xml.Text.Trim), Color.White, Color.LightPink)

        spr_zapis()

    End Sub

    Private Sub bt_exp_xml_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_exp_xml.Click
        Dim fbd As FolderBrowserDialog = New FolderBrowserDialog()

        fbd.ShowNewFolderButton = True
        fbd.Description = "Wybierz katalog dla plików eksportu XML"
        fbd.RootFolder = Environment.SpecialFolder.MyComputer

        ' Only a confirmed, non-empty choice replaces the folder; cancelling keeps the current
        ' path.
        If fbd.ShowDialog() = DialogResult.OK And fbd.SelectedPath.Length > 0 Then
            tx_exp_xml.Text = fbd.SelectedPath.Trim
        End If

        tx_exp_xml.BackColor = IIf(System.IO.Directory.Exists(tx_exp_xml.Text.Trim), Color.White, Color.LightPink)

        spr_zapis()
    End Sub

    ''' <summary>
    ''' White means the path exists, as set by the handlers below. Save is enabled only when both
    ''' paths pass, which matches the existence checks ReadConfigKey uses for silent acceptance.
    ''' </summary>
    Private Sub spr_zapis()
        If tx_xml.BackColor = Color.White And tx_exp_xml.BackColor = Color.White Then
            Zapisz_konfig.Enabled = True
        Else
            Zapisz_konfig.Enabled = False
        End If
    End Sub

    Private Sub tx_xml_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tx_xml.TextChanged
        tx_xml.BackColor = IIf(System.IO.File.Exists(tx_xml.Text.Trim), Color.White, Color.LightPink)
        spr_zapis()
    End Sub

    Private Sub tx_exp_xml_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tx_exp_xml.TextChanged
        tx_exp_xml.BackColor = IIf(System.IO.Directory.Exists(tx_exp_xml.Text.Trim), Color.White, Color.LightPink)
        spr_zapis()
    End Sub


    'Funkcja zwraca zawartość pola lub atrybutu pola w pliku xml
    'Parametry:
    '   xml - XmlNode - węzeł a którego desdencnatach dokonujemy wyszukiwania
    '   co  - String - tekst poszukiwanego atrybutu/pola
    '
    Public Function find_data_xml(ByVal xml As XmlNode, ByVal co As String) As String
        ' Only direct children are compared, with names matched case-insensitively. When several
        ' children match, the InnerText of the last one wins; a null node or no match gives an
        ' empty string.
        Dim a As Short
        Dim wynik As String
        Dim node_w As XmlNode
        wynik = ""

        If Not xml Is Nothing Then
            If xml.ChildNodes.Count >= 1 Then
                For a = 0 To xml.ChildNodes.Count - 1
                    node_w = xml.ChildNodes(a)
                    If node_w.Name.ToUpper = co.ToUpper Then
                        wynik = node_w.InnerText
                    End If
                Next
            End If
        End If
        find_data_xml = wynik
    End Function

    ''' <summary>
    ''' The same search as find_data_xml, but it returns the node itself, or Nothing when there is
    ''' no match or xml is Nothing. ReadConfigKey relies on that Nothing to reject a file without a
    ''' Konfiguracja element.
    ''' </summary>
    Public Function find_data_sub_xml(ByVal xml As XmlNode, ByVal co As String) As XmlNode
        Dim a As Short
        Dim wynik As XmlNode
        wynik = Nothing

        If Not xml Is Nothing Then

            If xml.ChildNodes.Count >= 1 Then
                For a = 0 To xml.ChildNodes.Count - 1
                    If xml.ChildNodes(a).Name.ToUpper = co.ToUpper Then
                        wynik = xml.ChildNodes(a)
                    End If
                Next
            End If
        End If

        find_data_sub_xml = wynik
    End Function

    Private Sub konfiguracja_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs for every instance, including the dialog created in ReadConfigKey, so
        ' WriteConfigkey on that instance has a target path.
        init_val_xml()
    End Sub

    Private Sub Label14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label14.Click

    End Sub



    ''' <summary>
    ''' Warns as soon as a clashing field is picked but does not block the choice;
    ''' Zapisz_konfig_Click repeats the test and refuses to save.
    ''' </summary>
    Private Sub cb_tw_BiC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_tw_BiC.SelectedIndexChanged
        If cb_tw_BiC.SelectedIndex < 8 Then
            If cb_tw_BiC.SelectedIndex = cb_cbb.SelectedIndex Or cb_tw_BiC.SelectedIndex = cb_iln_c.SelectedIndex Or cb_tw_BiC.SelectedIndex = cb_iln_o.SelectedIndex Or cb_tw_BiC.SelectedIndex = cb_tw_syn.SelectedIndex Then
                tipshow(cb_tw_BiC, "Musi być wybrane unikatowe pole własne !")
            End If
        End If
    End Sub

    Private Sub cb_tw_syn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_tw_syn.SelectedIndexChanged
        If cb_tw_syn.SelectedIndex < 8 Then
            If cb_tw_syn.SelectedIndex = cb_cbb.SelectedIndex Or cb_tw_syn.SelectedIndex = cb_iln_c.SelectedIndex Or cb_tw_syn.SelectedIndex = cb_iln_o.SelectedIndex Or cb_tw_syn.SelectedIndex = cb_tw_BiC.SelectedIndex Then
                tipshow(cb_tw_syn, "Musi być wybrane unikatowe pole własne !")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places the tooltip on the form, centred horizontally under the control. For example, a
    ''' control at (100, 50) sized 80 by 20 gives the point (140, 80). The first Show uses a 1 ms
    ''' duration, and the second keeps the text up for 5000 ms.
    ''' </summary>
    Public Sub tipshow(ByVal obj As Control, ByVal tekst As String)
        ToolTip1.Show(tekst, Me, obj.Location.X + obj.Size.Width / 2, obj.Location.Y + 1.5 * obj.Size.Height, 1)
        ToolTip1.Show(tekst, Me, obj.Location.X + obj.Size.Width / 2, obj.Location.Y + 1.5 * obj.Size.Height, 5000)
    End Sub


End Class
