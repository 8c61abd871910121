' Implements the main form's startup, the switching between incoming and outgoing order modes, and
' the unattended mode driven by command-line switches. Form1_Load reads the switches into the
' shared NaviTypDokAuto code and a list of document ids, loads the export-folder configuration,
' opens a database, moves old XML files to the archive, and then either shows the normal window or
' hands the code and ids to IntegracjaNavireo. IntegracjaNavireo reuses the same mode handlers
' that a user click would run, so that the grid and the DTdokumenty, DTpozycje and DTsVat tables
' are reset before documents are loaded and XML is read or written. The grid context-menu handlers
' act on the single selected row and reopen the document or contractor dialogs.
Imports System.IO
Imports System.Diagnostics
Imports System.Xml
Imports System.ComponentModel
Imports System.Threading



Imports Sfera
Imports System.Linq


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Wired to Click rather than CheckedChanged, so it runs only on a user click or a direct call
    ''' such as the one from IntegracjaNavireo; the event args are never read, so Nothing is
    ''' accepted.
    ''' </summary>
    Private Sub RB_ZK_IN_CheckedChanged(sender As Object, e As EventArgs) Handles RB_ZK_IN.Click
        Dim rb As RadioButton = DirectCast(sender, RadioButton)

        ' While NicNieRobRBZKIN is set, the handler does nothing at all, not even the confirmation
        ' prompt.
        If NicNieRobRBZKIN Then Exit Sub

        ' A visible lb_GenEPP marks data that was loaded but not yet generated; answering No keeps
        ' the current mode and its tables untouched.
        If (lb_GenEPP.Visible) Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", MsgBoxStyle.YesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' The radio buttons are unchecked by hand across their whole parent container, and then
        ' only this one is checked again, so exactly one mode stays selected.
        For Each rb_control As Control In rb.Parent.Controls
            If TypeOf rb_control Is RadioButton Then
                CType(rb_control, RadioButton).Checked = False
            End If
        Next
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        lb_Awizo_NaPodstawie.Visible = False
        RB_ZK_IN.Checked = True
        ' Incoming orders get no grid context menu, while the outgoing confirmation mode assigns
        ' DaneGridMenuStrip1.
        DGVdane.ContextMenuStrip = Nothing
        ' All three document tables are emptied before ustaw_dane_zamowienie rebuilds the view for
        ' the incoming mode, so no rows from the previous mode carry over.
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        ustaw_dane_zamowienie()

        PGbar.Value = 0
        PGbar.Visible = False
    End Sub

    ''' <summary>
    ''' Same mode-switch pattern as RB_ZK_IN_CheckedChanged, but without the NicNieRobRBZKIN guard;
    ''' here the tables are cleared after ustaw_dane_potw_zamowienie runs, and the action buttons
    ''' are relabelled for orders.
    ''' </summary>
    Private Sub RB_ZK_POTW_OUT_CheckedChanged(sender As Object, e As EventArgs) Handles RB_ZK_POTW_OUT.Click
        Dim rb As RadioButton = DirectCast(sender, RadioButton)

        If (lb_GenEPP.Visible) Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", MsgBoxStyle.YesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        For Each rb_control As Control In rb.Parent.Controls
            If TypeOf rb_control Is RadioButton Then
                CType(rb_control, RadioButton).Checked = False
            End If
        Next
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        lb_Awizo_NaPodstawie.Visible = False
        RB_ZK_POTW_OUT.Checked = True
        bt_DodajZbiorczo.Visible = False
        ustaw_dane_potw_zamowienie()
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = DaneGridMenuStrip1

        ' Clearing the marker means a later mode switch will not ask for confirmation until new
        ' data is loaded again.
        lb_GenEPP.Visible = False

        PGbar.Value = 0
        PGbar.Visible = False

        ' The ampersand makes the following letter the button's Alt mnemonic, for example Alt+D
        ' for Dodaj.
        bt_dodaj.Text = "&Dodaj Zamówienie"
        bt_usun.Text = "&Usuń Zamówienie"
        bt_generuj.Text = "&Generuj XML"

    End Sub


    ''' <summary>
    ''' Startup sequence: parse the switches, show a splash screen or a log window, load the
    ''' configuration, pick the database (or end the process), fix the export folders, archive old
    ''' files, and finally either run the unattended integration or size and show the window.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        Dim NaviNumer As New List(Of Integer)
        Dim fm As New fm_about

        Dim fmLogRes As LogResult = Nothing


        ' parametry wywolania
        'zentalio.exe /ZK /234542 


        Dim ParamInSeparat As String
        Dim xmlKat As String


        ' Scanning starts at index 0, which is the executable path, and the loop stops at the
        ' first switch that sets NaviTypDokAuto, so the first recognised switch wins.
        Do While i <= System.Environment.GetCommandLineArgs.Length - 1


            ParamInSeparat = System.Environment.GetCommandLineArgs(i)

            'TRYB ELEKTRONICZNY - Odbierz ze sklepu
            If ParamInSeparat.ToUpper = "/ZK" Then
                NaviTypDokAuto = 1
            End If

            'TRYB ELEKTRONICZNY - Faktury Zakupu
            If ParamInSeparat.ToUpper = "/FZ" Then
                NaviTypDokAuto = 7
            End If

            'TRYB ELEKTRONICZNY - Korekty Faktury Zakupu
            If ParamInSeparat.ToUpper = "/KFZ" Then
                NaviTypDokAuto = 8
            End If


            'TRYB ELEKTRONICZNY - Potw. Przyjecia Zamowienia
            'TRYB ELEKTRONICZNY - Wyslij Faktury sprzedaży - generacja i export
            'TRYB ELEKTRONICZNY - Korekty FS


            'TRYB ELEKTRONICZNY - Dziennik Kasowy
            'TRYB ELEKTRONICZNY - Awizo Dostawy
            If ParamInSeparat.ToUpper = "/NPK" Or ParamInSeparat.ToUpper = "/NFS" Or ParamInSeparat.ToUpper = "/NKS" Or ParamInSeparat.ToUpper = "/NAW" Or ParamInSeparat.ToUpper = "/NZD" Then
                ' The /N switches need the next argument to hold the document ids, for example
                ' "/NFS TzNV12:7" gives NaviNumer [12, 7] and NaviTypDokAuto 3. If that argument
                ' is missing or decodes to no ids, the code stays 0 and scanning goes on with the
                ' next argument.
                If i + 1 <= System.Environment.GetCommandLineArgs.Length - 1 Then
                    xmlKat = System.Environment.GetCommandLineArgs(i + 1)
                    NaviNumer = DekodujDokId(xmlKat)

                    If NaviNumer.Count > 0 Then

                        Select Case ParamInSeparat.ToUpper
                            Case "/NPK"
                                NaviTypDokAuto = 2
                            Case "/NFS"
                                NaviTypDokAuto = 3
                            Case "/NKS"
                                NaviTypDokAuto = 4
                            Case "/NAW"
                                NaviTypDokAuto = 5
                            Case "/NZD"
                                NaviTypDokAuto = 6
                        End Select

                    End If
                End If
            End If

            i += 1

            If NaviTypDokAuto > 0 Then
                Exit Do
            End If
        Loop


        NowaWersja.Init(Reg_Proj_Update_Url, Reg_Proj_XML, 7, True, PomocToolStripMenuItem, PGbar, pic_NowaWersja, lb_status, WersjaUprawenien, Reg_Proj_Wersja_Int, "Subiekt", LicInfo)


        ' A zero code means a normal interactive start with a 1500 ms splash screen; any automatic
        ' mode instead opens a LogResult window that IntegracjaNavireo writes its progress to.
        If NaviTypDokAuto < 1 Then
            fm.SplashTime = 1500
            fm.init(True, False)
        Else
            fmLogRes = New LogResult
            fmLogRes.PgStart(True, True, Me, False, True)
        End If


        ' The panels stay disabled until the configuration, the database selection and the
        ' archiving have finished, and they are re-enabled just before the integration runs.
        PanelTop.Enabled = False
        PanelDown.Enabled = False
        PanelRight.Enabled = False


        LicInfo.SetUpMenu(PomocToolStripMenuItem)
        NowaWersja.SetUpPictureNewVersion(Nothing)


        ' Every export path is reset before the configuration is loaded, so a folder that the
        ' configuration leaves unset stays empty and fails the checks below.
        export_xml_ZK = ""
        export_xml_ZKPotw = ""
        export_xml_FS = ""
        export_xml_AW = ""
        export_xml_FZ = ""
        export_xml_ZD = ""

        'TEMPORALY KATALOG Z BAZY GDY BRAK odd WE ZMIENNEJ REJ
        Dim TEMPORALY_KATALOG_XML As String = fm_konfiguracja.ZaladujXMLDIR_Konfiguracje_Stara

        'ZALADOWANIE KONFIGURACJI DOTYCZACE XMLI
        fm_konfiguracja.init_xml()
        ' The fallback folder is read from the older configuration before init_xml and
        ' Load_Initial_XML_Config run.
        fm_konfiguracja.Load_Initial_XML_Config()


        '' taki must have zeby okno bylo 'ukazane'
        Activate()
        ' Forcing activation, a repaint and a message pump here lets the window appear before the
        ' database selection blocks.
        Refresh()
        Application.DoEvents()

        LoadImagesFlagaStatus()


        ' If no database is chosen, the Sfera session is closed when one exists, otherwise the SQL
        ' connection is closed, and End stops the whole process at once.
        If Not WyborBazy(False) Then
            If Not OSF Is Nothing Then
                OSF.ZamknijSfera(True)
            Else
                ZamknijSQL(Myconn.SqlConn)
            End If
            Application.DoEvents()
            End
        End If


        Try
            'sprawdzanie czy jest skonfigurowane i czy ustawione na stanowisku
            If (String.IsNullOrEmpty(export_xml_ZK.ToString.Trim) OrElse Not Directory.Exists(export_xml_ZK.ToString.Trim) OrElse
                String.IsNullOrEmpty(export_xml_FS.ToString.Trim) OrElse Not Directory.Exists(export_xml_FS.ToString.Trim) OrElse
                String.IsNullOrEmpty(export_xml_ZKPotw.ToString.Trim) OrElse Not Directory.Exists(export_xml_ZKPotw.ToString.Trim)) Then

                ' Only the ZK, FS and ZK confirmation folders are checked, but when any of them is
                ' unusable all six export paths are replaced by the fallback folder. If the
                ' fallback is unusable too, an error is shown and the configuration dialog opens.
                If String.IsNullOrEmpty(TEMPORALY_KATALOG_XML.ToString.Trim) OrElse Not Directory.Exists(TEMPORALY_KATALOG_XML.ToString.Trim) Then
                    blad("Nie są poprawnie na tym stanowisku skonfigurowane katalogi Do eksportu XML", Nothing, Nothing, Nothing)
                    mnu_konfiguracja_Click(Nothing, Nothing)
                Else
                    'Jest katalog TEMPORALNY ustawiony z bazy
                    export_xml_ZK = TEMPORALY_KATALOG_XML
                    export_xml_ZKPotw = TEMPORALY_KATALOG_XML
                    export_xml_FS = TEMPORALY_KATALOG_XML
                    export_xml_AW = TEMPORALY_KATALOG_XML
                    export_xml_FZ = TEMPORALY_KATALOG_XML
                    export_xml_ZD = TEMPORALY_KATALOG_XML
                End If

            End If
        Catch ex As Exception

        End Try

        ' Each folder is archived only when its konf2 or konf3 setting is above zero and the
        ' folder exists, and that setting is passed on to PrzeniesXMLDoArchiwum. All six calls
        ' share one Try, so an exception skips every call after it without any message.
        Try
            If (konf2.VInt8 > 0) AndAlso Not String.IsNullOrEmpty(export_xml_ZK.ToString.Trim) AndAlso Directory.Exists(export_xml_ZK.ToString.Trim) Then PrzeniesXMLDoArchiwum(export_xml_ZK.ToString.Trim, konf2.VInt8)
            If (konf2.VInt9 > 0) AndAlso Not String.IsNullOrEmpty(export_xml_ZKPotw.ToString.Trim) AndAlso Directory.Exists(export_xml_ZKPotw.ToString.Trim) Then PrzeniesXMLDoArchiwum(export_xml_ZKPotw.ToString.Trim, konf2.VInt9)
            If (konf2.VInt10 > 0) AndAlso Not String.IsNullOrEmpty(export_xml_FS.ToString.Trim) AndAlso Directory.Exists(export_xml_FS.ToString.Trim) Then PrzeniesXMLDoArchiwum(export_xml_FS.ToString.Trim, konf2.VInt10)
            If (konf3.VInt9 > 0) AndAlso Not String.IsNullOrEmpty(export_xml_AW.ToString.Trim) AndAlso Directory.Exists(export_xml_AW.ToString.Trim) Then PrzeniesXMLDoArchiwum(export_xml_AW.ToString.Trim, konf3.VInt9)
            If (konf3.VInt10 > 0) AndAlso Not String.IsNullOrEmpty(export_xml_ZD.ToString.Trim) AndAlso Directory.Exists(export_xml_ZD.ToString.Trim) Then PrzeniesXMLDoArchiwum(export_xml_ZD.ToString.Trim, konf3.VInt10)
            If (konf3.VInt8 > 0) AndAlso Not String.IsNullOrEmpty(export_xml_FZ.ToString.Trim) AndAlso Directory.Exists(export_xml_FZ.ToString.Trim) Then PrzeniesXMLDoArchiwum(export_xml_FZ.ToString.Trim, konf3.VInt8)
        Catch ex As Exception

        End Try

        PanelTop.Enabled = True
        PanelDown.Enabled = True
        PanelRight.Enabled = True

        If NaviTypDokAuto > 0 Then
            If (Liczba_Stanowisk And 0) <> 0 Then
                blad("Nie została wykupiona integracja z Navireo." & NewLine(1) & "Program można używać tylko w formacie normalnej aplikacji desktopowej lub uruchamiania z poziomu Zestawienia COM", Nothing, Nothing, Nothing)
                NaviTypDokAuto = 0
                NaviNumer.Clear()
                mnu_exit_Click(Nothing, Nothing)
            Else
                ' In automatic mode, control passes here with the decoded ids and the log window;
                ' on success IntegracjaNavireo may exit the program before the window is sized.
                IntegracjaNavireo(NaviTypDokAuto, NaviNumer, fmLogRes)
            End If
        End If


        '' FIX: Powiekszenie okna
        Dim workingRectangle As Rectangle =
            Screen.GetWorkingArea(Me.Location)
        ' Target size is 70% by 60% of the screen's working area. On a 1920x1040 area that is
        ' 1344x624: a 1000x500 form grows to 1344x624 and is placed at (288, 208), while a form
        ' larger than either limit is maximized instead.
        Dim fSzer As Integer = CInt(Int(workingRectangle.Width * 0.7))
        Dim fWys As Integer = CInt(Int(workingRectangle.Height * 0.6))

        If Me.Size.Width > fSzer Or Me.Size.Height > fWys Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Size = New System.Drawing.Size(If(Me.Size.Width < fSzer, fSzer, Me.Size.Width), If(Me.Size.Height < fWys, fWys, Me.Size.Height))
            Me.Location = New System.Drawing.Point(CInt(Int((workingRectangle.Width - Me.Size.Width) / 2)),
                                                    CInt(Int((workingRectangle.Height - Me.Size.Height) / 2)))
        End If

        Me.Show()
        OSF.SetActiveWindowsSfera(False, Me)


    End Sub

    ''' <summary>
    ''' Writes to the log a warning when DTdokumenty holds a different number of rows than the ids
    ''' requested, then writes the original number (do_NrOryg) of each loaded row and brings the log
    ''' to the front.
    ''' </summary>
    Private Sub InfoLogWczytano(fmL As LogResult, lNVDokId As List(Of Integer))
        Dim dr As DataRow


        If DTdokumenty.Rows.Count <> lNVDokId.Count Then fmL.ab("UWAGA !!!! Nie wczytano wybranych wszystkich dokumentów" & NewLine(1))

        fmL.ab("Lista wczytanych dokumentów do programu ECOD GT:" & NewLine(1))

        For Each dr In DTdokumenty.Rows
            fmL.ab(dr("do_NrOryg") & NewLine(1))
        Next

        fmL.ab(NewLine(1))


        fmL.LogToFront()

    End Sub


    ''' <summary>
    ''' Runs one automatic mode from start to finish. It branches on the shared NaviTypDokAuto, not
    ''' on the NaviTypDok argument. NoProblem starts False, so a disabled mode button (unsupported
    ''' version) counts as a failure. After the user closes the log, the program exits only on
    ''' success and only when NieWychodz is False; otherwise the normal interface stays open.
    ''' </summary>
    Private Sub IntegracjaNavireo(NaviTypDok As Integer, lNVDokId As List(Of Integer), fmLogRes As LogResult, Optional NieWychodz As Boolean = False)
        Dim NoProblem As Boolean



        lb_GenEPP.Visible = False


        NoProblem = False


        Select Case NaviTypDokAuto

            'TRYB ELEKTRONICZNY - Odbierz ze sklepu
            Case 1
                fmLogRes.ab("Wczytywanie dokumentów ZK z EDI z katalogu: " & export_xml_ZK & NewLine(1))

                ' Calling the mode handler directly resets the grid and the tables just as a click
                ' would. WczytajXMLFile returns how many files it read; zero means nothing new was
                ' found, and that is logged and treated as success.
                If RB_ZK_IN.Enabled Then
                    RB_ZK_IN.Checked = True
                    RB_ZK_IN_CheckedChanged(RB_ZK_IN, Nothing)

                    If WczytajXMLFile(export_xml_ZK.ToString.Trim, 16, fmLogRes) > 0 Then
                        NoProblem = GenZKGT_Sfera(fmLogRes)
                    Else
                        fmLogRes.ab("Nie znaleziono dokumentów, które nie były wczytane" & NewLine(1))
                        NoProblem = True
                    End If
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje wczytywania dokumentów ZK" & NewLine(1))
                End If


                'TRYB ELEKTRONICZNY - Potw. Przyjecia Zamowienia
            Case 2
                fmLogRes.ab("Generowanie dokumentów Potwierdzenie Zamówienia do EDI, do katalogu: " & export_xml_ZKPotw & NewLine(1))

                ' Outgoing modes share the same steps: switch mode, load the given ids into
                ' DTdokumenty, log what was loaded, then generate the XML files, whose result
                ' decides NoProblem.
                If RB_ZK_POTW_OUT.Enabled Then
                    RB_ZK_POTW_OUT.Checked = True
                    RB_ZK_POTW_OUT_CheckedChanged(RB_ZK_POTW_OUT, Nothing)

                    DodajZKPotwZam_DT(lNVDokId)

                    InfoLogWczytano(fmLogRes, lNVDokId)

                    fmLogRes.ab("Generowanie plików XML:" & NewLine(1))

                    NoProblem = GenZK_ORDERSP_File(fmLogRes)
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje generowania dokumentów Potwierdzeń Zamówien" & NewLine(1))
                End If

                'TRYB ELEKTRONICZNY - Wyslij Faktury sprzedaży - generacja i export
            Case 3
                fmLogRes.ab("Generowanie dokumentów FS do EDI, do katalogu: " & export_xml_FS & NewLine(1))

                If RB_FS_OUT.Enabled Then
                    RB_FS_OUT.Checked = True
                    RB_FS_OUT_CheckedChanged(RB_FS_OUT, Nothing)

                    DodajFSWZ_DT(False, False, lNVDokId)

                    InfoLogWczytano(fmLogRes, lNVDokId)

                    fmLogRes.ab("Generowanie plików XML:" & NewLine(1))

                    NoProblem = GenFS_INVOICE_File(fmLogRes)
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje generowania dokumentów FS" & NewLine(1))
                End If

                'TRYB ELEKTRONICZNY - Korekty FS
            Case 4
                fmLogRes.ab("Generowanie dokumentów KFS do EDI, do katalogu: " & export_xml_FS & NewLine(1))

                If RB_KFS_OUT.Enabled Then
                    RB_KFS_OUT.Checked = True
                    RB_KFS_OUT_CheckedChanged(RB_KFS_OUT, Nothing)

                    DodajKFS_DT(lNVDokId)

                    InfoLogWczytano(fmLogRes, lNVDokId)

                    fmLogRes.ab("Generowanie plików XML:" & NewLine(1))

                    NoProblem = GenKFS_CORINVOICE_File(fmLogRes)
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje generowania dokumentów KFS" & NewLine(1))
                End If


                'TRYB ELEKTRONICZNY - Awizo Dostawy
            Case 5
                fmLogRes.ab("Generowanie dokumentów Awizo Dostawy do EDI, do katalogu: " & export_xml_AW & NewLine(1))

                If RB_AW_Wysylka.Enabled Then
                    RB_AW_Wysylka.Checked = True
                    RB_AW_WYS_CheckedChanged(RB_AW_Wysylka, Nothing)

                    ' The plug-in sends WZ ids (dok_Typ 11) and invoice ids under the same switch.
                    Dim DTwz As New DataTable
                    ' FindAll runs one query per id and keeps an id only when the query succeeds
                    ' and returns a row of dok_Typ 11. The WZ ids and the remaining ids are then
                    ' added in two calls that differ only in the first flag.
                    Dim lWZ = lNVDokId.FindAll(Function(id) Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, True, DTwz, "SELECT dok_Id FROM dbo.dok__Dokument WHERE dok_Typ=11 AND dok_Id=@Id", SqlParams:={New SqlClient.SqlParameter("@Id", id)}) AndAlso DTwz.Rows.Count > 0)
                    If lWZ.Count > 0 Then DodajFSWZ_DT(True, True, lWZ)
                    ' Except also removes duplicates, so a non-WZ id listed twice is added only
                    ' once.
                    If lWZ.Count < lNVDokId.Count Then DodajFSWZ_DT(False, True, lNVDokId.Except(lWZ).ToList())

                    InfoLogWczytano(fmLogRes, lNVDokId)

                    fmLogRes.ab("Generowanie plików XML:" & NewLine(1))

                    NoProblem = GenFSWZ_DESADV_File(fmLogRes)
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje generowania dokumentów Awizo Dostawy" & NewLine(1))
                End If

                'TRYB ELEKTRONICZNY - Ordes Dostaw ZD
            Case 6
                fmLogRes.ab("Generowanie dokumentów ZD do EDI, do katalogu: " & export_xml_ZD & NewLine(1))

                If RB_ZD_OUT.Enabled Then
                    RB_ZD_OUT.Checked = True
                    RB_ZD_OUT_CheckedChanged(RB_ZD_OUT, Nothing)

                    DodajZD_DT(lNVDokId)

                    InfoLogWczytano(fmLogRes, lNVDokId)

                    fmLogRes.ab("Generowanie plików XML:" & NewLine(1))

                    NoProblem = GenZD_ORDER_File(fmLogRes)
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje generowania dokumentów ZD" & NewLine(1))
                End If

                'TRYB ELEKTRONICZNY - Faktury Zakupu
            Case 7
                ' Incoming invoices (FZ) and incoming corrections (KFZ) both read from
                ' export_xml_FZ; they differ in the numeric argument passed to WczytajXMLFile and
                ' in the generator that runs afterwards.
                fmLogRes.ab("Wczytywanie dokumentów FZ z EDI z katalogu: " & export_xml_FZ & NewLine(1))

                If RB_FZ_IN.Enabled Then
                    RB_FZ_IN.Checked = True
                    RB_FZ_IN_CheckedChanged(RB_FZ_IN, Nothing)

                    If WczytajXMLFile(export_xml_FZ.ToString.Trim, 1, fmLogRes) > 0 Then
                        NoProblem = GenFZGT_Sfera(fmLogRes)
                    Else
                        fmLogRes.ab("Nie znaleziono dokumentów, które nie były wczytane" & NewLine(1))
                        NoProblem = True
                    End If
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje wczytywania dokumentów FZ" & NewLine(1))
                End If


                'TRYB ELEKTRONICZNY - Korekty Faktury Zakupu
            Case 8
                fmLogRes.ab("Wczytywanie dokumentów KFZ z EDI z katalogu: " & export_xml_FZ & NewLine(1))

                If RB_KFZ_IN.Enabled Then
                    RB_KFZ_IN.Checked = True
                    RB_KFZ_IN_CheckedChanged(RB_KFZ_IN, Nothing)

                    If WczytajXMLFile(export_xml_FZ.ToString.Trim, 5, fmLogRes) > 0 Then
                        NoProblem = GenKFZGT_Sfera(fmLogRes)
                    Else
                        fmLogRes.ab("Nie znaleziono dokumentów, które nie były wczytane" & NewLine(1))
                        NoProblem = True
                    End If
                Else
                    fmLogRes.ab(NewLine(1) & "Wersja programu nie obsługuje wczytywania dokumentów KFZ" & NewLine(1))
                End If
        End Select

        ' On failure the message tells the user that the normal interface will open, and that
        ' follows from skipping the exit call below.
        If NoProblem = False Then
            fmLogRes.ab(NewLine(1) & NewLine(1) & "Wystąpiły błędy podczas przetwarzania i generowania dokumentów" & NewLine(1) & "Uruchomiony zostanie normalny interfejs programu. Proszę ręcznie dokończyć wysyłkę !!!" & NewLine(1))
        End If

        fmLogRes.ab(NewLine(1))

        ' Shows the log buttons and blocks until the user closes the log, and only then stops the
        ' progress display.
        fmLogRes.LogPrzyciski()
        fmLogRes.CzekajNaZamkniecieLoguPrzyciski()
        fmLogRes.PgStop()

        If (NoProblem) Then
            If Not NieWychodz Then mnu_exit_Click(Nothing, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Decodes an argument such as "TzNV12::-3:x:7" into [12, 7]. The text must start with TzNV,
    ''' the rest is split on colons, and only entries that parse to a positive Integer are kept, in
    ''' order and with duplicates. Any other text gives an empty list.
    ''' </summary>
    Private Function DekodujDokId(sDokId As String) As List(Of Integer)
        Dim NaviNumer As New List(Of Integer)
        Dim NaviTemp As Integer
        Dim i As Integer

        If Strings.Left(sDokId, 4) = "TzNV" Then
            If sDokId.Substring(4).Trim.Length > 0 Then
                Dim tm() As String
                tm = (sDokId.Substring(4).Split(CType(":", Char)))

                For i = 0 To tm.Length - 1
                    NaviTemp = -1
                    If Not String.IsNullOrEmpty(tm(i)) AndAlso IsNumeric(tm(i)) AndAlso Integer.TryParse(tm(i), NaviTemp) AndAlso (NaviTemp > 0) Then
                        NaviNumer.Add(NaviTemp)
                    End If
                Next
            End If
        End If

        Return NaviNumer
    End Function


    ''' <summary>
    ''' Opens the selected row's document through Sfera. The check is made on do_id, but the
    ''' document is loaded by do_id_org.
    ''' </summary>
    Private Sub MenuDaneGrid_F3_Click(sender As Object, e As EventArgs) Handles MenuDaneGrid_F3.Click

        Try
            If (dt2picker) Then
                If DGVdane.SelectedRows.Count = 1 AndAlso Not IsDBNull(DGVdane.SelectedRows.Item(0).Cells("do_id").Value) Then
                    PoDocTmp = OSF.DokManager.WczytajDokument((DGVdane.SelectedRows.Item(0).Cells("do_id_org").Value))

                    ' aktywujoDoc runs on a background thread while this thread polls every 100 ms
                    ' and pumps messages, so the form keeps repainting until that thread stops.
                    ' The document is shared with it through the PoDocTmp field.
                    Dim oThread As New System.Threading.Thread(AddressOf aktywujoDoc)
                    oThread.IsBackground = True
                    oThread.Start()
                    While oThread.ThreadState <> System.Threading.ThreadState.Stopped
                        System.Threading.Thread.Sleep(100)
                        System.Windows.Forms.Application.DoEvents()
                    End While

                    ' The document is closed and its COM reference released both after a normal
                    ' return and in the Catch block, so each path ends with the COM object
                    ' released.
                    If PoDocTmp IsNot Nothing Then
                        PoDocTmp.Zamknij()
                        Marshal.ReleaseComObject(PoDocTmp)
                    End If

                    MeTopMost(Me)
                End If
            End If
        Catch ex As Exception
            MeTopMost(Me)
            blad("Błąd Sfera GT wczytania dokumentu", ex, Nothing, Nothing)
            If PoDocTmp IsNot Nothing Then
                PoDocTmp.Zamknij()
                Marshal.ReleaseComObject(PoDocTmp)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Opens the contractor dialog for the payer/buyer (do_fiid). After the dialog closes, the
    ''' address name of type 1 is read back for that id and written into do_finazwa, because the
    ''' dialog may have changed it. A null id or one that is not positive does nothing.
    ''' </summary>
    Private Sub MenuDaneGrid_F4_Click(sender As Object, e As EventArgs) Handles MenuDaneGrid_F4.Click
        Dim fm As fm_parametry_kh
        Dim dgrow As DataGridViewRow
        Dim sNazwa As String = ""
        Dim sql As Boolean
        Dim IdksNew As Integer = -1

        If dt2picker AndAlso DGVdane.SelectedRows.Count = 1 Then
            If IsDBNull(DGVdane.SelectedRows.Item(0).Cells("do_id").Value) Then Exit Sub

            fm = New fm_parametry_kh With {
                .Text = .Text & " (Płatnik/Kupujący)"
            }

            dgrow = DGVdane.SelectedRows.Item(0)

            If Not IsDBNull(dgrow.Cells("do_fiid").Value) Then IdksNew = CType(dgrow.Cells("do_fiid").Value, Integer)

            If IdksNew > 0 Then
                fm.kh_wybrany(IdksNew)

                fm.ShowDialog(Me)

                fm.Dispose()

                ' sNazwa is written to the cell only when sql_Select_Value reports success;
                ' otherwise the grid keeps its old name, but zrob_kolory still recolours it.
                sql = sql_Select_Value(Myconn.SqlConn, True, sNazwa, "SELECT adr_Nazwa FROM dbo.adr__Ewid WHERE adr_TypAdresu=1 AND adr_IdObiektu=" & IdksNew.ToString, "adr_Nazwa", Nothing, Nothing, 1500)

                If sql Then
                    dgrow.Cells("do_finazwa").Value = sNazwa
                End If

                zrob_kolory()
            End If
        End If
    End Sub


    ''' <summary>
    ''' The common-reason checkbox and the reason text box are usable only while this checkbox is
    ''' enabled and unchecked. Checking it also clears the common reason and the text, so reasons
    ''' from Subiekt are not mixed with a typed reason.
    ''' </summary>
    Private Sub ch_DodKFS_PrzyczKorSubiekt_CheckedChanged(sender As Object, e As EventArgs) Handles ch_DodKFS_PrzyczKorSubiekt.CheckedChanged
        ch_DodKFS_WspolnyPowodKorekty.Enabled = Not ch_DodKFS_PrzyczKorSubiekt.Checked AndAlso
                                                ch_DodKFS_PrzyczKorSubiekt.Enabled
        tx_DodPowodKorekty.Enabled = Not ch_DodKFS_PrzyczKorSubiekt.Checked AndAlso
                                                ch_DodKFS_PrzyczKorSubiekt.Enabled
        lb_DodPowodKorekty.Enabled = Not ch_DodKFS_PrzyczKorSubiekt.Checked AndAlso
                                                ch_DodKFS_PrzyczKorSubiekt.Enabled

        If ch_DodKFS_PrzyczKorSubiekt.Checked Then
            ch_DodKFS_WspolnyPowodKorekty.Checked = False
            tx_DodPowodKorekty.Text = ""
            tx_DodPowodKorekty.ReadOnly = True
        Else
            ' When unchecked, the text box is read-only exactly when this checkbox is disabled.
            tx_DodPowodKorekty.ReadOnly = Not ch_DodKFS_PrzyczKorSubiekt.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Both Awizo handlers build the same captions from RB_Awizo_FS alone, for example "&amp;Dodaj
    ''' FS do Awizo" when FS is chosen and "&amp;Dodaj WZ do Awizo" otherwise.
    ''' </summary>
    Private Sub RB_Awizo_FS_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Awizo_FS.Click
        bt_dodaj.Text = "&Dodaj " & If(RB_Awizo_FS.Checked, "FS", "WZ") & " do Awizo"
        bt_usun.Text = "&Usuń " & If(RB_Awizo_FS.Checked, "FS", "WZ") & " do Awizo"
    End Sub

    Private Sub RB_Awizo_WZ_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Awizo_WZ.Click
        bt_dodaj.Text = "&Dodaj " & If(RB_Awizo_FS.Checked, "FS", "WZ") & " do Awizo"
        bt_usun.Text = "&Usuń " & If(RB_Awizo_FS.Checked, "FS", "WZ") & " do Awizo"
    End Sub

    ''' <summary>
    ''' Opens the contractor dialog for the receiver (do_fiidodb). Unlike the payer handler, it does
    ''' not refresh any name in the grid and only recolours the rows afterwards.
    ''' </summary>
    Private Sub MenuDaneGrid_F5_Click(sender As Object, e As EventArgs) Handles MenuDaneGrid_F5.Click
        Dim fm As fm_parametry_kh
        Dim dgrow As DataGridViewRow
        Dim IdksNew As Integer = -1

        If dt2picker AndAlso DGVdane.SelectedRows.Count = 1 Then
            If IsDBNull(DGVdane.SelectedRows.Item(0).Cells("do_id").Value) Then Exit Sub

            fm = New fm_parametry_kh With {
                .Text = .Text & " (Odbiorca)"
            }

            dgrow = DGVdane.SelectedRows.Item(0)

            If Not IsDBNull(dgrow.Cells("do_fiidodb").Value) Then IdksNew = CType(dgrow.Cells("do_fiidodb").Value, Integer)

            If IdksNew > 0 Then
                fm.kh_wybrany(IdksNew)

                fm.ShowDialog(Me)

                fm.Dispose()

                zrob_kolory()
            End If
        End If

    End Sub

End Class
