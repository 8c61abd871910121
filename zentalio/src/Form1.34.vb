' Runs the panel where extra order, WZ and correction data is viewed and edited for the document
' selected in the DGVdane grid. Entering a grid cell fills the panel from that row. The edit
' button is a toggle: its first click saves the panel values into the S* fields and locks the rest
' of the form through FunkcjeEnableDiable. Its second click writes the values into the matching
' DTdokumenty row, while the cancel button puts the saved values back. Helpers find an order
' document by its original number in SQL, cut flag images out of an embedded bitmap strip, and set
' a category and flag on an exported document.
Imports gtwsp = fenrerex.Wspolne_RALSAZA
Imports algo = fenrerex.Wspolne_RALSAZA.Algorytmy_Na_Stringach
Imports ns = System.Globalization.DateTimeFormatInfo
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Globalization.CultureInfo
Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' Tablice obrazków flag
    ' Konfiguracja programu
    ' Tryb rozszerzonej edycji rekordów

    'Required by the Windows Form Designer

    Private Sub FunkcjeEnableDiable(ByVal Zapisz As Boolean)

        ' Zapisz = True is the browsing state: the top, grid and right panels and the menu are
        ' enabled and the three lb_DodEd labels are hidden. Zapisz = False disables all of them,
        ' so only the extra-data panel can be used while editing, and shows the labels.
        PanelTop.Enabled = Zapisz
        PanelGrid.Enabled = Zapisz
        PanelRight.Enabled = Zapisz
        MenuStrip1.Enabled = Zapisz
        lb_DodEd1.Visible = Not (Zapisz)
        lb_DodEd2.Visible = Not (Zapisz)
        lb_DodEd3.Visible = Not (Zapisz)

        ' While browsing, the text boxes are read-only and the date pickers and both KFS check
        ' boxes are disabled, so values can be seen but not changed. The button caption and image
        ' 4 offer editing.
        If Zapisz Then
            bt_DodatkoweEdytuj.Text = "&Edytuj"
            bt_DodatkoweEdytuj.ImageIndex = 4

            lb_DodZamNR.Enabled = True
            tx_DodZamNR.Enabled = True
            tx_DodZamNR.ReadOnly = True
            lb_DodZamDt.Enabled = False
            dt_DodZamDt.Enabled = False

            lb_DodWZDt.Enabled = True
            dt_DodWZDt.Enabled = False


            lb_DodWZNR.Enabled = True
            tx_DodWZNR.Enabled = True
            tx_DodWZNR.ReadOnly = True
            ' DoEvents runs any queued window messages, such as repaints, between these steps.
            Application.DoEvents()
            ch_DodKFS_PrzyczKorSubiekt.Enabled = False
            ch_DodKFS_WspolnyPowodKorekty.Enabled = False
            Application.DoEvents()
            ' The correction-reason and return-document fields stay enabled (but read-only) only
            ' when RB_KFS_OUT is selected; for the other document kinds they are greyed out.
            If RB_KFS_OUT.Checked Then
                lb_DodPowodKorekty.Enabled = True
                tx_DodPowodKorekty.Enabled = True
                lb_DodPowodKorekty_F2.Enabled = False
                tx_DodPowodKorekty.ReadOnly = True

                lb_DodDokZwrotDt.Enabled = True
                dt_DodDokZwrotDt.Enabled = False
                lb_DodDokZwrotNr.Enabled = True
                tx_DodDokZwrotNr.Enabled = True
                tx_DodDokZwrotNr.ReadOnly = True

            Else

                lb_DodPowodKorekty.Enabled = False
                tx_DodPowodKorekty.Enabled = False
                lb_DodPowodKorekty_F2.Enabled = False
                tx_DodPowodKorekty.ReadOnly = True

                lb_DodDokZwrotDt.Enabled = False
                dt_DodDokZwrotDt.Enabled = False
                lb_DodDokZwrotNr.Enabled = False
                tx_DodDokZwrotNr.Enabled = False
                tx_DodDokZwrotNr.ReadOnly = True
            End If
            bt_DodatkoweAnuluj.Visible = False
        Else

            ' The same button now reads "&Zapisz" with image 6, so its next click takes the save
            ' branch of bt_DodatkoweEdytuj_Click, which branches on DodatkoweTrybEdycji.
            bt_DodatkoweAnuluj.Visible = True
            bt_DodatkoweEdytuj.Text = "&Zapisz"
            bt_DodatkoweEdytuj.ImageIndex = 6

            lb_DodZamNR.Enabled = True
            tx_DodZamNR.Enabled = True
            tx_DodZamNR.ReadOnly = False
            lb_DodZamDt.Enabled = True
            dt_DodZamDt.Enabled = True

            lb_DodWZNR.Enabled = True
            tx_DodWZNR.Enabled = True
            tx_DodWZNR.ReadOnly = False
            lb_DodWZDt.Enabled = True
            dt_DodWZDt.Enabled = True

            ' For corrections, the free-text reason, the F2 label and the shared-reason check box
            ' can be used only while ch_DodKFS_PrzyczKorSubiekt is unchecked. Example: with that
            ' box checked, tx_DodPowodKorekty gets Enabled = False and ReadOnly = True. These
            ' states are set once, when edit mode is entered.
            If RB_KFS_OUT.Checked Then
                lb_DodPowodKorekty.Enabled = True
                tx_DodPowodKorekty.Enabled = Not (ch_DodKFS_PrzyczKorSubiekt.Checked)
                tx_DodPowodKorekty.ReadOnly = ch_DodKFS_PrzyczKorSubiekt.Checked
                lb_DodPowodKorekty_F2.Enabled = Not (ch_DodKFS_PrzyczKorSubiekt.Checked)
                lb_DodDokZwrotDt.Enabled = True
                dt_DodDokZwrotDt.Enabled = True
                lb_DodDokZwrotNr.Enabled = True
                tx_DodDokZwrotNr.Enabled = True
                tx_DodDokZwrotNr.ReadOnly = False

                ch_DodKFS_PrzyczKorSubiekt.Enabled = True
                ch_DodKFS_WspolnyPowodKorekty.Enabled = Not (ch_DodKFS_PrzyczKorSubiekt.Checked)
            Else
                ' For any other document kind, the correction fields and both check boxes stay
                ' disabled even in edit mode.
                lb_DodPowodKorekty.Enabled = False
                tx_DodPowodKorekty.Enabled = False
                tx_DodPowodKorekty.ReadOnly = True
                lb_DodPowodKorekty_F2.Enabled = False
                lb_DodDokZwrotDt.Enabled = False
                dt_DodDokZwrotDt.Enabled = False
                lb_DodDokZwrotNr.Enabled = False
                tx_DodDokZwrotNr.Enabled = False
                tx_DodDokZwrotNr.ReadOnly = True

                ch_DodKFS_PrzyczKorSubiekt.Enabled = False
                ch_DodKFS_WspolnyPowodKorekty.Enabled = False
            End If

        End If
    End Sub

    Private Sub bt_DodatkoweEdytuj_Click(sender As Object, e As EventArgs) Handles bt_DodatkoweEdytuj.Click
        ' DodatkoweTrybEdycji picks the branch: True means save and leave edit mode, False means
        ' take a snapshot and enter edit mode.
        If DodatkoweTrybEdycji Then
            ' The row index is -1 when there is no current cell; then nothing is written, but edit
            ' mode still ends below.
            Dim DBIndx As Int32 = DGVdane.CurrentCellAddress.Y
            If DBIndx >= 0 Then
                ' The grid row is matched to DTdokumenty by its do_id value, not by position, so
                ' the grid's row order does not have to match the table's.
                Dim Ident As Int32 = DGVdane.Rows(DBIndx).Cells("do_id").Value
                For Each row As DataRow In DTdokumenty.Rows
                    If row.Item("do_id") = Ident Then
                        ' The S* fields are refreshed from the panel and then copied into the row,
                        ' so after saving they hold the saved values.
                        SDodZamNr = Me.tx_DodZamNR.Text
                        SDodWZNr = Me.tx_DodWZNR.Text
                        SDodWZDt = Me.dt_DodWZDt.Value
                        SDodZwrotNr = tx_DodDokZwrotNr.Text
                        SDodPowodKorekty = tx_DodPowodKorekty.Text
                        SDodZamDt = Me.dt_DodZamDt.Value
                        SDodZwrotDt = Me.dt_DodDokZwrotDt.Value
                        SKFSPowodSub = Me.ch_DodKFS_PrzyczKorSubiekt.Checked
                        SKFSWspolny = Me.ch_DodKFS_WspolnyPowodKorekty.Checked
                        ' RNumerAwizoDnia may have been recomputed by dt_DodWZDt_ValueChanged
                        ' while editing, so the current number is stored.
                        SNumerAwizoDnia = Me.RNumerAwizoDnia

                        row.Item("do_NrZam") = SDodZamNr
                        row.Item("do_DataWystZM") = SDodZamDt
                        row.Item("do_NumerWZ") = SDodWZNr
                        row.Item("do_DataWZ") = SDodWZDt
                        row.Item("do_DokZwrotNr") = SDodZwrotNr
                        row.Item("do_PowodZwrotu") = SDodPowodKorekty
                        row.Item("do_DokZwrotData") = SDodZwrotDt
                        row.Item("do_KFSPowodKorektySubiekt") = SKFSPowodSub
                        row.Item("do_KFSWspolnyPowod") = SKFSWspolny
                        row.Item("do_NumerAWDnia") = SNumerAwizoDnia
                        Application.DoEvents()
                        ' Exit For stops at the first row with this do_id, after zrob_kolory has
                        ' run and focus has returned to the grid.
                        zrob_kolory()
                        DGVdane.Focus()
                        Exit For
                    End If
                Next

            End If

            ' Edit mode ends whether or not a matching row was found.
            DodatkoweTrybEdycji = False
            FunkcjeEnableDiable(True)
        Else

            ' Entering edit mode needs a current row and a cell with non-negative coordinates;
            ' otherwise control jumps to the hint below.
            If DGVdane.CurrentRow Is Nothing Then GoTo BrakWybranegoDokumentu
            If DGVdane.CurrentCellAddress.X >= 0 Then
                If DGVdane.CurrentCellAddress.Y >= 0 Then
                    ' The snapshot is taken before any change, so bt_DodatkoweAnuluj_Click can
                    ' restore exactly these values.
                    SDodZamNr = Me.tx_DodZamNR.Text
                    SDodWZNr = Me.tx_DodWZNR.Text
                    SDodWZDt = Me.dt_DodWZDt.Value
                    SDodZwrotNr = tx_DodDokZwrotNr.Text
                    SDodPowodKorekty = tx_DodPowodKorekty.Text
                    SDodZamDt = Me.dt_DodZamDt.Value
                    SDodZwrotDt = Me.dt_DodDokZwrotDt.Value
                    SKFSPowodSub = Me.ch_DodKFS_PrzyczKorSubiekt.Checked
                    SKFSWspolny = Me.ch_DodKFS_WspolnyPowodKorekty.Checked
                    SNumerAwizoDnia = Me.RNumerAwizoDnia

                    DodatkoweTrybEdycji = True
                    FunkcjeEnableDiable(False)
                    ' Exit Sub skips the hint, which is meant only for the case where no document
                    ' is selected.
                    Exit Sub
                End If
            End If
