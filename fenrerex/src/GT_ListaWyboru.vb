Namespace fenrerex
    ''' <summary>
    ''' The dialog of the list pickers (GT_KhList, GT_TwList, GT_DokList): a grid of records with a
    ''' search box above it (every typed word must appear in one of the shown columns), OK and
    ''' Anuluj. With WyborWielu each row has a tick box and the ticked rows are chosen (the current
    ''' row when none is ticked); otherwise the current row is chosen. Enter or a double click
    ''' chooses too. The caller may put its own controls in pnGora, above the search box.
    ''' </summary>
    Friend Class GT_ListaWyboru
        Inherits Form

        Private Const KolumnaWybrany As String = "_Wybrany"

        ''' <summary>
        ''' Docked at the top and added to Controls after pnSzukaj, so it is laid out above the
        ''' search box; being AutoSize with wrapping, it grows with whatever the caller puts in it
        ''' and takes no room when empty.
        ''' </summary>
        Friend pnGora As New FlowLayoutPanel
        Private txSzukaj As New TextBox
        Private WithEvents dgv As New DataGridView
        Private WithEvents btOK As New Button
        Private WithEvents btAnuluj As New Button
        ''' <summary>
        ''' Set once in the constructor; it decides whether UstawDane adds the tick column, which
        ''' also makes grid column 0 the tick box in the click handlers.
        ''' </summary>
        Private WyborWielu As Boolean
        Private dt As DataTable = Nothing
        Private dv As DataView = Nothing
        Private KolumnaId As String = ""
        ''' <summary>
        ''' The Kolumny keys of the last UstawDane; Filtruj matches each typed word against exactly
        ''' these columns, not the id column or the tick column.
        ''' </summary>
        Private KolumnySzukania As New List(Of String)

        Public Sub New(ByVal Tytul As String, ByVal WielokrotnyWybor As Boolean)
            WyborWielu = WielokrotnyWybor
            Text = Tytul
            StartPosition = FormStartPosition.CenterParent
            ShowInTaskbar = False
            MinimizeBox = False
            Size = New Size(900, 550)
            MinimumSize = New Size(500, 300)

            pnGora.Dock = DockStyle.Top
            pnGora.AutoSize = True
            pnGora.WrapContents = True

            Dim pnSzukaj As New Panel
            pnSzukaj.Dock = DockStyle.Top
            pnSzukaj.Height = 30
            pnSzukaj.Padding = New Padding(8, 4, 8, 4)
            Dim lbSzukaj As New Label
            lbSzukaj.Text = "Szukaj:"
            lbSzukaj.AutoSize = False
            lbSzukaj.Width = 60
            lbSzukaj.TextAlign = ContentAlignment.MiddleLeft
            lbSzukaj.Dock = DockStyle.Left
            txSzukaj.Dock = DockStyle.Fill
            pnSzukaj.Controls.Add(txSzukaj)
            pnSzukaj.Controls.Add(lbSzukaj)
            AddHandler txSzukaj.TextChanged, AddressOf txSzukaj_TextChanged
            AddHandler txSzukaj.KeyDown, AddressOf txSzukaj_KeyDown

            Dim pnDol As New Panel
            pnDol.Dock = DockStyle.Bottom
            pnDol.Height = 40
            btOK.Text = "&OK"
            btOK.Size = New Size(90, 26)
            btAnuluj.Text = "&Anuluj"
            btAnuluj.Size = New Size(90, 26)
            btAnuluj.DialogResult = DialogResult.Cancel
            ' These positions are taken from the panel's width before docking sizes it; the Right
            ' anchor then keeps the same gap to the right edge as the panel and the form widen.
            btAnuluj.Location = New Point(pnDol.Width - 100, 7)
            btOK.Location = New Point(pnDol.Width - 200, 7)
            btAnuluj.Anchor = AnchorStyles.Right Or AnchorStyles.Top
            btOK.Anchor = AnchorStyles.Right Or AnchorStyles.Top
            pnDol.Controls.Add(btOK)
            pnDol.Controls.Add(btAnuluj)

            dgv.Dock = DockStyle.Fill
            dgv.AutoGenerateColumns = False
            dgv.AllowUserToAddRows = False
            dgv.AllowUserToDeleteRows = False
            dgv.AllowUserToResizeRows = False
            dgv.RowHeadersVisible = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.MultiSelect = False
            dgv.EditMode = DataGridViewEditMode.EditProgrammatically

            ' The last control added is docked first: pnDol takes the bottom, pnGora the top edge,
            ' pnSzukaj the strip under it, and dgv fills what is left.
            Controls.Add(dgv)
            Controls.Add(pnSzukaj)
            Controls.Add(pnGora)
            Controls.Add(pnDol)
            ' Escape and Anuluj close with Cancel through btAnuluj.DialogResult; btOK has none, so
            ' OK goes through Zatwierdz.
            CancelButton = btAnuluj
            ActiveControl = txSzukaj
        End Sub

        Friend Property Szukaj As String
            Get
                Return txSzukaj.Text
            End Get
            Set(ByVal value As String)
                txSzukaj.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Shows the rows of Dane: Kolumny holds pairs of column name and header text, in order.
        ''' Rows ticked before stay ticked when the same ids come again.
        ''' </summary>
        Friend Sub UstawDane(ByVal Dane As DataTable, ByVal IdKolumna As String, ByVal Kolumny As List(Of KeyValuePair(Of String, String)))
            ' Read from the previous table before dt is replaced, so the ticks can be carried over
            ' by id; on the first call dt is Nothing and the list is empty.
            Dim byly As List(Of Integer) = Zaznaczone()
            KolumnaId = IdKolumna
            dt = Dane
            ' The tick column is added only when the table lacks it; a table passed again keeps
            ' its own ticks.
            If WyborWielu AndAlso Not dt.Columns.Contains(KolumnaWybrany) Then
                dt.Columns.Add(KolumnaWybrany, GetType(Boolean))
                For Each rw As DataRow In dt.Rows
                    ' For example, with ids 5 and 9 ticked before and a new table holding 9 and
                    ' 12, only row 9 starts ticked.
                    rw(KolumnaWybrany) = byly.Contains(CInt(rw(KolumnaId)))
                Next
            End If

            ' The grid is unbound before its columns are cleared, so the old view is not rebound
            ' to an empty column set.
            dgv.DataSource = Nothing
            dgv.Columns.Clear()
            KolumnySzukania.Clear()
            If WyborWielu Then
                Dim kc As New DataGridViewCheckBoxColumn
                kc.DataPropertyName = KolumnaWybrany
                kc.HeaderText = ""
                kc.Width = 30
                dgv.Columns.Add(kc)
            End If
            For Each k As KeyValuePair(Of String, String) In Kolumny
                Dim c As New DataGridViewTextBoxColumn
                c.DataPropertyName = k.Key
                c.HeaderText = k.Value
                c.SortMode = DataGridViewColumnSortMode.Automatic
                ' Every key of Kolumny must name a column of Dane; a missing name leaves
                ' Columns(k.Key) as Nothing and the read of DataType fails.
                Dim typ As Type = dt.Columns(k.Key).DataType
                If typ Is GetType(Decimal) OrElse typ Is GetType(Double) Then
                    c.DefaultCellStyle.Format = "N2"
                    c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                ElseIf typ Is GetType(DateTime) Then
                    c.DefaultCellStyle.Format = "yyyy-MM-dd"
                End If
                dgv.Columns.Add(c)
                KolumnySzukania.Add(k.Key)
            Next
            dv = New DataView(dt)
            dgv.DataSource = dv
            ' The text already in the search box is applied to the new view at once.
            Filtruj()
            UstawSzerokosci()
        End Sub

        ''' <summary>
        ''' Shows the rows of Dane (as UstawDane does) over fm with Szukaj in the search box, and
        ''' returns the ids of the chosen rows (an empty list when cancelled).
        ''' </summary>
        Friend Shared Function Wybierz(ByVal fm As Form, ByVal Tytul As String, ByVal WielokrotnyWybor As Boolean, ByVal Dane As DataTable, ByVal IdKolumna As String,
                                       ByVal Kolumny As List(Of KeyValuePair(Of String, String)), ByVal Szukaj As String) As List(Of Integer)
            Using fmL As New GT_ListaWyboru(Tytul, WielokrotnyWybor)
                fmL.UstawDane(Dane, IdKolumna, Kolumny)
                fmL.Szukaj = Szukaj
                ' WybraneId is read before Using disposes the form; any other result falls through
                ' to the empty list.
                If fmL.ShowDialog(fm) = DialogResult.OK Then Return fmL.WybraneId()
            End Using
            Return New List(Of Integer)
        End Function

        ''' <summary>
        ''' Ids of the chosen rows, see the class.
        ''' </summary>
        Friend Function WybraneId() As List(Of Integer)
            Dim wynik As List(Of Integer) = Zaznaczone()
            ' Without ticks the current row counts; if the filter leaves no rows, CurrentRow is
            ' Nothing and OK still returns an empty list.
            If wynik.Count = 0 AndAlso dgv.CurrentRow IsNot Nothing Then
                wynik.Add(CInt(DirectCast(dgv.CurrentRow.DataBoundItem, DataRowView)(KolumnaId)))
            End If
            Return wynik
        End Function

        ''' <summary>
        ''' Each text column as wide as its header and its widest value (of the first 500 rows),
        ''' at most 350 pixels.
        ''' </summary>
        Private Sub UstawSzerokosci()
            Dim f As Font = dgv.Font
            For Each c As DataGridViewColumn In dgv.Columns
                If TypeOf c IsNot DataGridViewTextBoxColumn Then Continue For
                Dim szer As Integer = TextRenderer.MeasureText(c.HeaderText, f).Width + 12
                Dim n As Integer = 0
                ' Rows come from the whole table, not the filtered view, so the widths stay the
                ' same while the user types.
                For Each rw As DataRow In dt.Rows
                    n += 1
                    If n > 500 Then Exit For
                    Dim o As Object = rw(c.DataPropertyName)
                    If IsDBNull(o) Then Continue For
                    ' Values are formatted as their columns show them, so the measured text
                    ' matches the cell text.
                    Dim tekst As String = If(TypeOf o Is DateTime, CDate(o).ToString(c.DefaultCellStyle.Format),
                                             If(TypeOf o Is Decimal OrElse TypeOf o Is Double, CDec(o).ToString("N2"), o.ToString))
                    szer = Math.Max(szer, TextRenderer.MeasureText(tekst, f).Width + 12)
                Next
                c.Width = Math.Min(szer, 350)
            Next
        End Sub

        Private Function Zaznaczone() As List(Of Integer)
            Dim wynik As New List(Of Integer)
            ' In single-choice mode there is no tick column, so this is empty and WybraneId falls
            ' back to the current row.
            If dt Is Nothing OrElse Not dt.Columns.Contains(KolumnaWybrany) Then Return wynik
            For Each rw As DataRow In dt.Rows
                If Wybrany(rw(KolumnaWybrany)) Then wynik.Add(CInt(rw(KolumnaId)))
            Next
            Return wynik
        End Function

        Private Shared Function Wybrany(ByVal Znacznik As Object) As Boolean
            ' A DBNull tick counts as not ticked.
            Return Not IsDBNull(Znacznik) AndAlso CBool(Znacznik)
        End Function

        Private Sub Filtruj()
            If dv Is Nothing Then Exit Sub
            Dim warunek As String = ""
            ' Each word must match at least one column and all words must match; for example "ab
            ' c" gives (A LIKE '%ab%' OR B LIKE '%ab%') AND (A LIKE '%c%' OR B LIKE '%c%').
            For Each slowo As String In txSzukaj.Text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim w As New System.Text.StringBuilder
                For Each ch As Char In slowo
                    Select Case ch
                        ' A quote is doubled so it stays inside the string literal; *, %, [ and ]
                        ' are wrapped in brackets so RowFilter's LIKE takes them as plain
                        ' characters, not wildcards.
                        Case "'"c
                            w.Append("''")
                        Case "*"c, "%"c, "["c, "]"c
                            w.Append("[" & ch & "]")
                        Case Else
                            w.Append(ch)
                    End Select
                Next
                Dim lub As New List(Of String)
                For Each k As String In KolumnySzukania
                    ' CONVERT to System.String lets the words also match numeric and date columns.
                    lub.Add("CONVERT([" & k & "], 'System.String') LIKE '%" & w.ToString & "%'")
                Next
                If lub.Count > 0 Then warunek &= If(warunek = "", "", " AND ") & "(" & String.Join(" OR ", lub) & ")"
            Next
            ' An empty search text gives an empty filter, which shows every row.
            dv.RowFilter = warunek
        End Sub

        Private Sub txSzukaj_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Filtruj()
        End Sub

        Private Sub txSzukaj_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            Select Case e.KeyCode
                Case Keys.Down
                    e.Handled = True
                    ' Down hands the focus to the grid, so the arrows then move through the rows.
                    dgv.Focus()
                Case Keys.Enter
                    e.Handled = True
                    ' SuppressKeyPress also drops the KeyPress of Enter, so the text box does not
                    ' react to it.
                    e.SuppressKeyPress = True
                    Zatwierdz()
            End Select
        End Sub

        Private Sub dgv_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles dgv.PreviewKeyDown
            ' Enter chooses instead of moving to the next row.
            If e.KeyCode = Keys.Enter Then e.IsInputKey = True
        End Sub

        Private Sub dgv_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dgv.KeyDown
            Select Case e.KeyCode
                Case Keys.Enter
                    e.Handled = True
                    Zatwierdz()
                Case Keys.Space
                    If WyborWielu AndAlso dgv.CurrentRow IsNot Nothing Then
                        e.Handled = True
                        Dim rv As DataRowView = DirectCast(dgv.CurrentRow.DataBoundItem, DataRowView)
                        ' The tick is written through the bound DataRowView, so it lands in dt,
                        ' where Zaznaczone reads it.
                        rv(KolumnaWybrany) = Not Wybrany(rv(KolumnaWybrany))
                    End If
            End Select
        End Sub

        Private Sub dgv_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellContentClick
            ' The tick box changes on a click in it.
            If WyborWielu AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 Then
                Dim rv As DataRowView = DirectCast(dgv.Rows(e.RowIndex).DataBoundItem, DataRowView)
                rv(KolumnaWybrany) = Not Wybrany(rv(KolumnaWybrany))
            End If
        End Sub

        Private Sub dgv_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
            ' A double click on the header or on the tick box does not close the dialog, so quick
            ' toggling of a tick stays possible.
            If e.RowIndex < 0 OrElse (WyborWielu AndAlso e.ColumnIndex = 0) Then Exit Sub
            Zatwierdz()
        End Sub

        Private Sub btOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btOK.Click
            Zatwierdz()
        End Sub

        Private Sub Zatwierdz()
            ' Setting DialogResult on a form shown by ShowDialog closes it, and Wybierz then reads
            ' the chosen ids.
            DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
