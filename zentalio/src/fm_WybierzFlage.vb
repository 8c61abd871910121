''' <summary>
''' Lets the user pick a flag from a grid with an ID column and returns the selected row's ID in
''' WybranaFlagaId, where -1 means no choice. Load makes sure an image column named flw exists and
''' hides the ID column. CellFormatting then fills each flw cell with an image from
''' Form1.FlagaImage, chosen by that row's ID. OK, Enter and double-click share one handler, which
''' closes the form only for a positive ID.
''' </summary>
Public Class fm_WybierzFlage
    Public WybranaFlagaId As Integer = -1
    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        WybranaFlagaId = -1
        For Each r As DataGridViewRow In dgv.SelectedRows
            WybranaFlagaId = r.Cells.Item("ID").Value
        Next
        ' No selection, or a zero or negative ID, keeps the form open.
        If WybranaFlagaId > 0 Then
            Me.Close()
        End If
    End Sub

    Private Sub dgv_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dgv.KeyDown
        If e.KeyCode = Keys.Enter Then
            bt_OK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgv_DblClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        bt_OK_Click(Nothing, Nothing)
    End Sub

    Private Sub bt_Anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Anuluj.Click
        WybranaFlagaId = -1
        Me.Close()
    End Sub

    Private Sub fm_WybierzFlage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With dgv
            ' Mono's grid makes no column for a byte() (image) field of the bound table.
            If .Columns("flw") Is Nothing Then .Columns.Add(New DataGridViewImageColumn With {.Name = "flw", .DataPropertyName = "flw"})
            .Columns("flw").Visible = True
            .Columns("ID").Visible = False
            .Columns("flw").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With
    End Sub

    Private Sub dgv_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        If e.ColumnIndex = dgv.Columns("flw").Index Then
            If dgv.Rows(e.RowIndex).Cells("ID").Value > 0 Then
                ' Mod 100 keeps only the last two digits of the ID, so ID 1203 shows image 3.
                e.Value = Form1.FlagaImage(dgv.Rows(e.RowIndex).Cells("ID").Value Mod 100)
            Else
                ' Rows with an ID of zero or less fall back to image 0.
                e.Value = Form1.FlagaImage(0)
            End If
        End If
    End Sub
End Class
