' Validates and exports the documents listed in the grid, and removes selected documents from the
' local tables. Each of the three generators runs in two passes. A validation pass either stops at
' the first incomplete row with a tooltip on the grid cell (no log form) or logs every incomplete
' row and then exports nothing (log form given). A generation pass then loads each document
' through OSF.DokManager, calls an XML builder, closes and releases the COM document, and hands
' the ids of successful documents to SkasujDokumentyWyslanePoprawnie. fs_xml_zam_potw picks the
' order-confirmation format from WersjaECOD. bt_generuj_Click starts the generator for the checked
' radio button, and bt_usun_Click deletes documents together with their DTpozycje and DTsVat rows.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exports correction invoices through fs_xml. It returns True only when every row passed
    ''' validation and every document generated successfully; the result is False if any row fails,
    ''' even though the remaining rows are still processed.
    ''' </summary>
    Private Function GenKFS_CORINVOICE_File(fmL As LogResult) As Boolean

        ' Holds the last failing cell of the current row, so when several checks fail the tooltip
        ' lands on the cell checked last. For example, a row missing both do_DataWystKoryg and
        ' do_NrKoryg shows the tip on do_NrKoryg.
        Dim CellToolTip As DataGridViewCell = Nothing
        Dim il_rob As Integer
        Dim doc As InsERT.SuDokument
        Dim id_dokumentow_eksportowanych As List(Of Integer)
        Dim wszystko_OK As Boolean
        ' In the validation pass True means data is missing. In the generation pass it holds the
        ' builder's result, where True means success.
        Dim wyst_blad As Boolean
        id_dokumentow_eksportowanych = New List(Of Integer)
        wszystko_OK = True
        wyst_blad = False

        If Demo Then blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & NewLine(1) & "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)

        PGbar.Value = 0
        PGbar.Visible = True
        ' Refresh and DoEvents let the progress bar appear before the loop keeps the UI thread
        ' busy.
        Refresh()
        Application.DoEvents()

        For il_rob = 0 To DGVdane.Rows.Count - 1

            ' Under Demo the loop stops once il_rob exceeds 1, so only rows 0 and 1 (two
            ' documents) are checked and exported.
            If Demo And il_rob > 1 Then Exit For
            wyst_blad = False

            ' The order date is required only when do_NrZamWym is DBNull or True. A row with
            ' do_NrZamWym False skips this check and the do_NrZam check below.
            If (IsDBNull(DGVdane.Rows(il_rob).Cells("do_NrZamWym").Value) OrElse CBool(DGVdane.Rows(il_rob).Cells("do_NrZamWym").Value)) AndAlso IsDBNull(DGVdane.Rows(il_rob).Cells("do_DataWystZM").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_DataWystZM")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_DataWystZM")
                wyst_blad = True
            End If
            If IsDBNull(DGVdane.Rows(il_rob).Cells("do_DataWystKoryg").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_DataWystKoryg")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_DataWystKoryg")
                wyst_blad = True
            End If
            ' Index 0 is looked up for do_fiid and index 1 for do_fiidodb, and both must return a
            ' non-empty string. Or evaluates both calls even when the first already fails. The
            ' error is marked on the do_fiNazwa cell.
            If String.IsNullOrEmpty(podaj_iln(0, DGVdane.Rows(il_rob).Cells("do_fiid").Value)) Or
                    String.IsNullOrEmpty(podaj_iln(1, DGVdane.Rows(il_rob).Cells("do_fiidodb").Value)) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_fiNazwa")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_fiNazwa")
                wyst_blad = True
            End If
            ' Trim makes an order number made only of spaces count as missing.
            If (IsDBNull(DGVdane.Rows(il_rob).Cells("do_NrZamWym").Value) OrElse CBool(DGVdane.Rows(il_rob).Cells("do_NrZamWym").Value)) AndAlso
                    (IsDBNull(DGVdane.Rows(il_rob).Cells("do_NrZam").Value) OrElse String.IsNullOrEmpty(DGVdane.Rows(il_rob).Cells("do_NrZam").Value.ToString.Trim)) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_NrZam")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_NrZam")
                wyst_blad = True
            End If
            ' DBNull is tested first so that the ElseIf, which converts the value to a string,
            ' only ever sees a non-null value.
            If IsDBNull(DGVdane.Rows(il_rob).Cells("do_NrKoryg").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_NrKoryg")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_NrKoryg")
                wyst_blad = True
            ElseIf String.IsNullOrEmpty(DGVdane.Rows(il_rob).Cells("do_NrKoryg").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_NrKoryg")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_NrKoryg")
                wyst_blad = True
            End If

            If wyst_blad Then
                ' Interactive mode focuses the grid, shows the tip and returns before anything is
                ' generated. Log mode records the row and keeps checking, so every incomplete row
                ' gets listed.
                If fmL Is Nothing Then
                    DGVdane.Focus()
                    TipShowUniGridCell(DGVdane, ToolTip1, "Brak danych !!!", CellToolTip, True)
                    DGVdane.Focus()
                    Return False
                Else
                    fmL.ab("Dla dokumentu: " & DGVdane.Rows(il_rob).Cells("do_NrOryg").Value & " ===> BŁAD: BRAK WSZYSTKICH WYMAGANYCH DANYCH" & NewLine(1))
                    wszystko_OK = False
                End If
            End If
        Next

        ' In log mode a single incomplete row blocks the whole export; no document has been loaded
        ' or written at this point.
        If Not wszystko_OK Then Return False

        For il_rob = 0 To DGVdane.Rows.Count - 1
            If Demo And il_rob > 1 Then Exit For

            ' A document that cannot be loaded ends the whole run. Documents already written in
            ' this run are first passed to SkasujDokumentyWyslanePoprawnie.
            Try
                doc = OSF.DokManager.WczytajDokument(DGVdane.Rows(il_rob).Cells("do_id_org").Value)
            Catch ex As Exception
                blad("Błąd wczytania dokumentu Sferta GT. " + DGVdane.Rows(il_rob).Cells("do_NrOryg").Value + " ID Dokumentu=" + DGVdane.Rows(il_rob).Cells("do_id_org").Value.ToString, ex, Nothing, Nothing)
                SkasujDokumentyWyslanePoprawnie(id_dokumentow_eksportowanych)
                Return False
            End Try

            ' The document number is written first and the result is appended after generation, so
            ' each log line reads "number   result".
            If fmL IsNot Nothing Then
                fmL.ab(DGVdane.Rows(il_rob).Cells("do_NrOryg").Value + "   ")
                fmL.LogToFront()
            End If


            ' When do_duplikat is false, the duplicate date sent to fs_xml is replaced by 1 Jan
            ' 1900.
            wyst_blad = fs_xml(doc, DGVdane.Rows(il_rob).Cells("do_NrZam").Value, DGVdane.Rows(il_rob).Cells("do_DataWystZM").Value, DGVdane.Rows(il_rob).Cells("do_NrZamDokId").Value,
                DGVdane.Rows(il_rob).Cells("do_duplikat").Value,
                IIf(DGVdane.Rows(il_rob).Cells("do_duplikat").Value, DGVdane.Rows(il_rob).Cells("do_DataDuplikat").Value, New Date(1900, 1, 1)),
                DGVdane.Rows(il_rob).Cells("do_NrKoryg").Value, DGVdane.Rows(il_rob).Cells("do_DataWystKoryg").Value, DGVdane.Rows(il_rob))


            If fmL IsNot Nothing Then
                fmL.ab((If(wyst_blad, "OK. Wygenerowano pliki XML poprawnie", "Błąd generowania plików XML")) & NewLine(1))
                ' The percentage counts processed rows and Int floors it. With 3 rows, row 0 gives
                ' Int(33.33) = 33 and row 2 gives 100.
                fmL.LogProcent(Int((il_rob + 1) / DGVdane.Rows.Count * 100))
            End If

            If Not wyst_blad Then
                wszystko_OK = False
            Else
                ' Only successful documents are recorded. A failure clears wszystko_OK but the
                ' loop carries on with the next row.
                id_dokumentow_eksportowanych.Add(DGVdane.Rows(il_rob).Cells("do_id_org").Value)
            End If

            PGbar.Value = Int((il_rob + 1) / DGVdane.Rows.Count * 100)

            ' Each loaded document is closed and released before the next one is loaded. Any error
            ' here is swallowed so that a failed close does not stop the remaining rows.
            Try
                doc.Zamknij()
                Marshal.ReleaseComObject(doc)
                doc = Nothing
            Catch ex2 As Exception

            End Try

        Next

        ' Set to 100 explicitly because under Demo the loop can end before the last row.
        PGbar.Value = 100
        PGbar.Visible = False

        ' Ids of successful documents are passed on even when other rows failed.
        SkasujDokumentyWyslanePoprawnie(id_dokumentow_eksportowanych)

        ' The "finished" tip and hiding lb_GenEPP happen only in interactive mode, whatever the
        ' result.
        If fmL Is Nothing Then tipshow(bt_generuj, "Zakończone.....") : lb_GenEPP.Visible = False

        Return wszystko_OK

    End Function

    ''' <summary>
    ''' Exports ZD orders through fs_zam_ZD, using the same two-pass flow and result rule as the
    ''' correction export. Validation here only checks the two podaj_iln lookups, both made with
    ''' do_fiid.
    ''' </summary>
    Private Function GenZD_ORDER_File(fmL As LogResult) As Boolean

        Dim CellToolTip As DataGridViewCell = Nothing
        Dim il_rob As Integer
        Dim doc As InsERT.SuDokument
        Dim id_dokumentow_eksportowanych As List(Of Integer)
        Dim wszystko_OK As Boolean
        Dim wyst_blad As Boolean
        id_dokumentow_eksportowanych = New List(Of Integer)
        wszystko_OK = True
        wyst_blad = False

        If Demo Then blad("Wersja DEMO programu. Zapisana będzie tylko 1 pozycja towarowa." & NewLine(1) & "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)

        PGbar.Value = 0
        PGbar.Visible = True
        Refresh()
        Application.DoEvents()

        For il_rob = 0 To DGVdane.Rows.Count - 1

            If Demo And il_rob > 1 Then Exit For

            wyst_blad = False
            If String.IsNullOrEmpty(podaj_iln(0, DGVdane.Rows(il_rob).Cells("do_fiid").Value)) Or
                    String.IsNullOrEmpty(podaj_iln(1, DGVdane.Rows(il_rob).Cells("do_fiid").Value)) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_fiNazwa")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_fiNazwa")
                wyst_blad = True
            End If

            If wyst_blad Then
                If fmL Is Nothing Then
                    DGVdane.Focus()
                    TipShowUniGridCell(DGVdane, ToolTip1, "Brak danych !!!", CellToolTip, True)
                    DGVdane.Focus()
                    Return False
                Else
                    fmL.ab("Dla dokumentu: " & DGVdane.Rows(il_rob).Cells("do_NrOryg").Value & " ===> BŁAD: BRAK WSZYSTKICH WYMAGANYCH DANYCH" & NewLine(1))
                    wszystko_OK = False
                End If
            End If

        Next

        If Not wszystko_OK Then Return False

        For il_rob = 0 To DGVdane.Rows.Count - 1
            If Demo And il_rob > 1 Then Exit For

            Try
                doc = OSF.DokManager.WczytajDokument(DGVdane.Rows(il_rob).Cells("do_id_org").Value)
            Catch ex As Exception
                blad("Błąd wczytania dokumentu Sferta GT. " + DGVdane.Rows(il_rob).Cells("do_NrOryg").Value + " ID Dokumentu=" + DGVdane.Rows(il_rob).Cells("do_id_org").Value.ToString, ex, Nothing, Nothing)
                SkasujDokumentyWyslanePoprawnie(id_dokumentow_eksportowanych)
                Return False
            End Try

            If fmL IsNot Nothing Then
                fmL.ab(DGVdane.Rows(il_rob).Cells("do_NrOryg").Value + "   ")
                fmL.LogToFront()
            End If

            ' fs_zam_ZD receives only the loaded document and no grid values.
            wyst_blad = fs_zam_ZD(doc)

            If fmL IsNot Nothing Then
                fmL.ab((If(wyst_blad, "OK. Wygenerowano pliki XML poprawnie", "Błąd generowania plików XML")) & NewLine(1))
                fmL.LogProcent(Int((il_rob + 1) / DGVdane.Rows.Count * 100))
            End If

            PGbar.Value = Int((il_rob + 1) / DGVdane.Rows.Count * 100)

            If Not wyst_blad Then
                wszystko_OK = False
            Else
                id_dokumentow_eksportowanych.Add(DGVdane.Rows(il_rob).Cells("do_id_org").Value)
            End If


            Try
                doc.Zamknij()
                Marshal.ReleaseComObject(doc)
                doc = Nothing
            Catch ex2 As Exception

            End Try

        Next

        PGbar.Value = 100
        ' The extra Refresh and DoEvents let the bar visibly reach 100 before it is hidden.
        Refresh()
        Application.DoEvents()
        PGbar.Visible = False

        SkasujDokumentyWyslanePoprawnie(id_dokumentow_eksportowanych)

        If fmL Is Nothing Then tipshow(bt_generuj, "Zakończone.....") : lb_GenEPP.Visible = False

        Return wszystko_OK


    End Function

    ''' <summary>
    ''' Exports order confirmations through fs_xml_zam_potw. Every row must have do_DataWystZM,
    ''' do_DataDuplikat, do_NrZam and both podaj_iln values.
    ''' </summary>
    Private Function GenZK_ORDERSP_File(fmL As LogResult) As Boolean

        Dim CellToolTip As DataGridViewCell = Nothing
        Dim il_rob As Integer
        Dim doc As InsERT.SuDokument
        Dim id_dokumentow_eksportowanych As List(Of Integer)
        Dim wszystko_OK As Boolean
        Dim wyst_blad As Boolean
        id_dokumentow_eksportowanych = New List(Of Integer)
        wszystko_OK = True
        wyst_blad = False

        If Demo Then blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & NewLine(1) & "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)

        PGbar.Value = 0
        PGbar.Visible = True
        Refresh()
        Application.DoEvents()

        For il_rob = 0 To DGVdane.Rows.Count - 1

            If Demo And il_rob > 1 Then Exit For

            wyst_blad = False
            If IsDBNull(DGVdane.Rows(il_rob).Cells("do_DataWystZM").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_DataWystZM")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_DataWystZM")
                wyst_blad = True
            End If
            ' do_DataDuplikat is required because it is passed to fs_xml_zam_potw as the
            ' confirmation date.
            If IsDBNull(DGVdane.Rows(il_rob).Cells("do_DataDuplikat").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_DataDuplikat")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_DataDuplikat")
                wyst_blad = True
            End If
            If String.IsNullOrEmpty(podaj_iln(0, DGVdane.Rows(il_rob).Cells("do_fiid").Value)) Or
                    String.IsNullOrEmpty(podaj_iln(1, DGVdane.Rows(il_rob).Cells("do_fiidodb").Value)) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_fiNazwa")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_fiNazwa")
                wyst_blad = True
            End If
            ' OrElse keeps the string test from running on a DBNull value.
            If IsDBNull(DGVdane.Rows(il_rob).Cells("do_NrZam").Value) OrElse String.IsNullOrEmpty(DGVdane.Rows(il_rob).Cells("do_NrZam").Value) Then
                DGVdane.CurrentCell = DGVdane.Rows(il_rob).Cells("do_NrZam")
                CellToolTip = DGVdane.Rows(il_rob).Cells("do_NrZam")
                wyst_blad = True
            End If

            If wyst_blad Then
                If fmL Is Nothing Then
                    DGVdane.Focus()
                    TipShowUniGridCell(DGVdane, ToolTip1, "Brak danych !!!", CellToolTip, True)
                    DGVdane.Focus()
                    Return False
                Else
                    fmL.ab("Dla dokumentu: " & DGVdane.Rows(il_rob).Cells("do_NrOryg").Value & " ===> BŁAD: BRAK WSZYSTKICH WYMAGANYCH DANYCH" & NewLine(1))
                    wszystko_OK = False
                End If
            End If

        Next

        If Not wszystko_OK Then Return False

        For il_rob = 0 To DGVdane.Rows.Count - 1
            If Demo And il_rob > 1 Then Exit For

            Try
                doc = OSF.DokManager.WczytajDokument(DGVdane.Rows(il_rob).Cells("do_id_org").Value)
            Catch ex As Exception
                blad("Błąd wczytania dokumentu Sferta GT. " + DGVdane.Rows(il_rob).Cells("do_NrOryg").Value + " ID Dokumentu=" + DGVdane.Rows(il_rob).Cells("do_id_org").Value.ToString, ex, Nothing, Nothing)
                SkasujDokumentyWyslanePoprawnie(id_dokumentow_eksportowanych)
                Return False
            End Try

            If fmL IsNot Nothing Then
                fmL.ab(DGVdane.Rows(il_rob).Cells("do_NrOryg").Value + "   ")
                fmL.LogToFront()
            End If

            ' A DBNull order date would be replaced by 1 Jan 1900, which fs_xml_zam_potw treats as
            ' missing because it falls before 1980. The loaded document's Identyfikator is passed
            ' as doc_ZamDokId.
            wyst_blad = fs_xml_zam_potw(doc, DGVdane.Rows(il_rob).Cells("do_NrZam").Value, If(IsDBNull(DGVdane.Rows(il_rob).Cells("do_DataWystZM").Value), New Date(1900, 1, 1), DGVdane.Rows(il_rob).Cells("do_DataWystZM").Value),
                doc.Identyfikator, DGVdane.Rows(il_rob).Cells("do_DataDuplikat").Value)

            If fmL IsNot Nothing Then
                fmL.ab((If(wyst_blad, "OK. Wygenerowano pliki XML poprawnie", "Błąd generowania plików XML")) & NewLine(1))
                fmL.LogProcent(Int((il_rob + 1) / DGVdane.Rows.Count * 100))
            End If

            If wyst_blad Then
                id_dokumentow_eksportowanych.Add(DGVdane.Rows(il_rob).Cells("do_id_org").Value)
            Else
                wszystko_OK = False
            End If

            PGbar.Value = Int((il_rob + 1) / DGVdane.Rows.Count * 100)

            Try
                doc.Zamknij()
                Marshal.ReleaseComObject(doc)
                doc = Nothing
            Catch ex2 As Exception

            End Try

        Next

        PGbar.Value = 100
        Refresh()
        Application.DoEvents()
        PGbar.Visible = False

        SkasujDokumentyWyslanePoprawnie(id_dokumentow_eksportowanych)

        If fmL Is Nothing Then tipshow(bt_generuj, "Zakończone.....") : lb_GenEPP.Visible = False

        Return wszystko_OK


    End Function

    ''' <summary>
    ''' Returns the chosen builder's result. It returns False when the user declines, when
    ''' PodajDaneDokumentuzZK returns Nothing, or for version 6. Any WersjaECOD outside 0 to 6 also
    ''' returns False, because wstawione then keeps its default value.
    ''' </summary>
    Private Function fs_xml_zam_potw(oDoc As InsERT.SuDokument, doc_ZamNr As String, doc_ZamDt As Date, doc_ZamDokId As Integer, ByRef doc_ZamPotw_DT As Date) As Boolean

        Dim wstawione As Boolean
        Dim daneDok As cDokumentDaneKhZK


        ' When konf2.VBool5 is False, an empty order number or a date before 1 Jan 1980 triggers a
        ' question, and answering No (the default button) aborts. The question appears whether or
        ' not the caller has a log form.
        If Not konf2.VBool5 Then
            If String.IsNullOrEmpty(doc_ZamNr) OrElse doc_ZamDt < New Date(1980, 1, 1) Then
                If MsgBox("Brak istotnych danych zamówienia: data/numer" & NewLine(1) & "Czy kontynuować tworzenie XML dla Potwierdzenia Zamówienia ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Pytanie") = vbNo Then Return False
            End If
        End If


        daneDok = PodajDaneDokumentuzZK(oDoc, doc_ZamDokId, 3, doc_ZamNr, doc_ZamDt, True)

        If daneDok Is Nothing Then
            blad("Błąd wczytania danych dokumentu źródłowego", Nothing, Nothing, Nothing)
            Return False
        End If

        ' Versions 0 to 4 use the EDI XML builder, and version 5 uses the EDIFACT builder.
        Select Case daneDok.WersjaECOD

            Case 0, 1, 2, 3, 4

                wstawione = ZK_Potw_EDIXML_ORDERSP(oDoc, doc_ZamNr, doc_ZamDt, doc_ZamPotw_DT, daneDok)

            Case 5

                ' EDIFACT needs WersjaUprawenien of at least 320; a value of 319, for example,
                ' stops here with a message.
                If WersjaUprawenien < 320 Then
                    blad("Opcja generowania plików w formacie EDIFACT wymaga zakupu nowszej wersji programu", Nothing, Nothing, Nothing)
                    Return False
                Else
                    wstawione = ZK_Potw_EDIFACT_ORDERSP(oDoc, doc_ZamNr, doc_ZamDt, doc_ZamPotw_DT, daneDok)
                End If

            Case 6

                blad("Nie jest obsługiwany eksport w tej wersji EDI: KC Firma", Nothing, Nothing, Nothing)
                wstawione = False

        End Select

        Return wstawione

    End Function

    ''' <summary>
    ''' Shows a tip on any control using the form's ToolTip1 and fixed values for the last two
    ''' TipShowUni arguments.
    ''' </summary>
    Public Sub tipshow(obj As Control, tekst As String)
        TipShowUni(obj, ToolTip1, tekst, True, 1.5)
    End Sub

    ''' <summary>
    ''' Returns the next free do_id. The view is sorted ascending by do_id, so the last index holds
    ''' the largest id: ids 3, 7, 5 sort to 3, 5, 7 and give 7 + 1 = 8. An empty table gives 1, and
    ''' gaps are never reused.
    ''' </summary>
    Private Function newiddok() As Integer

        Dim myDataV1 As DataView
        myDataV1 = New DataView(DTdokumenty)
        myDataV1.Sort = "do_id"

        If DTdokumenty.Rows.Count > 0 Then
            newiddok = myDataV1(DTdokumenty.Rows.Count - 1).Item("do_id") + 1
        Else
            newiddok = 1
        End If

        myDataV1.Dispose()

    End Function

    ''' <summary>
    ''' Each checked radio button starts its generator with Nothing as the log, so missing data is
    ''' reported as grid tooltips. The generators' return values are not used.
    ''' </summary>
    Private Sub bt_generuj_Click(sender As Object, e As EventArgs) Handles bt_generuj.Click

        ' An empty document table stops the click before any generator runs.
        If DTdokumenty.Rows.Count = 0 Then TipShowUni(bt_generuj, "Brak danych !!!!", True, 1.5) : Exit Sub
        If RB_ZK_IN.Checked Then GenZKGT_Sfera(Nothing)
        If RB_ZK_POTW_OUT.Checked Then GenZK_ORDERSP_File(Nothing)

        If RB_FS_OUT.Checked Then GenFS_INVOICE_File(Nothing)

        If RB_KFS_OUT.Checked Then GenKFS_CORINVOICE_File(Nothing)

        If RB_ZD_OUT.Checked Then GenZD_ORDER_File(Nothing)

        If RB_FZ_IN.Checked Then GenFZGT_Sfera(Nothing)
        If RB_KFZ_IN.Checked Then GenKFZGT_Sfera(Nothing)

        If RB_AW_Wysylka.Checked Then GenFSWZ_DESADV_File(Nothing)

        PGbar.Visible = False

    End Sub

    ''' <summary>
    ''' Deletes the selected documents from DTdokumenty along with their item rows in DTpozycje and
    ''' VAT rows in DTsVat.
    ''' </summary>
    Private Sub bt_usun_Click(sender As Object, e As EventArgs) Handles bt_usun.Click


        Dim ID As Integer
        Dim ab As Integer
        Dim r As DataRow
        Dim tmp_listID As List(Of Integer)

        tmp_listID = New List(Of Integer)

        If DGVdane.SelectedRows.Count = 0 OrElse DGVdane.Rows.Count = 0 Then
            tipshow(bt_usun, "Nie zaznaczono żadnego dokumentu")
            Return
        End If

        ' Ids are collected before any removal, so deleting rows does not alter the selection
        ' being enumerated. The displayed value of column 0 is taken as the document id and
        ' converted to Integer when added.
        For Each row As DataGridViewRow In DGVdane.SelectedRows
            tmp_listID.Add(row.Cells(0).FormattedValue)
        Next

        For Each ID In tmp_listID

            For Each r In DTdokumenty.Rows
                ' Exit For right after Remove stops the enumeration before it continues over the
                ' changed Rows collection.
                If r("do_id") = ID Then DTdokumenty.Rows.Remove(r) : Exit For
            Next

            ab = 0
            ' After each removal the index resets to 0 and the scan restarts; non-matching rows
            ' advance ab until it reaches Count. With ob_doid values 5, 9, 5 and ID 5: index 0 is
            ' removed, 9 is skipped, the second 5 is removed, 9 is skipped again, and the loop
            ' ends.
            While ab + 1 <= DTpozycje.Rows.Count
                r = DTpozycje.Rows(ab)
                If r("ob_doid") = ID Then
                    DTpozycje.Rows.Remove(r)
                    ab = 0
                Else
                    ab = ab + 1
                End If
            End While

            ab = 0
            ' The same restart scan removes the VAT rows whose vt_doid matches the id.
            While ab + 1 <= DTsVat.Rows.Count
                r = DTsVat.Rows(ab)
                If r("vt_doid") = ID Then
                    DTsVat.Rows.Remove(r)
                    ab = 0
                Else
                    ab = ab + 1
                End If
            End While


        Next

        PGbar.Value = 0
        PGbar.Visible = False

        ' Once the table is empty, the label is hidden and the grid is reset through
        ' Ustaw_Grid_Dodatkowe. The flag passed is True when FS or AW mode is selected.
        If DTdokumenty.Rows.Count = 0 Then
            lb_GenEPP.Visible = False
            Ustaw_Grid_Dodatkowe(RB_FS_OUT.Checked OrElse RB_AW_Wysylka.Checked)
        Else
            lb_GenEPP.Visible = True
        End If

        DGVdane.Focus()

    End Sub

End Class
