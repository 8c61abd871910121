''' <summary>
''' A dialog for picking a contractor. The caller fills the Szukany* fields before showing it. Load
''' copies them into labels and into the GT_KhInstynkt search helper, which raises events as a row
''' is chosen. The preliminary-choice event records or clears the selection. The final Enter event
''' or the OK button checks that the id still exists, asks the helper to finish, and closes.
''' </summary>
Public Class wybor_kh
    Public SzukanyKhSymbol As String = ""
    Public SzukanyKhILN As String = ""
    Public SzukanyKhNazwa As String = ""
    Public SzukanyKhAdres As String = ""
    Public SzukanyKhKodP As String = ""
    Public SzukanyKhMiasto As String = ""
    Public SzukanyKhPanstwoId As Integer = -1
    Public SzukanyKhNIP As String = ""
    ''' <summary>
    ''' -1 means nothing is chosen; a positive id is only accepted after an existence check.
    ''' </summary>
    Public ZnalezionyKhId As Integer = -1
    Public ZnalezionyKhSymbol As String = ""
    Public ZnalezionyKhNazwa As String = ""


    Public WithEvents GTIns As New GT_KhInstynkt

    Private Sub wybor_kh_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lb_Onazwa.Text = SzukanyKhNazwa
        lb_OGln.Text = SzukanyKhSymbol
        lb_ONip.Text = SzukanyKhNIP


        GTIns.Init(tx_GTnazwa, lb_symbol, Form1.Myconn.SqlConn, GT_KhInstynkt.GTTypDok.FS, 500, 9)
        ' A connection flag decides which session object the helper receives.
        If Form1.Myconn.Navireo Then
            GTIns.InitSfera(Form1.OSF.oNav)
        Else
            GTIns.InitSfera(Form1.OSF.oSGT)
        End If
        ' Passes the searched values to the helper's new-contractor properties.
        GTIns.NazwaNowegoKontrahenta = SzukanyKhNazwa
        GTIns.SymbolNowegoKontrahenta = SzukanyKhSymbol
        GTIns.AdresNowegoKontrahenta = SzukanyKhAdres
        GTIns.KodPNowegoKontrahenta = SzukanyKhKodP
        GTIns.MiastoNowegoKontrahenta = SzukanyKhMiasto
        GTIns.PanstwoIdNowegoKontrahenta = SzukanyKhPanstwoId
        GTIns.NIPNowegoKontrahenta = SzukanyKhNIP

    End Sub
    Public Sub PoEnter(oKh As String, KhId_Wybranego As Integer) Handles GTIns.PoWybraniuKhEnter
        ' AndAlso skips the existence query when the id is zero or negative, going straight to the
        ' tooltip.
        If KhId_Wybranego > 0 AndAlso Form1.OSF.KhManager().Istnieje(KhId_Wybranego) Then
            ZnalezionyKhId = KhId_Wybranego
            ZnalezionyKhNazwa = tx_GTnazwa.Text
            ZnalezionyKhSymbol = oKh
            ' If Zakoncz returns False, the dialog stays open with the result fields already
            ' filled.
            If GTIns.Zakoncz(False) Then
                Close()
            End If
        Else
            Wspolne_RALSAZA.TipShowUni(tx_GTnazwa, ToolTip1, "Nie ma takiego kontrahenta", True, 1.5D)
        End If
        ' Hides the confirmation hint that WstepnyEnter shows; DoEvents repaints it at once.
        lb_zatwierdz.Visible = False
        Application.DoEvents()
    End Sub

    Public Sub WstepnyEnter(oKh As String, KhId_Wybranego As Integer) Handles GTIns.PoWstepnymWybraniuKhEnter
        If KhId_Wybranego > 0 AndAlso Form1.OSF.KhManager().Istnieje(KhId_Wybranego) Then
            ZnalezionyKhId = KhId_Wybranego
            ZnalezionyKhNazwa = tx_GTnazwa.Text
            ZnalezionyKhSymbol = oKh
        Else
            ' Clearing here makes OK reject a selection the user has moved away from.
            ZnalezionyKhId = -1
            ZnalezionyKhNazwa = ""
            ZnalezionyKhSymbol = ""
        End If
        lb_zatwierdz.Visible = True
        Application.DoEvents()
    End Sub

    Private Sub bt_ok_Click(sender As Object, e As EventArgs) Handles bt_ok.Click
        ' Re-checks existence, since the id may come from an earlier preliminary selection.
        If ZnalezionyKhId > 0 AndAlso Form1.OSF.KhManager().Istnieje(ZnalezionyKhId) Then
            If GTIns.Zakoncz(False) Then
                Close()
            End If
        Else
            Wspolne_RALSAZA.TipShowUni(tx_GTnazwa, ToolTip1, "Nie ma takiego kontrahenta", True, 1.5D)
        End If

    End Sub

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        ' Results are reset only when the helper finishes; otherwise the dialog stays open and the
        ' values stay unchanged.
        If GTIns.Zakoncz(False) Then
            ZnalezionyKhId = -1
            ZnalezionyKhNazwa = ""
            ZnalezionyKhSymbol = ""
            Close()
        End If
    End Sub
End Class
