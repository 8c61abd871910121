''' <summary>
''' A modal dialog in which the user assigns each position of a GT document to a position number of
''' a matching EDI document. Load binds DtDokGT to the editable grid and DtDokEDI to a read-only
''' reference grid. It takes the allowed number range from the EDI numbers and puts the cursor on
''' the first row that still needs a number. The validating, value-changed and painting handlers
''' test a typed number against that range and against SprawdzCzyJestNumer; a valid entry sets
''' glg_PrgId to 3 and copies fields from the matching EDI row. After closing, the caller reads
''' Anulowano, which becomes False only when OK accepts every row.
''' </summary>
Public Class fm_DokLpZam
    ''' <summary>
    ''' Starts True, so any way of closing the window other than a successful OK tells the caller
    ''' the dialog was cancelled.
    ''' </summary>
    Public Anulowano As Boolean = True

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Typ służy do prekazania zastanych wyników  
    'DtDokGT   - pozycje zamówienia/sprzedaży
    'DtDokEDI  - pozycje zamówienia/sprzedaży odpowiadającego
    'EDI_Dok.DtDokEDI jest pusty to ustalanie numerów pozycji odbywa się  przed dekretacją - nie wysyła się zamówienie na JBZ - dla zamówienia na JBD
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public DtDokGT As DataTable
    ''' <summary>
    ''' When DtDokEDI is Nothing, SprawdzCzyJestNumer accepts any number and the limits stay 1 to
    ''' 9999. When it has no rows, the EDI grid stays unbound and the limits keep their defaults,
    ''' but no number matches a row.
    ''' </summary>
    Public DtDokEDI As DataTable

    ''' <summary>
    ''' These defaults apply when there are no EDI rows; otherwise Load replaces them with the
    ''' smallest and largest EDI numbers found.
    ''' </summary>
    Dim EdiMaxLp As Integer = 9999
    Dim EdiMinLp As Integer = 1
    ''' <summary>
    ''' Stays False until the end of Load, so value-changed and validating events raised while the
    ''' grid is bound and the current cell is moved are ignored.
    ''' </summary>
    Dim FmInited = False
    ''' <summary>
    ''' Checks only that each GT row has a number inside the EDI range. Whether that number exists
    ''' among the EDI rows is enforced while the cell is edited. The first failing row gets a
    ''' tooltip and the form stays open.
    ''' </summary>
    Private Sub bt_ok_Click(sender As Object, e As EventArgs) Handles bt_ok.Click
        For Each rw As DataGridViewRow In dgvDok.Rows
            ' OrElse stops at IsDBNull, so an empty cell is never compared with the limits.
            If IsDBNull(rw.Cells("glg_KhId").Value) OrElse rw.Cells("glg_KhId").Value < EdiMinLp OrElse rw.Cells("glg_KhId").Value > EdiMaxLp Then
                TipShowUniGridCell(dgvDok, ToolTip1, "Błędna wartość", rw.Cells("glg_khId"), True)
                Exit Sub
            End If
        Next
        Anulowano = False
        Me.Close()
    End Sub
    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        ' Cleared so the edit handlers do not react to events raised while the form closes.
        FmInited = False
        Anulowano = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' The number cell is recoloured each time it is painted, so its colour follows edits without a
    ''' separate refresh.
    ''' </summary>
    Private Sub dgvDok_cell_Paint(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvDok.CellPainting
        If e.RowIndex >= 0 Then
            If dgvDok.Columns(e.ColumnIndex).Name = "glg_KhId" Then
                KolorujKomorki(e.RowIndex)
            End If
        End If
    End Sub
    Private Sub dgvDokEdi_cell_Paint(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvDokEDI.CellPainting
        If e.RowIndex >= 0 Then
            If dgvDokEDI.Columns(e.ColumnIndex).Name = "glg_KhId" Then
                ' Every EDI reference number is drawn light green.
                dgvDokEDI.Rows(e.RowIndex).Cells("glg_KhId").Style.BackColor = Color.LightGreen
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pink means the number is empty, out of range or not among the EDI numbers. Yellow means it
    ''' is valid but glg_PrgId is below 3, and white covers the rest. Example with EDI numbers 1 to
    ''' 5: value 7 is pink, and value 3 with glg_PrgId 1 is yellow. After the user types 3,
    ''' dane_CellChanged sets glg_PrgId to 3 and the cell turns white.
    ''' </summary>
    Private Sub KolorujKomorki(RowIndex As Integer)
        If IsDBNull(dgvDok.Rows(RowIndex).Cells("glg_KhId").Value) OrElse dgvDok.Rows(RowIndex).Cells("glg_KhId").Value < EdiMinLp OrElse dgvDok.Rows(RowIndex).Cells("glg_KhId").Value > EdiMaxLp _
            OrElse SprawdzCzyJestNumer(dgvDok.Rows(RowIndex).Cells("glg_KhId").Value) = False Then
            dgvDok.Rows(RowIndex).Cells("glg_KhId").Style.BackColor = Color.LightPink
        Else
            ' A DBNull glg_PrgId fails the first test, so the cell shows white.
            If Not IsDBNull(dgvDok.Rows(RowIndex).Cells("glg_PrgId").Value) AndAlso dgvDok.Rows(RowIndex).Cells("glg_PrgId").Value < 3 Then
                dgvDok.Rows(RowIndex).Cells("glg_KhId").Style.BackColor = Color.LightYellow
            Else
                dgvDok.Rows(RowIndex).Cells("glg_KhId").Style.BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after an edit of the number cell is committed. TryParse on the text form of the value
    ''' makes non-integer content do nothing here.
    ''' </summary>
    Private Sub dane_CellChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDok.CellValueChanged
        Dim Lp As Int32 = 0
        If FmInited AndAlso e.RowIndex >= 0 AndAlso
             dgvDok.Columns(e.ColumnIndex).Name = "glg_KhId" AndAlso Not IsDBNull(dgvDok.Rows(e.RowIndex).Cells("glg_KhId").Value) _
             AndAlso Int32.TryParse(dgvDok.Rows(e.RowIndex).Cells("glg_KhId").Value.ToString, Lp) Then
                If Lp >= EdiMinLp AndAlso Lp <= EdiMaxLp AndAlso SprawdzCzyJestNumer(Lp) Then
                    ' The value 3 marks the row as assigned. KolorujKomorki and Load's cursor
                    ' search treat lower values as still needing attention.
                    dgvDok.Rows(e.RowIndex).Cells("glg_PrgId").Value = 3
                    'wypełnianie jednostki miary i statusu na podstawie pozycji EDI o numerze Lp.
                    If DtDokEDI IsNot Nothing Then
                        ' The loop does not stop at the first match, so if the EDI numbers repeat,
                        ' the last matching EDI row supplies the copied values.
                        For Each rw As DataRow In DtDokEDI.Rows
                            If rw("glg_KhId") = Lp Then
                                dgvDok.Rows(e.RowIndex).Cells("glg_sParam1").Value = rw("glg_sParam1")
                                dgvDok.Rows(e.RowIndex).Cells("glg_Status").Value = rw("glg_Status")
                            End If
                        Next
                    End If
                End If
        End If
    End Sub
    ''' <summary>
    ''' Scans the glg_KhId values of DtDokEDI in order and returns True at the first equal one. It
    ''' returns True for any input when the table is Nothing, and False when the table has no rows.
    ''' </summary>
    Function SprawdzCzyJestNumer(i As Int32) As Boolean
        Dim Jest As Boolean = False
        If DtDokEDI IsNot Nothing Then
            For Each rw As DataRow In DtDokEDI.Rows
                If rw("glg_KhId") = i Then
                    Jest = True
                    Exit For
                End If
            Next
        Else
            Jest = True
        End If
        SprawdzCzyJestNumer = Jest
    End Function

    ''' <summary>
    ''' Runs before an edit is committed. Setting e.Cancel keeps the editor open with the rejected
    ''' text, and blad shows the allowed range. Empty text is not checked here; the OK button
    ''' catches an empty cell.
    ''' </summary>
    Private Sub dane_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvDok.CellValidating
        Dim Lp As Integer = 0
        If FmInited AndAlso e.RowIndex >= 0 AndAlso
            dgvDok.Columns(e.ColumnIndex).Name = "glg_KhId" AndAlso Not IsDBNull(e.FormattedValue) AndAlso Not String.IsNullOrEmpty(e.FormattedValue) Then
            ' Example with EDI numbers 2, 4 and 6, giving a range of 2 to 6: typing 5 is inside
            ' the range but fails SprawdzCzyJestNumer, and "abc" fails TryParse. Both are
            ' cancelled.
            If Not Int32.TryParse(e.FormattedValue.ToString, Lp) OrElse Lp < EdiMinLp OrElse Lp > EdiMaxLp OrElse SprawdzCzyJestNumer(Lp) = False Then
                e.Cancel = True
                blad("Wprowadź wartość z zakresu " + EdiMinLp.ToString + " do " + EdiMaxLp.ToString + " zgodnie z kolumną ZK EDI Lp.", Nothing, Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order matters: size the window, bind and format both grids, derive the range, place the
    ''' cursor, and only then set FmInited.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim jest0 As Boolean = False
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' FORMAT OKNA
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim Obszar As Rectangle = System.Windows.Forms.Screen.GetWorkingArea(Me.Location)

        ' The limits are 90% of the width and 60% of the height of the screen working area at the
        ' form's position.
        Dim maxW As Integer = CInt(Int(Obszar.Width * 0.9))
        Dim maxH As Integer = CInt(Int(Obszar.Height * 0.6))

        'kontrola wielkości i położenia formularza - jeżeli jest większy niż 90% szerokości lub 60% wysokości obszaru roboczego to maksymalizacja
        If Me.Size.Width > maxW Or Me.Size.Height > maxH Then
            Me.WindowState = FormWindowState.Maximized
        Else
            ' This branch runs only when both dimensions are at most the limits, so each If yields
            ' the limit and the form always becomes exactly maxW by maxH.
            Me.Size = New System.Drawing.Size(If(Me.Size.Width >= maxW, Me.Size.Width, maxW), If(Me.Size.Height >= maxH, Me.Size.Height, maxH))
            Me.Location = New Point(CInt(Int((Obszar.Width - Me.Size.Width) / 2)), CInt(Int((Obszar.Height - Me.Size.Height) / 2)))
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' KONIEC FORMAT OKNA
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        'Dok GT
        dgvDok.DataSource = DtDokGT
        'tu formatowanie komlum 
        For Each column As DataGridViewColumn In dgvDok.Columns
            ' All columns are hidden and locked first. The ones set up below are then shown again,
            ' and only glg_KhId is made editable.
            dgvDok.Columns(column.Name).Visible = False
            dgvDok.Columns(column.Name).ReadOnly = True
        Next
        dgvDok.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        dgvDok.Columns("glg_iParam3").Visible = True
        dgvDok.Columns("glg_iParam3").HeaderText = "Lp."
        dgvDok.Columns("glg_iParam3").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDok.Columns("glg_iParam3").DisplayIndex = 0
        dgvDok.Columns("glg_iParam3").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        dgvDok.Columns("glg_iParam3").Resizable = DataGridViewTriState.NotSet
        dgvDok.Columns("glg_iParam3").Width = 60
        dgvDok.Columns("glg_iParam3").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        '
        dgvDok.Columns("glg_Info").Visible = True
        dgvDok.Columns("glg_Info").HeaderText = "Nazwa towaru"
        dgvDok.Columns("glg_Info").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDok.Columns("glg_Info").FillWeight = 120
        dgvDok.Columns("glg_Info").DisplayIndex = 1
        dgvDok.Columns("glg_Info").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        '
        dgvDok.Columns("IloscM").Visible = True
        dgvDok.Columns("IloscM").HeaderText = "Ilość"
        dgvDok.Columns("IloscM").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDok.Columns("IloscM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        dgvDok.Columns("IloscM").DefaultCellStyle.Format = "###,###,###,##0.000"
        dgvDok.Columns("IloscM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvDok.Columns("IloscM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        dgvDok.Columns("IloscM").Resizable = DataGridViewTriState.NotSet
        dgvDok.Columns("IloscM").Width = 90
        dgvDok.Columns("IloscM").DisplayIndex = 2

        dgvDok.Columns("glg_sParam2").Visible = True
        dgvDok.Columns("glg_sParam2").HeaderText = "Jm"
        dgvDok.Columns("glg_sParam2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDok.Columns("glg_sParam2").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        dgvDok.Columns("glg_sParam2").Resizable = DataGridViewTriState.NotSet
        dgvDok.Columns("glg_sParam2").Width = 90
        dgvDok.Columns("glg_sParam2").DisplayIndex = 3
        dgvDok.Columns("glg_sParam2").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

        '
        dgvDok.Columns("glg_KhId").Visible = True
        dgvDok.Columns("glg_KhId").ReadOnly = False
        dgvDok.Columns("glg_KhId").HeaderText = "Pozycja Lp. ZK EDI"
        dgvDok.Columns("glg_KhId").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvDok.Columns("glg_KhId").DisplayIndex = 4
        dgvDok.Columns("glg_KhId").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        dgvDok.Columns("glg_KhId").Resizable = DataGridViewTriState.NotSet
        dgvDok.Columns("glg_KhId").Width = 90
        dgvDok.Columns("glg_KhId").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        'Dok EDI
        If DtDokEDI IsNot Nothing AndAlso DtDokEDI.Rows.Count > 0 Then
            dgvDokEDI.DataSource = DtDokEDI
            'tu formatowanie komlum 
            For Each column As DataGridViewColumn In dgvDokEDI.Columns
                dgvDokEDI.Columns(column.Name).Visible = False
                dgvDokEDI.Columns(column.Name).ReadOnly = True
            Next

            ' The limits start at opposite extremes so that the first non-null number sets both.
            ' Example: numbers 3, 1 and 7 give EdiMinLp 1 and EdiMaxLp 7. If every number is
            ' DBNull, the limits stay at 0 and 999999 and no value can meet both.
            EdiMaxLp = 0
            EdiMinLp = 999999
            For Each rw As DataRow In DtDokEDI.Rows
                ' The values are compared as late-bound Objects; AndAlso makes IsDBNull guard each
                ' comparison.
                If Not IsDBNull(rw("glg_khid")) AndAlso rw("glg_khid") > EdiMaxLp Then
                    EdiMaxLp = rw("glg_khid")
                End If
                If Not IsDBNull(rw("glg_khid")) AndAlso rw("glg_khid") < EdiMinLp Then
                    EdiMinLp = rw("glg_khid")
                End If
            Next

            dgvDokEDI.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            dgvDokEDI.Columns("glg_iParam3").Visible = True
            dgvDokEDI.Columns("glg_iParam3").HeaderText = "GT Lp."
            dgvDokEDI.Columns("glg_iParam3").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgvDokEDI.Columns("glg_iParam3").DisplayIndex = 0
            dgvDokEDI.Columns("glg_iParam3").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgvDokEDI.Columns("glg_iParam3").Resizable = DataGridViewTriState.NotSet
            dgvDokEDI.Columns("glg_iParam3").Width = 60
            dgvDokEDI.Columns("glg_iParam3").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            '
            dgvDokEDI.Columns("glg_Info").Visible = True
            dgvDokEDI.Columns("glg_Info").HeaderText = "Nazwa towaru"
            dgvDokEDI.Columns("glg_Info").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgvDokEDI.Columns("glg_Info").FillWeight = 120
            dgvDokEDI.Columns("glg_Info").DisplayIndex = 1
            dgvDokEDI.Columns("glg_Info").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            '
            dgvDokEDI.Columns("IloscM").Visible = True
            dgvDokEDI.Columns("IloscM").HeaderText = "Ilość"
            dgvDokEDI.Columns("IloscM").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgvDokEDI.Columns("IloscM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgvDokEDI.Columns("IloscM").DefaultCellStyle.Format = "###,###,###,##0.000"
            dgvDokEDI.Columns("IloscM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgvDokEDI.Columns("IloscM").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgvDokEDI.Columns("IloscM").Resizable = DataGridViewTriState.NotSet
            dgvDokEDI.Columns("IloscM").Width = 90
            dgvDokEDI.Columns("IloscM").DisplayIndex = 2

            dgvDokEDI.Columns("glg_sParam2").Visible = True
            dgvDokEDI.Columns("glg_sParam2").HeaderText = "Jm"
            dgvDokEDI.Columns("glg_sParam2").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgvDokEDI.Columns("glg_sParam2").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgvDokEDI.Columns("glg_sParam2").Resizable = DataGridViewTriState.NotSet
            dgvDokEDI.Columns("glg_sParam2").Width = 80
            dgvDokEDI.Columns("glg_sParam2").DisplayIndex = 3
            dgvDokEDI.Columns("glg_sParam2").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            ' Only the EDI grid shows glg_sParam1. It is the field dane_CellChanged copies into
            ' the GT row when its number is set.
            dgvDokEDI.Columns("glg_sParam1").Visible = True
            dgvDokEDI.Columns("glg_sParam1").HeaderText = "Jm EDI"
            dgvDokEDI.Columns("glg_sParam1").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgvDokEDI.Columns("glg_sParam1").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgvDokEDI.Columns("glg_sParam1").Resizable = DataGridViewTriState.NotSet
            dgvDokEDI.Columns("glg_sParam1").Width = 80
            dgvDokEDI.Columns("glg_sParam1").DisplayIndex = 4
            dgvDokEDI.Columns("glg_sParam1").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft

            '
            dgvDokEDI.Columns("glg_KhId").Visible = True
            dgvDokEDI.Columns("glg_KhId").HeaderText = "ZK EDI Lp."
            dgvDokEDI.Columns("glg_KhId").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgvDokEDI.Columns("glg_KhId").DisplayIndex = 5
            dgvDokEDI.Columns("glg_KhId").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgvDokEDI.Columns("glg_KhId").Resizable = DataGridViewTriState.NotSet
            dgvDokEDI.Columns("glg_KhId").Width = 70
            dgvDokEDI.Columns("glg_KhId").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If

        ' The cursor goes to the first GT row with an empty number. If there is none, it goes to
        ' the first row whose glg_PrgId is below 3; otherwise the grid's default current cell
        ' stays.
        dgvDok.Focus()
        For Each gtpos As DataGridViewRow In dgvDok.Rows
            If IsDBNull(gtpos.Cells("glg_KhId").Value) Then
                dgvDok.CurrentCell = gtpos.Cells("glg_KhId")
                jest0 = True
                Exit For
            End If
        Next
        If Not jest0 Then
            For Each gtpos As DataGridViewRow In dgvDok.Rows
                If Not IsDBNull(gtpos.Cells("glg_PrgId").Value) AndAlso gtpos.Cells("glg_PrgId").Value < 3 Then
                    dgvDok.CurrentCell = gtpos.Cells("glg_KhId")
                    jest0 = True
                    Exit For
                End If
            Next
        End If
        ' Set last, so that from now on the edit handlers respond only to the user's changes.
        FmInited = True
    End Sub
End Class
