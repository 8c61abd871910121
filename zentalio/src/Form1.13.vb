' Resolves an incoming document line to a product symbol in the database and checks whether a
' document has already been imported. The product lookup first chooses which incoming code (EAN,
' buyer code or seller code) to use and which product column to match it against, from the form's
' configuration, which a per-contractor setting can override. A missing code or an empty result
' opens the wybor_tw selection dialog, one hit is used directly, and several hits prompt the user.
' After a match the user may be offered a write-back of the incoming codes onto the product. The
' duplicate checks look up a number either in the in-memory DTdokumenty table or in the document
' table, and podaj_iln loads a contractor by id to read one of its settings.
Imports System.Xml.XPath
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Szukanie towaru"
    ''' <summary>
    ''' Returns the symbol (tw_symbol) of the matched or user-chosen product, or an empty string
    ''' when nothing was chosen. RodzajKodu picks the incoming code: 0 is EAN, 1 is the buyer code
    ''' (the seller code on purchase invoices), 2 is the seller code. RodzajPola picks the column: 0
    ''' tw_Symbol, 1 tw_PodstKodKresk, 2–9 tw_Pole1–tw_Pole8, 10 tw_DostSymbol, and 20 or more an
    ''' extended field at row RodzajPola-20 of DtPolaRozszerzoneTw.
    ''' </summary>
    Public Function znajdz_tw(ByVal xml_tw_ean As String, ByVal xml_tw_buyer As String, ByVal xml_tw_seller As String, ByVal xml_tw_nazwa As String, ByVal oKhTmp2 As InsERT.Kontrahent, ByVal NowyTowarSymbolBic As Boolean, ByVal NowyTowarIdStawkiVAT As Integer, ByVal NowyTowarOpis As String, ByVal NowyTowarUwagi As String, ByVal CenaTowaru As Decimal, ByVal NowyTowarCzyUstawCenaKartotekowa As Boolean, Optional ByVal CzyFakturaZakupu As Boolean = False) As String
        Dim wynik As String = ""
        Dim TmpStr, SzukanyKod, SqlTowarById, SqlWarunek As String
        Dim RodzajPola, RodzajKodu, TmpInt, TwId As Integer
        Dim DtEan As New DataTable
        Dim DtTw As New DataTable
        Dim RowTw As DataRow = Nothing
        Dim KhNip As String = ""
        TmpStr = ""
        SzukanyKod = ""
        TwId = -1
        RodzajPola = -1
        ' The defaults come from configuration. An EAN key always searches the barcode column,
        ' while buyer and seller keys use the column number held in konf.VInt1. Any other key
        ' value leaves RodzajPola at -1.
        RodzajKodu = konf.VInt3
        Select Case RodzajKodu
            Case 0
                RodzajPola = 1
            Case 1
                RodzajPola = konf.VInt1
            Case 2
                RodzajPola = konf.VInt1
        End Select

        ' When konf.VInt7 is below 8, the contractor's setting 4 from podaj_iln_kh overrides key
        ' and column. A missing or non-numeric setting keeps the defaults, and so does a number
        ' outside 0–6.
        If konf.VInt7 < 8 Then
            TmpStr = podaj_iln_kh(4, oKhTmp2)
            If Not String.IsNullOrEmpty(TmpStr) AndAlso IsNumeric(TmpStr) AndAlso Integer.TryParse(TmpStr, TmpInt) Then
                Select Case TmpInt
                    Case 0
                        RodzajKodu = 0
                        RodzajPola = 1
                    Case 1
                        RodzajKodu = 2
                        RodzajPola = 0
                    Case 2
                        RodzajKodu = 1
                        ' The contractor's setting 3 selects the column. Values under 10 are
                        ' shifted by 2 onto the tw_Pole range, and 10 or more are shifted by 10
                        ' onto the extended range. For example, 0 becomes 2 (tw_Pole1), 7 becomes
                        ' 9 (tw_Pole8), and 10 becomes 20 (the first extended field).
                        TmpStr = podaj_iln_kh(3, oKhTmp2)
                        If Not String.IsNullOrEmpty(TmpStr) AndAlso IsNumeric(TmpStr) AndAlso Integer.TryParse(TmpStr, RodzajPola) Then
                            If RodzajPola < 10 Then
                                RodzajPola += 2
                            Else
                                RodzajPola += 10
                            End If
                        Else
                            ' An unreadable column setting yields -1, which matches no column name
                            ' below.
                            RodzajPola = -1
                        End If
                    Case 3
                        ' Option 3 keeps the configured key and only re-reads the column, and it
                        ' does so only when that key is the buyer code.
                        If RodzajKodu = 1 Then
                            TmpStr = podaj_iln_kh(3, oKhTmp2)
                            If Not String.IsNullOrEmpty(TmpStr) AndAlso IsNumeric(TmpStr) AndAlso Integer.TryParse(TmpStr, RodzajPola) Then
                                If RodzajPola < 10 Then
                                    RodzajPola += 2
                                Else
                                    RodzajPola += 10
                                End If
                            End If
                        End If
                    Case 4
                        RodzajKodu = 2
                        RodzajPola = 10
                    Case 5
                        RodzajKodu = 1
                        RodzajPola = 0
                    Case 6
                        RodzajKodu = 1
                        RodzajPola = 10
                End Select
            End If
        End If

        Select Case RodzajKodu
            Case 0
                SzukanyKod = xml_tw_ean
            Case 1
                ' On purchase invoices the roles are swapped, so the seller code is the one stored
                ' on the product.
                SzukanyKod = If(CzyFakturaZakupu, xml_tw_seller, xml_tw_buyer)
            Case 2
                SzukanyKod = xml_tw_seller
        End Select

        Select Case RodzajPola
            Case 0
                TmpStr = "tw_Symbol"
            Case 1
                TmpStr = "tw_PodstKodKresk"
            Case 2 To 9
                TmpStr = "tw_Pole" & (RodzajPola - 1).ToString
            Case 10
                TmpStr = "tw_DostSymbol"
            ' Extended fields are addressed by position. RodzajPola 21 reads the pwp_Pole name
            ' from row 1 of DtPolaRozszerzoneTw, and that name is then used as the column in the
            ' WHERE clause.
            Case Is > 19
                TmpInt = RodzajPola - 20
                If TmpInt <= DtPolaRozszerzoneTw.Rows.Count - 1 Then
                    If Not IsDBNull(DtPolaRozszerzoneTw.Rows(TmpInt)("pwp_Pole")) AndAlso Not String.IsNullOrEmpty(CStr(DtPolaRozszerzoneTw.Rows(TmpInt)("pwp_Pole"))) Then
                        TmpStr = DtPolaRozszerzoneTw.Rows(TmpInt)("pwp_Pole").ToString
                    End If
                Else
                    TmpStr = ""
                End If
        End Select

        ' The product's own columns are joined with pw_Dane, so extended-field values appear as
        ' extra columns of the same row. The product id is appended to the end of this prefix.
        SqlTowarById = "SELECT * FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane P ON (T.tw_Id=P.pwd_IdObiektu And P.pwd_TypObiektu=-14) WHERE T.tw_id="
        ' The contractor may be absent and its NIP may be DBNull, in which case KhNip stays empty.
        If oKhTmp2 IsNot Nothing AndAlso Not IsDBNull(oKhTmp2.NIP) Then
            KhNip = CStr(oKhTmp2.NIP)
        End If
        ' Leading zeros are stripped only when both the SprawdzNip and NIPZawarty checks pass. The
        ' loop always keeps one character, so "000123" becomes "123" and "000" becomes "0".
        If Not String.IsNullOrEmpty(SzukanyKod) AndAlso Wspolne_RALSAZA.SprawdzNip(Myconn.SqlConn, KlientNIPdoSkracaniaSymbolu, False, Nothing) AndAlso NIPZawarty(konf2.VStr2, KhNip, "") Then
            Do While Strings.Left(SzukanyKod, 1) = "0" AndAlso Len(SzukanyKod) > 1
                SzukanyKod = SzukanyKod.Substring(1)
            Loop
        End If

        ' With no code to search on, the user picks or creates a product in the dialog. It
        ' receives every incoming code and the name for searching, plus the VAT id, description,
        ' notes and price for a new product.
        If String.IsNullOrEmpty(SzukanyKod.Trim) Then
            Dim FrmWybor As New wybor_tw
            FrmWybor.SzukanyTwNazwa = xml_tw_nazwa.Trim
            FrmWybor.SzukanyTwBiC = xml_tw_buyer.Trim
            FrmWybor.SzukanyTwSymbol = xml_tw_seller.Trim
            FrmWybor.SzukanyEan = xml_tw_ean.Trim
            FrmWybor.NowyTowarSymbolBIC = NowyTowarSymbolBic
            FrmWybor.NowyTowarVatId = NowyTowarIdStawkiVAT
            FrmWybor.NowyTowarUwagi = NowyTowarUwagi
            FrmWybor.NowyTowarOpis = NowyTowarOpis
            FrmWybor.NowyTowarCena = CenaTowaru
            FrmWybor.NowyTowarCzyUstawCenaKartotekowa = NowyTowarCzyUstawCenaKartotekowa
            FrmWybor.ShowDialog(Me)
            ' ZnalezionyTwId above 0 means a product was picked. The product is then re-read by id
            ' to get its symbol.
            If FrmWybor.ZnalezionyTwId > 0 AndAlso sql_select(True, DtTw, SqlTowarById & FrmWybor.ZnalezionyTwId, "Błąd odczytu danych towaru o ID: " & FrmWybor.ZnalezionyTwId) AndAlso DtTw.Rows.Count > 0 Then
                RowTw = DtTw.Rows(0)
                If Not IsDBNull(RowTw("tw_id")) Then
                    TwId = CInt(RowTw("tw_id"))
                End If
                If Not IsDBNull(RowTw("tw_symbol")) Then
                    wynik = CStr(RowTw("tw_symbol"))
                End If
            End If
            ' A cancelled dialog or a product without a symbol ends the search with an empty
            ' result. The form is disposed on both exits.
            If TwId < 0 OrElse String.IsNullOrEmpty(wynik) Then
                FrmWybor.Dispose()
                znajdz_tw = ""
                Exit Function
            End If
            FrmWybor.Dispose()
        Else
            ' A barcode search also matches the product's additional barcodes stored in
            ' tw_KodKreskowy, not only its basic barcode.
            If RodzajPola = 1 Then
                SqlWarunek = TmpStr & "=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False) & " OR T.tw_id IN (SELECT kk_IdTowar FROM dbo.tw_KodKreskowy WHERE kk_Kod=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False) & ")"
            Else
                SqlWarunek = TmpStr & "=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False)
            End If
            ' The results land in the form-level towary table, and the branches below are chosen
            ' by its row count.
            If Not Wspolne_RALSAZA.sql_Select(Myconn.SqlConn, True, towary, "SELECT * FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane P ON T.tw_id=P.pwd_IdObiektu AND P.pwd_TypObiektu=-14 WHERE " & SqlWarunek, "Bład odczytu towarów", Nothing, 1500, Nothing) Then
                wynik = ""
            End If
            Dim IloscTw As Integer = towary.Rows.Count
            ' No product carries the code, so the user chooses one in the same dialog as above.
            If IloscTw = 0 Then
                Dim FrmWybor As New wybor_tw
                FrmWybor.SzukanyTwNazwa = xml_tw_nazwa.Trim
                FrmWybor.SzukanyTwBiC = xml_tw_buyer.Trim
                FrmWybor.SzukanyTwSymbol = xml_tw_seller.Trim
                FrmWybor.SzukanyEan = xml_tw_ean.Trim
                FrmWybor.NowyTowarSymbolBIC = NowyTowarSymbolBic
                FrmWybor.NowyTowarVatId = NowyTowarIdStawkiVAT
                FrmWybor.NowyTowarUwagi = NowyTowarUwagi
                FrmWybor.NowyTowarOpis = NowyTowarOpis
                FrmWybor.NowyTowarCena = CenaTowaru
                FrmWybor.NowyTowarCzyUstawCenaKartotekowa = NowyTowarCzyUstawCenaKartotekowa
                FrmWybor.ShowDialog(Me)
                If FrmWybor.ZnalezionyTwId > 0 AndAlso sql_select(True, DtTw, SqlTowarById & FrmWybor.ZnalezionyTwId, "Błąd odczytu danych towaru o ID: " & FrmWybor.ZnalezionyTwId) AndAlso DtTw.Rows.Count > 0 Then
                    RowTw = DtTw.Rows(0)
                    If Not IsDBNull(RowTw("tw_id")) Then
                        TwId = CInt(RowTw("tw_id"))
                    End If
                    If Not IsDBNull(RowTw("tw_symbol")) Then
                        wynik = CStr(RowTw("tw_symbol"))
                    End If
                End If
                If TwId < 0 OrElse String.IsNullOrEmpty(wynik) Then
                    FrmWybor.Dispose()
                    znajdz_tw = ""
                    Exit Function
                End If
                FrmWybor.Dispose()
                ' After a manual choice, the searched code can be written onto the chosen product
                ' so the next import finds it directly. This is skipped when matching was by
                ' symbol (0) or the column is unknown (-1).
                If RodzajPola > 0 AndAlso PytanieOakutalizacje("Czy zaktualizować kod towaru ECOD/EDI w danych Subiekta GT ?") Then
                    Try
                        Select Case RodzajPola
                            Case 1
                                ' An empty basic barcode is filled after the first confirmation. A
                                ' different existing barcode is replaced only after a second
                                ' confirmation naming the old value.
                                If IsDBNull(RowTw("tw_PodstKodKresk")) OrElse String.IsNullOrEmpty(CStr(RowTw("tw_PodstKodKresk"))) Then
                                    ' CzyEANOK returns -2 when other products already carry the
                                    ' code, -1 when it is not numeric, and 0 when it may be
                                    ' written. Any other value writes nothing.
                                    Select Case CzyEANOK(SzukanyKod)
                                        Case -2
                                            Wspolne_RALSAZA.blad("Aktulizowany kod kreskowy jest już na innych towarach", Nothing, Nothing, Nothing)
                                        Case -1
                                            Wspolne_RALSAZA.blad("Aktulizowany kod kreskowy nie jest numeryczny", Nothing, Nothing, Nothing)
                                        Case 0
                                            UpdateTowar("tw_PodstKodKresk=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False), TwId)
                                    End Select
                                ElseIf String.Compare(SzukanyKod.Trim, RowTw("tw_PodstKodKresk").ToString.Trim) <> 0 AndAlso PytanieOakutalizacje("W danych Subiekta ten towar posiada już przypisany kod kreskowy:  " & RowTw("tw_PodstKodKresk").ToString & "<cr><cr><c><b>Czy zaktualizować mimo to ?</b>") Then
                                    Select Case CzyEANOK(SzukanyKod)
                                        Case -2
                                            Wspolne_RALSAZA.blad("Aktulizowany kod kreskowy jest już na innych towarach", Nothing, Nothing, Nothing)
                                        Case -1
                                            Wspolne_RALSAZA.blad("Aktulizowany kod kreskowy nie jest numeryczny", Nothing, Nothing, Nothing)
                                        Case 0
                                            UpdateTowar("tw_PodstKodKresk=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False), TwId)
                                    End Select
                                End If
                            ' The column number maps back to tw_Pole by the same offset as in the
                            ' search, so 2 is tw_Pole1 and 9 is tw_Pole8.
                            Case 2 To 9
                                Dim NazwaPola As String = "tw_Pole" & (RodzajPola - 1).ToString
                                If IsDBNull(RowTw(NazwaPola)) OrElse String.IsNullOrEmpty(CStr(RowTw(NazwaPola))) Then
                                    UpdateTowar(NazwaPola & "=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False), TwId)
                                ElseIf PytanieOakutalizacje("W danych Subiekta ten towar posiada już kod: " & RowTw(NazwaPola).ToString & "<cr><cr><c><b>Czy zaktualizować mimo to ?</b>") Then
                                    UpdateTowar(NazwaPola & "=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False), TwId)
                                End If
                            Case 10
                                If IsDBNull(RowTw("tw_DostSymbol")) OrElse String.IsNullOrEmpty(CStr(RowTw("tw_DostSymbol"))) Then
                                    UpdateTowar("tw_DostSymbol=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False), TwId)
                                ElseIf PytanieOakutalizacje("W danych Subiekta ten towar posiada już kod: " & RowTw("tw_DostSymbol").ToString & "<cr><cr><c><b>Czy zaktualizować mimo to ?</b>") Then
                                    UpdateTowar("tw_DostSymbol=" & Wspolne_RALSAZA.str2sqlQuot(SzukanyKod, False), TwId)
                                End If
                            Case Is > 10
                                ' This bounds check is equivalent to RodzajPola-20 <= Count-1.
                                ' With two extended fields configured, 21 passes (row 1) and 22
                                ' fails, which shows the error instead of indexing past the table.
                                If RodzajPola - 19 <= DtPolaRozszerzoneTw.Rows.Count Then
                                    ' The pwp_pole value is used as a column name in RowTw. This
                                    ' works because the product was read with the pw_Dane join.
                                    If IsDBNull(RowTw(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole"))) OrElse String.IsNullOrEmpty(CStr(RowTw(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole")))) Then
                                        UpdateTWPoleWlasneRozszerzone(CStr(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole")), SzukanyKod, TwId, RowTw)
                                    ElseIf PytanieOakutalizacje("W danych Subiekta ten towar posiada już kod: " & RowTw(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole")) & "<cr><cr><c><b>Czy zaktualizować mimo to ?</b>") Then
                                        UpdateTWPoleWlasneRozszerzone(CStr(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole")), SzukanyKod, TwId, RowTw)
                                    End If
                                Else
                                    Wspolne_RALSAZA.blad("Bład z polami własnymi rozszerzonymi. W konfiguracji firmy znajduje się odniesienie do pola własnego rozszerzonego towarów, które już nie istnieje. Aktualizacja nie jest możliwa.", Nothing, Nothing, Nothing)
                                End If
                        End Select
                    Catch ex As Exception
                        Wspolne_RALSAZA.blad("Błąd aktualizacji kodu towaru", ex, Nothing, Nothing)
                    End Try
                End If
                ' Reached only when the user picked a product in the dialog.
                load_initial_data(3)
            ElseIf IloscTw = 1 Then
                wynik = CStr(towary.Rows(0)("tw_symbol"))
            ElseIf IloscTw > 1 Then
                ' Several products share the code. Yes takes the first returned row, and No gives
                ' an empty result.
                If MsgBox("Dla tego zamówionego towaru jest zbyt wiele towarów o tym" & Environment.NewLine & "samym kodzie w Subiekcie GT" & Environment.NewLine & "Zamówiony towar : " & xml_tw_nazwa & Environment.NewLine & "Kod kupującego : " & xml_tw_buyer & Environment.NewLine & "Kod sprzedającego : " & xml_tw_seller & Environment.NewLine & "EAN : " & xml_tw_ean & Environment.NewLine & "Czy użyć pierwszy możliwy towar ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ECOD GT - Pytanie") = MsgBoxResult.Yes Then
                    wynik = CStr(towary.Rows(0)("tw_symbol"))
                Else
                    wynik = ""
                End If
            End If
        End If

        ' When matching was not by barcode, the product's basic barcode is compared with the
        ' incoming EAN. The comparison is case-sensitive and done after trimming. An update is
        ' offered only if the EAN is non-empty and the two differ.
        If RodzajPola <> 1 AndAlso sql_select(True, DtEan, "SELECT tw_id, tw_PodstKodKresk, tw_nazwa, tw_symbol FROM dbo.tw__towar WHERE tw_symbol=" & Wspolne_RALSAZA.str2sqlQuot(wynik.Trim, False), "Błąd sprawdzania kodu EAN towaru") AndAlso DtEan.Rows.Count > 0 AndAlso xml_tw_ean.Trim.Length > 0 AndAlso StrComp(DtEan.Rows(0)("tw_PodstKodKresk").ToString.Trim, xml_tw_ean.Trim, CompareMethod.Binary) <> 0 Then
            ' The question names the product. When a barcode already exists, it adds a warning
            ' showing both the old and the new code.
            If PytanieOakutalizacje("<c>Czy zaktualizować kod EAN w danych Subiekta GT dla towaru: ?</c><cr><b>Symbol:</b> " & DtEan.Rows(0)("tw_Symbol").ToString.Trim & "<cr><b>Nazwa:</b> " & DtEan.Rows(0)("tw_nazwa").ToString.Trim & "<cr><b>EAN:</b> " & DtEan.Rows(0)("tw_PodstKodKresk").ToString.Trim & Environment.NewLine & If(DtEan.Rows(0)("tw_PodstKodKresk").ToString.Trim.Length > 0, "<cr><cr><c><b>UWAGA !!!!</b><cr>W danych Subiekta ten towar posiada już przypisany kod kreskowy.</c><cr><b>Nowy kod EAN:</b> " & xml_tw_ean.Trim & "<cr><cr><c><b>Czy zaktualizować mimo to ?</b>", "")) Then
                Select Case CzyEANOK(xml_tw_ean)
                    Case -2
                        Wspolne_RALSAZA.blad("Aktulizowany kod kreskowy jest już na innych towarach", Nothing, Nothing, Nothing)
                    Case -1
                        Wspolne_RALSAZA.blad("Aktulizowany kod kreskowy nie jest numeryczny", Nothing, Nothing, Nothing)
                    Case 0
                        ' The update targets the id read in the symbol lookup just above, not
                        ' TwId, because TwId is unset when a single search hit was used.
                        UpdateTowar("tw_PodstKodKresk=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_ean, False), CInt(DtEan.Rows(0)("tw_id")))
                End Select
            End If
        End If

        ' When konf.VInt8 is below 8 and a product was matched by symbol, barcode or supplier
        ' symbol, the buyer code is stored on the product. RodzajPola is reused here as the target
        ' field.
        If konf.VInt8 < 8 AndAlso Not String.IsNullOrEmpty(wynik) AndAlso (RodzajPola = 0 Or RodzajPola = 1 Or RodzajPola = 10) Then
            TmpStr = podaj_iln_kh(3, oKhTmp2)
            ' Unlike the search mapping, values under 10 are used unshifted, because the cases
            ' below map 0–7 straight onto tw_Pole1–tw_Pole8. Values of 10 and above still shift by
            ' 10, so 10 becomes 20.
            If Not String.IsNullOrEmpty(TmpStr) AndAlso IsNumeric(TmpStr) AndAlso Integer.TryParse(TmpStr, RodzajPola) Then
                If RodzajPola >= 10 Then
                    RodzajPola += 10
                End If
            Else
                RodzajPola = -1
            End If
            ' The values 8 and 9 fall outside the targets, so no update happens. An unreadable
            ' setting gives -1, which passes this test but matches no case below.
            If RodzajPola < 8 Or RodzajPola >= 20 Then
                Try
                    ' The product is re-read by symbol because the single-hit path never loaded
                    ' RowTw.
                    If sql_select(True, DtTw, "SELECT * FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane P On (T.tw_Id=P.pwd_IdObiektu And P.pwd_TypObiektu=-14) WHERE T.tw_symbol=" & Wspolne_RALSAZA.str2sqlQuot(wynik, False), "Błąd odczytu danych towaru o Symbolu: " & wynik) AndAlso DtTw.Rows.Count > 0 Then
                        RowTw = DtTw.Rows(0)
                        If Not IsDBNull(RowTw("tw_id")) Then
                            TwId = CInt(RowTw("tw_id"))
                            ' Plain fields are overwritten without asking.
                            Select Case RodzajPola
                                Case 0
                                    UpdateTowar("tw_Pole1=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 1
                                    UpdateTowar("tw_Pole2=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 2
                                    UpdateTowar("tw_Pole3=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 3
                                    UpdateTowar("tw_Pole4=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 4
                                    UpdateTowar("tw_Pole5=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 5
                                    UpdateTowar("tw_Pole6=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 6
                                    UpdateTowar("tw_Pole7=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                Case 7
                                    UpdateTowar("tw_Pole8=" & Wspolne_RALSAZA.str2sqlQuot(xml_tw_buyer, False), TwId)
                                ' An extended field is written only while it is still empty, with
                                ' the same bounds check as in the search-side update.
                                Case Is >= 20
                                    If RodzajPola - 19 <= DtPolaRozszerzoneTw.Rows.Count Then
                                        If IsDBNull(RowTw(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole"))) OrElse String.IsNullOrEmpty(CStr(RowTw(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole")))) Then
                                            UpdateTWPoleWlasneRozszerzone(CStr(DtPolaRozszerzoneTw.Rows(RodzajPola - 20)("pwp_pole")), xml_tw_buyer, TwId, RowTw)
                                        End If
                                    Else
                                        Wspolne_RALSAZA.blad("Bład z polami własnymi rozszerzonymi. W konfiguracji firmy znajduje się odniesienie do pola własnego rozszerzonego towarów, które już nie istnieje. Aktualizacja nie jest możliwa.", Nothing, Nothing, Nothing)
                                    End If
                            End Select
                        End If
                    Else
                        Wspolne_RALSAZA.blad("Nie znalezino towaru do aktualizacji kodu BuyerItemCode. Symbol towaru: " & wynik, Nothing, Nothing, Nothing)
                    End If
                Catch ex As Exception
                    Wspolne_RALSAZA.blad("Błąd aktualizacji towaru kodu BuyerItemCode", ex, Nothing, Nothing)
                End Try
            End If
        End If
        znajdz_tw = wynik
    End Function
#End Region

#Region "Sprawdzanie powtorzenia"
    ''' <summary>
    ''' Returns True when the trimmed number already appears in do_NrOryg of DTdokumenty. The check
    ''' uses a DataView sorted on that column, whose Find returns -1 when there is no match.
    ''' </summary>
    Public Function spr_powt(ByVal nr As String) As Boolean
        Dim wynik As Boolean = False
        Dim DV2 As New DataView(DTdokumenty)

        DV2.Sort = "do_NrOryg"
        If DV2.Find(nr.Trim) >= 0 Then
            wynik = True
        End If

        spr_powt = wynik
        DV2.Dispose()
    End Function

    ''' <summary>
    ''' Returns True when the document should be treated as already imported. That is a document of
    ''' the given type, for the same payer, in the same calendar year as DataWystaw, with the same
    ''' original number. Empty number or symbol, or a type of 0 or less, returns False without
    ''' querying.
    ''' </summary>
    Public Function SprPowtorzenieNumeruOrgSGT(ByVal NrDok As String, ByVal KhSymbol As String, ByVal DokTyp As Integer, ByVal DataWystaw As Date, ByVal KomunikatPowtorzenie As Boolean) As Boolean
        Dim wynik As Boolean = False
        Dim DtTmp As New DataTable
        If ((Not String.IsNullOrEmpty(KhSymbol)) AndAlso (NrDok.Trim.Length > 0 AndAlso KhSymbol.Trim.Length > 0) And DokTyp > 0) Then

            ' The contractor symbol must resolve to exactly one non-null id. Zero or several rows
            ' skip the check and return False.
            If sql_select(True, DtTmp, "SELECT kh_id FROM dbo.kh__kontrahent WHERE kh_symbol=" & Wspolne_RALSAZA.str2sqlQuot(KhSymbol, False), "Błąd odczytu danych z bazy SQL.") AndAlso (DtTmp.Rows.Count = 1 AndAlso Not IsDBNull(DtTmp.Rows(0)("kh_id"))) Then
                Dim TmpKhId As Integer = CInt(DtTmp.Rows(0)("kh_id"))
                If sql_select(True, DtTmp, "SELECT dok_DataWyst, dok_NrPelny, dok_NrPelnyOryg FROM dbo.dok__Dokument WHERE dok_Typ=" & DokTyp.ToString & " AND dok_PlatnikId=" & TmpKhId.ToString & " AND Year (dok_DataWyst)=" & DataWystaw.Year.ToString & " AND dok_NrPelnyOryg=" & Wspolne_RALSAZA.str2sqlQuot(NrDok, False), "Bład sprawdzania dokumentu w Subiekcie") Then
                    If DtTmp.Rows.Count > 0 Then
                        ' Without a prompt any match counts as a duplicate. With a prompt, No (the
                        ' default button) reports a duplicate, and Yes returns False so the
                        ' document is added again.
                        If Not KomunikatPowtorzenie Then
                            SprPowtorzenieNumeruOrgSGT = True
                            Exit Function
                        Else
                            If JR.Utils.GUI.Forms.FlexibleMessageBox.Show("<c>Istnieje już w danych Subiekta dokument dla tego klienta:<cr>" + DtTmp.Rows(0)("dok_NrPelny").ToString + " nr dokumentu płatnika: " + DtTmp.Rows(0)("dok_NrPelnyOryg").ToString + "<cr> z dnia: " + Wspolne_RALSAZA.dt2str(DtTmp.Rows(0)("dok_DataWyst"), Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska) + "<cr><cr><b>Czy dodać go ponownie ?</b>", "Pytanie", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                wynik = True
                            Else
                                wynik = False
                            End If
                        End If
                    End If
                End If
            End If
        End If
        SprPowtorzenieNumeruOrgSGT = wynik
    End Function

    ''' <summary>
    ''' Same check as spr_powt, but on the integer do_id_org column.
    ''' </summary>
    Public Function spr_powt_fs(ByVal nr As Integer) As Boolean
        Dim wynik As Boolean = False
        Dim DV2 As New DataView(DTdokumenty)

        DV2.Sort = "do_id_org"
        If DV2.Find(nr) >= 0 Then
            wynik = True
        End If

        spr_powt_fs = wynik
        DV2.Dispose()
    End Function
#End Region

#Region "Podawanie numeru iln z konfiguracji"

    ''' <summary>
    ''' Loads the contractor by id and returns its setting number co through podaj_iln_kh. Any
    ''' failure during loading or reading gives an empty string.
    ''' </summary>
    Private Function podaj_iln(ByVal co As Byte, ByVal id As Integer) As String
        Dim wynik As String
        Dim oKontrah As InsERT.Kontrahent = Nothing
        Try

            oKontrah = OSF.KhManager.WczytajKontrahenta(id)
            wynik = podaj_iln_kh(co, oKontrah)

        Catch ex As Exception
            wynik = ""
        End Try
        ' The result is assigned before cleanup. Closing and releasing the COM object happens in
        ' its own Try so that an error there cannot change the returned value.
        podaj_iln = wynik
        Try
            If oKontrah IsNot Nothing Then oKontrah.Zamknij() : Marshal.ReleaseComObject(oKontrah)
        Catch ex As Exception

        End Try

    End Function


#End Region
End Class
