' Configures the shared DGVdane grid and the controls around it for one document layout at a time:
' ustaw_dane_zamowienie, ustaw_dane_FZ (with or without CzyKorekta), ustaw_dane_faktury and
' ustaw_dane_korekty_faktury. Each layout method binds DTdokumenty, hides every bound column, then
' reveals and formats a fixed set of named columns and sorts by do_DataWyst ascending. The visible
' columns mix fixed-width date and amount columns with text columns that share the remaining
' width. The grid-wide ReadOnly flag and per-column ReadOnly decide which cells accept typing. The
' two invoice layouts also show PanelDown and reset the extra-data controls through
' Ustaw_Grid_Dodatkowe, passing True for invoices and False for corrections.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Switches the form into order mode and lays out a grid that is read-only throughout. It hides
    ''' lb_GenEPP, empties DTdokumenty and DTpozycje and relabels the action buttons. Clear removes
    ''' rows only, so the columns of DTdokumenty still exist for the binding and the name lookups
    ''' below.
    ''' </summary>
    Private Sub ustaw_dane_zamowienie()

        lb_GenEPP.Visible = False
        ' Each layout method resets the form-level dt2picker flag to False before configuring the
        ' grid.
        dt2picker = False
        DTdokumenty.Clear()
        DTpozycje.Clear()
        bt_DodajZbiorczo.Visible = True
        ' The ampersand marks the next letter as the Alt-key mnemonic, so Alt+K triggers this
        ' button; the captions below use Alt+D, Alt+U and Alt+S.
        bt_DodajZbiorczo.Text = "Dodaj z &katalogu Zamówienie zbiorczo"
        bt_dodaj.Text = "&Dodaj Zamówienie"
        bt_usun.Text = "&Usuń Zamówienie"
        bt_generuj.Text = "Wyślij do &Subiekt GT"

        ' Binding must come before the loop, because the grid generates one column per DataColumn
        ' on binding and the loop looks each one up by the same name. Any column that is not
        ' re-shown below stays hidden.
        DGVdane.DataSource = DTdokumenty
        For Each DC As DataColumn In DTdokumenty.Columns
            DGVdane.Columns(DC.ColumnName).Visible = False
        Next


        ' With the whole grid read-only, no per-column setting can make a cell editable in this
        ' mode.
        DGVdane.ReadOnly = True
        ' With fewer than four columns, only the hide step has run and the layout is skipped. Past
        ' this check every name below is looked up directly, so DTdokumenty is expected to contain
        ' all of them.
        If DGVdane.ColumnCount >= 4 Then
            ' Fill mode splits the width left over by columns set to AutoSizeMode None in
            ' proportion to FillWeight. Here the fixed columns take 80 + 80 + 125 = 285 pixels.
            ' do_finazwa, do_NrOryg and do_Uwagi share the rest at 150:90:130, so do_finazwa gets
            ' 150/370, about 41 percent.
            DGVdane.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DGVdane.Columns("do_DataWyst").Visible = True
            DGVdane.Columns("do_DataWyst").HeaderText = "Data wyst."
            ' DisplayIndex sets the on-screen order independently of the column order in
            ' DTdokumenty; the visible columns here are numbered 0 to 5.
            DGVdane.Columns("do_DataWyst").DisplayIndex = 0
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' The custom format shows a four-digit year, two-digit month and two-digit day joined
            ' by hyphens, whatever the user's regional date settings.
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Format = "yyyy-MM-dd"
            ' AutoSizeMode None takes this column out of Fill sizing so that Width holds.
            ' Resizable NotSet lets the grid-wide resize setting decide whether users can drag it.
            DGVdane.Columns("do_DataWyst").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWyst").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWyst").Width = 80


            DGVdane.Columns("do_TerminReal").Visible = True
            DGVdane.Columns("do_TerminReal").DisplayIndex = 1
            DGVdane.Columns("do_TerminReal").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_TerminReal").HeaderText = "Termin real."
            DGVdane.Columns("do_TerminReal").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_TerminReal").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_TerminReal").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_TerminReal").Width = 80

            DGVdane.Columns("do_finazwa").Visible = True
            DGVdane.Columns("do_finazwa").HeaderText = "Firma"
            DGVdane.Columns("do_finazwa").FillWeight = 150
            DGVdane.Columns("do_finazwa").DisplayIndex = 2


            DGVdane.Columns("do_NrOryg").Visible = True
            DGVdane.Columns("do_NrOryg").HeaderText = "Numer zamówienia"
            DGVdane.Columns("do_NrOryg").FillWeight = 90
            DGVdane.Columns("do_NrOryg").DisplayIndex = 3


            DGVdane.Columns("do_WartNetto").Visible = True
            DGVdane.Columns("do_WartNetto").DisplayIndex = 4
            ' Commas mark digit grouping and the 0.00 part forces at least one integer digit and
            ' exactly two decimals. So 1234.5 shows as 1,234.50 and 0 as 0.00, with the actual
            ' group and decimal symbols taken from the current culture.
            DGVdane.Columns("do_WartNetto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartNetto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartNetto").HeaderText = "Wart. netto klienta"
            DGVdane.Columns("do_WartNetto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartNetto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartNetto").Width = 125

            DGVdane.Columns("do_Uwagi").Visible = True
            DGVdane.Columns("do_Uwagi").HeaderText = "Uwagi"
            DGVdane.Columns("do_Uwagi").FillWeight = 130
            DGVdane.Columns("do_Uwagi").DisplayIndex = 5
            DGVdane.Columns("do_Uwagi").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft


            ' Sorting a grid bound to a DataTable sorts through its data view, so the display runs
            ' earliest do_DataWyst first while the rows of DTdokumenty keep their own order.
            DGVdane.Sort(DGVdane.Columns("do_DataWyst"), System.ComponentModel.ListSortDirection.Ascending)

            DGVdane.Columns("do_NrKoryg").Visible = False
            DGVdane.Columns("do_DataWystKoryg").Visible = False
            DGVdane.Columns("do_DataWyst").ReadOnly = True
            DGVdane.Columns("do_finazwa").ReadOnly = True
            DGVdane.Columns("do_WartNetto").ReadOnly = True
            DGVdane.Columns("do_Uwagi").ReadOnly = True

            ' Order mode has no lower panel; the 8-pixel bottom padding keeps a gap below the
            ' grid, whereas the invoice layouts show PanelDown and set the bottom padding to 0.
            PanelDown.Visible = False
            PanelGrid.Padding = New Padding(8, 0, 0, 8)
        End If
    End Sub

    ''' <summary>
    ''' Lays out the grid for the FZ view, with CzyKorekta selecting the correction variant. Unlike
    ''' order mode, it neither clears DTdokumenty nor changes the button captions.
    ''' </summary>
    Private Sub ustaw_dane_FZ(CzyKorekta As Boolean)

        DGVdane.DataSource = DTdokumenty
        dt2picker = False
        ' Every bound column is first hidden and made read-only. As a result, only the columns
        ' reopened below, do_NrZam and do_DataWystZM, accept input.
        For Each DC As DataColumn In DTdokumenty.Columns
            DGVdane.Columns(DC.ColumnName).Visible = False
            DGVdane.Columns(DC.ColumnName).ReadOnly = True
        Next


        ' The grid itself must be editable for a per-column ReadOnly = False to take effect.
        ' EditOnKeystroke starts editing as soon as the user types into a cell, and the editing
        ' icon marks the edited row in the row header.
        DGVdane.ReadOnly = False
        DGVdane.EditMode = DataGridViewEditMode.EditOnKeystroke
        DGVdane.ShowEditingIcon = True

        ' Without a correction, the fixed columns take 70 + 85 + 110 + 110 = 375 pixels and the
        ' fill columns share the rest at 150:90:90. In the correction variant, do_DataWystKoryg
        ' adds 85 fixed pixels and do_NrKoryg adds weight 70, so do_finazwa drops from 150/330 to
        ' 150/400 of the fill width.
        If DGVdane.ColumnCount >= 4 Then
            DGVdane.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DGVdane.Columns("do_DataWyst").Visible = True
            DGVdane.Columns("do_DataWyst").HeaderText = "Data wyst."
            DGVdane.Columns("do_DataWyst").DisplayIndex = 0
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWyst").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWyst").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWyst").Width = 70

            DGVdane.Columns("do_finazwa").Visible = True
            DGVdane.Columns("do_finazwa").HeaderText = "Firma"
            DGVdane.Columns("do_finazwa").FillWeight = 150
            DGVdane.Columns("do_finazwa").DisplayIndex = 1

            DGVdane.Columns("do_NrOryg").Visible = True
            ' The same do_NrOryg column is used in both variants; only its header text differs
            ' with CzyKorekta.
            If CzyKorekta Then
                DGVdane.Columns("do_NrOryg").HeaderText = "Numer korekty"
            Else
                DGVdane.Columns("do_NrOryg").HeaderText = "Numer faktury"
            End If
            DGVdane.Columns("do_NrOryg").FillWeight = 90
            DGVdane.Columns("do_NrOryg").DisplayIndex = 2

            ' DisplayIndex jumps from 2 to 5, but hidden columns hold the skipped positions, so on
            ' screen do_NrZam still appears right after do_NrOryg.
            DGVdane.Columns("do_NrZam").Visible = True
            DGVdane.Columns("do_NrZam").HeaderText = "Numer zamówienia"
            DGVdane.Columns("do_NrZam").FillWeight = 90
            DGVdane.Columns("do_NrZam").DisplayIndex = 5
            DGVdane.Columns("do_NrZam").ReadOnly = False

            DGVdane.Columns("do_DataWystZM").Visible = True
            DGVdane.Columns("do_DataWystZM").DisplayIndex = 6
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWystZM").ReadOnly = False
            DGVdane.Columns("do_DataWystZM").HeaderText = "Data zam."
            DGVdane.Columns("do_DataWystZM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWystZM").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWystZM").Width = 85

            DGVdane.Columns("do_WartNetto").Visible = True
            DGVdane.Columns("do_WartNetto").DisplayIndex = 7
            DGVdane.Columns("do_WartNetto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartNetto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartNetto").ReadOnly = True
            DGVdane.Columns("do_WartNetto").HeaderText = "Wart. netto"
            DGVdane.Columns("do_WartNetto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartNetto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartNetto").Width = 110

            DGVdane.Columns("do_WartBrutto").Visible = True
            DGVdane.Columns("do_WartBrutto").DisplayIndex = 8
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartBrutto").ReadOnly = True
            DGVdane.Columns("do_WartBrutto").HeaderText = "Wart. brutto"
            DGVdane.Columns("do_WartBrutto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartBrutto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartBrutto").Width = 110


            ' Visibility follows CzyKorekta directly. In the correction variant both columns are
            ' shown but stay read-only, unlike in ustaw_dane_korekty_faktury, where they are
            ' editable.
            DGVdane.Columns("do_NrKoryg").Visible = CzyKorekta
            DGVdane.Columns("do_DataWystKoryg").Visible = CzyKorekta
            If CzyKorekta Then
                DGVdane.Columns("do_DataWystKoryg").DisplayIndex = 9
                DGVdane.Columns("do_DataWystKoryg").DefaultCellStyle.Format = "yyyy-MM-dd"
                DGVdane.Columns("do_DataWystKoryg").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                DGVdane.Columns("do_DataWystKoryg").ReadOnly = True
                DGVdane.Columns("do_DataWystKoryg").HeaderText = "Data dok kor"
                DGVdane.Columns("do_DataWystKoryg").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                DGVdane.Columns("do_DataWystKoryg").Resizable = DataGridViewTriState.NotSet
                DGVdane.Columns("do_DataWystKoryg").Width = 85

                DGVdane.Columns("do_NrKoryg").Visible = True
                DGVdane.Columns("do_NrKoryg").HeaderText = "Dok.Korygowany"
                DGVdane.Columns("do_NrKoryg").ReadOnly = True
                DGVdane.Columns("do_NrKoryg").FillWeight = 70
                DGVdane.Columns("do_NrKoryg").DisplayIndex = 10
            End If
            DGVdane.Sort(DGVdane.Columns("do_DataWyst"), System.ComponentModel.ListSortDirection.Ascending)
            DGVdane.Columns("do_DataWyst").ReadOnly = True
            DGVdane.Columns("do_finazwa").ReadOnly = True
            DGVdane.Columns("do_Uwagi").ReadOnly = True

            ' As in order mode, the lower panel is hidden and the grid keeps an 8-pixel bottom
            ' padding. Ustaw_Grid_Dodatkowe is not called here, so the extra-data controls keep
            ' whatever state they had.
            PanelDown.Visible = False
            PanelGrid.Padding = New Padding(8, 0, 0, 8)
        End If
    End Sub


    ''' <summary>
    ''' Lays out the grid for invoices. RB_FS_OUT decides how the do_Duplikat and do_DataDuplikat
    ''' pair is labelled and sized. The method ends by showing PanelDown and resetting the
    ''' extra-data controls through Ustaw_Grid_Dodatkowe with FS = True.
    ''' </summary>
    Private Sub ustaw_dane_faktury()
        DGVdane.DataSource = DTdokumenty
        dt2picker = False
        For Each DC As DataColumn In DTdokumenty.Columns
            DGVdane.Columns(DC.ColumnName).Visible = False
            DGVdane.Columns(DC.ColumnName).ReadOnly = True
        Next

        DGVdane.ReadOnly = False
        DGVdane.EditMode = DataGridViewEditMode.EditOnKeystroke
        DGVdane.ShowEditingIcon = True
        ' With RB_FS_OUT checked, the fixed columns take 70 + 55 + 75 + 85 + 110 = 395 pixels;
        ' unchecked, they take 70 + 110 + 80 + 85 + 110 = 455. In both cases do_finazwa, do_NrOryg
        ' and do_NrZam share what is left at 150:90:145.
        If DGVdane.ColumnCount >= 4 Then
            DGVdane.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DGVdane.Columns("do_DataWyst").Visible = True
            DGVdane.Columns("do_DataWyst").HeaderText = "Data wyst."
            DGVdane.Columns("do_DataWyst").DisplayIndex = 0
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Format = "yyyy-MM-dd"


            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWyst").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWyst").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWyst").Width = 70

            DGVdane.Columns("do_finazwa").Visible = True
            DGVdane.Columns("do_finazwa").HeaderText = "Firma"
            DGVdane.Columns("do_finazwa").FillWeight = 150
            DGVdane.Columns("do_finazwa").DisplayIndex = 1

            DGVdane.Columns("do_NrOryg").Visible = True
            DGVdane.Columns("do_NrOryg").HeaderText = "Numer faktury"
            DGVdane.Columns("do_NrOryg").FillWeight = 90
            DGVdane.Columns("do_NrOryg").DisplayIndex = 2

            ' This editable column changes role with RB_FS_OUT. When it is checked, the column
            ' appears under the "Duplikat" header at 55 pixels. Otherwise the same data column is
            ' relabelled "Podaj Datę Dostawy" and widened to 110 to match the longer header.
            DGVdane.Columns("do_Duplikat").Visible = True
            DGVdane.Columns("do_Duplikat").ReadOnly = False
            DGVdane.Columns("do_Duplikat").HeaderText = If(RB_FS_OUT.Checked, "Duplikat", "Podaj Datę Dostawy")
            DGVdane.Columns("do_Duplikat").DisplayIndex = 3
            DGVdane.Columns("do_Duplikat").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_Duplikat").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_Duplikat").Width = If(RB_FS_OUT.Checked, 55, 110)

            ' This date column is relabelled by RB_FS_OUT in step with do_Duplikat. It is
            ' read-only here, so users cannot type a value into it in this grid.
            DGVdane.Columns("do_DataDuplikat").Visible = True
            DGVdane.Columns("do_DataDuplikat").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataDuplikat").DisplayIndex = 4
            DGVdane.Columns("do_DataDuplikat").ReadOnly = True
            DGVdane.Columns("do_DataDuplikat").HeaderText = If(RB_FS_OUT.Checked, "Data dupl.", "Data Dostawy")
            DGVdane.Columns("do_DataDuplikat").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataDuplikat").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataDuplikat").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataDuplikat").Width = If(RB_FS_OUT.Checked, 75, 80)

            ' Together with do_DataWystZM below, this leaves do_Duplikat, do_NrZam and
            ' do_DataWystZM as the only columns a user can edit in this layout.
            DGVdane.Columns("do_NrZam").Visible = True
            DGVdane.Columns("do_NrZam").HeaderText = "Numer zamówienia"
            DGVdane.Columns("do_NrZam").FillWeight = 145
            DGVdane.Columns("do_NrZam").DisplayIndex = 5
            DGVdane.Columns("do_NrZam").ReadOnly = False

            DGVdane.Columns("do_DataWystZM").Visible = True
            DGVdane.Columns("do_DataWystZM").HeaderText = "Data zam."
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWystZM").DisplayIndex = 6
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWystZM").ReadOnly = False
            DGVdane.Columns("do_DataWystZM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWystZM").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWystZM").Width = 85

            DGVdane.Columns("do_WartBrutto").Visible = True
            DGVdane.Columns("do_WartBrutto").DisplayIndex = 7
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartBrutto").ReadOnly = True
            DGVdane.Columns("do_WartBrutto").HeaderText = "Wart. brutto"
            DGVdane.Columns("do_WartBrutto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartBrutto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartBrutto").Width = 110


            DGVdane.Sort(DGVdane.Columns("do_DataWyst"), System.ComponentModel.ListSortDirection.Ascending)

            DGVdane.Columns("do_NrKoryg").Visible = False
            DGVdane.Columns("do_DataWystKoryg").Visible = False
            DGVdane.Columns("do_DataWyst").ReadOnly = True
            DGVdane.Columns("do_finazwa").ReadOnly = True
            DGVdane.Columns("do_WartNetto").ReadOnly = True
            DGVdane.Columns("do_Uwagi").ReadOnly = True

            ' Ustaw_Grid_Dodatkowe is reached only inside the column-count guard, so a grid
            ' without a schema leaves the extra-data controls unchanged.
            PanelDown.Visible = True
            PanelGrid.Padding = New Padding(8, 0, 0, 0)
            Ustaw_Grid_Dodatkowe(True)
        End If
    End Sub
    ''' <summary>
    ''' Resets the extra-data controls to a display-only, empty state. The text boxes are enabled
    ''' but read-only, so their contents can be selected and copied but not edited. The date pickers
    ''' and the two checkboxes are disabled outright. FS decides whether the return-document and
    ''' correction-reason fields are greyed out.
    ''' </summary>
    Private Sub Ustaw_Grid_Dodatkowe(FS As Boolean)

        ' The group is visible only when RB_AW_Wysylka, RB_FS_OUT or RB_KFS_OUT is checked. With
        ' any other radio button selected, the controls below are still reset but not shown.
        gr_dodatkowe.Visible = RB_AW_Wysylka.Checked Or RB_FS_OUT.Checked Or RB_KFS_OUT.Checked
        lb_DodZamNR.Enabled = True
        tx_DodZamNR.Enabled = True
        tx_DodZamNR.ReadOnly = True
        lb_DodZamDt.Enabled = True
        dt_DodZamDt.Enabled = False
        lb_DodWZNR.Enabled = True
        tx_DodWZNR.Enabled = True
        tx_DodWZNR.ReadOnly = True
        dt_DodWZDt.Enabled = False
        ' For FS = True, as passed by the invoice layout, these labels and boxes are greyed out.
        ' For FS = False, as passed by the correction layout, they are enabled but still
        ' read-only.
        lb_DodDokZwrotDt.Enabled = Not FS
        dt_DodDokZwrotDt.Enabled = False
        lb_DodDokZwrotNr.Enabled = Not FS
        tx_DodDokZwrotNr.Enabled = Not FS
        tx_DodDokZwrotNr.ReadOnly = True
        lb_DodPowodKorekty.Enabled = Not FS
        tx_DodPowodKorekty.Enabled = Not FS
        tx_DodPowodKorekty.ReadOnly = True
        ' tx_DodPowodKorekty is made visible in both cases, so only its Enabled flag differs
        ' between the two layouts.
        tx_DodPowodKorekty.Visible = True
        ch_DodKFS_PrzyczKorSubiekt.Enabled = False
        ch_DodKFS_WspolnyPowodKorekty.Enabled = False

        ' Each call empties the text boxes and sets dt_DodDokZwrotDt and dt_DodZamDt to the
        ' current date and time.
        tx_DodDokZwrotNr.Text = ""
        tx_DodPowodKorekty.Text = ""

        tx_DodZamNR.Text = ""

        tx_DodWZNR.Text = ""
        dt_DodDokZwrotDt.Value = Date.Now
        dt_DodZamDt.Value = Date.Now
        pic_Przeczytaj.Visible = False


    End Sub

    ''' <summary>
    ''' Lays out the grid for invoice corrections. It follows the invoice layout, but uses the
    ''' "Duplikat" headers whatever RB_FS_OUT is set to and adds do_NrKoryg and do_DataWystKoryg as
    ''' editable columns. It ends by calling Ustaw_Grid_Dodatkowe with FS = False.
    ''' </summary>
    Private Sub ustaw_dane_korekty_faktury()

        DGVdane.DataSource = DTdokumenty
        dt2picker = False
        For Each DC As DataColumn In DTdokumenty.Columns
            DGVdane.Columns(DC.ColumnName).Visible = False
            DGVdane.Columns(DC.ColumnName).ReadOnly = True
        Next

        DGVdane.ReadOnly = False
        DGVdane.EditMode = DataGridViewEditMode.EditOnKeystroke
        DGVdane.ShowEditingIcon = True
        ' Here the fixed columns take 70 + 55 + 79 + 79 + 79 + 90 = 452 pixels. do_finazwa,
        ' do_NrOryg, do_NrZam and do_NrKoryg share the rest at 130:100:100:100, so do_finazwa gets
        ' 130/430, about 30 percent.
        If DGVdane.ColumnCount >= 4 Then

            DGVdane.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            DGVdane.Columns("do_DataWyst").Visible = True
            DGVdane.Columns("do_DataWyst").HeaderText = "Data wyst."
            DGVdane.Columns("do_DataWyst").DisplayIndex = 0
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWyst").DefaultCellStyle.Format = "yyyy-MM-dd"

            DGVdane.Columns("do_DataWyst").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWyst").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWyst").Width = 70

            DGVdane.Columns("do_finazwa").Visible = True
            DGVdane.Columns("do_finazwa").HeaderText = "Firma"
            DGVdane.Columns("do_finazwa").FillWeight = 130
            DGVdane.Columns("do_finazwa").DisplayIndex = 1

            DGVdane.Columns("do_NrOryg").Visible = True
            DGVdane.Columns("do_NrOryg").HeaderText = "Numer faktury"
            DGVdane.Columns("do_NrOryg").FillWeight = 100
            DGVdane.Columns("do_NrOryg").DisplayIndex = 2

            DGVdane.Columns("do_Duplikat").Visible = True
            DGVdane.Columns("do_Duplikat").ReadOnly = False
            DGVdane.Columns("do_Duplikat").HeaderText = "Duplikat"
            DGVdane.Columns("do_Duplikat").DisplayIndex = 3
            DGVdane.Columns("do_Duplikat").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_Duplikat").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_Duplikat").Width = 55

            DGVdane.Columns("do_DataDuplikat").Visible = True
            DGVdane.Columns("do_DataDuplikat").DisplayIndex = 4
            DGVdane.Columns("do_DataDuplikat").ReadOnly = True
            DGVdane.Columns("do_DataDuplikat").HeaderText = "Data dupl."
            DGVdane.Columns("do_DataDuplikat").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataDuplikat").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataDuplikat").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataDuplikat").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataDuplikat").Width = 79

            DGVdane.Columns("do_NrZam").Visible = True
            DGVdane.Columns("do_NrZam").HeaderText = "Numer zamówienia"
            DGVdane.Columns("do_NrZam").FillWeight = 100
            DGVdane.Columns("do_NrZam").DisplayIndex = 5
            DGVdane.Columns("do_NrZam").ReadOnly = False

            DGVdane.Columns("do_DataWystZM").Visible = True
            DGVdane.Columns("do_DataWystZM").HeaderText = "Data zam."
            DGVdane.Columns("do_DataWystZM").DisplayIndex = 6
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWystZM").ReadOnly = False
            DGVdane.Columns("do_DataWystZM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWystZM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWystZM").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWystZM").Width = 79

            ' This layout opens five columns to input: do_Duplikat, do_NrZam, do_DataWystZM,
            ' do_NrKoryg and do_DataWystKoryg.
            DGVdane.Columns("do_NrKoryg").Visible = True
            DGVdane.Columns("do_NrKoryg").HeaderText = "Numer fs koryg."
            DGVdane.Columns("do_NrKoryg").FillWeight = 100
            DGVdane.Columns("do_NrKoryg").DisplayIndex = 7
            DGVdane.Columns("do_NrKoryg").ReadOnly = False

            DGVdane.Columns("do_DataWystKoryg").Visible = True
            DGVdane.Columns("do_DataWystKoryg").HeaderText = "Data fs kor."
            DGVdane.Columns("do_DataWystKoryg").DisplayIndex = 8
            DGVdane.Columns("do_DataWystKoryg").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVdane.Columns("do_DataWystKoryg").DefaultCellStyle.Format = "yyyy-MM-dd"
            DGVdane.Columns("do_DataWystKoryg").ReadOnly = False
            DGVdane.Columns("do_DataWystKoryg").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_DataWystKoryg").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_DataWystKoryg").Width = 79

            DGVdane.Columns("do_WartBrutto").Visible = True
            DGVdane.Columns("do_WartBrutto").HeaderText = "Wart. brutto"
            DGVdane.Columns("do_WartBrutto").ReadOnly = True
            DGVdane.Columns("do_WartBrutto").DisplayIndex = 9
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Format = "###,###,###,##0.00"
            DGVdane.Columns("do_WartBrutto").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVdane.Columns("do_WartBrutto").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            DGVdane.Columns("do_WartBrutto").Resizable = DataGridViewTriState.NotSet
            DGVdane.Columns("do_WartBrutto").Width = 90


            DGVdane.Columns("do_DataWyst").ReadOnly = True
            DGVdane.Columns("do_finazwa").ReadOnly = True
            DGVdane.Columns("do_WartNetto").ReadOnly = True
            DGVdane.Columns("do_Uwagi").ReadOnly = True
            DGVdane.Sort(DGVdane.Columns("do_DataWyst"), System.ComponentModel.ListSortDirection.Ascending)
            ' The panel arrangement matches the invoice layout, but FS = False enables the
            ' return-document and correction-reason controls in the extra-data group.
            PanelDown.Visible = True
            PanelGrid.Padding = New Padding(8, 0, 0, 0)
            Ustaw_Grid_Dodatkowe(False)
        End If


    End Sub

End Class
