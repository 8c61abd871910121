' Builds the in-memory tables that hold documents, their line items and VAT summaries, and runs
' the startup sequence that picks a database, checks the licence, logs the user in, starts the
' GT_SferaGT session (OSF) and prepares three configuration records. WyborBazy drives the whole
' flow. Once the connection and OSF are ready, it normalises stored configuration values, creates
' a helper table, loads dictionaries and only then calls ustaw_bazy to reset the table schemas.
' Most failures end the process with End rather than returning, so a caller sees False only for
' SQL setup, licence or login failures. Both close handlers release OSF when it exists and
' otherwise close the plain SQL connection, which keeps one shutdown path.
Imports fenrerex.Wspolne_RALSAZA
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the schemas of the three shared DataTables from scratch, so the method can run
    ''' again after a database change. Columns must be cleared first, because adding a column whose
    ''' name already exists in the table throws. The order of the Add calls fixes each column's
    ''' ordinal, so any code that reads these tables by index depends on this sequence.
    ''' </summary>
    Private Sub ustaw_bazy()

        DTdokumenty.Clear()
        DTdokumenty.Rows.Clear()
        DTdokumenty.Columns.Clear()

        ' Each column is typed, so values later stored in a row are converted to that type by the
        ' DataTable, and a value that cannot be converted raises an error at assignment.
        DTdokumenty.Columns.Add("do_id", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_id_org", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_fiid", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_fikod", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_finazwa", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_fiadres", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_fikodpo", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_fimiasto", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_fiNIP", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_FormaPl", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_TerminPl", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_DataWyst", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_DataWystZM", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_DataWystKoryg", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_TerminReal", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_NrOryg", Type.GetType("System.String"))

        DTdokumenty.Columns.Add("do_NrZam", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_NrZamWym", Type.GetType("System.Boolean"))

        DTdokumenty.Columns.Add("do_NrKoryg", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_Duplikat", Type.GetType("System.Boolean"))
        DTdokumenty.Columns.Add("do_DataDuplikat", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_WartNetto", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_WartVAT", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_WartBrutto", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_lpoz", Type.GetType("System.Int16"))
        DTdokumenty.Columns.Add("do_Uwagi", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_fiidodb", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_DokZwrotData", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_DokZwrotNr", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_PowodZwrotu", Type.GetType("System.String"))

        DTdokumenty.Columns.Add("do_NumerWZ", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_Waluta", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_DataDostawy", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_KFSPowodKorektySubiekt", Type.GetType("System.Boolean"))
        DTdokumenty.Columns.Add("do_KFSWspolnyPowod", Type.GetType("System.Boolean"))
        DTdokumenty.Columns.Add("do_GLNBuyer", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_GLNBHQ", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_GLNInv", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_GLNInvNIP", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_GLNDP", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_NrZamDokId", Type.GetType("System.Int32"))

        DTdokumenty.Columns.Add("do_DokTyp", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_DokPodTyp", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_WersjaECOD", Type.GetType("System.Int32"))

        DTdokumenty.Columns.Add("do_DataWZ", Type.GetType("System.DateTime"))
        DTdokumenty.Columns.Add("do_NumerAWDnia", Type.GetType("System.Int32"))
        DTdokumenty.Columns.Add("do_CodeByBuyer", Type.GetType("System.String"))
        DTdokumenty.Columns.Add("do_MPP", Type.GetType("System.Boolean"))
        ' Beside the base totals, the P and A column pairs hold two further net/gross value sets
        ' for the whole document.
        DTdokumenty.Columns.Add("do_PWartNetto", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_PWartBrutto", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_AWartNetto", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_AWartBrutto", Type.GetType("System.Decimal"))
        DTdokumenty.Columns.Add("do_MagId", Type.GetType("System.Int32"))

        ' Line-item table. Its rows are emptied before the columns are removed, as for the
        ' document table.
        DTpozycje.Rows.Clear()
        DTpozycje.Columns.Clear()

        ' The trailing '0 marks ob_doid as ordinal 0, the first column of the table.
        DTpozycje.Columns.Add("ob_doid", Type.GetType("System.Int32")) '0
        DTpozycje.Columns.Add("ob_twid", Type.GetType("System.Int32"))
        DTpozycje.Columns.Add("ob_twkod", Type.GetType("System.String"))
        DTpozycje.Columns.Add("ob_twtyp", Type.GetType("System.Int16"))
        DTpozycje.Columns.Add("ob_twnazwa", Type.GetType("System.String"))
        DTpozycje.Columns.Add("ob_twjm", Type.GetType("System.String"))
        DTpozycje.Columns.Add("ob_il", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_stvat", Type.GetType("System.Int16"))
        DTpozycje.Columns.Add("ob_CNetto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_CBrutto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_Rabat", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_WNetto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_WVAT", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_WBrutto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_Lp", Type.GetType("System.Int16"))
        DTpozycje.Columns.Add("ob_LpZK", Type.GetType("System.Int16"))
        DTpozycje.Columns.Add("ob_twJMzk", Type.GetType("System.String"))
        DTpozycje.Columns.Add("ob_Serial", Type.GetType("System.String"))
        ' The ob_P* and ob_C* groups repeat the quantity, net price and VAT-rate fields, giving
        ' each line two extra value sets beside the base one. DTsVat below follows the same
        ' base/P/C pattern.
        DTpozycje.Columns.Add("ob_Pil", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_PCNetto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_Pstvat", Type.GetType("System.Int16"))
        DTpozycje.Columns.Add("ob_Cil", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_CCNetto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_CWNetto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_CWBrutto", Type.GetType("System.Decimal"))
        DTpozycje.Columns.Add("ob_CReason", Type.GetType("System.String"))

        DTsVat.Clear()
        DTsVat.Rows.Clear()
        DTsVat.Columns.Clear()
        ' VAT summary table, one row per rate. vt_stvat is Decimal while ob_stvat is Int16, so
        ' moving a rate between the two tables needs a conversion.
        DTsVat.Columns.Add("vt_doid", Type.GetType("System.Int32"))
        DTsVat.Columns.Add("vt_stvat", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_Netto", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_VAT", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_Brutto", Type.GetType("System.Decimal"))

        DTsVat.Columns.Add("vt_Pstvat", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_PNetto", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_PVAT", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_PBrutto", Type.GetType("System.Decimal"))

        DTsVat.Columns.Add("vt_CNetto", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_CVAT", Type.GetType("System.Decimal"))
        DTsVat.Columns.Add("vt_CBrutto", Type.GetType("System.Decimal"))

    End Sub

    ''' <summary>
    ''' Exit button. It asks for confirmation only while lb_GenEPP is shown, then releases the
    ''' session and ends the whole process, not just the form.
    ''' </summary>
    Private Sub bt_end_Click(sender As Object, e As EventArgs) Handles bt_end.Click
        ' lb_GenEPP being visible is the marker for data that has not been generated yet, which is
        ' what the prompt warns about. Answering No leaves the program running.
        If Me.lb_GenEPP.Visible = True Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz wyjść ?", MsgBoxStyle.YesNo, Reg_Proj) = vbNo Then
                Exit Sub
            End If
        End If
        ' OSF is only assigned once WyborBazy reaches the GT_SferaGT start. Before that only the
        ' SQL connection is open, so ZamknijSQL closes it directly.
        If OSF IsNot Nothing Then
            OSF.ZamknijSfera()
        Else
            ZamknijSQL(Myconn.SqlConn)
        End If
        ' Lets pending window messages run before End stops the process immediately.
        Application.DoEvents()
        End
    End Sub


    ''' <summary>
    ''' Repeats the release done by bt_end_Click, without the prompt, for when the form is closed by
    ''' other means.
    ''' </summary>
    Private Sub Form1_Close(sender As Object, e As EventArgs) Handles Me.FormClosed

        If OSF IsNot Nothing Then
            OSF.ZamknijSfera()
        Else
            ZamknijSQL(Myconn.SqlConn)
        End If
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Selects and opens a database and prepares everything the main form needs. With ZmianaBazy
    ''' True, the connection dialog and the login form are always shown. Returns False only after
    ''' SQL setup, licence or login failure. Every other failure terminates the process, so reaching
    ''' the final line always returns True.
    ''' </summary>
    Private Function WyborBazy(ByVal ZmianaBazy As Boolean) As Boolean
        Dim woConn As fm_konfiguracja_bazy
        Dim i As Boolean
        Dim wykInitConfig As Boolean
        Dim fmLogin As Wspolne_RALSAZA.GT_Login

        woConn = New fm_konfiguracja_bazy
        TwPolaWlasne = WzTwPolaWlasne
        KhPolaWlasne = WzKhPolaWlasne

        ' If the connection form cannot initialise, there is nothing to connect with, so the
        ' program ends here.
        If Not woConn.Init(Me, fm_konfiguracja_bazy.RodzajUzyciaEnum.ProgramGT, Reg_Proj, Reg_Proj_XML, fm_konfiguracja_bazy.RodzajBazLoginEnum.BazaGT) Then
            Application.DoEvents()
            End 'konec programu
        End If

        ' A fresh connection structure on every call, so user and warehouse data from an earlier
        ' database are not carried over.
        Myconn = New StructBazaSQL_NonCOM
        ' When changing the database, the warehouse combo is shut down first, because its data
        ' belongs to the old connection.
        If ZmianaBazy = True Then
            cmbM_Magazyn.Zakoncz()
            woConn.ShowDialog()
        Else
            ' Without com_dll, the dialog opens only if no database name is preset. In the com_dll
            ' branch the user id, name, password and warehouse come from woConn, so the login step
            ' further down can be skipped when that user id is positive.
            If Not woConn.com_dll Then
                ComRun = False
                If String.IsNullOrEmpty(woConn.SQLWybranaBaza) Then woConn.ShowDialog()
            Else
                'połączenie pod modułem zawierającym serwer - uaktualnienie nowej nazwy bazy
                Myconn.GTUserId = woConn.com_GTUserID
                Myconn.GTUserNazwiskoImie = woConn.com_GTUserNazwiskoImie
                GT_Login.UstawGTUserHaslo(woConn.com_GTUserPasswd, Myconn)
                Myconn.GTMagazynId = woConn.com_GTMagId
                ComRun = True
            End If
        End If

        ' fmResult reflects either the dialog choice or the preset database. When it is False, the
        ' else branch at the bottom ends the program.
        If woConn.fmResult Then
            'wybrano bazę
            woConn.UstawSQLDaneBaza(Myconn)
            woConn.Dispose()

            If UstawSQL(Myconn, Reg_Proj, Me) = False Then
                ZamknijSQL(Myconn.SqlConn)
                Return False
            Else

                ' On a licence failure the connection is closed. If the licence was just updated
                ' and needs a restart, the process ends; otherwise the caller gets False.
                If LicInfo.ReadLicenseDB(Myconn.SqlConn, False, "", False) = False Then
                    ZamknijSQL(Myconn.SqlConn)
                    If LicInfo.LicencjaZaktualizowanaWymaganyRestart Then
                        Application.DoEvents()
                        End
                    Else
                        Return False
                    End If
                End If

                ' The login form is needed when no user id came in through com_dll, or whenever
                ' the database is changed. A negative fmLogin.fmResult means no user was chosen.
                If Myconn.GTUserId <= 0 Or ZmianaBazy Then
                    fmLogin = New GT_Login
                    If fmLogin.Init(Myconn.SqlConn, Reg_Proj_XML, False, -1) = False Then
                        ZamknijSQL(Myconn.SqlConn)
                        Return False
                    End If
                    fmLogin.ShowDialog(Me)
                    If fmLogin.fmResult >= 0 Then
                        fmLogin.UstawUzytkownikGT(Myconn)
                    Else
                        ZamknijSQL(Myconn.SqlConn)
                        Return False
                    End If
                End If

                ' Starting the session is mandatory: on failure, an error is shown, the partly
                ' started session is closed and the program ends.
                OSF = New GT_SferaGT
                If OSF.SferaStart(Myconn, InsERT.ProduktEnum.gtaProduktSubiekt, Me, True, True) = False Then
                    Wspolne_RALSAZA.MeTopMost(Me)
                    Wspolne_RALSAZA.blad("Błąd Sfery uruchomienia Insert GT")
                    OSF.ZamknijSfera()
                    Application.DoEvents()
                    End
                End If

                ' The warehouse from the running session overrides any warehouse copied earlier
                ' from woConn.
                Myconn.GTMagazynId = OSF.MagazynId

                check_program_version()

                OSF.SetActiveWindowsSfera(False)

                ' Three configuration records, numbered 1 to 3, for this ProgramNumer.
                ' wykInitConfig is read before any defaults are written, and later decides whether
                ' the configuration dialog opens automatically.
                konf = New Wspolne_RALSAZA.Konfiguracja_RALSAZA(Myconn.SqlConn, 1, ProgramNumer)
                konf2 = New Wspolne_RALSAZA.Konfiguracja_RALSAZA(Myconn.SqlConn, 2, ProgramNumer)
                konf3 = New Wspolne_RALSAZA.Konfiguracja_RALSAZA(Myconn.SqlConn, 3, ProgramNumer)

                wykInitConfig = konf.ConfigurationExists

                ' A record that came back with default data is seeded with fixed starting values
                ' and saved at once, before the range checks below read it.
                If konf3.DefaultData Then
                    konf3.VInt1 = 0
                    konf3.VInt2 = 0
                    konf3.VInt3 = 0
                    konf3.VInt4 = -1
                    konf3.VInt8 = -1
                    konf3.VInt9 = -1
                    konf3.VInt10 = -1
                    konf3.VBool6 = False
                    konf3.VBool7 = False
                    konf3.WriteConfig()
                End If

                If konf2.DefaultData Then
                    konf2.VInt1 = 0
                    konf2.VInt2 = -1
                    konf2.VInt3 = 0
                    konf2.VInt4 = -1
                    konf2.VInt5 = -1
                    konf2.VInt6 = -1
                    konf2.VInt7 = -1
                    konf2.VInt8 = -1
                    konf2.VInt9 = -1
                    konf2.VInt10 = -1

                    konf2.VBool1 = False
                    konf2.VBool2 = True
                    konf2.VBool3 = False
                    konf2.VBool4 = False
                    konf2.VBool5 = False
                    konf2.VBool6 = False

                    konf2.VMoney1 = 1
                    konf2.VMoney2 = 0
                    konf2.VMoney3 = 2

                    konf2.VStr1 = ""
                    konf2.WriteConfig()
                End If

                ' First run: konf gets starting values, NowaKonfiguracja is raised and the custom
                ' fields are created.
                If wykInitConfig = False Then  'jeżeli konfiguracja nie istniała, to ustawiam przyjazne wartości domyślne
                    konf.VInt1 = 0
                    konf.VInt2 = 0
                    konf.VInt3 = 0
                    konf.VInt4 = 0
                    konf.VInt5 = 1
                    konf.VInt6 = 2
                    konf.VInt7 = 8
                    konf.VInt8 = 8
                    konf.VInt9 = -1
                    konf.VInt10 = 1

                    konf.VBool1 = False
                    konf.VBool2 = True
                    konf.VBool3 = False
                    konf.VBool4 = False
                    konf.VBool5 = False
                    konf.VBool6 = False
                    konf.VBool7 = False
                    konf.VBool8 = False
                    konf.VBool9 = False

                    konf.VStr2 = ""
                    konf.VStr3 = ""
                    konf.VStr4 = ""
                    konf.VStr5 = "5261037737, 5261037737"
                    konf.VMoney4 = 0
                    konf.VMoney5 = 0

                    NowaKonfiguracja = True
                    konf.WriteConfig()

                    ZalozPolaWlasne(True)
                End If

                ' konf2.VMoney4 is the version mark shown in the message further down. A negative
                ' value is replaced by 338, the mark this code writes.
                If konf2.VMoney4 < 0 Then
                    konf2.VMoney4 = 338
                    konf2.WriteConfig()
                End If

                ' The next blocks clamp konf3 values into range. VInt1 to VInt3 are raised to 0
                ' and VInt4 to -1, and each change is saved immediately.
                If konf3.VInt1 < 0 Then
                    konf3.VInt1 = 0
                    konf3.WriteConfig()
                End If

                If konf3.VInt2 < 0 Then
                    konf3.VInt2 = 0
                    konf3.WriteConfig()
                End If

                If konf3.VInt3 < 0 Then
                    konf3.VInt3 = 0
                    konf3.WriteConfig()
                End If

                ' VInt2 may stay positive only when the connection's Navireo flag is set;
                ' otherwise it is reset to 0.
                If konf3.VInt2 > 0 And Myconn.Navireo = False Then
                    konf3.VInt2 = 0
                    konf3.WriteConfig()
                End If

                If konf3.VInt4 < -1 Then
                    konf3.VInt4 = -1
                    konf3.WriteConfig()
                End If


                ' A stored mark below 338 makes the user confirm the upgrade. Declining closes the
                ' connection and ends. Example: a stored 320 is below 330, so konf2.VBool8 is
                ' moved into konf3.VInt1 (True gives 1) and cleared before the mark becomes 338. A
                ' stored 335 skips that move and is just raised to 338.
                If konf2.VMoney4 < 338 Then
                    If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono nowszą wersję programu. Wymagana jest aktualizacja programu na wszystkich stanowiskach. Czy kontynuować ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                        If konf2.VMoney4 < 330 Then
                            konf3.VInt1 = If(konf2.VBool8 = True, 1, 0)
                            konf2.VBool8 = False
                        End If
                        konf2.VMoney4 = 338
                        konf2.WriteConfig()
                    Else
                        Myconn.SqlConn.Close()
                        Application.DoEvents()
                        End
                    End If
                End If

                ' A stored mark above 338 always ends the program after the prompt, whatever the
                ' answer. An automatic update is offered only when update info exists and its
                ' version is at least the stored mark. Example: stored 340 with NewProgramVersion
                ' 340 offers the download; 339 would offer the web page instead.
                If konf2.VMoney4 > 338 Then
                    Dim Automatyczna As Boolean = False
                    If NowaWersja.UpdateInfoVersion = True AndAlso NowaWersja.NewProgramVersion >= konf2.VMoney4 Then Automatyczna = True

                    If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono starszą wersję programu, niż ostatnio uruchamiana na innych stanowiskach (wersja: " & konf2.VMoney4.ToString("##0") & ")." & Wspolne_RALSAZA.NewLine & "Proszę dokonać aktualizacji programu. " & Wspolne_RALSAZA.NewLine & If(Automatyczna = True, "Czy dokonać automatycznej aktualizacji ?", "Czy otworzyć stronę WWW do pobrania najnowsze wersji programu ?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                        If Automatyczna = True Then
                            If NowaWersja.DownloadUpdateFiles("", "", PGbar) = True Then
                                If Not NowaWersja.UpdateMainProgram("") Then Wspolne_RALSAZA.blad("Błąd aktualizacji programu")
                            Else
                                Wspolne_RALSAZA.blad("Błąd pobrania nowej wersji programu")
                            End If
                        Else
                            System.Diagnostics.Process.Start("https://www.producent.example/ecod-gt-dla-insert-gt/")
                        End If
                    End If

                    Myconn.SqlConn.Close()
                    Application.DoEvents()
                    End
                End If

                ' The same clamping for konf2 money values: VMoney3 falls back to 2 and, below,
                ' VMoney1 and VMoney2 to 0.
                If konf2.VMoney3 < 0 Then
                    konf2.VMoney3 = 2
                    konf2.WriteConfig()
                End If

                If wykInitConfig = False And NowaKonfiguracja = False Then 'jeżeli konfiguracja nie istniała, to wczytuję z pliku XML
                    If fm_konfiguracja.konwersja_konfiguracji_xml_paramgt() = False Then
                        NowaKonfiguracja = True 'Wymusić nową konfigurację
                        Wspolne_RALSAZA.blad("Konwersja konfiguracji ze starego formatu na nowy się nie udała. Należy skonfigurować program ponownie")
                    Else
                        NowaKonfiguracja = False
                        wykInitConfig = True
                    End If
                End If

                If konf2.VMoney1 < 0 Then
                    konf2.VMoney1 = 0
                    konf2.WriteConfig()
                End If

                If konf2.VMoney2 < 0 Then
                    konf2.VMoney2 = 0
                    konf2.WriteConfig()
                End If

                ' A negative konf.VInt10 is derived from VBool2: True gives 1, False gives 0.
                If konf.VInt10 < 0 Then
                    If konf.VBool2 = True Then
                        konf.VInt10 = 1
                    Else
                        konf.VInt10 = 0
                    End If
                    konf.WriteConfig()
                End If

                ' The log helper must create its tables; without them the program closes the
                ' session and ends.
                LogZKFS = New GTLogDB(Myconn.SqlConn, ProgramNumer, "ralsaza_LogEcodZKFS")
                If LogZKFS.LogInited = False Then
                    Wspolne_RALSAZA.blad("Nie udało się utworzyć tabel logu danych dokumentów ZK/FS")
                    Application.DoEvents()
                    OSF.ZamknijSfera()
                    Application.DoEvents()
                    End
                End If

                ' A failed session registration is not fatal: the user may carry on, and the
                ' message warns that some calculations may be off.
                If SetInsertGT_pd_Sesja(Myconn.GTUserId, Wspolne_RALSAZA.pdSesjaApplicationId.Subiekt, Myconn.SqlConn) = False Then
                    If MsgBox("Nie udało się poprawnie sesji połączeniowej z Subiektem GT. Niektóre obliczenia mogą nie być poprawne. Kontynuować ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.No Then
                        End
                    End If
                End If

                Dim komenda As String

                ' T-SQL batch guarded by a sysobjects lookup. The table is created and rows 0 to 2
                ' are seeded only when the table is missing, so rerunning this on every start adds
                ' nothing.
                komenda = "If Not exists (Select * from sysobjects where id = object_id('[dbo].[ralsaza_ECODVer]') and xtype = 'U') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & "BEGIN " & Wspolne_RALSAZA.NewLine
                komenda = komenda & vbTab & "CREATE TABLE [dbo].[ralsaza_ECODVer] ([ecg_Id] [int] NOT NULL , [ecg_Wersja] [varchar] (100) COLLATE Polish_CI_AS NOT NULL) ON [PRIMARY] " & Wspolne_RALSAZA.NewLine
                komenda = komenda & vbTab & "INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (0,'EDIXML Wersja dla branży branży elektro-technicznej (Stara)') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & vbTab & "INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (1,'EDIXML Wersja standardowa') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & vbTab & "INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (2,'EDIXML Wersja dla branży branży elektro-technicznej (Nowa wersja 7.4 lub nowsza)') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & "END" & Wspolne_RALSAZA.NewLine
                i = Wspolne_RALSAZA.sql_Exec(Myconn.SqlConn, True, komenda, "Błąd tworzenia/sprawdzania tabeli wersji plików EDI/ECOD")
                ' The later inserts are appended to the same string, so the second sql_Exec reruns
                ' the guarded block as well. Each appended insert checks its own ecg_id first,
                ' which keeps ids 3 to 6 unique across starts.
                komenda = komenda & "if not exists (SELECT * FROM dbo.ralsaza_ECODVer WHERE ecg_id=3) INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (3,'EDIXML Wersja standardowa dla Sollemex (dostawca Comarch ECOD)') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & "if not exists (SELECT * FROM dbo.ralsaza_ECODVer WHERE ecg_id=4) INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (4,'EDIXML Wersja standardowa dla Sollemex (dostawca EDISON)') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & "if not exists (SELECT * FROM dbo.ralsaza_ECODVer WHERE ecg_id=5) INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (5,'EANCOM97/EDIFACT D.96A') " & Wspolne_RALSAZA.NewLine
                komenda = komenda & "if not exists (SELECT * FROM dbo.ralsaza_ECODVer WHERE ecg_id=6) INSERT INTO  [dbo].[ralsaza_ECODVer] (ecg_id,ecg_Wersja) VALUES (6,'KC Firma (tylko FS)') " & Wspolne_RALSAZA.NewLine

                i = Wspolne_RALSAZA.sql_Exec(Myconn.SqlConn, i, komenda, "Błąd dodawania nowych wersji plików EDI/ECOD")

                ' i carries success through the SQL steps, so dictionaries are loaded only when
                ' both batches succeeded.
                If i Then i = Me.load_initial_data(0) 'wczytanie słowników


                ' XML configuration is loaded whether or not i is True, and its failure ends the
                ' program before i is checked.
                If fm_konfiguracja.Load_Initial_XML_Config() = False Then
                    Application.DoEvents()
                    OSF.ZamknijSfera()
                    Application.DoEvents()
                    End
                End If
                If i = False Then
                    Application.DoEvents()
                    OSF.ZamknijSfera()
                    Application.DoEvents()
                    End
                Else
                    lb_status.Text = "Zalogowano: " & Myconn.GTUserNazwiskoImie
                    ' The table schemas are rebuilt only after the dictionaries are loaded. The
                    ' order-intake option is then selected and its view set up.
                    ustaw_bazy()

                    RB_ZK_IN.Checked = True
                    ustaw_dane_zamowienie()
                End If

                ' If the NIP check against okNip fails, demo mode starts with Liczba_Stanowisk
                ' 1003. The second check, against a fixed value, also shows the demo label and
                ' sets WersjaUprawenien to 999.
                If Not Wspolne_RALSAZA.SprawdzNip(Myconn.SqlConn, okNip) Then 'ustawienie podstawy dla wersji demo
                    Liczba_Stanowisk = 1003
                    Demo = True
                End If
                If Not Demo Then
                    'wersja testowa
                    If Wspolne_RALSAZA.SprawdzNip(Myconn.SqlConn, "111-11-11-111") Then
                        lb_werDemo.Visible = True
                        WersjaUprawenien = 999
                        Liczba_Stanowisk = 1003
                        Demo = True
                    End If
                End If

                ' A failed timed-demo check closes the session and ends the program.
                If Konfiguracja_RALSAZA.SprawdzWersjaDemoCzasowa(ProgramNumer, Demo, WersjaDoPisania, WersjaUprawenien, Myconn.SqlConn, Reg_Proj, DemoData, Licencja_Numer, lb_werDemo, okNip) = False Then
                    OSF.ZamknijSfera()
                    Application.DoEvents()
                    End 'konec programu
                End If

            End If
        Else
            'niewybrano bazy
            Application.DoEvents()
            End 'konec programu
        End If

        ' Only the two low bits choose the modules: 0 or 1 gives FS/KFS only, 2 gives FZ/KFZ only,
        ' 3 gives both. Example: demo sets 1003, which is &H3EB, and &H3EB And &H3 = 3, so both
        ' sets are enabled.
        Select Case Liczba_Stanowisk And &H3
            Case &H0, &H1
                WersjaFZ_KFZ = False
                WersjaFS_KFS = True
            Case &H2
                WersjaFZ_KFZ = True
                WersjaFS_KFS = False
            Case &H3
                WersjaFZ_KFZ = True
                WersjaFS_KFS = True
            Case Else
                WersjaFZ_KFZ = False
                WersjaFS_KFS = False
        End Select


        If WersjaFZ_KFZ Then
            RB_ZD_OUT.Visible = True
            RB_FZ_IN.Visible = True
            RB_KFZ_IN.Visible = True
        Else
            RB_ZD_OUT.Visible = False
            RB_FZ_IN.Visible = False
            RB_KFZ_IN.Visible = False
        End If

        ' The Awizo options are hidden whatever the modules, with RB_Awizo_FS checked so a choice
        ' is always set.
        RB_Awizo_FS.Visible = False
        RB_Awizo_FS.Checked = True
        RB_Awizo_WZ.Visible = False
        Me.lb_Awizo_NaPodstawie.Visible = False

        If WersjaFS_KFS Then
            RB_AW_Wysylka.Visible = True
            RB_FS_OUT.Visible = True
            RB_KFS_OUT.Visible = True
            RB_ZK_IN.Visible = True
            RB_ZK_POTW_OUT.Visible = True
        Else
            RB_AW_Wysylka.Visible = False
            RB_FS_OUT.Visible = False
            RB_KFS_OUT.Visible = False
            RB_ZK_IN.Visible = False
            RB_ZK_POTW_OUT.Visible = False

            ' With the FS/KFS buttons hidden, RB_FZ_IN becomes the selection and its handler is
            ' called directly, so the form is set up for it without waiting for an event.
            If RB_FZ_IN.Visible = True Then
                RB_FZ_IN.Checked = True
                RB_FZ_IN_CheckedChanged(RB_ZK_IN, Nothing)
            End If
        End If

        ' When no configuration existed at start, the configuration dialog opens straight away.
        If wykInitConfig = False Then mnu_konfiguracja_Click(Nothing, Nothing)

        Call LSkasujPlikiXML.Clear()

        ' Only True can reach this line, since a False i ended the program above.
        Return i
    End Function

End Class
