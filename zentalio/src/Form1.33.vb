' Partial Form1 code that switches the working mode between document kinds (outgoing invoices,
' their corrections, ZD, dispatch advice, incoming invoices and incoming corrections) and handles
' in-grid date editing, missing-data highlighting and a few menu actions. Each mode handler
' follows the same order: ask for confirmation while lb_GenEPP is visible, uncheck every radio
' button beside the clicked one, check its own button, call the matching ustaw_dane_* setup, clear
' the shared tables DTdokumenty, DTpozycje and DTsVat, and relabel the buttons. Date cells are
' edited through three floating pickers (dt1, dt2, dt3) that CellClick places over a cell and
' whose ValueChanged handlers write the value back. That editing only works while dt2picker is
' True.
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports fenrerex.Wspolne_RALSAZA
Imports zentalio.FXL_ecod

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Switches to outgoing invoice mode. When the user declines the prompt, the method exits
    ''' before anything is changed, so the tables keep their rows.
    ''' </summary>
    Private Sub RB_FS_OUT_CheckedChanged(sender As Object, e As EventArgs) Handles RB_FS_OUT.Click
        Dim rb As RadioButton = sender
        If lb_GenEPP.Visible Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", vbYesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        ' Unchecks every radio button in the same container, then checks only this mode's button,
        ' so exactly one mode stays selected.
        For Each ctl As Control In rb.Parent.Controls
            If TypeOf ctl Is RadioButton Then
                CType(ctl, RadioButton).Checked = False
            End If
        Next
        RB_FS_OUT.Checked = True
        ustaw_dane_faktury()
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = DaneGridMenuStrip1
        lb_GenEPP.Visible = False
        ' Resets and hides the progress bar so no progress from the previous mode stays on screen.
        PGbar.Value = 0
        PGbar.Visible = False
        bt_DodajZbiorczo.Visible = False
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        lb_Awizo_NaPodstawie.Visible = False
        bt_dodaj.Text = "&Dodaj Fakturę"
        bt_usun.Text = "&Usuń Fakturę"
        bt_generuj.Text = "&Generuj XML"
    End Sub

    ''' <summary>
    ''' Switches to dispatch advice mode, which shows the FS/WZ source choice. The button captions
    ''' follow the current choice: with RB_Awizo_FS checked, bt_dodaj reads "&amp;Dodaj FS do
    ''' Awizo", otherwise "&amp;Dodaj WZ do Awizo".
    ''' </summary>
    Private Sub RB_AW_WYS_CheckedChanged(sender As Object, e As EventArgs) Handles RB_AW_Wysylka.Click
        Dim rb As RadioButton = sender
        If lb_GenEPP.Visible Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", vbYesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        For Each ctl As Control In rb.Parent.Controls
            If TypeOf ctl Is RadioButton Then
                CType(ctl, RadioButton).Checked = False
            End If
        Next
        RB_AW_Wysylka.Checked = True
        ustaw_dane_faktury()
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = DaneGridMenuStrip1
        lb_GenEPP.Visible = False
        PGbar.Value = 0
        PGbar.Visible = False
        RB_Awizo_FS.Visible = True
        RB_Awizo_WZ.Visible = True
        bt_DodajZbiorczo.Visible = False
        lb_Awizo_NaPodstawie.Visible = True
        bt_dodaj.Text = "&Dodaj " & If(RB_Awizo_FS.Checked, "FS", "WZ") & " do Awizo"
        bt_usun.Text = "&Usuń " & If(RB_Awizo_FS.Checked, "FS", "WZ") & " do Awizo"
        bt_generuj.Text = "&Generuj XML"

    End Sub

    ''' <summary>
    ''' Reloads the configuration by calling load_initial_data with 0.
    ''' </summary>
    Private Sub lk_OdswiezKonfigurcja_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_OdswiezKonfigurcja.LinkClicked

        load_initial_data(0)
    End Sub

    ''' <summary>
    ''' Bulk import for the incoming modes. It needs both GLN codes to be set, and it stops with a
    ''' licence message when SprawdzNip returns True for the fixed list passed to it.
    ''' </summary>
    Private Sub bt_DodajZbiorczo_Click(sender As Object, e As EventArgs) Handles bt_DodajZbiorczo.Click
        Dim MenuSource As New List(Of Integer)
        If Not ILNustawione Then
            MsgBox("Program ECOD GT nie jest prawidłowo ustawiony - Kody GLN Nabywcy i Sprzedawcy", MsgBoxStyle.Critical, Reg_Proj)
            Exit Sub
        End If
        If SprawdzNip(Myconn.SqlConn, "0000000000,1111111111", False, Nothing) Then
            blad("Prosze wykupić dodatkową licencję na wspomaganie automatycznych zadań", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        ' Maps the checked mode to a document type code: ZK_IN gives 1, FZ_IN gives 7 and KFZ_IN
        ' gives 8. Any other mode leaves -1, and the method then does nothing. For example, with
        ' RB_FZ_IN checked, IntegracjaNavireo is called with 7 and an empty MenuSource list.
        NaviTypDokAuto = -1
        If RB_ZK_IN.Checked Then NaviTypDokAuto = 1
        If RB_FZ_IN.Checked Then NaviTypDokAuto = 7
        If RB_KFZ_IN.Checked Then NaviTypDokAuto = 8
        If NaviTypDokAuto > 0 Then
            Dim LogNav As New LogResult
            LogNav.PgStart(True, True, Me, False, True)
            IntegracjaNavireo(NaviTypDokAuto, MenuSource, LogNav, True)
            ' Runs only after IntegracjaNavireo returns, once the log window started by PgStart
            ' has been used for the run.
            OSF.SetActiveWindowsSfera(False, Me)

            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Applies the warehouse picked in cmbM_Magazyn. A False result is reported with OSF's last
    ''' error text, and thrown exceptions are reported separately.
    ''' </summary>
    Private Sub cmbM_magazyn_MagazynChanged()
        Try
            If Not OSF.UstawMagazyn(cmbM_Magazyn.MagazynId) Then blad("Bład zmiany magazynu: " & OSF.OstatniKomunikatBledu, Nothing, Nothing, Nothing)
        Catch ex As Exception
            blad("Błąd zmiany magazynu.", ex, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Switches to outgoing correction mode. It is refused when konf.VInt10 is 0, and that check
    ''' comes before the confirmation prompt, so a refused switch changes nothing.
    ''' </summary>
    Private Sub RB_KFS_OUT_CheckedChanged(sender As Object, e As EventArgs) Handles RB_KFS_OUT.Click
        Dim rb As RadioButton = sender
        If konf.VInt10 = 0 Then
            blad("Funkcja niedostępna dla tej wersji dokumentów ECOD (wersja dla branży branży elektro-technicznej - STARA)", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        If lb_GenEPP.Visible Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", vbYesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        For Each ctl As Control In rb.Parent.Controls
            If TypeOf ctl Is RadioButton Then
                CType(ctl, RadioButton).Checked = False
            End If
        Next
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        lb_Awizo_NaPodstawie.Visible = False
        bt_DodajZbiorczo.Visible = False
        RB_KFS_OUT.Checked = True
        ustaw_dane_korekty_faktury()
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = DaneGridMenuStrip1
        lb_GenEPP.Visible = False
        bt_dodaj.Text = "&Dodaj KFS"
        bt_usun.Text = "&Usuń KFS"
        bt_generuj.Text = "&Generuj XML"
    End Sub

    ''' <summary>
    ''' Handling DataError stops the grid's default error dialog. CancelEdit puts back the cell's
    ''' previous value, and the tooltip is shown only while picker editing is on.
    ''' </summary>
    Private Sub dane_Cell_Bledna_Data(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGVdane.DataError
        If dt2picker Then
            TipShowUniGridCell(DGVdane, ToolTip1, "Błędnie wprowadzona data", DGVdane.CurrentCell, True)
        End If
        DGVdane.CancelEdit()
    End Sub
    ''' <summary>
    ''' Reacts to the checkbox in column 19. EndEdit commits the click first so that Value holds the
    ''' new state. Checking it fills do_DataDuplikat with today and unlocks it; unchecking it locks
    ''' the cell and hides dt2.
    ''' </summary>
    Private Sub DataGridView1_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVdane.CellMouseUp
        If DGVdane.CurrentCell IsNot Nothing Then
            If TypeOf DGVdane.CurrentCell Is DataGridViewCheckBoxCell And DGVdane.CurrentCell.ColumnIndex = 19 And dt2picker Then
                DGVdane.EndEdit()
                If DirectCast(DGVdane.CurrentCell.Value, Boolean) Then
                    DGVdane.Rows(DGVdane.CurrentCell.RowIndex).Cells("do_DataDuplikat").Value = Date.Today
                    DGVdane.Rows(DGVdane.CurrentCell.RowIndex).Cells("do_DataDuplikat").ReadOnly = False
                    DGVdane.Invalidate()
                Else
                    ' Writes DBNull straight into DTdokumenty using the grid row index, so this
                    ' relies on grid rows staying in the same order as the table rows.
                    DTdokumenty.Rows(DGVdane.CurrentCell.RowIndex)("do_DataDuplikat") = DBNull.Value
                    DGVdane.Rows(DGVdane.CurrentCell.RowIndex).Cells("do_DataDuplikat").ReadOnly = True
                    dt2.Visible = False
                    DGVdane.Invalidate()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any row state change, such as a selection change, hides all three pickers so none is left
    ''' over a different row.
    ''' </summary>
    Private Sub dane_row_change(sender As Object, e As DataGridViewRowStateChangedEventArgs) Handles DGVdane.RowStateChanged
        dt2.Visible = False
        dt1.Visible = False
        dt3.Visible = False
    End Sub
    ''' <summary>
    ''' Positions a picker over the clicked date cell: column 12 uses dt1, column 20 uses dt2 and
    ''' column 13 uses dt3. The cell's display rectangle is offset by the grid's Location; for
    ''' example, a cell top of 40 with the grid at Y 100 puts the picker at top 140.
    ''' </summary>
    Private Sub dane_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVdane.CellClick
        If e.ColumnIndex = 12 And dt2picker And e.RowIndex >= 0 Then
            If dt1.Visible Then dt1.Visible = False
            dt1.Size = DGVdane.CurrentCell.Size
            dt1.Top = DGVdane.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True).Top + DGVdane.Location.Y
            dt1.Left = DGVdane.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True).Left + DGVdane.Location.X
            ' Convert.ToString turns DBNull into an empty string, so an empty cell takes the Else
            ' path and gets today's date in both the picker and the cell.
            If Not Equals(Convert.ToString(DGVdane.CurrentCell.Value), "") Then
                dt1.Value = Convert.ToDateTime(DGVdane.CurrentCell.Value)
            Else
                dt1.Value = Date.Today
                DGVdane.CurrentCell.Value = Date.Today
            End If
            ' The picker is shown only after Value is assigned. Assigning Value can raise
            ' ValueChanged, whose handler writes the cell and hides the picker.
            dt1.Visible = True
            dt2.Visible = False
            dt3.Visible = False
        End If
        If e.ColumnIndex = 20 And dt2picker Then
            If dt2.Visible Then dt2.Visible = False
            ' dt2 opens only for rows whose do_duplikat is True, the same rows where the duplicate
            ' date cell was unlocked.
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso DGVdane.Rows(e.RowIndex).Cells("do_duplikat").Value Then
                dt2.Size = DGVdane.CurrentCell.Size
                dt2.Top = DGVdane.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True).Top + DGVdane.Location.Y
                dt2.Left = DGVdane.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True).Left + DGVdane.Location.X
                If Not Equals(Convert.ToString(DGVdane.CurrentCell.Value), "") Then
                    dt2.Value = Convert.ToDateTime(DGVdane.CurrentCell.Value)
                Else
                    dt2.Value = Date.Today
                    DGVdane.CurrentCell.Value = Date.Today
                End If
                dt2.Visible = True
                dt1.Visible = False
                dt3.Visible = False
            End If
        End If
        If e.ColumnIndex = 13 And dt2picker And e.RowIndex >= 0 Then
            If dt3.Visible Then dt3.Visible = False
            dt3.Size = DGVdane.CurrentCell.Size
            dt3.Top = DGVdane.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True).Top + DGVdane.Location.Y
            dt3.Left = DGVdane.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, True).Left + DGVdane.Location.X
            If Not Equals(Convert.ToString(DGVdane.CurrentCell.Value), "") Then
                dt3.Value = Convert.ToDateTime(DGVdane.CurrentCell.Value)
            Else
                dt3.Value = Date.Today
                DGVdane.CurrentCell.Value = Date.Today
            End If
            dt1.Visible = False
            dt2.Visible = False
            dt3.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Each picker change is written to the grid's current cell, which is the cell the picker was
    ''' placed over, and then the picker hides. The same pattern is used for dt1 and dt3 below.
    ''' </summary>
    Private Sub dt2_vc(sender As Object, e As EventArgs) Handles dt2.ValueChanged
        DGVdane.CurrentCell.Value = dt2.Value
        dt2.Visible = False
    End Sub
    Private Sub dt1_vc(sender As Object, e As EventArgs) Handles dt1.ValueChanged
        DGVdane.CurrentCell.Value = dt1.Value
        dt1.Visible = False
    End Sub
    Private Sub dt3_vc(sender As Object, e As EventArgs) Handles dt3.ValueChanged
        DGVdane.CurrentCell.Value = dt3.Value
        dt3.Visible = False
    End Sub
    ''' <summary>
    ''' Shows PoDocTmp by calling Wyswietl with True.
    ''' </summary>
    Private Sub aktywujoDoc()
        PoDocTmp.Wyswietl(True)
    End Sub
    ''' <summary>
    ''' F3, F4 and F5 call the grid menu handlers with no sender or arguments, and only while
    ''' dt2picker is True. F5 is ignored in RB_ZK_POTW_OUT mode.
    ''' </summary>
    Private Sub dane_key(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F3 And dt2picker Then MenuDaneGrid_F3_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F4 And dt2picker Then MenuDaneGrid_F4_Click(Nothing, Nothing)
        If e.KeyCode = Keys.F5 And dt2picker And Not RB_ZK_POTW_OUT.Checked Then MenuDaneGrid_F5_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Colours cells LightPink when required data is missing and White otherwise, so a highlight
    ''' clears once the value is filled in. This covers the issue date, the order number, and the
    ''' party name when either GLN lookup (podaj_iln with 0 for do_fiid, 1 for do_fiidodb) returns
    ''' empty.
    ''' </summary>
    Private Sub zrob_kolory()
        If DGVdane.Rows.Count > 0 Then
            For wie As Integer = 0 To DGVdane.Rows.Count - 1
                'data wystawienia
                If IsDBNull(DGVdane.Rows(wie).Cells("do_DataWystZM").Value) Then
                    DGVdane.Rows(wie).Cells("do_DataWystZM").Style.BackColor = Color.LightPink
                Else
                    DGVdane.Rows(wie).Cells("do_DataWystZM").Style.BackColor = Color.White
                End If
                'Kod GLN - Nabywca
                If String.IsNullOrEmpty(podaj_iln(0, CType(DGVdane.Rows(wie).Cells("do_fiid").Value, Integer))) Or String.IsNullOrEmpty(podaj_iln(1, CType(DGVdane.Rows(wie).Cells("do_fiidodb").Value, Integer))) Then
                    DGVdane.Rows(wie).Cells("do_fiNazwa").Style.BackColor = Color.LightPink
                Else
                    DGVdane.Rows(wie).Cells("do_fiNazwa").Style.BackColor = Color.White
                End If
                'wartość "Nr Zamówienia"
                If IsDBNull(DGVdane.Rows(wie).Cells("do_NrZam").Value) Then
                    DGVdane.Rows(wie).Cells("do_NrZam").Style.BackColor = Color.LightPink
                Else
                    ' The order number counts as missing both when it is DBNull and when it is an
                    ' empty string.
                    If String.IsNullOrEmpty(DGVdane.Rows(wie).Cells("do_NrZam").Value) Then DGVdane.Rows(wie).Cells("do_NrZam").Style.BackColor = Color.LightPink Else DGVdane.Rows(wie).Cells("do_NrZam").Style.BackColor = Color.White
                End If


                'KOREKTY
                If RB_KFS_OUT.Checked Then
                    'wartość "Nr Faktury korygowanej"
                    If IsDBNull(DGVdane.Rows(wie).Cells("do_NrKoryg").Value) Then
                        DGVdane.Rows(wie).Cells("do_NrKoryg").Style.BackColor = Color.LightPink
                    Else
                        If String.IsNullOrEmpty(DGVdane.Rows(wie).Cells("do_NrKoryg").Value) Then DGVdane.Rows(wie).Cells("do_NrKoryg").Style.BackColor = Color.LightPink Else DGVdane.Rows(wie).Cells("do_NrKoryg").Style.BackColor = Color.White
                    End If
                    'Data Wystawienia faktury korygowanej
                    If IsDBNull(DGVdane.Rows(wie).Cells("do_DataWystKoryg").Value) Then
                        DGVdane.Rows(wie).Cells("do_DataWystKoryg").Style.BackColor = Color.LightPink
                    Else
                        DGVdane.Rows(wie).Cells("do_DataWystKoryg").Style.BackColor = Color.White
                    End If
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' Opens fm_parametry_kh as a modal dialog and disposes it once it closes.
    ''' </summary>
    Private Sub UstawDaneKontrahentaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UstawDaneKontrahentaToolStripMenuItem.Click
        Dim fm As New fm_parametry_kh

        fm.ShowDialog(Me)
        fm.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the manual's path from the folder of the first command-line argument, with quotes
    ''' removed. It falls back to the current directory when that folder is empty.
    ''' </summary>
    Private Sub InstrukcjaObsługiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InstrukcjaObsługiToolStripMenuItem.Click

        Dim instruk As String
        instruk = IO.Path.GetDirectoryName(Environment.GetCommandLineArgs()(0).Replace("""", "").Replace("""", "").Replace("""", "").Trim)
        If String.IsNullOrEmpty(instruk) Then
            instruk = Environment.CurrentDirectory
        End If
        instruk = instruk & "\Instrukcja do ECOD GT.pdf"

        ' Paths of 250 characters or more are refused with a message. A shorter path is opened
        ' through the shell only if the file exists, and nothing happens otherwise.
        If instruk.Length < 250 Then
            Try
                If File.Exists(instruk) Then Process.Start(instruk)
            Catch ex As Exception
                blad("Błąd uruchomienia opisu", ex, Nothing, Nothing)
            End Try
        Else
            blad("Zbyt długa ścieżka-katalog dostępu do pliku pomocy" & vbNewLine & instruk, Nothing, Nothing, Nothing)
        End If


    End Sub

    ''' <summary>
    ''' Returns the trimmed value that follows the first case-insensitive match of OptStr in ConStr,
    ''' up to the next ';' or the end of the string. For example, "Server=a; Database= Xyz ;" with
    ''' "Database=" gives "Xyz". When there is no match, the result is an empty string.
    ''' </summary>
    Public Shared Function InitStringValue(ByVal ConStr As String, ByVal OptStr As String) As String
        InitStringValue = ""
        Dim retStr As String = ""
        Dim idx As Integer = ConStr.IndexOf(OptStr, StringComparison.OrdinalIgnoreCase)
        If idx >= 0 And ConStr.Length >= idx + OptStr.Length Then
            Dim SubStr As String = ConStr.Substring(idx + OptStr.Length)
            idx = SubStr.IndexOf(";")
            If idx >= 0 Then
                retStr = Strings.Left(SubStr, idx)
            Else
                retStr = SubStr
            End If
        End If
        InitStringValue = retStr.Trim
    End Function
    ''' <summary>
    ''' Switches to ZD mode using the same sequence as the other outgoing modes.
    ''' </summary>
    Private Sub RB_ZD_OUT_CheckedChanged(sender As Object, e As EventArgs) Handles RB_ZD_OUT.Click
        Dim rb As RadioButton = sender
        If lb_GenEPP.Visible Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", vbYesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        For Each ctl As Control In rb.Parent.Controls
            If TypeOf ctl Is RadioButton Then
                CType(ctl, RadioButton).Checked = False
            End If
        Next
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        lb_Awizo_NaPodstawie.Visible = False
        bt_DodajZbiorczo.Visible = False
        RB_ZD_OUT.Checked = True
        ustaw_dane_ZD()
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = DaneGridMenuStrip1
        lb_GenEPP.Visible = False
        bt_dodaj.Text = "&Dodaj ZD"
        bt_usun.Text = "&Usuń ZD"
        bt_generuj.Text = "&Generuj XML"
    End Sub

    ''' <summary>
    ''' Switches to incoming invoice mode. ustaw_dane_FZ gets False here and True for corrections.
    ''' This mode shows the bulk-add button, removes the grid context menu, and relabels generate as
    ''' a send action.
    ''' </summary>
    Private Sub RB_FZ_IN_CheckedChanged(sender As Object, e As EventArgs) Handles RB_FZ_IN.Click
        Dim rb As RadioButton = sender
        If lb_GenEPP.Visible Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", vbYesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        For Each ctl As Control In rb.Parent.Controls
            If TypeOf ctl Is RadioButton Then
                CType(ctl, RadioButton).Checked = False
            End If
        Next
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        bt_DodajZbiorczo.Visible = True
        lb_Awizo_NaPodstawie.Visible = False
        ustaw_dane_FZ(False)
        RB_FZ_IN.Checked = True
        lb_GenEPP.Visible = False
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = Nothing
        bt_dodaj.Text = "&Dodaj Fakturę z EDI"
        bt_DodajZbiorczo.Text = "Dodaj z &katalogu FZ zbiorczo"
        bt_usun.Text = "&Usuń Fakturę"
        bt_generuj.Text = "Wyślij do &Subiekt GT"
    End Sub

    ''' <summary>
    ''' Incoming correction mode; it differs from the FZ handler only in the setup flag and the
    ''' captions.
    ''' </summary>
    Private Sub RB_KFZ_IN_CheckedChanged(sender As Object, e As EventArgs) Handles RB_KFZ_IN.Click
        Dim rb As RadioButton = sender
        If lb_GenEPP.Visible Then
            If MsgBox("Nie wygenerowano danych. Czy na pewno chcesz zmienić tryb ?", vbYesNo, Reg_Proj) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        For Each ctl As Control In rb.Parent.Controls
            If TypeOf ctl Is RadioButton Then
                CType(ctl, RadioButton).Checked = False
            End If
        Next
        RB_Awizo_FS.Visible = False
        RB_Awizo_WZ.Visible = False
        bt_DodajZbiorczo.Visible = True
        lb_Awizo_NaPodstawie.Visible = False
        ustaw_dane_FZ(True)
        RB_KFZ_IN.Checked = True
        lb_GenEPP.Visible = False
        DTdokumenty.Clear()
        DTpozycje.Clear()
        DTsVat.Clear()
        DGVdane.ContextMenuStrip = Nothing
        bt_dodaj.Text = "&Dodaj KFZ z EDI"
        bt_DodajZbiorczo.Text = "Dodaj z &katalogu KFZ zbiorczo"
        bt_usun.Text = "&Usuń Korektę"
        bt_generuj.Text = "Wyślij do &Subiekt GT"
    End Sub

    ''' <summary>
    ''' Unbinds the grid and clears rows and columns of DTdokumenty and DTpozycje before closing the
    ''' current connection. The connection is closed through OSF when it exists, otherwise as a
    ''' plain SQL connection.
    ''' </summary>
    Private Sub ZmienBazeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZmienBazeToolStripMenuItem.Click
        DGVdane.DataSource = Nothing
        DGVdane.Rows.Clear()
        DGVdane.Columns.Clear()
        DTdokumenty.Clear()
        DTdokumenty.Rows.Clear()
        DTdokumenty.Columns.Clear()
        DTpozycje.Clear()
        DTpozycje.Rows.Clear()
        DTpozycje.Columns.Clear()
        lb_GenEPP.Visible = False
        If OSF IsNot Nothing Then
            OSF.ZamknijSfera(True)
        Else
            ZamknijSQL(Myconn.SqlConn)
        End If
        ' When WyborBazy returns False, the connection is closed again, pending messages are
        ' processed, and End stops the application.
        If WyborBazy(True) Then
        Else
            If OSF IsNot Nothing Then
                OSF.ZamknijSfera(True)
            Else
                ZamknijSQL(Myconn.SqlConn)
            End If
            Application.DoEvents()
            End
        End If
    End Sub

    ''' <summary>
    ''' F2 opens the correction-reason chooser only while its hint label is visible and enabled. The
    ''' chooser gets RWersjaEDI, and an empty choice leaves the text box unchanged.
    ''' </summary>
    Private Sub tx_DodPowodKorekty_TextChanged(sender As Object, e As KeyEventArgs) Handles tx_DodPowodKorekty.KeyDown
        If e.KeyCode = Keys.F2 Then
            If Me.lb_DodPowodKorekty_F2.Visible AndAlso Me.lb_DodPowodKorekty_F2.Enabled Then
                e.Handled = False
                Dim fm As New fm_PowodKorektySolleMex
                fm.WersjaEDI = RWersjaEDI
                fm.ShowDialog(Me)
                If Not String.IsNullOrEmpty(fm.WybranyPowodKorekty) Then Me.tx_DodPowodKorekty.Text = fm.WybranyPowodKorekty
                fm.Close()
                fm.Dispose()
            End If
        End If
    End Sub
End Class