' Reached by the GoTo when there is no current row, or when either coordinate of the current cell
' is negative.
BrakWybranegoDokumentu:
            TipShowUni(bt_DodatkoweEdytuj, Me.ToolTip1, "Wybierz dokument", True, 1.5D)
        End If
    End Sub


    Private Sub dt_DodWZDt_ValueChanged(sender As Object, e As EventArgs) Handles dt_DodWZDt.ValueChanged
        ' Rebuilds the WZ number for EDI version 3 on any date, and for version 4 only when the
        ' date is after 1900-01-01. The number is RCodeByBuyer, then the date as yyMMdd, then the
        ' daily advice number padded to four digits. Example: code "X1" and number 7 give "X1",
        ' six date digits and "0007".
        Dim data As DateTime = dt_DodWZDt.Value

        If RWersjaEDI = 3 Or (RWersjaEDI = 4 AndAlso data > New DateTime(1900, 1, 1)) Then
            ' The handler also fires whenever code sets dt_DodWZDt.Value, in dane_Enter and in
            ' cancel, as long as the value actually changes.
            RNumerAwizoDnia = fnNumerAwizoWDniu(dt_DodWZDt.Value)
            tx_DodWZNR.Text = RCodeByBuyer & data.ToString("yyMMdd") & RNumerAwizoDnia.ToString("0000")
        End If
    End Sub

    Private Sub bt_DodatkoweAnuluj_Click(sender As Object, e As EventArgs) Handles bt_DodatkoweAnuluj.Click

        ' NicNieRobRBZKIN is held True only while the browsing state is restored and DoEvents
        ' runs, and is cleared before the snapshot values are written back.
        DodatkoweTrybEdycji = False
        NicNieRobRBZKIN = True
        Application.DoEvents()
        FunkcjeEnableDiable(True)
        Application.DoEvents()
        NicNieRobRBZKIN = False
        tx_DodZamNR.Text = SDodZamNr
        ' The WZ date is restored before the WZ number. If this assignment regenerates the number
        ' through dt_DodWZDt_ValueChanged, the next line overwrites it with the saved text.
        dt_DodWZDt.Value = SDodWZDt
        tx_DodWZNR.Text = SDodWZNr
        tx_DodDokZwrotNr.Text = SDodZwrotNr
        tx_DodPowodKorekty.Text = SDodPowodKorekty
        dt_DodZamDt.Value = SDodZamDt
        dt_DodDokZwrotDt.Value = SDodZwrotDt
        ch_DodKFS_PrzyczKorSubiekt.Checked = SKFSPowodSub
        ch_DodKFS_WspolnyPowodKorekty.Checked = SKFSWspolny
        ' RNumerAwizoDnia is restored last, which undoes any renumbering done by the date handler
        ' during editing or on the line above.
        RNumerAwizoDnia = SNumerAwizoDnia
    End Sub

    Private Sub dane_Enter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVdane.CellEnter
        ' Mono's grid enters a row while it removes a deleted one, before its rows follow the table:
        ' a row past the table's end has no data.
        If e.RowIndex >= 0 AndAlso DGVdane.Rows(e.RowIndex).DataBoundItem IsNot Nothing Then
            ' The panel is filled only for these three document kinds; for others it keeps
            ' whatever it showed before.
            If RB_AW_Wysylka.Checked Or RB_FS_OUT.Checked Or RB_KFS_OUT.Checked Then
                Dim drv As DataGridViewRow = DGVdane.Rows(e.RowIndex)
                ' A null or whitespace-only order number shows as an empty text box.
                If Not IsDBNull(drv.Cells("do_NrZam").Value) AndAlso Not String.IsNullOrEmpty(drv.Cells("do_NrZam").Value.ToString.Trim) Then
                    tx_DodZamNR.Text = drv.Cells("do_NrZam").Value.ToString
                Else
                    tx_DodZamNR.Text = ""
                End If

                ' When the stored order date is null, the picker keeps its previous value.
                If Not IsDBNull(drv.Cells("do_DataWystZM").Value) Then
                    dt_DodZamDt.Value = drv.Cells("do_DataWystZM").Value
                End If


                If Not IsDBNull(drv.Cells("do_CodeByBuyer").Value) AndAlso Not String.IsNullOrEmpty(drv.Cells("do_CodeByBuyer").Value.ToString.Trim) Then
                    RCodeByBuyer = obetnij(drv.Cells("do_CodeByBuyer").Value.ToString, 35)
                Else
                    RCodeByBuyer = ""
                End If

                ' The stored WZ date is used only if it is after 1990-01-01; otherwise the issue
                ' date do_DataWyst is shown. Setting the picker can fire dt_DodWZDt_ValueChanged,
                ' but the stored WZ number and daily number assigned below overwrite what it
                ' produces.
                If Not IsDBNull(drv.Cells("do_DataWZ").Value) AndAlso drv.Cells("do_DataWZ").Value > New Date(1990, 1, 1) Then
                    dt_DodWZDt.Value = drv.Cells("do_DataWZ").Value
                Else
                    dt_DodWZDt.Value = drv.Cells("do_DataWyst").Value
                End If

                If Not IsDBNull(drv.Cells("do_NumerWZ").Value) AndAlso Not String.IsNullOrEmpty(drv.Cells("do_NumerWZ").Value.ToString.Trim) Then
                    tx_DodWZNR.Text = obetnij(drv.Cells("do_NumerWZ").Value.ToString, 35)
                Else
                    tx_DodWZNR.Text = ""
                End If

                ' A null or negative version becomes -1, which fails every check for version 3 or
                ' 4.
                If Not IsDBNull(drv.Cells("do_WersjaECOD").Value) AndAlso drv.Cells("do_WersjaECOD").Value >= 0 Then
                    RWersjaEDI = drv.Cells("do_WersjaECOD").Value
                Else
                    RWersjaEDI = -1
                End If

                ' A null or negative daily advice number likewise becomes -1.
                If Not IsDBNull(drv.Cells("do_NumerAWDnia").Value) AndAlso drv.Cells("do_NumerAWDnia").Value >= 0 Then
                    RNumerAwizoDnia = drv.Cells("do_NumerAWDnia").Value
                Else
                    RNumerAwizoDnia = -1
                End If

                ' Only correction documents (RB_KFS_OUT) load return and reason data; the other
                ' two kinds clear those fields and set the return date to now.
                If RB_FS_OUT.Checked Or RB_AW_Wysylka.Checked Then
                    tx_DodDokZwrotNr.Text = ""
                    tx_DodPowodKorekty.Text = ""
                    dt_DodDokZwrotDt.Value = Date.Now
                Else

                    ' The tax number is normalised by removing hyphens, spaces and "PL" before it
                    ' is compared with two hard-coded numbers. A match shows pic_Przeczytaj, whose
                    ' click explains that recipient's correction rules.
                    Dim kontrahent As String = drv.Cells("do_fiNIP").Value.ToString.Replace("-", "").Replace(" ", "").Replace("PL", "")

                    If String.Compare(kontrahent, "5261037737") = 0 Or String.Compare(kontrahent, "5261009959") = 0 Then
                        pic_Przeczytaj.Visible = True
                    Else
                        pic_Przeczytaj.Visible = False
                    End If
                    ' Like the other text fields, null or blank values become empty text, and the
                    ' rest passes through obetnij with 35.
                    If Not IsDBNull(drv.Cells("do_DokZwrotNr").Value) AndAlso Not String.IsNullOrEmpty(drv.Cells("do_DokZwrotNr").Value.ToString.Trim) Then
                        tx_DodDokZwrotNr.Text = obetnij(drv.Cells("do_DokZwrotNr").Value.ToString, 35)
                    Else
                        tx_DodDokZwrotNr.Text = ""
                    End If

                    If Not IsDBNull(drv.Cells("do_DokZwrotData").Value) Then
                        dt_DodDokZwrotDt.Value = drv.Cells("do_DokZwrotData").Value
                    Else
                        dt_DodDokZwrotDt.Value = Date.Now
                    End If
                    If Not IsDBNull(drv.Cells("do_PowodZwrotu").Value) AndAlso Not String.IsNullOrEmpty(drv.Cells("do_PowodZwrotu").Value.ToString.Trim) Then
                        tx_DodPowodKorekty.Text = obetnij(drv.Cells("do_PowodZwrotu").Value.ToString, 35)
                    Else
                        tx_DodPowodKorekty.Text = ""
                    End If

                    ' When the stored flag is null, the checkbox is cleared.
                    If Not IsDBNull(drv.Cells("do_KFSWspolnyPowod").Value) Then
                        ch_DodKFS_WspolnyPowodKorekty.Checked = drv.Cells("do_KFSWspolnyPowod").Value
                    Else
                        ch_DodKFS_WspolnyPowodKorekty.Checked = False
                    End If
                    ' When this stored flag is null, its checkbox is cleared too.
                    If Not IsDBNull(drv.Cells("do_KFSPowodKorektySubiekt").Value) Then
                        ch_DodKFS_PrzyczKorSubiekt.Checked = drv.Cells("do_KFSPowodKorektySubiekt").Value
                    Else
                        ch_DodKFS_PrzyczKorSubiekt.Checked = False
                    End If
                End If
                ' The F2 hint label is shown only for corrections with EDI version 3 or 4.
                If RB_KFS_OUT.Checked AndAlso (RWersjaEDI = 3 Or RWersjaEDI = 4) Then
                    lb_DodPowodKorekty_F2.Visible = True
                Else
                    lb_DodPowodKorekty_F2.Visible = False
                End If
            End If
        End If
    End Sub

    Private Sub pic_Przeczytaj_Click(sender As Object, e As EventArgs) Handles pic_Przeczytaj.Click

        If Not IsDBNull(DGVdane.CurrentRow) AndAlso Not DGVdane.CurrentRow Is Nothing AndAlso
            Not IsDBNull(DGVdane.CurrentRow.Cells("do_fiNIP")) AndAlso Not String.IsNullOrEmpty(DGVdane.CurrentRow.Cells("do_fiNIP").ToString.Trim) Then

            ' The same normalisation as in dane_Enter, plus Trim, so the click recognises the same
            ' two numbers that made the picture visible.
            Dim kontrahent As String = DGVdane.CurrentRow.Cells("do_fiNIP").Value.ToString.Trim.Replace("-", "").Replace(" ", "").Replace("PL", "")


            ' Each matching number shows its own message through blad; the number is checked
            ' against both values separately.
            If String.Compare(kontrahent, "5261037737") = 0 Then
                blad("Firma TESCO przy korektach wymaga podania powodu korekty. Zazwyczaj wymagają w tym miejscu cyfry 0", Nothing, Nothing, Nothing)
            End If
            ' The extra paragraph about the shared correction reason and F2 codes is added only
            ' for EDI version 3 or 4.
            If String.Compare(kontrahent, "5261009959") = 0 Then
                blad("Firma Castorama rozróżnia dwa rodzaje korekt:" & vbCrLf &
                    "a) W związku z zamówieniem. Wtedy musi być podany numer zamówienia, a polu Nr Dokumentu Zwrotu: cyfra 0" & vbCrLf & vbCrLf &
                    "b) W związku ze zwrotem i wystawieniem przez Castorama dokumentu DOWDÓD WYJŚCIA. W takim wypadku w polu Numer Zamówienia musi być 0 (cyfra 0) a w polu Nr Dokumentu Zwrotu: numer dokumentu zwrotu wystawiony przez Castorama i jego data" & If(RWersjaEDI = 3 Or RWersjaEDI = 4, NewLine(1) & NewLine(1) & "Przy wysyłce należy podać wspólny powód korekty dla całego dokumentu wg kodów ustalonych przez Castoramę. Wywołać kody można przez F2", ""),
                    Nothing, Nothing, Nothing)
            End If
        End If

    End Sub

    Private Function ZnajdzZKNrOryg(NumerZamOryg As String, DataSzukana As DateTime) As cDaneZamowienia
        ' With no match, or a failed query, the caller gets a fresh cDaneZamowienia with its
        ' default values.
        Dim rtrn As New cDaneZamowienia
        Dim AnalizaDokDT As New DataTable
        ' Searches type-16 documents issued from 12 months before to 1 month after DataSzukana
        ' whose trimmed dok_NrPelnyOryg equals the trimmed number. The number goes through
        ' str2sqlQuot. Only row 0 is read, and the query has no ORDER BY, so when several rows
        ' match, which one comes first is not fixed.
        If sql_select(True, AnalizaDokDT, "SELECT dok_id, dok_NrPelny, dok_NrPelnyOryg, dok_DataWyst FROM dbo.dok__Dokument WHERE dok_Typ=16 AND (dok_DataWyst BETWEEN " & dt2str(DataSzukana.AddMonths(-12), Daty2StrEnum.Dt2StrSQL) & " AND " &
                      dt2str(DataSzukana.AddMonths(1), Daty2StrEnum.Dt2StrSQL) & ")" &
                      " AND LTRIM (RTRIM (dok_NrPelnyOryg))=" & str2sqlQuot(NumerZamOryg.Trim, False), "Błąd odczytu danych z bazy SQL.") AndAlso AnalizaDokDT.Rows.Count > 0 Then
            rtrn.DokId = AnalizaDokDT.Rows(0).Item("dok_id")
            rtrn.DokNrPelny = AnalizaDokDT.Rows(0).Item("dok_NrPelny")
            ' A null original number is returned as an empty string; the other columns are copied
            ' as they are.
            rtrn.DokNrPelnyOrg = If(IsDBNull(AnalizaDokDT.Rows(0).Item("dok_NrPelnyOryg")), "", AnalizaDokDT.Rows(0).Item("dok_NrPelnyOryg"))
            rtrn.DokDataWyst = AnalizaDokDT.Rows(0).Item("dok_DataWyst")
        End If
        Return rtrn

    End Function

    Friend Function LoadImagesFlagaStatus() As Boolean
        ' The result is False only when an exception is caught; a missing resource is reported
        ' through blad but still returns True.
        LoadImagesFlagaStatus = True
        Dim d As Bitmap

        Try
            d = BitmapFromResource("flagi.bmp")

            If Not d Is Nothing Then

                ' Magenta pixels in the strip become transparent before the flags are copied out.
                d.MakeTransparent(Color.Magenta)
                ' Index 0 is a blank white 20x15 image, so FlagaImage must hold at least 101
                ' entries (0 to 100).
                FlagaImage(0) = New Bitmap(20, 15)
                Dim g As Graphics = Graphics.FromImage(FlagaImage(0))
                g.FillRectangle(New SolidBrush(Color.White), 0, 0, 20, 15)
                g.Dispose()
                ' Tworzymy indywidualny dla każdego państwa
                For i As Int32 = 1 To 100
                    FlagaImage(i) = New Bitmap(20, 15)
                    g = Graphics.FromImage(FlagaImage(i))
                    ' Flag i is taken from x = i * 20 in the strip. Example: i = 1 reads columns
                    ' 20 to 39 and i = 100 reads 2000 to 2019, so the strip's first 20-pixel cell
                    ' is never copied.
                    Dim rect As New Rectangle(i * 20, 0, 20, 15)
                    g.DrawImage(d, 0, 0, rect, GraphicsUnit.Pixel)
                    g.Dispose()
                Next
                d.Dispose()
            Else
                blad("Błąd ładowania obrazków flagi.bmp", Nothing, Nothing, Nothing)
            End If
        Catch ex As Exception
            blad("Błąd ładowania obrazków flag", ex, Nothing, Nothing)
            LoadImagesFlagaStatus = False
        End Try

    End Function

    ''' <summary>
    ''' Odczyt bitmapy z Assembly
    ''' </summary>
    Private Function BitmapFromResource(nazwa As String) As Bitmap
        Dim rtrn As Bitmap = Nothing

        ' The manifest resource name is the assembly's name, a dot, then nazwa.
        Dim NazwaZas As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "." & nazwa
        Try
            Using stream As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(NazwaZas)
                ' A missing resource gives a null stream, and the function returns Nothing, as it
                ' also does after any exception.
                If Not stream Is Nothing Then
                    Using obraz As Image = System.Drawing.Bitmap.FromStream(stream)
                        ' Copying into a new Bitmap lets the stream and the decoded image be
                        ' disposed; an Image from FromStream needs its stream to stay open for its
                        ' whole lifetime.
                        rtrn = New Bitmap(obraz)
                    End Using
                End If
            End Using
        Catch ex As Exception
            rtrn = Nothing
        End Try
        BitmapFromResource = rtrn

    End Function

    Private Function UstawFlageKategorieEksport(SqlConn As SqlConnection, ByVal DokumentId As Int32,
                                 Optional ByVal Rodzaj As Int32 = -1, Optional ByVal Status As Int32 = 1,
                                  Optional ByVal DataDoLogu As DateTime = Nothing, Optional trans As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim rtrn As Boolean = True
        ' Both updates happen only when Status = 1: the category when konf2.VInt7 > 0 and the flag
        ' when konf2.VInt6 > 0. The result comes from the category UPDATE and stays True when that
        ' update is skipped.
        If Status = 1 AndAlso konf2.VInt7 > 0 Then
            Dim SQLTeZamNew As String = "UPDATE dbo.dok__dokument SET dok_KatId=" & konf2.VInt7 & " WHERE dok_id=" & DokumentId.ToString()
            rtrn = sql_Exec(SqlConn, True, SQLTeZamNew, "Błąd ustawienia flagi/kategorii na dokumencie", trans, Nothing, 1500)
        End If
        If Status = 1 AndAlso konf2.VInt6 > 0 Then
            UstawFlage(Myconn.SqlConn, DokumentId, konf2.VInt6, trans)
        End If


        Return rtrn
    End Function

    Private Function UstawFlage(SqlConn As SqlConnection, DokId As Int32, FlagaId As Int32, Optional trans As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim rtrn As Boolean = True
        Dim SQLTeZamNew As String
        Dim idFlgWart As Int32 = -1
        ' Checks whether the document already has a flag value in groups 4, 5, 8 or 9; a failed
        ' select counts as none (-1).
        If Not sql_Select_Value(Myconn.SqlConn, True, idFlgWart, "SELECT flw_IdObiektu FROM dbo.fl_Wartosc WHERE flw_IdGrupyFlag IN (4,5,8,9) AND flw_IdObiektu=" & DokId.ToString, "flw_IdObiektu", Nothing, Nothing, 1500) Then
            idFlgWart = -1
        End If
        If idFlgWart > 0 Then
            ' An existing flag value is updated in place with the new flag, the current user, the
            ' server time and a "Wyeksportowano:" comment followed by the local time.
            SQLTeZamNew = "UPDATE dbo.fl_Wartosc SET flw_IdFlagi=" & FlagaId.ToString & ", flw_IdUzytkownika=" & Myconn.GTUserId.ToString & ", flw_CzasOstatniejZmiany=GETDATE(), flw_Komentarz='Wyeksportowano: "
            SQLTeZamNew = SQLTeZamNew & dt2str(Date.Now, Daty2StrEnum.DT2StrPolskaCzas) & "' WHERE flw_IdGrupyFlag IN (4,5,8,9) AND flw_IdObiektu=" & DokId.ToString
        Else
            ' With no existing value, the document type is mapped to a flag group (2→4, 6→5, 16→8,
            ' 15→9; any other type gives -1 and no match). The query then finds the flag in that
            ' group with the same flg_Numer as FlagaId. Example: a type-16 document gets the
            ' group-8 flag numbered like FlagaId.
            SQLTeZamNew = "SELECT dok_id, dok_Typ, flg_id, flg_IdGrupy FROM dbo.dok__Dokument D INNER JOIN dbo.fl__Flagi F ON F.flg_IdGrupy=(CASE D.dok_Typ WHEN 2 THEN 4 WHEN 6 THEN 5 WHEN 16 THEN 8 WHEN 15 THEN 9 ELSE -1 END) WHERE F.flg_Numer IN (SELECT flg_numer FROM dbo.fl__Flagi WHERE flg_id=" & FlagaId & ") AND dok_id=" & DokId
            Dim idFlg As Int32 = -1
            Dim idFlgGrupy As Int32 = -1
            Dim flgDT As New DataTable
            ' Exactly one row must come back; zero or several rows, or a failed select, set rtrn
            ' to False.
            If Wspolne_RALSAZA.sql_Select(SqlConn, True, flgDT, SQLTeZamNew, "Błąd sprawdzania flagi użytkownika", trans, 1500, Nothing) And flgDT.Rows.Count = 1 Then
                If Not IsDBNull(flgDT.Rows(0).Item("flg_id")) Then
                    idFlg = flgDT.Rows(0).Item("flg_id")
                End If
                If Not IsDBNull(flgDT.Rows(0).Item("flg_IdGrupy")) Then
                    idFlgGrupy = flgDT.Rows(0).Item("flg_IdGrupy")
                End If
                If idFlg > 0 AndAlso idFlgGrupy > 0 Then
                    ' The new fl_Wartosc row uses object type 0 and is only built when both the
                    ' flag id and the group id are positive.
                    SQLTeZamNew = NewLine(1) & "INSERT INTO dbo.fl_Wartosc (flw_IdGrupyFlag,flw_TypObiektu,flw_IdObiektu,flw_IdFlagi,flw_Komentarz,flw_IdUzytkownika,flw_CzasOstatniejZmiany) VALUES (" & idFlgGrupy.ToString & ",0," & DokId.ToString & "," & idFlg.ToString
                    SQLTeZamNew = SQLTeZamNew & ",'Wyeksportowano: " & dt2str(Date.Now, Daty2StrEnum.DT2StrPolskaCzas) & "'," & Myconn.GTUserId.ToString & ",GETDATE())"
                End If
            Else
                rtrn = False
            End If
        End If
        ' The statement built by whichever branch ran is passed to sql_Exec together with rtrn,
        ' and sql_Exec's result becomes the function's result.
        UstawFlage = sql_Exec(Myconn.SqlConn, rtrn, SQLTeZamNew, Nothing, trans, Nothing, 1500)

    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is disposed only on an explicit Dispose (disposing True); the
        ' base form is disposed in every case.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
