''' <summary>
''' A product-picking dialog. The caller sets the Szukany* and NowyTowar* fields before showing it.
''' Load copies them into labels and into GTIns, the search helper bound to tx_GTNazwa, as defaults
''' for creating a new product. GTIns events record a candidate on the preliminary Enter and confirm
''' it on the final Enter or OK. The form closes only when GTIns.Zakoncz(False) returns True. The
''' caller then reads the Znaleziony* fields, where -1 and empty strings mean nothing was chosen.
''' </summary>
Public Class wybor_tw

    Public SzukanyTwSymbol As String = ""
    Public SzukanyTwBiC As String = ""
    Public SzukanyTwNazwa As String = ""
    Public SzukanyEan As String = ""
    Public NowyTowarSymbolBIC As Boolean = False
    Public NowyTowarVatId As Integer = -1
    Public NowyTowarOpis As String = ""
    Public NowyTowarUwagi As String = ""
    ''' <summary>
    ''' -1 means no price: it is then neither passed to GTIns nor shown.
    ''' </summary>
    Public NowyTowarCena As Decimal = -1
    Public NowyTowarCzyUstawCenaKartotekowa As Boolean = False
    ''' <summary>
    ''' Holds -1 until an Enter handler accepts an existing product id, and is reset to -1 by an
    ''' invalid preliminary Enter or by Cancel.
    ''' </summary>
    Public ZnalezionyTwId As Integer = -1
    Public ZnalezionyTwSymbol As String = ""
    Public ZnalezionyTwNazwa As String = ""

    Public WithEvents GTIns As New GT_TwInstynkt

    Private Sub wybor_tw_kh_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        lb_bic.Text = SzukanyTwBiC
        lb_ean.Text = SzukanyEan
        lb_nazwa.Text = SzukanyTwNazwa
        lb_symbol_supllier.Text = SzukanyTwSymbol

        ' Binds the search to the name textbox and symbol label, the warehouse currently selected
        ' on Form1 and its open SQL connection.
        GTIns.Init(tx_GTNazwa, lb_GTSymbol, Form1.cmbM_Magazyn.MagazynId, Form1.Myconn.SqlConn, GT_TwInstynkt.GTTypDok.FS, tx_GTNazwa.Width, 10)

        If Form1.Myconn.Navireo Then
            GTIns.InitSfera(Form1.OSF.oNav)
        Else
            GTIns.InitSfera(Form1.OSF.oSGT)
        End If


        GTIns.NazwaNowegoTowaru = SzukanyTwNazwa

        ' GTIns uses its own F2 behaviour only when configuration flag VBool3 is False.
        GTIns.UzywajSferyF2 = Not Form1.konf2.VBool3

        ' A new product takes the BIC code as its symbol when NowyTowarSymbolBIC is set, otherwise
        ' the supplier symbol.
        If NowyTowarSymbolBIC Then
            GTIns.SymbolNowegoTowaru = SzukanyTwBiC
        Else
            GTIns.SymbolNowegoTowaru = SzukanyTwSymbol
        End If
        GTIns.EANNowegoTowaru = SzukanyEan
        ' Zero, negative or empty values leave the GTIns defaults untouched.
        If NowyTowarVatId > 0 Then GTIns.VatIdNowegoTowaru = NowyTowarVatId
        If Not String.IsNullOrEmpty(NowyTowarOpis) Then GTIns.OpisNowegoTowaru = NowyTowarOpis
        If Not String.IsNullOrEmpty(NowyTowarUwagi) Then GTIns.UwagiNowegoTowaru = NowyTowarUwagi
        If NowyTowarCena > 0 Then GTIns.CenaNowegoTowaru = NowyTowarCena
        GTIns.CzyUstawCeneKartotekowa = NowyTowarCzyUstawCenaKartotekowa
        If NowyTowarCena > 0 Then
            ' Literal spaces group the digits and unused # positions leave leading spaces, hence
            ' Trim: 1234567.5 becomes "1 234 567.50".
            lb_Cena.Text = NowyTowarCena.ToString("### ### ### ### ##0.00").Trim()
        Else
            lb_Cena.Visible = False
            lb_CenaOp.Visible = False
        End If

    End Sub


    Private Sub bt_ok_Click(sender As Object, e As EventArgs) Handles bt_ok.Click



        ' The id must come from an earlier Enter and must still exist.
        If ZnalezionyTwId > 0 AndAlso Form1.OSF.TwManager.Istnieje(ZnalezionyTwId) Then
            If GTIns.Zakoncz(False) Then
                Me.Close()
            End If
        Else
            TipShowUni(tx_GTNazwa, ToolTip1, "Nie ma takiego towaru", True, 1.5D)

        End If

    End Sub
    Public Sub PoEnter(oTwSymbol As String, twId_Wybranego As Integer) Handles GTIns.PoWybraniuTwEnter

        If (twId_Wybranego > 0) AndAlso Form1.OSF.TwManager.Istnieje(twId_Wybranego) Then
            ZnalezionyTwId = twId_Wybranego
            ZnalezionyTwNazwa = tx_GTNazwa.Text
            ZnalezionyTwSymbol = oTwSymbol
            ' If Zakoncz returns False the form stays open, but the choice above is already
            ' stored.
            If GTIns.Zakoncz(False) Then
                Me.Close()
            End If
        Else
            TipShowUni(tx_GTNazwa, ToolTip1, "Nie ma takiego towaru", True, 1.5D)

        End If

        lb_zatwierdz.Visible = False

        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' An invalid candidate clears the stored choice, so OK cannot accept a stale one.
    ''' </summary>
    Public Sub PoWstepnymEnter(oTwSymbol As String, twId_Wybranego As Integer) Handles GTIns.PoWstepnymWybraniuTwEnter

        If (twId_Wybranego > 0) AndAlso Form1.OSF.TwManager.Istnieje(twId_Wybranego) Then
            ZnalezionyTwId = twId_Wybranego
            ZnalezionyTwNazwa = tx_GTNazwa.Text
            ZnalezionyTwSymbol = oTwSymbol
        Else
            ZnalezionyTwId = -1
            ZnalezionyTwNazwa = ""
            ZnalezionyTwSymbol = ""
        End If

        lb_zatwierdz.Visible = True
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Returns the chosen symbol to GTIns through ByRef, or an empty string when the list is empty
    ''' or fails.
    ''' </summary>
    Public Sub PoF2(ByRef oTwSymbol As String) Handles GTIns.PoF2

        Dim NowyTwSymbol As String = ""
        Try

            Dim twlist As List(Of GT_TwList.StrTwResult) = GT_TwList.GTTwListInit(Me, Form1.Myconn.SqlConn, GT_TwList.RodzajTowarowEnum.Wszystkie, True, False, True, True, True, True, "", Nothing)
            If twlist.Count >= 1 Then
                ' Only the first selected product is used.
                NowyTwSymbol = twlist(0).twSymbol
            End If
        Catch ex As Exception
            blad("Błąd wyboru towaru", Nothing, Nothing, Nothing)
            NowyTwSymbol = ""
        End Try
        oTwSymbol = NowyTwSymbol


    End Sub

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click

        ' The choice is cleared only when Zakoncz allows closing.
        If GTIns.Zakoncz(False) Then
            ZnalezionyTwId = -1
            ZnalezionyTwNazwa = ""
            ZnalezionyTwSymbol = ""
            Me.Close()
        End If

    End Sub

End Class
