' Resolves contractor, product and warehouse values for document export by reading built-in and
' custom fields from the database. Settings in konf, konf2 and konf3 choose which column is read.
' The custom-field tables map a configured field id to an SQL column name, and that name is placed
' straight into the query text. PodajILNKhId serves callers directly and through podaj_iln_kh, and
' PoleWlasneRB gives NumerKontaKh its column name. When a setting is unset, a query fails or no
' row matches, each lookup falls back to an empty string, a fixed code or -1.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports fenrerex.Wspolne_RALSAZA
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The co selector picks the result: 0, 1, 2 and 5 return raw contractor field text, while 3
    ''' and 4 return small normalized codes. Any other co value returns an empty string.
    ''' </summary>
    Public Function PodajILNKhId(co As Byte, KhId As Int32) As String
        Dim ILN As String = ""
        Dim dt = New DataTable
        Dim byteTmp As Int16
        ' Both a failed query and a missing contractor end with an empty result, so callers must
        ' treat an empty string as "no value".
        If Not Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, True, dt, "SELECT kh_id, kh_Pole1,kh_Pole2,kh_Pole3,kh_Pole4,kh_Pole5,kh_Pole6,kh_Pole7,kh_Pole8,P.* FROM dbo.kh__Kontrahent K LEFT JOIN dbo.pw_Dane P ON (P.pwd_IdObiektu=K.kh_id AND P.pwd_TypObiektu=-12) WHERE K.kh_id=" & KhId.ToString, "Błąd odczytu pól własnych kontrahenta") Then
            Return ILN
        End If
        If dt.Rows.Count <= 0 Then
            Wspolne_RALSAZA.blad("Nie znaleziono kontrahenta o ID: " & KhId.ToString)
            Return ILN
        End If
        With dt.Rows(0)
            Select Case co

                ' Configured indexes are zero-based, so the +1 maps, for example, VInt4 = 0 to
                ' column kh_Pole1.
                Case 0 : ILN = .Item("kh_Pole" & (konf.VInt4 + 1).ToString).ToString ' "iln_dostarczajacego"
                Case 1 : ILN = .Item("kh_Pole" & (konf.VInt5 + 1).ToString).ToString ' "iln_prograncy" (zamawiający tj. głowna siedziba kh)
                Case 2 : ILN = .Item("kh_Pole" & (konf.VInt6 + 1).ToString).ToString ' "iln_miejsca_dostawy"   'nie uzupełniane
                Case 3 'metoda dla ustawień standardowych
                    ' An index of 8 skips the field lookup and returns the fixed code 9.
                    If konf.VInt8 = 8 Then
                        ILN = "9"
                    Else
                        ILN = .Item("kh_Pole" & (konf.VInt8 + 1).ToString).ToString
                        Try
                            ' An empty field is treated as 8. For example, "" becomes 8, "abc"
                            ' becomes 8 and "3" stays 3.
                            ILN = IIf(String.IsNullOrEmpty(ILN), "8", ILN)
                            If ILN.Length > 0 AndAlso IsNumeric(ILN) Then
                                If Integer.TryParse(ILN, byteTmp) Then
                                Else
                                    byteTmp = 8
                                End If
                            Else
                                byteTmp = 8
                            End If
                            ' Negative values are custom-field ids. The matching row's position in
                            ' DtPolaRozszerzoneTw plus 10 becomes the code, so id -5 found at row
                            ' 2 gives 12. Unmatched ids and values above 8 collapse to 8.
                            If byteTmp < 0 Then
                                'kontrola analizy pola włąsnego
                                For i = 0 To DtPolaRozszerzoneTw.Rows.Count - 1
                                    If Not IsDBNull(DtPolaRozszerzoneTw.Rows(i).Item("pwp_id")) AndAlso DtPolaRozszerzoneTw.Rows(i).Item("pwp_id") = byteTmp Then
                                        byteTmp = i + 10
                                        Exit For
                                    End If
                                Next
                                If byteTmp < 0 Then
                                    byteTmp = 8
                                End If
                            Else
                                If byteTmp > 8 Then
                                    byteTmp = 8
                                End If
                            End If
                        Catch ex As Exception
                            'jeżeli cokolwiek zwróci niga koncowka 8 (ustawienia sieciowe)
                            byteTmp = 8
                        End Try
                        ' Any exception during parsing also yields 8, so case 3 always returns an
                        ' integer as text.
                        ILN = byteTmp.ToString
                    End If
                Case 4 'metoda tw pola priorytetu
                    If konf.VInt7 = 8 Then
                        ILN = "9"
                    Else
                        ILN = .Item("kh_Pole" & (konf.VInt7 + 1).ToString).ToString
                        ' Case 4 keeps the field text only when it parses to an integer from 0 to
                        ' 6. Empty, non-numeric or out-of-range values become "3", so "7" gives
                        ' "3" and "5" stays "5".
                        ILN = IIf(String.IsNullOrEmpty(ILN), "3", ILN)
                        Try
                            If IsNumeric(ILN) Then
                                If Integer.TryParse(ILN, byteTmp) Then
                                    If byteTmp < 0 Or byteTmp > 6 Then
                                        ILN = "3"
                                    End If
                                Else
                                    ILN = "3"
                                End If
                            Else
                                ILN = "3"
                            End If
                        Catch ex As Exception
                            ILN = "3"
                        End Try
                    End If
                Case 5 'Konfig3.vint3
                    ' Unlike cases 0 to 2, this index is used as-is, so only values 1 through 8
                    ' read a column. Any other value leaves the result empty.
                    If konf3.VInt3 > 0 And konf3.VInt3 < 9 Then
                        ILN = .Item("kh_Pole" & (konf3.VInt3).ToString).ToString
                    End If
            End Select
        End With
        Return ILN
    End Function
    ''' <summary>
    ''' Passes the contractor object's Identyfikator to PodajILNKhId.
    ''' </summary>
    Public Function podaj_iln_kh(co As Byte, oKhTmp As InsERT.Kontrahent) As String
        Return PodajILNKhId(co, oKhTmp.Identyfikator)
    End Function
    Public Function PodajNumeryWZ(oDoc As InsERT.SuDokument) As String
        Dim dt As New DataTable
        Dim TxtNr As String
        ' The document's own full number is the result unless linked WZ numbers replace it below.
        TxtNr = oDoc.NumerPelny.ToString.Trim
        ' A VInt9 of -1 applies the replacement to every document. A positive value limits it to
        ' documents whose recipient or contractor carries that feature in kh_CechaKh. Zero or
        ' other negatives keep the document number.
        If konf.VInt9 = -1 OrElse (konf.VInt9 > 0 AndAlso sql_select(True, dt, "SELECT * FROM dbo.kh_CechaKh WHERE ck_IdCecha=" & konf.VInt9.ToString & " AND ck_IdKhnt IN (" & oDoc.OdbiorcaId.ToString & "," & oDoc.KontrahentId.ToString & ")", "Bład sprawdzania cechy WZ") AndAlso dt.Rows.Count > 0) Then
            ' Type 11 documents whose dok_DoDokId points at this document are collected. If none
            ' are found, the original number is kept.
            If sql_select(True, dt, "SELECT dok_NrPelny, dok_DataWyst FROM dbo.dok__Dokument WHERE dok_Typ=11 AND dok_DoDokId=" & oDoc.Identyfikator.ToString, "Błąd odczytu WZ do dokumentu " & TxtNr) Then
                If dt.Rows.Count > 0 Then
                    TxtNr = ""
                    For Each wiersz As DataRow In dt.Rows
                        ' The comma is added only after the first number, so two rows give "WZ 1,
                        ' WZ 2".
                        TxtNr += IIf(TxtNr.Trim.Length > 0, ", ", "") + wiersz("dok_NrPelny").ToString.Trim
                    Next
                End If
            End If
        End If
        Return TxtNr.Trim
    End Function

#Region "Standard rozszerzony"

    ''' <summary>
    ''' Returns the retail unit stored in the product custom field chosen by konf2.VInt1. It returns
    ''' an empty string when the setting is 0, the field id is not in LTwPolaStdRozsz, or the read
    ''' fails.
    ''' </summary>
    Private Function TwJednMiaryDetalZbiorcza(TwId As Int32) As String
        Dim JMdetal As String = ""
        Dim NazwaPolaJM As String = ""
        If konf2.VInt1 <> 0 Then 'jest ustawiona jednostka detaliczna
            For Each poleWl As PolaWlasne In LTwPolaStdRozsz
                If poleWl.IDPola = konf2.VInt1 Then
                    NazwaPolaJM = poleWl.PoleSQL
                    Exit For
                End If
            Next
            If Not String.IsNullOrEmpty(NazwaPolaJM) Then
                ' ISNULL turns a missing custom-data row (object type -14) into empty text instead
                ' of null.
                Dim selectSQL As String = "SELECT ISNULL (" & NazwaPolaJM & ",'') as JM FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane K ON (T.tw_id=K.pwd_IdObiektu AND K.pwd_TypObiektu=-14) WHERE T.tw_id=" & TwId.ToString
                If Not Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, JMdetal, selectSQL, "JM", "Błąd odczytu jednostki detalicznej dla szt. zbiorczej.") Then
                    JMdetal = ""
                End If
            End If
        End If

        Return JMdetal.Trim
    End Function
    ''' <summary>
    ''' Returns the retail quantity held in the product custom field chosen by konf2.VInt2, looked
    ''' up in DtPolaRozszerzoneTwKwota. It returns an empty string when the setting is 0, the field
    ''' is unknown or the value is null.
    ''' </summary>
    Private Function TwIloscDetalZbiorcza(TwId As Int32) As String
        Dim iloscDetDlaZbio As String = ""
        Dim dtWyn As New DataTable
        Dim NazwaPolaIlosc As String = ""
        If konf2.VInt2 <> 0 Then 'jest ustawiona ilosc detaliczna
            For Each rowDr As DataRow In DtPolaRozszerzoneTwKwota.Rows
                If rowDr.Item("pwp_id") = konf2.VInt2 Then
                    NazwaPolaIlosc = rowDr.Item("pwp_Pole")
                    Exit For
                End If
            Next
            If Not String.IsNullOrEmpty(NazwaPolaIlosc) AndAlso sql_select(True, dtWyn, "SELECT " & NazwaPolaIlosc & " as ILJM FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane K ON (T.tw_id=K.pwd_IdObiektu AND K.pwd_TypObiektu=-14) WHERE T.tw_id=" & TwId.ToString, "Błąd odczytu ilości detalicznej dla jednostki zbiorczej.") Then
                If dtWyn.Rows.Count > 0 AndAlso Not IsDBNull(dtWyn.Rows(0).Item("ILJM")) Then
                    Dim tmpiloscDetal As Decimal = dtWyn.Rows(0).Item("ILJM")
                    ' Three decimals with a forced dot keep the output independent of the culture,
                    ' so 12.5 becomes "12.500" even where the comma is the separator.
                    iloscDetDlaZbio = tmpiloscDetal.ToString("0.000").Replace(",", ".")
                End If
            End If
        End If
        Return iloscDetDlaZbio.Trim
    End Function

    ''' <summary>
    ''' Finds a warehouse by the GLN stored in the custom field chosen by konf3.VInt4. It returns -1
    ''' when the setting is negative, the field is unknown or the GLN is empty.
    ''' </summary>
    Private Function MagIdFromGLN(GLN As String) As Int32
        Dim MagId As Int32 = -1
        Dim dtWyn As New DataTable
        Dim PoleGLN As String = ""
        If konf3.VInt4 >= 0 Then
            For Each row As DataRow In DtPolaRozszerzoneMag.Rows
                If row.Item("pwp_id") = konf3.VInt4 Then
                    PoleGLN = row.Item("pwp_Pole")
                    Exit For
                End If
            Next
        End If
        If Not String.IsNullOrEmpty(GLN) AndAlso Not String.IsNullOrEmpty(PoleGLN) AndAlso sql_select(True, dtWyn, "SELECT mag_id FROM dbo.sl_magazyn M LEFT JOIN dbo.pw_Dane W ON W.pwd_TypObiektu=-150 AND W.pwd_IdObiektu=M.mag_id WHERE " & PoleGLN & "=" & Wspolne_RALSAZA.str2sqlQuot(GLN), "Błąd odczytu danych magazynu") Then
            ' Only a single match is accepted. Zero or several warehouses with the same GLN leave
            ' the result at -1.
            If dtWyn.Rows.Count = 1 Then
                MagId = dtWyn.Rows(0).Item("mag_id")
            End If
        End If
        Return MagId
    End Function
    ''' <summary>
    ''' NumerKontaDomyslne is the result whenever no custom bank-account field is configured or the
    ''' query fails.
    ''' </summary>
    Private Function NumerKontaKh(KhId As Int32, NumerKontaDomyslne As String) As String
        Dim Numer As String = NumerKontaDomyslne
        Dim dtWyn As New DataTable
        Dim PoleRB As String = PoleWlasneRB()
        If Not String.IsNullOrEmpty(PoleRB) Then
            ' The account linked through the contractor's custom field comes first. The ISNULL
            ' falls back to the account with rb_TypObiektu=0 and rb_Podstawowy=1.
            Dim selectSQL As String = "SELECT ISNULL (RK.rb_Numer,RD.rb_Numer) as Numer FROM dbo.kh__kontrahent H LEFT JOIN dbo.pw_Dane K ON (H.kh_id=K.pwd_IdObiektu AND K.pwd_TypObiektu=-12) LEFT JOIN dbo.rb__RachBankowy RK ON RK.rb_id=K." & PoleRB & " LEFT JOIN dbo.rb__RachBankowy RD ON (RD.rb_TypObiektu=0 And RD.rb_Podstawowy=1) WHERE H.kh_id=" & KhId.ToString
            If Not Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, Numer, selectSQL, "Numer", "Błąd odczytu danych rachunku bankowego sprzedawcy. Użyto numer domyślny rachunku.") Then
                Numer = NumerKontaDomyslne
            End If
        End If
        ' Separators are stripped even from the default, so "12 3456-78.90" becomes "1234567890".
        Return Numer.Replace(" ", "").Replace("-", "").Replace(".", "")
    End Function
    ''' <summary>
    ''' Returns the contractor custom-field column for the id in konf2.VInt5. It returns an empty
    ''' string when that setting is 0 or less, or when no row in DtPolaRozszerzoneKhSl has that id
    ''' and a non-null column name.
    ''' </summary>
    Friend Shared Function PoleWlasneEDI() As String
        Dim PoleRozsz As String = ""
        If konf2.VInt5 > 0 Then
            For Each rowDr As DataRow In DtPolaRozszerzoneKhSl.Rows
                If rowDr.Item("pwp_id") = konf2.VInt5 AndAlso Not IsDBNull(rowDr.Item("pwp_Pole")) AndAlso Not IsNothing(rowDr.Item("pwp_pole")) Then
                    PoleRozsz = rowDr.Item("pwp_Pole").ToString
                    Exit For
                End If
            Next
        End If
        Return PoleRozsz
    End Function
    ''' <summary>
    ''' Returns the contractor custom-field column for the id in konf2.VInt4. An empty result makes
    ''' NumerKontaKh skip its query and use the default account number.
    ''' </summary>
    Friend Shared Function PoleWlasneRB() As String
        Dim NazwaPola As String = ""
        If konf2.VInt4 > 0 Then
            For Each rowDr As DataRow In DtPolaRozszerzoneKhSl.Rows
                If rowDr.Item("pwp_id") = konf2.VInt4 AndAlso Not IsDBNull(rowDr.Item("pwp_Pole")) AndAlso Not IsNothing(rowDr.Item("pwp_pole")) Then
                    NazwaPola = rowDr.Item("pwp_Pole").ToString
                    Exit For
                End If
            Next
        End If
        Return NazwaPola
    End Function

#End Region


End Class
