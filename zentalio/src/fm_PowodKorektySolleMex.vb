' Shows four correction-reason codes in a grid and hands the chosen code back to the caller
' through WybranyPowodKorekty after the form closes. Load builds an in-memory table with a hidden
' numeric ID and a description, then binds it to the grid. OK, Enter and double-click all run the
' same handler, which maps the selected row's ID to a code and closes the form only when a code
' was found. Cancel clears the field before closing.
Imports System.Data.SqlClient

Public Class fm_PowodKorektySolleMex
    Public WybranyPowodKorekty As String = ""
    Public WersjaEDI As Integer = 0

    Private dokumenty As New DataTable

    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        WybranyPowodKorekty = ""
        For Each r As DataGridViewRow In dgv.SelectedRows
            ' The value is compared with the row's hidden integer ID. If several rows are
            ' selected, the last one in SelectedRows wins, and an ID outside 1–4 leaves the field
            ' empty.
            Select Case r.Cells.Item("ID").Value
                Case 1
                    WybranyPowodKorekty = "CRMECOR"
                Case 2
                    WybranyPowodKorekty = "INVOCOR"
                Case 3
                    WybranyPowodKorekty = "INVOTAX"
                Case 4
                    WybranyPowodKorekty = "SUBCCOR"
            End Select
        Next
        ' With no matching selection the form stays open so the user can choose again.
        If Not String.IsNullOrEmpty(WybranyPowodKorekty) Then
            Me.Close()
        End If
    End Sub

    Private Sub dgv_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgv.KeyDown
        If e.KeyCode = Keys.Enter Then
            bt_OK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgv_DblClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        bt_OK_Click(Nothing, Nothing)
    End Sub

    Private Sub bt_Anuluj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Anuluj.Click
        WybranyPowodKorekty = ""
        Me.Close()
    End Sub

    Private Sub fm_WybierzFlage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clearing the rows and columns first lets Load run again on the same instance without
        ' adding the columns twice.
        dokumenty.Clear()
        dokumenty.Rows.Clear()
        dokumenty.Columns.Clear()

        dokumenty.Columns.Add("ID", Type.GetType("System.Int32"))
        dokumenty.Columns.Add("OPIS", Type.GetType("System.String"))

        Dim d As DataRow
        d = dokumenty.NewRow
        d.Item("ID") = 1
        d.Item("OPIS") = "CRMECOR  - Zmniejszenie ilości/ceny"
        dokumenty.Rows.Add(d)
        d = dokumenty.NewRow
        d.Item("ID") = 2
        d.Item("OPIS") = "INVOCOR - Zwiększenie ilości/ceny"
        dokumenty.Rows.Add(d)
        d = dokumenty.NewRow
        d.Item("ID") = 3
        d.Item("OPIS") = "INVOTAX - Zmiana stawki VAT"
        dokumenty.Rows.Add(d)
        d = dokumenty.NewRow
        d.Item("ID") = 4
        d.Item("OPIS") = "SUBCCOR - Zmniejszenie ceny"
        dokumenty.Rows.Add(d)

        dgv.DataSource = dokumenty

        ' The OK handler still reads ID from the row, but the column is hidden so only the
        ' description is shown.
        dgv.Columns("ID").Visible = False
    End Sub
End Class
