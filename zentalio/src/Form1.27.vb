' Adds a product to a document's item list by id and trims whatever extra items the add appended,
' so the caller gets exactly one new item back. A second function does the same for correction
' items. Both look up the product row first, then compare item counts before and after `Dodaj`.
' They report problems through `blad` and return Nothing on failure. Two helpers pack five
' identifier strings into one `Chr(253)`-delimited string and split it back into a
' `cDokumentDaneKhZK`.
Imports InsERT
Imports Microsoft.Office.Interop
Imports fenrerex.Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns the first item appended for `twid`, or Nothing if the product row is missing, the
    ''' query fails, or an exception occurs. If `sql_select` returns False, `oPoz` is never
    ''' assigned, so the result is Nothing with no message raised here.
    ''' </summary>
    Private Function DodajTowarDokBEZPowiazany(ByRef oDok As SuDokument, ByVal twid As Integer) As InsERT.SuPozycja
        Dim oPoz As InsERT.SuPozycja
        Dim sq As New DataTable
        Dim ilefor, ilepo As Integer
        Dim symbTow As String = ""
        Dim nazwTow As String = ""
        Dim idOpak As Integer

        Try
            idOpak = -1
            ' `ISNULL` turns a missing package id into -1, so `idOpak` ends up at or below zero
            ' for products without one.
            If Me.sql_select(True, sq, "SELECT tw_id, tw_Symbol, tw_Nazwa, ISNULL (tw_IdOpakowanie,-1) as tw_IdOpakowanie FROM dbo.tw__Towar WHERE tw_id=" + twid.ToString, "Błąd odczytu danych o towarze powiązanym") Then
                If sq.Rows.Count > 0 Then
                    If Not IsDBNull(sq.Rows(0)("tw_Symbol")) Then
                        symbTow = sq.Rows(0)("tw_Symbol").ToString
                    Else
                    End If
                    If Not IsDBNull(sq.Rows(0)("tw_Nazwa")) Then
                        nazwTow = sq.Rows(0)("tw_Nazwa").ToString
                    Else
                    End If
                    If Not IsDBNull(sq.Rows(0)("tw_IdOpakowanie")) Then
                        idOpak = CInt(sq.Rows(0)("tw_IdOpakowanie"))
                    Else
                    End If
                    ' Counting before and after `Dodaj` shows how many items the single add
                    ' produced. Any item past position `ilefor + 1` is an extra.
                    ilefor = oDok.Pozycje.Liczba
                    oPoz = CType(oDok.Pozycje.Dodaj(twid), SuPozycja)
                    ilepo = oDok.Pozycje.Liczba
                    ' For products without a package, this is only a shortcut when nothing extra
                    ' was added. Extras are still removed through `lopp` either way.
                    If idOpak <= 0 Then
                        If ilefor + 1 >= ilepo Then GoTo ust_poz
                    Else
                    End If
                    GoTo lopp
usun:
                    ' Deletes the last item, re-reads the count, and re-fetches the item at
                    ' `ilefor + 1` so `oPoz` again points at the requested product.
                    oPoz = CType(oDok.Pozycje.Item(ilepo), SuPozycja)
                    oPoz.Usun()
                    ilepo = oDok.Pozycje.Liczba
                    oPoz = CType(oDok.Pozycje.Item(ilefor + 1), SuPozycja)
lopp:
                    ' Example: `ilefor` = 3 and `Dodaj` leaves 6 items. Items 6 and then 5 are
                    ' deleted, and the loop stops at 4 with `oPoz` = item 4.
                    If ilefor + 1 < ilepo Then GoTo usun
ust_poz:
                Else
                    blad("Błąd dodania pozycji dokumentu. Brak towaru Id:" + twid.ToString, Nothing, Nothing, Nothing)
                    oPoz = Nothing
                End If
            End If
        Catch ex As Exception
            ' `symbTow` and `nazwTow` stay empty if the failure happened before the row was read.
            blad("Błąd dodania pozycji dokumentu Symbol: " + symbTow + " Nazwa: " + nazwTow + " Id:" + twid.ToString, ex, Nothing, Nothing)
            oPoz = Nothing
        End Try

        DodajTowarDokBEZPowiazany = oPoz

    End Function

    ''' <summary>
    ''' Same steps as `DodajTowarDokBEZPowiazany`, but items are cast to `SuPozycjaKorekty` for
    ''' correction documents.
    ''' </summary>
    Private Function DodajTowarDokBEZPowiazanyKor(ByRef oDok As SuDokument, ByVal twid As Integer) As InsERT.SuPozycjaKorekty
        Dim oPoz As InsERT.SuPozycjaKorekty
        Dim sq As New DataTable
        Dim ilefor, ilepo As Integer
        Dim symbTow As String = ""
        Dim nazwTow As String = ""
        Dim idOpak As Integer

        Try
            idOpak = -1
            If Me.sql_select(True, sq, "SELECT tw_id, tw_Symbol, tw_Nazwa, ISNULL (tw_IdOpakowanie,-1) as tw_IdOpakowanie FROM dbo.tw__Towar WHERE tw_id=" + twid.ToString, "Błąd odczytu danych o towarze powiązanym") Then
                If sq.Rows.Count > 0 Then
                    If Not IsDBNull(sq.Rows(0)("tw_Symbol")) Then
                        symbTow = sq.Rows(0)("tw_Symbol").ToString
                    Else
                    End If
                    If Not IsDBNull(sq.Rows(0)("tw_Nazwa")) Then
                        nazwTow = sq.Rows(0)("tw_Nazwa").ToString
                    Else
                    End If
                    If Not IsDBNull(sq.Rows(0)("tw_IdOpakowanie")) Then
                        idOpak = CInt(sq.Rows(0)("tw_IdOpakowanie"))
                    Else
                    End If
                    ilefor = oDok.Pozycje.Liczba
                    oPoz = CType(oDok.Pozycje.Dodaj(twid), SuPozycjaKorekty)
                    ilepo = oDok.Pozycje.Liczba
                    If idOpak <= 0 Then
                        If ilefor + 1 >= ilepo Then GoTo ust_poz
                    Else
                    End If
                    GoTo lopp
usun:
                    oPoz = CType(oDok.Pozycje.Item(ilepo), SuPozycjaKorekty)
                    oPoz.Usun()
                    ilepo = oDok.Pozycje.Liczba
                    oPoz = CType(oDok.Pozycje.Item(ilefor + 1), SuPozycjaKorekty)
lopp:
                    If ilefor + 1 < ilepo Then GoTo usun
ust_poz:
                Else
                    blad("Błąd dodania pozycji dokumentu. Brak towaru Id:" + twid.ToString, Nothing, Nothing, Nothing)
                    oPoz = Nothing
                End If
            End If
        Catch ex As Exception
            blad("Błąd dodania pozycji dokumentu Symbol: " + symbTow + " Nazwa: " + nazwTow + " Id:" + twid.ToString, ex, Nothing, Nothing)
            oPoz = Nothing
        End Try

        DodajTowarDokBEZPowiazanyKor = oPoz

    End Function

    Private Function SpakujILN(ILNBuyer As String, ILNBuyerHQ As String, ILNDeliveryPoint As String, ILNInvoicee As String, ILNInvoiceeNIP As String) As String
        ' Every field, including the last, is followed by `Chr(253)`. A packed string therefore
        ' always splits into six parts, the sixth being empty.
        Return ILNBuyer + Chr(253) + ILNBuyerHQ + Chr(253) + ILNDeliveryPoint + Chr(253) + ILNInvoicee + Chr(253) + ILNInvoiceeNIP + Chr(253)
    End Function

    Private Function RozpakujILN(ILNSpakowany As String) As cDokumentDaneKhZK
        Dim tmpDokument As New cDokumentDaneKhZK
        Dim tmpTok() As String
        tmpTok = ILNSpakowany.Split(Chr(253))

        ' Any other count, for example when a field itself contains `Chr(253)`, leaves the
        ' returned object as freshly constructed.
        If tmpTok.Length = 6 Then
            tmpDokument.ILNBuyer = tmpTok(0)
            tmpDokument.ILNBuyerHQ = tmpTok(1)
            tmpDokument.ILNDeliveryPoint = tmpTok(2)
            tmpDokument.ILNInvoicee = tmpTok(3)
            tmpDokument.ILNInvoiceeNIP = tmpTok(4)
        End If
        Return tmpDokument

    End Function

End Class
