Imports System.Data.SqlClient

Namespace GT_TOWARY
    ''' <summary>
    ''' Choice of the working warehouse on a LinkLabel: the label shows the chosen warehouse of
    ''' sl_Magazyn and a click on it opens a menu of all warehouses. After a change the registered
    ''' procedures run.
    ''' </summary>
    Public Class GT_WyborMagazynu

        Private WithEvents lk As LinkLabel
        Private conn As SqlConnection
        Private _MagazynId As Integer = -1
        Private ZablokujZmiane As Boolean = False
        Private dtMagazyny As New DataTable
        Private lProcedury As New List(Of Action)
        Private menu As New ContextMenuStrip

        ''' <summary>
        ''' Reads the warehouses, shows MagazynId on the label and lets a click on it change the
        ''' warehouse (unless ZablokujZmianeMagazynu). Returns False when the list can't be read.
        ''' </summary>
        Public Function Init(ByVal Link As LinkLabel, ByVal SqlConn As SqlConnection, ByVal MagazynId As Integer, ByVal ZablokujZmianeMagazynu As Boolean) As Boolean
            lk = Link
            conn = SqlConn
            _MagazynId = MagazynId
            ZablokujZmiane = ZablokujZmianeMagazynu
            Dim dt As DataTable = GT_BAZY_DANYCH.CzytajTabele(conn, "SELECT mag_Id, mag_Symbol, mag_Nazwa FROM dbo.sl_Magazyn ORDER BY mag_Symbol", "Błąd odczytu listy magazynów.")
            dtMagazyny = If(dt, New DataTable)
            If dt Is Nothing Then Return False
            PokazMagazyn()
            Return True
        End Function

        Public ReadOnly Property MagazynId As Integer
            Get
                Return _MagazynId
            End Get
        End Property

        ''' <summary>
        ''' The procedure runs after each change of the warehouse made on the label.
        ''' </summary>
        Public Sub DodajUruchomienieProceduryPoZmianieMagazynu(ByVal Procedura As Action)
            If Procedura IsNot Nothing Then lProcedury.Add(Procedura)
        End Sub

        ''' <summary>
        ''' Detaches from the label and drops the registered procedures (before Init on another database).
        ''' </summary>
        Public Sub Zakoncz()
            lk = Nothing
            conn = Nothing
            lProcedury.Clear()
            dtMagazyny = New DataTable
        End Sub

        Private Sub PokazMagazyn()
            If lk Is Nothing Then Exit Sub
            For Each rw As DataRow In dtMagazyny.Rows
                If CInt(rw("mag_Id")) = _MagazynId Then
                    lk.Text = rw("mag_Symbol").ToString.Trim & " - " & rw("mag_Nazwa").ToString.Trim
                    Exit Sub
                End If
            Next
        End Sub

        Private Sub lk_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lk.LinkClicked
            If ZablokujZmiane OrElse dtMagazyny.Rows.Count = 0 Then Exit Sub
            menu.Items.Clear()
            For Each rw As DataRow In dtMagazyny.Rows
                Dim poz As New ToolStripMenuItem(rw("mag_Symbol").ToString.Trim & " - " & rw("mag_Nazwa").ToString.Trim)
                poz.Tag = CInt(rw("mag_Id"))
                poz.Checked = (CInt(rw("mag_Id")) = _MagazynId)
                AddHandler poz.Click, AddressOf Magazyn_Click
                menu.Items.Add(poz)
            Next
            menu.Show(lk, New Point(0, lk.Height))
        End Sub

        Private Sub Magazyn_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim nowy As Integer = CInt(DirectCast(sender, ToolStripMenuItem).Tag)
            If nowy = _MagazynId Then Exit Sub
            _MagazynId = nowy
            PokazMagazyn()
            For Each p As Action In lProcedury
                p.Invoke()
            Next
        End Sub
    End Class
End Namespace
