' Builds an EDIFACT ORDRSP order confirmation for one document and writes it as an .edi file, then
' logs the confirmed order and its lines for later invoicing. Segments are gathered in order into
' one string list: service header, document dates and references, the SU, BY, DP and IV parties,
' currency, then a block per line item, then the trailer. The list is written only after every
' stage succeeds; a failed stage releases the loaded counterparty objects and returns False. The
' loaded counterparties, flags computed from their tax numbers and the mapping table in DocInfZK
' are shared by the header, line and logging stages. The result is True only when the file was
' written.
Imports ADODB
Imports System.Data.SqlClient.SqlParameter
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography.Pkcs
Imports InsERT
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Net.Mime
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Checksums

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Eksportuje pojedyncze potwierdzenie ZK do pliku EDIFact
    ''' </summary>
    Private Function ZK_Potw_EDIFACT_ORDERSP(ByVal oDoc As InsERT.SuDokument, ByVal doc_ZamNr As String, ByVal doc_ZamDT As Date, ByRef potw_Zam_DT As Date, DocInfZK As cDokumentDaneKhZK) As Boolean

        Dim writer As XmlTextWriter
        Dim doc_Template As String = export_xml_ZKPotw
        Dim tabIbs As New DataTable
        Dim obejsciecieNaDodatkoweDokumenty As String
        Dim oKh_Potw As InsERT.Kontrahent
        Dim oKh_Zamaw As InsERT.Kontrahent
        Dim oPoz_Potw As InsERT.SuPozycja
        Dim oTw As InsERT.Towar = Nothing
        Dim khPotw_Symbol As String
        Dim pozKh_Symbol As String
        Dim pozL As Short = 1
        Dim tabStr1 As New tabelka_Vat
        Dim pozKh_ID As Integer
        Dim kh_ID As Integer
        Dim pozKh_Zam_ZakupId As Integer

        Dim pozKh_NazwaSystemowa As String
        Dim BuyerILN As String
        Dim tmpBool1 As String
        Dim przelNumerKhDost As String
        Dim adresNazwa As String
        Dim adresNazwaCd As String
        Dim adresNrDomu As String
        Dim adresMiejscowosc As String
        Dim adresKodPocztowy As String
        Dim adresPanstwoISO As String
        Dim adresDostKhId As Integer

        Dim time_stamp As String
        Dim time_stamp1 As String
        Dim pozLinia As String
        Dim tekst1 As String
        Dim tekst2 As String
        Dim pIntF As Integer
        Dim mIntF As Integer
        Dim tmpInt1 As Integer
        Dim tmpInt2 As Integer
        Dim tmByrIdFInt1 As Integer
        Dim strValDecF As Decimal
        Dim strValDecV As Decimal
        Dim nipzawunit As Boolean
        Dim nipzawL8 As Boolean
        Dim nipzawL9 As Boolean
        Dim mechPodzialPlat As Boolean
        Dim LinIlnVatPresent As Boolean

        Dim PozycjaLiniiStd As List(Of String) = New List(Of String)
        Dim WierszLinii As List(Of String) = New List(Of String)
        Dim tmpWarunekEksportuDodOpisowych As Boolean = True

        Dim VatUEExportCase As Boolean = False

        Try
            ' If reading the VAT operation kind throws, the error is swallowed and VatUEExportCase
            ' stays False; when True, it only adds the "PL" prefix to the seller's tax number in
            ' the SU segment.
            If oDoc.TransakcjaRodzajOperacjiVat = 1 OrElse oDoc.TransakcjaRodzajOperacjiVat = 2 OrElse
                oDoc.TransakcjaRodzajOperacjiVat = 3 OrElse oDoc.TransakcjaRodzajOperacjiVat = 4 OrElse
                oDoc.TransakcjaRodzajOperacjiVat = 12 Then VatUEExportCase = True 'Werysfikacja czy jest to dokument na eksport UE
        Catch ex As Exception

        End Try

        Try
            ' The document identifier is kept so the export flag can be set on this document after
            ' the file is written.
            pozKh_ID = oDoc.Identyfikator
        Catch ex As Exception
            blad("Błąd odczytania typu dokumentu", Nothing, Nothing, Nothing)
            Return False
        End Try

        Try
            ' The confirming counterparty is the document's KontrahentId and the ordering one is
            ' OdbiorcaId; they may be the same party, which the cleanup blocks check by
            ' identifier.
            oKh_Potw = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
            oKh_Zamaw = OSF.KhManager.WczytajKontrahenta(oDoc.OdbiorcaId)
            khPotw_Symbol = oKh_Potw.Symbol
            ' The buyer ILN found here is the preferred UNB recipient; DocInfZK.ILNBuyer is used
            ' only when this comes back empty.
            BuyerILN = PodajILNKhId(5, oKh_Potw.Identyfikator)
        Catch ex As Exception
            blad("Błąd wczytania kontrahenta", ex, Nothing, Nothing)
            Return False
        End Try
        nipzawunit = False
        mechPodzialPlat = False
        nipzawL8 = False
        nipzawL9 = False
        ' The split-payment flag is read straight from the document table only when the
        ' connection's version exceeds 5800; if the query fails, the flag stays False and no
        ' FTX+PMT segment is written.
        If Myconn.GTWersja > 5800 Then
            If sql_Select_Value(Myconn.SqlConn, True, mechPodzialPlat, "SELECT dok_MechanizmPodzielonejPlatnosci FROM dbo.dok__dokument WHERE dok_id=" & oDoc.Identyfikator.ToString(), "dok_MechanizmPodzielonejPlatnosci", Nothing, Nothing, 1500) Then

            Else
                mechPodzialPlat = False
            End If

        End If

        ' Demo is shared state: once set here, the line loop stops after the first item, so a demo
        ' export holds a single LIN block.
        If oDoc.DataWystawienia > DemoData Then Demo = True : lb_werDemo.Visible = True

        Try
            'Przygotowanie danych adresu dostawy
            If oKh_Zamaw.AdresDostawy Then
                adresNazwa = oKh_Zamaw.AdrDostNazwa
                If String.IsNullOrEmpty(adresNazwa) Then
                    adresNazwa = oKh_Zamaw.NazwaPelna
                End If
                adresNazwaCd = oKh_Zamaw.AdrDostUlica + IIf(String.IsNullOrEmpty(oKh_Zamaw.AdrDostNrDomu), "", " " + oKh_Zamaw.AdrDostNrDomu) + IIf(String.IsNullOrEmpty(oKh_Zamaw.AdrDostNrLokalu), "", "/" + oKh_Zamaw.AdrDostNrLokalu)
                adresMiejscowosc = oKh_Zamaw.AdrDostMiejscowosc
                adresKodPocztowy = oKh_Zamaw.AdrDostKodPocztowy
                ' A missing country defaults to "PL"; otherwise the stored country goes through
                ' PodajKodPanstwaISO3166 to get the code written in the DP party.
                If IsDBNull(oKh_Zamaw.AdrDostPanstwo) Then
                    adresPanstwoISO = "PL"
                Else
                    adresPanstwoISO = PodajKodPanstwaISO3166(oKh_Zamaw.AdrDostPanstwo)

                End If

            Else
                adresNazwa = oKh_Zamaw.NazwaPelna
                adresNazwaCd = oKh_Zamaw.Ulica + IIf(String.IsNullOrEmpty(oKh_Zamaw.NrDomu), "", " " + oKh_Zamaw.NrDomu) + IIf(String.IsNullOrEmpty(oKh_Zamaw.NrLokalu), "", "/" + oKh_Zamaw.NrLokalu)
                adresMiejscowosc = oKh_Zamaw.Miejscowosc
                adresKodPocztowy = oKh_Zamaw.KodPocztowy
                If IsDBNull(oKh_Zamaw.Panstwo) Then
                    adresPanstwoISO = "PL"
                Else
                    adresPanstwoISO = PodajKodPanstwaISO3166(oKh_Zamaw.Panstwo)
                End If
            End If
        Catch ex As Exception
            blad("Bład przygotowania danych adresu dostawy", ex, Nothing, Nothing)
            ' When both counterparties share an identifier, only the confirming object is closed
            ' and released, the same rule used in the final cleanup.
            If oKh_Potw.Identyfikator = oKh_Zamaw.Identyfikator Then
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
            Else
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
                If oKh_Zamaw IsNot Nothing Then
                    oKh_Zamaw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Zamaw)
                End If
            End If
            Return False
        End Try
        Try

            ' Each flag is set when NIPZawarty matches its configuration string against the two
            ' tax numbers: nipzawunit adds "PL" to tax numbers, nipzawL8 changes PKWiU punctuation
            ' and nipzawL9 blanks the order number in RFF+ON.
            If NIPZawarty(konf.VStr7, oKh_Zamaw.NIP.ToString, oKh_Potw.NIP.ToString) Then nipzawunit = True
            If NIPZawarty(konf.VStrL8, oKh_Zamaw.NIP.ToString, oKh_Potw.NIP.ToString) Then nipzawL8 = True
            If NIPZawarty(konf.VStrL9, oKh_Zamaw.NIP.ToString, oKh_Potw.NIP.ToString) Then nipzawL9 = True



            'Tworzenie zawartości nagłówka:
            time_stamp = Date.Now.ToString("yyMMddHHmmssff")
            ' Both stamps are computed once and reused in the trailer, so UNH matches UNT and UNB
            ' matches UNZ even though Date.Now is read more than once.
            time_stamp1 = Date.Now.ToString("MMddHHmmssff")
            ' Because every line later gets an apostrophe, this becomes ":+.? '", setting ':' for
            ' components, '+' for elements, '.' as decimal mark, '?' as release character and
            ' apostrophe as segment end.
            PozycjaLiniiStd.Add("UNA:+.? ")
            ' Sender and recipient identifiers are cut to 13 characters by obetnijEF and marked
            ' with qualifier 14; date and time use yyMMdd and HHmm.
            PozycjaLiniiStd.Add("UNB+UNOD:3+" & obetnijEF(konf.VStr4.Trim(), 13) & ":14+" & obetnijEF(If(String.IsNullOrEmpty(BuyerILN), DocInfZK.ILNBuyer, BuyerILN), 13) & ":14+" & Date.Now.ToString("yyMMdd") & ":" & Date.Now.ToString("HHmm") & "+" & time_stamp)
            PozycjaLiniiStd.Add("UNH+" & time_stamp1 + "+ORDRSP:D:96A:UN:EAN006")
            ' The document number is shortened by NumerPelnyObciety using both tax numbers, then
            ' passed through strEF before going into BGM.
            PozycjaLiniiStd.Add("BGM+231+" & strEF(NumerPelnyObciety(oDoc.NumerPelny.ToString, oKh_Zamaw.NIP.ToString, oKh_Potw.NIP.ToString)) & "+29")
            PozycjaLiniiStd.Add("DTM+137:" & DateConvEdiF(doc_ZamDT) & ":102")
            PozycjaLiniiStd.Add("DTM+63:" & DateConvEdiF(potw_Zam_DT) & ":102")
            'Nagłówkowy znacznik uwag:
            If Not String.IsNullOrEmpty(oDoc.Uwagi.ToString) Then PozycjaLiniiStd.Add("FTX+ZZZ+1++" & PodzielStringEdiFact(oDoc.Uwagi, 70, 5) & "+PL")
            ' When nipzawL9 is set, the segment is still written, but with an empty order number,
            ' "RFF+ON:".
            PozycjaLiniiStd.Add("RFF+ON:" & If(nipzawL9 = True, "", obetnijEF(doc_ZamNr, 35)))
            PozycjaLiniiStd.Add("DTM+171:" & DateConvEdiF(doc_ZamDT) & ":102")

            'Dane sprzedawcy
            DodajDaneFirmy(PozycjaLiniiStd, "SU", konf.VStr4.Trim(), podmiot.Rows(0).Item("adr_NazwaPelna").ToString, podmiot.Rows(0).Item("adr_Adres").ToString, podmiot.Rows(0).Item("adr_Kod").ToString, podmiot.Rows(0).Item("adr_Miejscowosc").ToString, If(nipzawunit = True Or VatUEExportCase = True, "PL", "") + podmiot.Rows(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", ""), If(IsDBNull(oKh_Potw.Panstwo), "PL", podmiot.Rows(0).Item("adr_Panstwo").ToString.Trim), NumerKontaKh(oKh_Potw.Identyfikator, numer_konta), "", konf.VStr6.Trim, oDoc.Wystawil.ToString, DocInfZK.CodeByBuyer)

            'Dane klienta
            DodajDaneFirmy(PozycjaLiniiStd, "BY", DocInfZK.ILNBuyer, oKh_Potw.NazwaPelna, oKh_Potw.Ulica + IIf(String.IsNullOrEmpty(oKh_Potw.NrDomu), "", " " + oKh_Potw.NrDomu) + IIf(String.IsNullOrEmpty(oKh_Potw.NrLokalu), "", "/" + oKh_Potw.NrLokalu), oKh_Potw.KodPocztowy, oKh_Potw.Miejscowosc, If(nipzawunit = True, "PL", "") + oKh_Potw.NIP.ToString.Replace("-", "").Replace(" ", ""), If(IsDBNull(oKh_Potw.Panstwo), "", PodajKodPanstwaISO3166(oKh_Potw.Panstwo)), "", "", "", "", "")

            DodajDaneFirmy(PozycjaLiniiStd, "DP", DocInfZK.ILNDeliveryPoint, adresNazwa, adresNazwaCd, adresKodPocztowy, adresMiejscowosc, "", adresPanstwoISO, "", "", "", "", "")
            ' The invoicee ILN falls back to the buyer ILN when blank; the name, address and tax
            ' number are again the confirming counterparty's.
            DodajDaneFirmy(PozycjaLiniiStd, "IV", If(String.IsNullOrEmpty(DocInfZK.ILNInvoicee.Trim), DocInfZK.ILNBuyer, DocInfZK.ILNInvoicee), oKh_Potw.NazwaPelna, oKh_Potw.Ulica + IIf(String.IsNullOrEmpty(oKh_Potw.NrDomu), "", " " + oKh_Potw.NrDomu) + IIf(String.IsNullOrEmpty(oKh_Potw.NrLokalu), "", "/" + oKh_Potw.NrLokalu), oKh_Potw.KodPocztowy, oKh_Potw.Miejscowosc, If(nipzawunit = True, "PL", "") + oKh_Potw.NIP.ToString.Replace("-", "").Replace(" ", ""), If(IsDBNull(oKh_Potw.Panstwo), "", PodajKodPanstwaISO3166(oKh_Potw.Panstwo)), "", "", "", "", "")

            ' The currency symbol is cut to 3 characters.
            PozycjaLiniiStd.Add("CUX+2:" & obetnij(oDoc.WalutaSymbol, 3) & ":4")

            If mechPodzialPlat = True Then
                PozycjaLiniiStd.Add("FTX+PMT+1++MECHANIZM PODZIELONEJ PŁATNOŚCI+PL")
            End If

        Catch ex As Exception
            blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
            If oKh_Potw.Identyfikator = oKh_Zamaw.Identyfikator Then
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
            Else
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
                If oKh_Zamaw IsNot Nothing Then
                    oKh_Zamaw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Zamaw)
                End If
            End If
            Return False
        End Try

        Try
            'Pozycje 

            Dim SumaWartichecznych As Decimal = 0
            Dim SumaWielkoscichecznych As Decimal = 0

            ' Each position yields, in this order, LIN, optional PIA, IMD, QTY, optional package
            ' QTY, MOA amounts, PRI prices, optional RFF+LI, ALC, PCD, MOA+8, TAX and MOA+124;
            ' pozL numbers the LIN segments from 1.
            For Each oPoz_Potw In oDoc.Pozycje

                pozKh_NazwaSystemowa = ""

                If Demo And pozL > 1 Then Exit For

                ' The product loaded for the previous position is closed and released before the
                ' next one is loaded, so at most one product object is held at a time.
                If oTw IsNot Nothing Then
                    oTw.Zamknij()
                    Marshal.ReleaseComObject(oTw)
                    oTw = Nothing
                End If
                If oPoz_Potw.UslugaJednorazowa = False AndAlso Not IsDBNull(oPoz_Potw.TowarId) Then
                    oTw = OSF.TwManager.WczytajTowar(oPoz_Potw.TowarId)
                    ' The LIN item code is the product's primary barcode cut to 14 characters;
                    ' one-time services and positions without a product get an empty code.
                    pozKh_NazwaSystemowa = obetnij(oTw.KodyKreskowe.Podstawowy, 14)
                Else
                    oTw = Nothing
                End If
                PozycjaLiniiStd.Add("LIN+" & pozL.ToString & "++" & obetnijEF(pozKh_NazwaSystemowa, 35) & ":EN")
                tmpBool1 = ""

                tmByrIdFInt1 = -1

                tmpInt1 = oPoz_Potw.Lp

                'Sprawdzenie identyfikatora kontrahenta z DocInfZK powiązanego 
                For Each rowKhz As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                    ' A mapping row belongs to this position when glg_iParam3 equals the
                    ' position's Lp; only a glg_KhId from 1 to 99998 is taken, and then the first
                    ' such row ends the search.
                    If rowKhz.Item("glg_iParam3") = tmpInt1 Then

                        If IsDBNull(rowKhz.Item("glg_KhId")) = False AndAlso rowKhz.Item("glg_KhId") > 0 AndAlso rowKhz.Item("glg_KhId") < 99999 Then
                            tmByrIdFInt1 = rowKhz.Item("glg_KhId")
                            ' For ECOD versions 3 and 4 a unit code stored in glg_sParam1 wins;
                            ' otherwise the unit is converted by sgt2ecod_jm and written back into
                            ' the row, so the logging stage later reads the same unit.
                            If (DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4) Then
                                If IsDBNull(rowKhz.Item("glg_sParam1")) = False AndAlso Not String.IsNullOrEmpty(rowKhz.Item("glg_sParam1").ToString.Trim) Then tmpBool1 = rowKhz.Item("glg_sParam1").ToString.Trim
                            End If


                            If Not String.IsNullOrEmpty(tmpBool1.Trim()) Then Exit For
                            tmpBool1 = sgt2ecod_jm(oPoz_Potw.Jm, pIntF)
                            rowKhz.Item("glg_sParam1") = tmpBool1
                            Exit For

                        End If

                    End If
                Next

                'Ustawienie domyślwego kodu jednostki miary w przypadku puste oryginalnego kodu lub braku przypisania w definicji zamówienia, a oryginalny kod również nie mógł być odczytany
                If String.IsNullOrEmpty(tmpBool1.Trim()) Then
                    tmpBool1 = sgt2ecod_jm(oPoz_Potw.Jm, pIntF)
                End If

                'kodyBiC dla pozycji:
                If IsDBNull(oPoz_Potw.TowarId) OrElse oPoz_Potw.UslugaJednorazowa Then
                    pozKh_Symbol = "" 'Brak obsługi kodów BiC dla usług sprzedażowych
                Else
                    pozKh_Symbol = get_bic_towar(oTw, oKh_Potw)
                End If
                WierszLinii.Clear()
                ' The PIA parts are collected first so the segment is written only when at least
                ' one code exists, e.g. "PIA+1+ABC:BP+X1:SA+10-71:GN".
                If Not String.IsNullOrEmpty(pozKh_Symbol) Then WierszLinii.Add(obetnijEF(pozKh_Symbol, 35) & ":BP")

                If IsDBNull(oPoz_Potw.TowarId) OrElse oPoz_Potw.UslugaJednorazowa Then
                    pozKh_Symbol = "JEDNORAZOWY"
                Else
                    pozKh_Symbol = PodajSymbolSubiektaTowaruDoECOD(oPoz_Potw.TowarId, oKh_Potw, oKh_Zamaw)
                End If
                If Not String.IsNullOrEmpty(pozKh_Symbol) Then WierszLinii.Add(obetnijEF(pozKh_Symbol, 35) & ":SA")

                If oPoz_Potw.UslugaJednorazowa Then
                    ' With nipzawL8 set, dots and spaces in the PKWiU code become dashes, so
                    ' "10.71 1" is written as "10-71-1".
                    If Not String.IsNullOrEmpty(oPoz_Potw.UslJednPKWiU) Then WierszLinii.Add(obetnijEF((If(nipzawL8, oPoz_Potw.UslJednPKWiU.ToString.Replace(".", "-").Replace(" ", "-"), oPoz_Potw.UslJednPKWiU)), 35) & ":GN")
                ElseIf Not String.IsNullOrEmpty(PodajPWKiUCnWaga(oPoz_Potw.TowarId).KodPKWiUCN) Then
                    'Dopiszemy jednak co mamy:
                    WierszLinii.Add(obetnijEF(If(nipzawL8, PodajPWKiUCnWaga(oPoz_Potw.TowarId).KodPKWiUCN.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(oPoz_Potw.TowarId).KodPKWiUCN.Trim), 35) & ":" & If(PodajPWKiUCnWaga(oPoz_Potw.TowarId).OpisPola = "CN", "TSP", "GN"))
                End If

                If WierszLinii.Count > 0 Then
                    pozLinia = "PIA+1"
                    For Each tmpStr As String In WierszLinii
                        pozLinia = pozLinia & "+" & tmpStr
                    Next
                    PozycjaLiniiStd.Add(pozLinia)
                End If

                'Dodatkowe informacje o usłudze jednorazowej
                If oPoz_Potw.UslugaJednorazowa Then
                    pozKh_Symbol = oPoz_Potw.UslJednNazwa
                Else
                    ' The IMD text is the service name for one-time services, the position's
                    ' description for products flagged by CzyTowarJednorazowy, and the product
                    ' name otherwise, split into up to two 35-character parts.
                    If CzyTowarJednorazowy(oPoz_Potw.TowarId) Then
                        pozKh_Symbol = oPoz_Potw.Opis
                    Else
                        pozKh_Symbol = oPoz_Potw.TowarNazwa
                    End If
                End If
                PozycjaLiniiStd.Add("IMD+A++CU:::" & PodzielStringEdiFact(pozKh_Symbol, 35, 2))
                strValDecF = oPoz_Potw.IloscJm
                SumaWielkoscichecznych += strValDecF

                SumaWartichecznych += oPoz_Potw.WartoscNettoPoRabacie - oPoz_Potw.WartoscNettoPrzedRabatem

                ' Quantities use three decimals and any comma becomes a dot, so 2,5 in a comma
                ' locale is written "2.500", followed by the unit code chosen above.
                PozycjaLiniiStd.Add("QTY+21:" & strValDecF.ToString("#0.000").Replace(",", ".") & ":" & tmpBool1)

                'Dodaję wielkości dodatkowe - jeżeli są odczytane z magazynu.
                If konf2.VInt2 <> 0 Then ' Dla pracy bez towarów nie ma sensu robić sprawdzania czy logistyka jest włączone
                    If IsDBNull(oPoz_Potw.TowarId) OrElse oPoz_Potw.UslugaJednorazowa Then

                        tekst1 = ""
                        tekst2 = ""
                    Else
                        tekst1 = TwIloscDetalZbiorcza(oPoz_Potw.TowarId)
                        tekst2 = TwJednMiaryDetalZbiorcza(oPoz_Potw.TowarId)
                    End If
                    If Not String.IsNullOrEmpty(tekst1) Then PozycjaLiniiStd.Add("QTY+59:" & tekst1 & If(String.IsNullOrEmpty(tekst2), "", ":" & sgt2ecod_jm(tekst2, pIntF)))
                End If

                strValDecF = oPoz_Potw.WartoscNettoPoRabacie
                PozycjaLiniiStd.Add("MOA+203:" & strValDecF.ToString("#0.00").Replace(",", "."))
                ' MOA+131 is after-discount minus before-discount net value, while MOA+8 below is
                ' the reverse: before 100.00 and after 90.00 give -10.00 here and 10.00 there.
                strValDecF = oPoz_Potw.WartoscNettoPoRabacie - oPoz_Potw.WartoscNettoPrzedRabatem
                PozycjaLiniiStd.Add("MOA+131:" & strValDecF.ToString("#0.00").Replace(",", "."))

                strValDecF = oPoz_Potw.CenaNettoPrzedRabatem
                PozycjaLiniiStd.Add("PRI+AAB:" & strValDecF.ToString("#0.00").Replace(",", ".") & ":::1:" & tmpBool1)
                strValDecF = oPoz_Potw.CenaNettoPoRabacie
                PozycjaLiniiStd.Add("PRI+AAA:" & strValDecF.ToString("#0.00").Replace(",", ".") & ":::1:" & tmpBool1)

                ' The mapped counterparty id is zero-padded to five digits, so 42 becomes
                ' "RFF+LI:00042"; no segment is written when no mapping row matched.
                If tmByrIdFInt1 > 0 Then
                    PozycjaLiniiStd.Add("RFF+LI:" & tmByrIdFInt1.ToString("00000"))

                End If

                PozycjaLiniiStd.Add("ALC+A+++1+DI")

                strValDecF = oPoz_Potw.RabatProcent
                PozycjaLiniiStd.Add("PCD+3:" & strValDecF.ToString("#0.00").Replace(",", "."))
                strValDecF = oPoz_Potw.WartoscNettoPrzedRabatem - oPoz_Potw.WartoscNettoPoRabacie
                PozycjaLiniiStd.Add("MOA+8:" & strValDecF.ToString("#0.00").Replace(",", "."))

                'Rozpoznanie stawki vat i sposobu jej ułożenia w pliku
                strValDecF = oPoz_Potw.VatProcent
                If Not IsDBNull(oPoz_Potw.VatId) Then
                    ' Rows.Find looks the VAT rate up by primary key in the vat table; symbol "zw"
                    ' gives the exempt form, any other gives the rate and S, e.g. 23 gives
                    ' "TAX+7+VAT+++:::23+S". A missing row throws and fails the whole line stage.
                    PozycjaLiniiStd.Add(IIf(vat.Rows.Find(oPoz_Potw.VatId).Item("Vat_Symbol") = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" + (strValDecF.ToString().Replace(",", ".") + "+S")))
                Else
                    PozycjaLiniiStd.Add("TAX+7+VAT++++E")
                End If

                strValDecF = oPoz_Potw.WartoscVatPoRabacie
                PozycjaLiniiStd.Add("MOA+124:" & strValDecF.ToString("#0.00").Replace(",", "."))

                pozL += 1
            Next
            ' The product held from the last position is released after the loop.
            If oTw IsNot Nothing Then
                oTw.Zamknij()
                Marshal.ReleaseComObject(oTw)
            End If
        Catch ex As Exception
            blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
            If oKh_Potw.Identyfikator = oKh_Zamaw.Identyfikator Then
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
            Else
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
                If oKh_Zamaw IsNot Nothing Then
                    oKh_Zamaw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Zamaw)
                End If
            End If
            Return False
        End Try

        Try
            PozycjaLiniiStd.Add("UNS+S")
            ' The count at this point includes UNA and UNB but not UNT, so subtracting 1 yields
            ' the UNH-to-UNT count: UNA, UNB, UNH, BGM, UNS gives 5-1 = 4, which covers UNH, BGM,
            ' UNS and UNT.
            PozycjaLiniiStd.Add("UNT+" & PozycjaLiniiStd.Count - "1".ToString & "+" & time_stamp1)
            PozycjaLiniiStd.Add("UNZ+1+" & time_stamp)
        Catch ex As Exception
            blad("Błąd tworzenia zawartości podsumowania XML", ex, Nothing, Nothing)
            If oKh_Potw.Identyfikator = oKh_Zamaw.Identyfikator Then
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
            Else
                If oKh_Potw IsNot Nothing Then
                    oKh_Potw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Potw)
                End If
                If oKh_Zamaw IsNot Nothing Then
                    oKh_Zamaw.Zamknij()
                    Marshal.ReleaseComObject(oKh_Zamaw)
                End If
            End If
            Return False
        End Try


        Try
            ' With konf.VBool6 set, files go into a subfolder named after the confirming
            ' counterparty's symbol; if creating it fails, the root export folder is used instead.
            If konf.VBool6 AndAlso (Not String.IsNullOrEmpty(khPotw_Symbol)) Then
                'tworzy podkatalog, jeśli zadany
                doc_Template = Path.Combine(export_xml_ZKPotw, khPotw_Symbol)
                If Not Directory.Exists(doc_Template) Then
                    Directory.CreateDirectory(doc_Template)
                End If
            End If
        Catch ex As Exception
            blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " & khPotw_Symbol & NewLine(1) & "Zapis zostanie dokonany w katalogu głównym", ex, Nothing, Nothing)
            doc_Template = export_xml_ZKPotw
        End Try

        'Tworzenie zawartości wyjściowej:
        Try
            ' Characters that are invalid in file names or awkward in them (\ / ? : and spaces)
            ' become underscores, so number "ZK 12/A" gives "..._ZK_12_A".
            Dim WyjsioweAbsolutePath As String = Path.Combine(doc_Template, "ORDERSP " & DateConv(oDoc.DataWystawienia) & "_" & oDoc.NumerPelny.ToString.Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_"))
            ' An existing file is never overwritten: "_nowy" is appended until the name is free,
            ' so X.edi existing leads to X_nowy.edi.
            Do While File.Exists(WyjsioweAbsolutePath & ".edi") = True
                WyjsioweAbsolutePath = WyjsioweAbsolutePath & "_nowy"
            Loop
            'potwierdzenie zamowienia jako ORDERSP :

            Dim Efile As StreamWriter = New StreamWriter(WyjsioweAbsolutePath & ".edi", False, Encoding.GetEncoding("ISO-8859-2"))


            ' Each segment is written on its own line in ISO-8859-2 followed by the apostrophe
            ' terminator declared in UNA.
            For Each Ewoll As String In PozycjaLiniiStd
                Efile.WriteLine(Ewoll & "'")
            Next
            Efile.Flush()
            Efile.Close()
            Efile.Dispose()

            ' The document's export flag is set only after the file has been written and closed
            ' without error.
            UstawFlageKategorieEksport(Myconn.SqlConn, pozKh_ID, -1, 1, Nothing, Nothing)
        Catch ex As Exception
            blad("Błąd zapisu pliku EDIFact", ex, Nothing, Nothing)
            ' A write failure makes the function return False and skips the logging stage below.
            tmpWarunekEksportuDodOpisowych = False
        End Try

        Try
            If tmpWarunekEksportuDodOpisowych = True AndAlso Not oDoc Is Nothing Then 'sprawdzanie extra na braki i puste identyfikatory- bez tego to się wysypuje

                ' Only orders (type 16) are logged for later invoicing.
                If Not IsDBNull(oDoc.Identyfikator) AndAlso Not oDoc.Identyfikator Is Nothing AndAlso oDoc.Typ = 16 Then
                    Dim id As Integer = oDoc.Identyfikator
                    'Kod ILN nabywcy (po zdefiniowaniu).
                    Dim tmpBy As String = SpakujILN(DocInfZK.ILNBuyer, DocInfZK.ILNBuyerHQ, DocInfZK.ILNDeliveryPoint, DocInfZK.ILNInvoicee, DocInfZK.ILNInvoiceeNIP)
                    ' The master log entry stores the packed ILN set, the order-log id from
                    ' DocInfZK, the order number and the confirmation date; a non-positive result
                    ' means it was not stored and no line entries are written.
                    Dim ZamZkhIdMaster As Integer = LogZKFS.DodajZapisLog(117, id, 0, 0, tmpBy, DocInfZK.IdZamLog, -1, -1, doc_ZamNr, "", "", potw_Zam_DT, Nothing)
                    If ZamZkhIdMaster > 0 Then
                        Dim ZkhIdDetale As Integer
                        Dim tmByrInfo As String
                        Dim tmByrNumer As Integer
                        For Each oPoz_Potw In oDoc.Pozycje
                            'Poszukanie identyfikatora kontrahent przypisanego do pozycji - chwilowe rozwiązanie
                            tmpInt1 = oPoz_Potw.Lp 'do porównania z indeksami mapy
                            tmByrIdFInt1 = -1
                            ' Defaults come from the position: the service or product name, the
                            ' product id or -1, and its own unit. A matching mapping row then
                            ' overrides the counterparty id, unit, description, number and status.
                            tmByrInfo = If((oPoz_Potw.UslugaJednorazowa Or IsDBNull(oPoz_Potw.TowarId)), oPoz_Potw.UslJednNazwa, oPoz_Potw.TowarNazwa)
                            tmByrNumer = If((oPoz_Potw.UslugaJednorazowa Or IsDBNull(oPoz_Potw.TowarId)), -1, oPoz_Potw.TowarId)
                            tmpBool1 = oPoz_Potw.Jm
                            Dim tmpStatZamT As Decimal = -1
                            For Each rowKhz As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                                If rowKhz.Item("glg_iParam3") = tmpInt1 Then

                                    If IsDBNull(rowKhz.Item("glg_KhId")) = False Then tmByrIdFInt1 = rowKhz.Item("glg_KhId")
                                    If IsDBNull(rowKhz.Item("glg_sParam1")) = False AndAlso Not String.IsNullOrEmpty(rowKhz.Item("glg_sParam1").ToString.Trim) Then tmpBool1 = rowKhz.Item("glg_sParam1").ToString.Trim
                                    If IsDBNull(rowKhz.Item("glg_Info")) = False AndAlso Not String.IsNullOrEmpty(rowKhz.Item("glg_Info").ToString.Trim) Then tmByrInfo = rowKhz.Item("glg_Info").ToString.Trim
                                    If IsDBNull(rowKhz.Item("glg_iParam1")) = False Then tmByrNumer = rowKhz.Item("glg_iParam1")
                                    If Not IsDBNull(rowKhz.Item("glg_Status")) Then
                                        tmpStatZamT = rowKhz.Item("glg_Status")
                                    End If
                                    Exit For

                                End If
                            Next


                            ' The quantity is stored as an integer in ten-thousandths, truncated
                            ' downward, so 2.5 becomes 25000 and 1.23456 becomes 12345.
                            ZkhIdDetale = LogZKFS.DodajZapisLog(217, ZamZkhIdMaster, Convert.ToInt32(tmpStatZamT), tmByrIdFInt1, tmByrInfo, tmByrNumer, Int(oPoz_Potw.IloscJm * 10000), tmpInt1, tmpBool1, If(IsDBNull(oPoz_Potw.Jm), "", oPoz_Potw.Jm), "", potw_Zam_DT, Nothing)
                            ' The first line entry that fails to be stored stops the logging of
                            ' the remaining positions.
                            If ZkhIdDetale < 0 Then
                                blad("Błąd zapisu pozycji dokumentu Faktury do późniejszego wykorzystania", Nothing, Nothing, Nothing)
                                Exit For
                            End If

                        Next
                    Else
                        blad("Błąd zapisu dokumentu Faktury do późniejszego wykorzystania", Nothing, Nothing, Nothing)
                    End If

                End If
            End If

        Catch ex As Exception
            ' Logging errors are reported but do not change the return value, because the file has
            ' already been written.
            blad("Błąd zapisu dokumentu/pozycji faktury do późniejszego wykorzystania", ex, Nothing, Nothing)
        End Try

        ' The ordering counterparty is released only when it is a different party; the confirming
        ' one is always released last.
        If oKh_Potw.Identyfikator <> oKh_Zamaw.Identyfikator Then
            oKh_Zamaw.Zamknij()
            Marshal.ReleaseComObject(oKh_Zamaw)
        End If
        oKh_Potw.Zamknij()
        Marshal.ReleaseComObject(oKh_Potw)

        Return tmpWarunekEksportuDodOpisowych

    End Function
End Class
