' Turns one sales invoice or correction document into a UN/EDIFACT INVOIC message, writes it to
' disk as an .edi file and logs the export for later use. fs_xml_edifact runs in fixed stages,
' each in its own Try block: read document flags and the two contractor objects, build header
' segments, build line segments, build summary segments, write the file, then log the document and
' its lines. The stages share the segment list arkusz_FSEdi. They also share a line counter and a
' VAT accumulator, plus form-level state such as konf, konf2, podmiot, vat, Myconn and the Demo
' flag. When any stage up to the summary fails, it reports through blad, closes and releases the
' contractor COM objects and returns False. Failures in the later stages are reported but do not
' undo the written file.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Kod dla programu i dla manadżera"

    ''' <summary>
    ''' Returns True only when the .edi file was written; False means nothing was written, or the
    ''' file write itself failed. DocInf is the grid row holding the per-document flags and dates,
    ''' and DocInfZK supplies the ILN numbers, advice dates and the line mapping table. doc_Duplikat
    ''' and doc_Duplikat_dt are ByRef but are only read here; doc_KorygowanyNr is ByVal, so
    ''' shortening it below does not affect the caller.
    ''' </summary>
    Private Function fs_xml_edifact(oDoc As InsERT.SuDokument, doc_ZamNr As String, doc_ZamDt As Date, doc_ZamDokId As Integer,
                                    ByRef doc_Duplikat As Boolean, ByRef doc_Duplikat_dt As Date, doc_KorygowanyNr As String,
                                    doc_KorygowanyDt As Date, DocInf As DataGridViewRow, DocInfZK As cDokumentDaneKhZK) As Boolean

        Dim terminprz As Byte
        Dim jm_typ As Integer
        Dim terminzam_daty As Date
        Dim symbol As String
        Dim kod_jm As String
        Dim dok_Id As Integer

        Dim pod_op As InsERT.Kontrahent
        Dim pod_dos As InsERT.Kontrahent
        Dim pozycja As InsERT.SuPozycja
        Dim stawka_vat As InsERT.SuVat
        Dim towar As InsERT.Towar = Nothing

        ' Local copy of the export folder, so that adding a per-customer subfolder later changes
        ' only this call and never the form's own setting.
        Dim export_xml_FS As String = Me.export_xml_FS

        Dim jm As New DataTable
        Dim symbolKh As String
        Dim pamiec_symbol As String
        Dim koszt As Decimal
        ' Line counter for LIN segments, starting at 1 and incremented after each emitted line.
        ' The final CNT segment sends its value minus one.
        Dim nr_pozycji As Short = 1
        Dim kod As String

        Dim jest_KFS As Boolean = False

        Dim NrAwi As String
        Dim Data_magazyn As Date
        Dim data_wyp As Date
        Dim naz_dost As String, ad_dost As String, mia_dost As String, kraj_dost As String, kod_dost As String

        Dim tekst As String
        Dim ean_pojemn As String
        Dim tekst1 As String
        Dim ss As String
        Dim ssfp As String
        Dim pozycja_opak As String
        Dim nazwaUslugi As String
        Dim dSprData As Date
        Dim ILNNadawcy As String
        Dim walutakod As String
        Dim pozycja_org As Integer
        Dim ddWyp As Integer

        ' Collects before and after correction totals per VAT rate through DodajKorPoz. It is read
        ' only by the correction summary.
        Dim vT As New tabelka_Vat
        Dim korekta_Vat As tabelka_Vat.Korekta_Vat

        Dim FSOryg As Boolean
        Dim rozdzielPozycjeKor As Boolean
        Dim NIPinc1 As Boolean
        Dim NIPNab_VSTR As Boolean
        Dim NIPinc2 As Boolean
        Dim podzielonaPlatnosc As Boolean
        Dim FsZam As Boolean

        Dim sw As IO.StreamWriter

        ' Every EDIFACT segment is collected here without its terminator; the apostrophe is added
        ' when each entry is written to the file.
        Dim arkusz_FSEdi As New List(Of String)
        ' Per-line scratch list of product identifiers, cleared for each line and joined into a
        ' single PIA segment.
        Dim bufor_FSEdiPoz As New List(Of String)
        ' Starts True and turns False only when the file write throws; this is the function's
        ' return value at the end.
        Dim zapisanoPlik As Boolean = True

        Dim wyryw_towarowy As Boolean = False
        Dim NIPWys_PL As Boolean = False

        ' In this mode the header carries no order reference and each line sends its own
        ' description as the order number instead. The mode applies only when the option is on and
        ' the caller passed no order number.
        If konf2.VBool5 AndAlso String.IsNullOrEmpty(doc_ZamNr) Then
            FsZam = True
        Else
            FsZam = False
        End If

        Try
            ' A set of VAT operation kinds switches on the "PL" prefix for the seller's NIP. Any
            ' exception while reading the property is swallowed, which leaves the flag False.
            If oDoc.TransakcjaRodzajOperacjiVat = 1 OrElse oDoc.TransakcjaRodzajOperacjiVat = 2 OrElse oDoc.TransakcjaRodzajOperacjiVat = 3 OrElse oDoc.TransakcjaRodzajOperacjiVat = 4 OrElse oDoc.TransakcjaRodzajOperacjiVat = 12 Then
                wyryw_towarowy = True
            End If
        Catch ex As Exception

        End Try

        Try
            ' The identifier is read first because the split-payment query and the export flag
            ' both key on it. A failure here aborts before any COM contractor object has been
            ' loaded, so no cleanup is needed.
            dok_Id = oDoc.Identyfikator
        Catch ex As Exception
            blad("Błąd odczytania typu dokumentu", Nothing, Nothing, Nothing)
            Return False
        End Try

        Try
            ' The buyer (KontrahentId) and the recipient (OdbiorcaId) are loaded as separate
            ' objects even when they are the same record. Every later exit releases them, and
            ' releases only pod_op when the two identifiers match.
            pod_op = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
            pod_dos = OSF.KhManager.WczytajKontrahenta(oDoc.OdbiorcaId)
            symbolKh = pod_op.Symbol
        Catch ex As Exception
            blad("Błąd wczytania kontrahenta", ex, Nothing, Nothing)
            Return False
        End Try

        ' The ILN stored for the buyer becomes the UNB recipient; when it is empty, the header
        ' falls back to DocInfZK.ILNBuyer.
        ILNNadawcy = PodajILNKhId(5, pod_op.Identyfikator)

        FSOryg = False
        rozdzielPozycjeKor = False
        NIPinc1 = False
        podzielonaPlatnosc = False
        NIPNab_VSTR = False
        NIPinc2 = False

        ' Only this document type is handled as a correction. Both correction flags come from
        ' nullable grid cells and stay False when a cell is DBNull.
        If oDoc.Typ = 6 Then
            jest_KFS = True
            If Not IsDBNull(DocInf.Cells("do_KFSWspolnyPowod").Value) AndAlso DocInf.Cells("do_KFSWspolnyPowod").Value Then
                FSOryg = True
            End If
            If Not IsDBNull(DocInf.Cells("do_KFSPowodKorektySubiekt").Value) AndAlso DocInf.Cells("do_KFSPowodKorektySubiekt").Value Then
                rozdzielPozycjeKor = True
            End If
        End If

        ' The split-payment flag is kept only when the database version check passes and the
        ' lookup call returns True. In every other case it is forced to False, so a failed or
        ' skipped query never leaves a stale value.
        If Not (Myconn.GTWersja > 5800 AndAlso sql_Select_Value(Myconn.SqlConn, True, podzielonaPlatnosc, "SELECT dok_MechanizmPodzielonejPlatnosci FROM dbo.dok__dokument WHERE dok_id=" & dok_Id.ToString, "dok_MechanizmPodzielonejPlatnosci", Nothing, Nothing, 1500)) Then
            podzielonaPlatnosc = False
        End If

        ' Demo mode sets shared form state that this code never clears. From then on, each line
        ' loop stops after its first line because of the nr_pozycji > 1 check.
        If oDoc.DataWystawienia > DemoData Then
            Demo = True
            lb_werDemo.Visible = True
        End If

        ' The WZ date from the grid is used only when it is present and later than 1990; otherwise
        ' the document's warehouse date is used. This value is also the fallback for the delivery
        ' and advice dates.
        Data_magazyn = If(Not IsDBNull(DocInf.Cells("do_DataWZ").Value) AndAlso DocInf.Cells("do_DataWZ").Value > #1/1/1990#, DocInf.Cells("do_DataWZ").Value, oDoc.DataMagazynowa)
        NrAwi = NumerPelnyObciety(DocInf.Cells("do_NumerWZ").Value.ToString, pod_op.NIP.ToString, pod_dos.NIP.ToString)

        Try
            ' A separate delivery address takes precedence. Its name falls back to the recipient's
            ' full name, and a DBNull country defaults to "PL".
            If pod_dos.AdresDostawy Then
                naz_dost = pod_dos.AdrDostNazwa
                If String.IsNullOrEmpty(naz_dost) Then
                    naz_dost = pod_dos.NazwaPelna
                End If
                ' The street is joined with the house number after a space and the flat number
                ' after a slash, and empty parts are skipped. For example "Lipowa", "5", "2" gives
                ' "Lipowa 5/2", and "Lipowa", "5", "" gives "Lipowa 5".
                ad_dost = pod_dos.AdrDostUlica + IIf(String.IsNullOrEmpty(pod_dos.AdrDostNrDomu), "", " " + pod_dos.AdrDostNrDomu) + IIf(String.IsNullOrEmpty(pod_dos.AdrDostNrLokalu), "", "/" + pod_dos.AdrDostNrLokalu)
                mia_dost = pod_dos.AdrDostMiejscowosc
                kod_dost = pod_dos.AdrDostKodPocztowy
                If IsDBNull(pod_dos.AdrDostPanstwo) Then
                    kraj_dost = "PL"
                Else
                    kraj_dost = PodajKodPanstwaISO3166(pod_dos.AdrDostPanstwo)
                End If
            Else
                naz_dost = pod_dos.NazwaPelna
                ad_dost = pod_dos.Ulica + IIf(String.IsNullOrEmpty(pod_dos.NrDomu), "", " " + pod_dos.NrDomu) + IIf(String.IsNullOrEmpty(pod_dos.NrLokalu), "", "/" + pod_dos.NrLokalu)
                mia_dost = pod_dos.Miejscowosc
                kod_dost = pod_dos.KodPocztowy
                If IsDBNull(pod_dos.Panstwo) Then
                    kraj_dost = "PL"
                Else
                    kraj_dost = PodajKodPanstwaISO3166(pod_dos.Panstwo)
                End If
            End If
        Catch ex As Exception
            blad("Bład przygotowania danych adresu dostawy", ex, Nothing, Nothing)

            ' Cleanup used on every early exit: when buyer and recipient share an identifier only
            ' pod_op is closed and released, otherwise both are.
            If pod_op.Identyfikator = pod_dos.Identyfikator Then
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
            Else
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
                If pod_dos IsNot Nothing Then
                    pod_dos.Zamknij()
                    Marshal.ReleaseComObject(pod_dos)
                End If
            End If

            Return False
        End Try

        Try
            ' The domestic flag is decided by the buyer's country, where DBNull counts as Poland.
            ' It selects between two layouts for correction lines and correction totals: the
            ' before/after/difference form or the reversal form.
            If IsDBNull(pod_op.Panstwo) OrElse PodajKodPanstwaISO3166(pod_op.Panstwo) = "PL" Then
                NIPWys_PL = True
            End If

            doc_KorygowanyNr = NumerPelnyObciety(doc_KorygowanyNr, pod_dos.NIP.ToString, pod_op.NIP.ToString)

            ' The three flags come from NIP lists in the configuration. NIPinc1 prefixes "PL" to
            ' NIPs in the party segments, NIPNab_VSTR turns dots and spaces in PKWiU codes into
            ' dashes, and NIPinc2 sends order references with an empty number.
            If NIPZawarty(konf.VStr7, pod_dos.NIP.ToString, pod_op.NIP.ToString) Then
                NIPinc1 = True
            End If
            If NIPZawarty(konf.VStrL8, pod_dos.NIP.ToString, pod_op.NIP.ToString) Then
                NIPNab_VSTR = True
            End If
            If NIPZawarty(konf.VStrL9, pod_dos.NIP.ToString, pod_op.NIP.ToString) Then
                NIPinc2 = True
            End If

            tekst1 = NumerPelnyObciety(oDoc.NumerPelny, pod_dos.NIP.ToString, pod_op.NIP.ToString)

            ' Both control references are digit strings from the current time, 14 and 12 digits
            ' long. ss pairs UNB with UNZ and ssfp pairs UNH with UNT, so each pair must reuse the
            ' same variable.
            ss = DateTime.Now.ToString("yyMMddHHmmssff")
            ssfp = DateTime.Now.ToString("MMddHHmmssff")

            ' The service string advice sets the separators: colon for components, plus for
            ' elements, period for decimals and question mark for release. The segment terminator
            ' apostrophe is appended to every line when the file is written.
            arkusz_FSEdi.Add("UNA:+.? ")

            ' The sender is the configured ILN and the recipient is the buyer's ILN; each is cut
            ' to 13 characters and carries qualifier 14. The interchange date and time are taken
            ' from the current clock.
            arkusz_FSEdi.Add("UNB+UNOD:3+" & obetnijEF(konf.VStr4.Trim, 13) & ":14+" & obetnijEF(If(String.IsNullOrEmpty(ILNNadawcy), DocInfZK.ILNBuyer, ILNNadawcy), 13) & ":14+" & DateTime.Now.ToString("yyMMdd") & ":" & DateTime.Now.ToString("HHmm") & "+" & ss)
            arkusz_FSEdi.Add("UNH+" & ssfp & "+INVOIC:D:96A:UN:EAN008")
            ' Document code 384 is used for a correction and 380 otherwise. The message function
            ' is 7 for a duplicate and 9 for an original.
            arkusz_FSEdi.Add("BGM+" & If(jest_KFS, "384", "380") & "+" & strEF(tekst1) & "+" & If(doc_Duplikat, "7", "9"))
            Dim Data_konc As Date = DokDataZakonczeniaDostawy(oDoc.Identyfikator)

            ' For a duplicate, DTM 137 carries the duplicate date and DTM 3 keeps the original
            ' issue date; an original sends only the issue date.
            If doc_Duplikat = True Then
                arkusz_FSEdi.Add("DTM+137:" & DateConvEdiF(doc_Duplikat_dt) & ":102")
                arkusz_FSEdi.Add("DTM+3:" & DateConvEdiF(oDoc.DataWystawienia) & ":102")
            Else
                arkusz_FSEdi.Add("DTM+137:" & DateConvEdiF(oDoc.DataWystawienia) & ":102")
            End If
            ' A delivery-end date earlier than 1950 is treated as unset and replaced by the
            ' warehouse date.
            If Data_konc < #1/1/1950# Then
                Data_konc = oDoc.DataMagazynowa
            End If
            ' The advice delivery date is used when it is 2010 or later; otherwise the
            ' WZ/warehouse date from above is sent.
            arkusz_FSEdi.Add("DTM+35:" & DateConvEdiF(If(DocInfZK.DataDostawyAwizo < #1/1/2010#, Data_magazyn, DocInfZK.DataDostawyAwizo)) & ":102")
            ' DTM 356 is emitted only when the buyer's NIP, with "PL" and spaces removed, starts
            ' with two digits. For example "PL 5261234567" gives "52" and is emitted, while
            ' "DE123456789" gives "DE" and is skipped.
            If IsNumeric(Strings.Left(pod_op.NIP.ToString.Replace("PL", "").Replace(" ", ""), 2)) Then
                arkusz_FSEdi.Add("DTM+356:" & DateConvEdiF(Data_konc) & ":102")          'data dostawy
            End If
            'nowa sprawdzarka dla terminów płatności
            If Not IsDBNull(oDoc.PlatnoscKredytKwota) AndAlso oDoc.PlatnoscKredytKwota <> 0 Then
                ' A non-zero credit amount makes the credit term the due date and uses code 42 in
                ' PAI; otherwise the issue date is the due date and the code is 10.
                terminzam_daty = oDoc.PlatnoscKredytTermin
                terminprz = 42
            Else
                terminzam_daty = oDoc.DataWystawienia
                terminprz = 10
            End If
            arkusz_FSEdi.Add("PAI+1:14:" & terminprz.ToString())

            If Not String.IsNullOrEmpty(oDoc.Uwagi.ToString) Then
                ' Remarks are split by PodzielStringEdiFact with a 70-character chunk size and at
                ' most 5 chunks, and tagged with language PL.
                arkusz_FSEdi.Add("FTX+ZZZ+1++" & PodzielStringEdiFact(oDoc.Uwagi, 70, 5) & "+PL")
            End If
            If jest_KFS Then
                'dodanie elemntu z powodami korekt

                If Not IsDBNull(DocInf.Cells("do_PowodZwrotu").Value) AndAlso Not String.IsNullOrEmpty(DocInf.Cells("do_PowodZwrotu").Value.ToString) Then
                    ' A document-level return reason is sent only when the grid marks it as common
                    ' to the whole correction. Otherwise reasons go on the lines further down.
                    If FSOryg Then
                        arkusz_FSEdi.Add("FTX+ACD+1++" & PodzielStringEdiFact(DocInf.Cells("do_PowodZwrotu").Value.ToString, 70, 5) & "+PL")
                    End If
                End If

                ' The corrected invoice number and its date follow. A date earlier than 2000 is
                ' treated as missing and replaced by this document's issue date.
                arkusz_FSEdi.Add("RFF+IV:" & obetnijEF(doc_KorygowanyNr, 35))
                arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(If(doc_KorygowanyDt < #1/1/2000#, oDoc.DataWystawienia, doc_KorygowanyDt)) & ":102")
            End If

            ' The header order reference is skipped in line-order mode. NIPinc2 keeps the RFF
            ' segment but leaves its number empty.
            If Not FsZam AndAlso Not String.IsNullOrEmpty(doc_ZamNr) Then
                arkusz_FSEdi.Add("RFF+ON:" & If(NIPinc2, "", obetnijEF(doc_ZamNr, 35)))
                arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(If(doc_ZamDt < #1/1/2000#, oDoc.DataWystawienia, doc_ZamDt)) & ":102")
            End If

            ' The delivery note reference is always sent, even when NrAwi is empty. Its date is
            ' the advice date, or the WZ/warehouse date when the advice date is earlier than 2010.
            arkusz_FSEdi.Add("RFF+DQ:" & obetnijEF(NrAwi, 35))
            arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(If(DocInfZK.DataAwizo < #1/1/2010#, Data_magazyn, DocInfZK.DataAwizo)) & ":102")

            ' A return document reference needs a correction, a non-empty number and a return date
            ' later than 2000; any missing part drops both segments.
            If jest_KFS AndAlso Not IsDBNull(DocInf.Cells("do_DokZwrotNr").Value) AndAlso Not String.IsNullOrEmpty(DocInf.Cells("do_DokZwrotNr").Value.ToString) AndAlso Not IsDBNull(DocInf.Cells("do_DokZwrotData").Value) AndAlso DocInf.Cells("do_DokZwrotData").Value > #1/1/2000# Then
                arkusz_FSEdi.Add("RFF+ALQ:" & obetnijEF(DocInf.Cells("do_DokZwrotNr").Value.ToString, 35))
                arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(DocInf.Cells("do_DokZwrotData").Value) & ":102")
            End If

            ' The seller comes from the first row of podmiot with NIP separators stripped. Its
            ' country is forced to "PL" when the buyer's country is DBNull, and otherwise comes
            ' from the podmiot row.
            DodajDaneFirmy(arkusz_FSEdi, "SU", konf.VStr4.Trim, podmiot.Rows(0).Item("adr_NazwaPelna").ToString(), podmiot.Rows(0).Item("adr_Adres").ToString(), podmiot.Rows(0).Item("adr_Kod").ToString,
                           podmiot.Rows(0).Item("adr_Miejscowosc").ToString, If(NIPinc1 Or wyryw_towarowy, "PL", "") & podmiot.Rows(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", ""), If(IsDBNull(pod_op.Panstwo), "PL", podmiot.Rows(0).Item("adr_Panstwo").ToString.Trim),
                           NumerKontaKh(pod_op.Identyfikator, numer_konta), "", konf.VStr6.Trim, oDoc.Wystawil.ToString, DocInfZK.CodeByBuyer)

            ' Buyer, delivery point and invoicee follow in that order. The invoicee reuses the
            ' buyer's name and address and only its ILN can differ.
            DodajDaneFirmy(arkusz_FSEdi, "BY", DocInfZK.ILNBuyer, pod_op.NazwaPelna, pod_op.Ulica + IIf(String.IsNullOrEmpty(pod_op.NrDomu), "", " " + pod_op.NrDomu) + IIf(String.IsNullOrEmpty(pod_op.NrLokalu), "", "/" + pod_op.NrLokalu),
                           pod_op.KodPocztowy, pod_op.Miejscowosc, If(NIPinc1, "PL", "") & pod_op.NIP.ToString.Replace("-", "").Replace(" ", ""), If(IsDBNull(pod_op.Panstwo), "", PodajKodPanstwaISO3166(pod_op.Panstwo)), "", "", "", "", "")

            DodajDaneFirmy(arkusz_FSEdi, "DP", DocInfZK.ILNDeliveryPoint, naz_dost, ad_dost, kod_dost, mia_dost, "", kraj_dost, "", "", "", "", "")

            ' A blank invoicee ILN falls back to the buyer ILN.
            DodajDaneFirmy(arkusz_FSEdi, "IV", If(String.IsNullOrEmpty(DocInfZK.ILNInvoicee.Trim), DocInfZK.ILNBuyer, DocInfZK.ILNInvoicee), pod_op.NazwaPelna, pod_op.Ulica + IIf(String.IsNullOrEmpty(pod_op.NrDomu), "", " " + pod_op.NrDomu) + IIf(String.IsNullOrEmpty(pod_op.NrLokalu), "", "/" + pod_op.NrLokalu),
                           pod_op.KodPocztowy, pod_op.Miejscowosc, If(NIPinc1, "PL", "") & pod_op.NIP.ToString.Replace("-", "").Replace(" ", ""), If(IsDBNull(pod_op.Panstwo), "", PodajKodPanstwaISO3166(pod_op.Panstwo)), "", "", "", "", "")

            ' The currency symbol is cut to three characters and reused for the amounts on
            ' correction lines.
            walutakod = obetnij(oDoc.WalutaSymbol, 3)

            arkusz_FSEdi.Add("CUX+2:" & walutakod & ":4")
            ' The payment term in days is the credit due date minus the issue date. For example, a
            ' due date 30 days after issue gives "PAT+1++5:3:D:30", and a cash sale dated on the
            ' issue day gives 0.
            arkusz_FSEdi.Add("PAT+1++5:3:D:" & CDate(oDoc.PlatnoscKredytTermin).Subtract(oDoc.DataWystawienia).Days.ToString)
            arkusz_FSEdi.Add("DTM+13:" & DateConvEdiF(terminzam_daty) & ":102")

            If podzielonaPlatnosc Then
                arkusz_FSEdi.Add("FTX+PMT+1++MECHANIZM PODZIELONEJ PŁATNOŚCI+PL")
            End If

        Catch ex As Exception
            blad("Błąd tworzenia nagłówka EDI", ex, Nothing, Nothing)

            If pod_op.Identyfikator = pod_dos.Identyfikator Then
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
            Else
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
                If pod_dos IsNot Nothing Then
                    pod_dos.Zamknij()
                    Marshal.ReleaseComObject(pod_dos)
                End If
            End If

            Return False
        End Try


        Try
            Dim bufor_wartosc As Decimal = 0
            Dim Odebrana_wartosc As Decimal = 0

            If jest_KFS Then
                'obsluga specyficzna dla faktur korektowanych
                For Each pozycja_korekty As InsERT.SuPozycjaKorekty In oDoc.Pozycje

                    Dim ok_pozycja As Boolean

                    ok_pozycja = True

                    ' A line whose prices, quantity, discount, VAT rate and amounts all equal
                    ' their corrected values is marked as unchanged.
                    If pozycja_korekty.CenaNettoPoRabacie = pozycja_korekty.CenaNettoPoRabaciePoKorekcie AndAlso
                    pozycja_korekty.CenaNettoPrzedRabatem = pozycja_korekty.CenaNettoPrzedRabatemPoKorekcie AndAlso
                    pozycja_korekty.CenaBruttoPoRabacie = pozycja_korekty.CenaBruttoPoRabaciePoKorekcie AndAlso
                    pozycja_korekty.CenaBruttoPrzedRabatem = pozycja_korekty.CenaBruttoPrzedRabatemPoKorekcie AndAlso
                    pozycja_korekty.IloscJm = pozycja_korekty.IloscJmPoKorekcie AndAlso
                    pozycja_korekty.RabatProcent = pozycja_korekty.RabatProcentPoKorekcie AndAlso
                    pozycja_korekty.VatId = pozycja_korekty.VatIdPoKorekcie AndAlso
                    pozycja_korekty.WartoscNettoPoRabacie = pozycja_korekty.WartoscNettoPoRabaciePoKorekcie AndAlso
                    pozycja_korekty.WartoscVatPoRabacie = pozycja_korekty.WartoscVatPoRabaciePoKorekcie AndAlso
                    pozycja_korekty.WartoscBruttoPoRabacie = pozycja_korekty.WartoscBruttoPoRabaciePoKorekcie AndAlso
                    pozycja_korekty.VatProcent = pozycja_korekty.VatProcentPoKorekcie Then
                        ok_pozycja = False
                    End If

                    kod = ""

                    If Demo And nr_pozycji > 1 Then
                        Exit For
                    End If

                    ' AndAlso binds tighter than OrElse, so for a domestic buyer every line is
                    ' emitted, unchanged ones included. For a foreign buyer only lines that
                    ' actually changed are emitted.
                    If Not NIPWys_PL AndAlso ok_pozycja OrElse NIPWys_PL Then

                        ' Only emitted lines are added to the VAT accumulator, so the correction
                        ' summary matches the lines sent.
                        vT.DodajKorPoz(pozycja_korekty)

                        kod = ""

                        ' At most one product COM object is held at a time: the previous one is
                        ' closed and released before the next is loaded. The last one is released
                        ' after the loop.
                        If Not towar Is Nothing Then towar.Zamknij() : Marshal.ReleaseComObject(towar) : towar = Nothing
                        If pozycja_korekty.UslugaJednorazowa = False AndAlso Not IsDBNull(pozycja_korekty.TowarId) Then
                            towar = OSF.TwManager.WczytajTowar(pozycja_korekty.TowarId)
                            kod = obetnij(towar.KodyKreskowe.Podstawowy, 14)
                        Else
                            towar = Nothing
                        End If

                        ' The primary barcode is cut to 14 characters and sent with EN; for
                        ' one-off services the code is empty.
                        arkusz_FSEdi.Add("LIN+" & nr_pozycji.ToString & "++" & obetnijEF(kod, 35) & ":EN")

                        ean_pojemn = ""
                        ddWyp = -1

                        pozycja_org = pozycja_korekty.Lp

                        ' The mapping row whose glg_iParam3 equals this line's number supplies the
                        ' line reference when glg_KhId is between 1 and 99998. For ECOD versions 3
                        ' and 4 it can also supply a stored unit. Otherwise the converted unit is
                        ' written back into the row, where the logging stage later reads it.
                        For Each DTR As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                            If DTR.Item("glg_iParam3") = pozycja_org Then
                                If Not IsDBNull(DTR.Item("glg_KhId")) AndAlso DTR.Item("glg_KhId") > 0 AndAlso DTR.Item("glg_KhId") < 99999 Then
                                    ddWyp = DTR.Item("glg_KhId")
                                    If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
                                        If Not IsDBNull(DTR.Item("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(DTR.Item("glg_sParam1").ToString.Trim) Then
                                            ean_pojemn = DTR.Item("glg_sParam1").ToString.Trim
                                        End If
                                    End If
                                    If Not String.IsNullOrEmpty(ean_pojemn.Trim) Then
                                        Exit For
                                    End If
                                    ean_pojemn = sgt2ecod_jm(pozycja_korekty.Jm, jm_typ)
                                    DTR.Item("glg_sParam1") = ean_pojemn
                                    Exit For
                                End If
                            End If
                        Next

                        ' When no mapping row matches, the unit is always converted from the
                        ' line's own unit.
                        If String.IsNullOrEmpty(ean_pojemn.Trim) Then
                            ean_pojemn = sgt2ecod_jm(pozycja_korekty.Jm, jm_typ)
                        End If

                        ' Identifiers gathered for PIA: BP from the buyer-specific code, SA from
                        ' the seller's symbol (or JEDNORAZOWY for one-off services), and a
                        ' classification code. For example, with all three present the result is
                        ' "PIA+1+ABC:BP+X1:SA+10-71-11:GN".
                        If IsDBNull(pozycja_korekty.TowarId) OrElse pozycja_korekty.UslugaJednorazowa = True Then
                            symbol = ""
                        Else
                            symbol = get_bic_towar(towar, pod_op)
                        End If

                        bufor_FSEdiPoz.Clear()

                        If Not String.IsNullOrEmpty(symbol) Then
                            bufor_FSEdiPoz.Add(obetnijEF(symbol, 35) & ":BP")
                        End If

                        'tekst SA
                        If IsDBNull(pozycja_korekty.TowarId) OrElse pozycja_korekty.UslugaJednorazowa = True Then
                            symbol = "JEDNORAZOWY"
                        Else
                            symbol = PodajSymbolSubiektaTowaruDoECOD(pozycja_korekty.TowarId, pod_op, pod_dos)
                        End If

                        If Not String.IsNullOrEmpty(symbol) Then
                            bufor_FSEdiPoz.Add(obetnijEF(symbol, 35) & ":SA")
                        End If

                        If pozycja_korekty.UslugaJednorazowa = True Then

                            If Not String.IsNullOrEmpty(pozycja_korekty.UslJednPKWiU) Then
                                bufor_FSEdiPoz.Add(obetnijEF(If(NIPNab_VSTR, pozycja_korekty.UslJednPKWiU.ToString.Replace(".", "-").Replace(" ", "-"), pozycja_korekty.UslJednPKWiU), 35) & ":GN")
                            End If
                        Else
                            ' A classification marked CN is sent with qualifier TSP, and any other
                            ' kind with GN. With NIPNab_VSTR set, "10.71.11" becomes "10-71-11".
                            If Not String.IsNullOrEmpty(PodajPWKiUCnWaga(pozycja_korekty.TowarId).KodPKWiUCN) Then

                                bufor_FSEdiPoz.Add(obetnijEF(If(NIPNab_VSTR, PodajPWKiUCnWaga(pozycja_korekty.TowarId).KodPKWiUCN.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(pozycja_korekty.TowarId).KodPKWiUCN.Trim), 35) & ":" & If(PodajPWKiUCnWaga(pozycja_korekty.TowarId).OpisPola = "CN", "TSP", "GN"))
                            End If
                        End If

                        If bufor_FSEdiPoz.Count > 0 Then
                            pozycja_opak = "PIA+1"
                            For Each pojem In bufor_FSEdiPoz
                                pozycja_opak &= "+" & pojem
                            Next

                            arkusz_FSEdi.Add(pozycja_opak)

                        End If

                        ' One-off services use their own name, one-off products use the line
                        ' description, and catalogued products use their product name. IMD splits
                        ' the name into at most two 35-character parts.
                        If pozycja_korekty.UslugaJednorazowa Then
                            nazwaUslugi = pozycja_korekty.UslJednNazwa
                        Else
                            If CzyTowarJednorazowy(pozycja_korekty.TowarId) Then
                                nazwaUslugi = pozycja_korekty.Opis
                            Else
                                nazwaUslugi = pozycja_korekty.TowarNazwa
                            End If
                        End If

                        arkusz_FSEdi.Add("IMD+A++CU:::" & PodzielStringEdiFact(nazwaUslugi, 35, 2))

                        ' The line weight is the unit weight times the corrected quantity and is
                        ' sent only when both are positive. For example 0.25 kg times 4 gives
                        ' "MEA+PD+AAC+KGM:1.000".
                        If Not IsDBNull(pozycja_korekty.TowarId) Then
                            koszt = PodajPWKiUCnWaga(pozycja_korekty.TowarId).WagaKg
                        Else
                            koszt = 0
                        End If

                        If koszt > 0 AndAlso pozycja_korekty.IloscPoKorekcie > 0 Then
                            koszt = koszt * pozycja_korekty.IloscPoKorekcie
                            arkusz_FSEdi.Add("MEA+PD+AAC+KGM:" & koszt.ToString("#0.000").Replace(",", "."))
                        End If


                        ' Domestic layout: quantity before (2X), after (2Y) and the difference
                        ' (2). For example 10 corrected to 7 gives 10.000, 7.000 and -3.000.
                        ' Decimal commas are replaced because the number format follows the
                        ' current culture.
                        If NIPWys_PL Then

                            koszt = pozycja_korekty.IloscJm
                            arkusz_FSEdi.Add("QTY+2X:" & koszt.ToString("#0.000").Replace(",", ".") & ":" & ean_pojemn)
                            koszt = pozycja_korekty.IloscJmPoKorekcie
                            Odebrana_wartosc = Odebrana_wartosc + koszt
                            bufor_wartosc = bufor_wartosc + (pozycja_korekty.WartoscNettoPoRabaciePoKorekcie - pozycja_korekty.WartoscNettoPrzedRabatemPoKorekcie)
                            arkusz_FSEdi.Add("QTY+2Y:" & koszt.ToString("#0.000").Replace(",", ".") & ":" & ean_pojemn)
                            koszt = pozycja_korekty.IloscJmPoKorekcie - pozycja_korekty.IloscJm
                            arkusz_FSEdi.Add("QTY+2:" & koszt.ToString("#0.000").Replace(",", ".") & ":" & ean_pojemn)
                        Else
                            ' Foreign layout: this first LIN reverses the original line with a
                            ' negated quantity. The corrected values follow as a second LIN
                            ' further down.
                            koszt = -1 * pozycja_korekty.IloscJm
                            arkusz_FSEdi.Add("QTY+47:" & koszt.ToString("#0.000").Replace(",", ".") & ":" & ean_pojemn)
                        End If


                        ' When the option is enabled, catalogued products also send their
                        ' collective-pack quantity, with a converted unit when one is defined.
                        If konf2.VInt2 <> 0 Then
                            If IsDBNull(pozycja_korekty.TowarId) OrElse pozycja_korekty.UslugaJednorazowa = True Then
                                symbol = ""
                                kod_jm = ""
                            Else
                                symbol = TwIloscDetalZbiorcza(pozycja_korekty.TowarId)
                                kod_jm = TwJednMiaryDetalZbiorcza(pozycja_korekty.TowarId)
                            End If

                            If Not String.IsNullOrEmpty(symbol) Then
                                arkusz_FSEdi.Add("QTY+59:" & symbol & If(String.IsNullOrEmpty(kod_jm), "", ":" & sgt2ecod_jm(kod_jm, jm_typ)))
                            End If
                        End If

                        ' A per-line reason is sent only when the reason is not common to the
                        ' whole correction and the buyer is domestic. It comes from the line's
                        ' reason record or from the document's reason, and an unchanged line
                        ' always sends "Nie skorygowano".
                        If Not FSOryg Then
                            If NIPWys_PL Then

                                tekst = ""

                                If rozdzielPozycjeKor Then
                                    If Not IsDBNull(pozycja_korekty.PrzyczynaKorektyId) AndAlso pozycja_korekty.PrzyczynaKorektyId > 0 Then
                                        tekst = PodajPrzyczyneKorekty(pozycja_korekty.PrzyczynaKorektyId)
                                    End If
                                Else
                                    If Not IsDBNull(DocInf.Cells("do_PowodZwrotu").Value) AndAlso Not String.IsNullOrEmpty(DocInf.Cells("do_PowodZwrotu").Value.ToString) Then
                                        tekst = DocInf.Cells("do_PowodZwrotu").Value.ToString.Trim
                                    End If

                                End If
                                If Not ok_pozycja Then
                                    tekst = "Nie skorygowano"
                                End If

                                If Not String.IsNullOrEmpty(tekst.Trim) Then
                                    arkusz_FSEdi.Add("FTX+ACD+1++" & PodzielStringEdiFact(tekst.Trim, 70, 5) & "+PL")
                                End If

                            End If
                        End If

                        ' Net amount before, after and the difference, then unit price before,
                        ' after and the difference. For example net 100.00 corrected to 80.00
                        ' gives MOA+66:-20.00.
                        If NIPWys_PL Then
                            koszt = pozycja_korekty.WartoscNettoPoRabacie
                            arkusz_FSEdi.Add("MOA+66X:" & koszt.ToString("#0.00").Replace(",", ".") & ":" & walutakod)
                            koszt = pozycja_korekty.WartoscNettoPoRabaciePoKorekcie
                            arkusz_FSEdi.Add("MOA+66Y:" & koszt.ToString("#0.00").Replace(",", ".") & ":" & walutakod)
                            koszt = pozycja_korekty.WartoscNettoPoRabaciePoKorekcie - pozycja_korekty.WartoscNettoPoRabacie
                            arkusz_FSEdi.Add("MOA+66:" & koszt.ToString("#0.00").Replace(",", ".") & ":" & walutakod)

                            koszt = pozycja_korekty.CenaNettoPoRabacie
                            arkusz_FSEdi.Add("PRI+AAX:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                            koszt = pozycja_korekty.CenaNettoPoRabaciePoKorekcie
                            arkusz_FSEdi.Add("PRI+AAY:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                            koszt = pozycja_korekty.CenaNettoPoRabaciePoKorekcie - pozycja_korekty.CenaNettoPoRabacie

                            arkusz_FSEdi.Add("PRI+AAA:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                        Else
                            ' The reversal uses negated original values: the net amount and the
                            ' discount amount are negated, while both unit prices are sent
                            ' unchanged.
                            koszt = -1 * pozycja_korekty.WartoscNettoPoRabacie
                            arkusz_FSEdi.Add("MOA+203:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = -1 * (pozycja_korekty.WartoscNettoPoRabacie - pozycja_korekty.WartoscNettoPrzedRabatem)
                            arkusz_FSEdi.Add("MOA+131:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = pozycja_korekty.CenaNettoPrzedRabatem
                            arkusz_FSEdi.Add("PRI+AAB:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                            koszt = pozycja_korekty.CenaNettoPoRabacie
                            arkusz_FSEdi.Add("PRI+AAA:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                        End If


                        ' In FsZam mode, the line description is sent as the order number. The
                        ' date is that order's, looked up by its number, falling back to the issue
                        ' date before 2000.
                        If FsZam AndAlso Not IsDBNull(pozycja_korekty.Opis) AndAlso pozycja_korekty.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(pozycja_korekty.Opis) Then

                            tekst = pozycja_korekty.Opis
                            dSprData = ZnajdzZKNrOryg(tekst, oDoc.DataWystawienia).DokDataWyst

                            arkusz_FSEdi.Add("RFF+ON:" & If(NIPinc2, "", obetnijEF(tekst, 35)))
                            arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(If(dSprData < #1/1/2000#, oDoc.DataWystawienia, dSprData)) & ":102")
                        End If

                        ' The VAT row is found by primary key in the vat table. Symbol "zw" is
                        ' sent as exempt (E) and any other symbol as the rate with category S.
                        ' Here only the before-correction tax carries the X marker.
                        If NIPWys_PL Then
                            koszt = pozycja_korekty.VatProcent

                            If Not IsDBNull(pozycja_korekty.VatId) Then
                                arkusz_FSEdi.Add(IIf(vat.Rows.Find(pozycja_korekty.VatId).Item("Vat_Symbol") = "zw", "TAX+7+VAT+++X+E", "TAX+7+VAT+++X:::" & koszt.ToString.Replace(",", ".") & "+S"))
                            Else
                                arkusz_FSEdi.Add("TAX+7+VAT+++X+E")
                            End If

                            koszt = pozycja_korekty.WartoscVatPoRabacie
                            arkusz_FSEdi.Add("MOA+55X:" & koszt.ToString("#0.00").Replace(",", "."))

                            ' The corrected rate is written twice, once ahead of the corrected VAT
                            ' amount and once ahead of the VAT difference, so each amount has its
                            ' own tax segment.
                            koszt = pozycja_korekty.VatProcentPoKorekcie

                            If Not IsDBNull(pozycja_korekty.VatIdPoKorekcie) Then
                                arkusz_FSEdi.Add(IIf(vat.Rows.Find(pozycja_korekty.VatIdPoKorekcie).Item("Vat_Symbol") = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                            Else
                                arkusz_FSEdi.Add("TAX+7+VAT++++E")
                            End If

                            koszt = pozycja_korekty.WartoscVatPoRabaciePoKorekcie
                            arkusz_FSEdi.Add("MOA+55Y:" & koszt.ToString("#0.00").Replace(",", "."))

                            koszt = pozycja_korekty.VatProcentPoKorekcie

                            If Not IsDBNull(pozycja_korekty.VatIdPoKorekcie) Then
                                arkusz_FSEdi.Add(IIf(vat.Rows.Find(pozycja_korekty.VatIdPoKorekcie).Item("Vat_Symbol") = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                            Else
                                arkusz_FSEdi.Add("TAX+7+VAT++++E")
                            End If

                            koszt = pozycja_korekty.WartoscVatPoRabaciePoKorekcie - pozycja_korekty.WartoscVatPoRabacie
                            arkusz_FSEdi.Add("MOA+55:" & koszt.ToString("#0.00").Replace(",", "."))

                            ' The discount percentage is the corrected one, and MOA 8 is the
                            ' corrected discount amount, negated.
                            koszt = pozycja_korekty.RabatProcentPoKorekcie
                            arkusz_FSEdi.Add("PCD+3:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = -1 * (pozycja_korekty.WartoscNettoPrzedRabatemPoKorekcie - pozycja_korekty.WartoscNettoPoRabaciePoKorekcie)
                            arkusz_FSEdi.Add("MOA+8:" & koszt.ToString("#0.00").Replace(",", "."))

                        Else
                            ' End of the reversal line: the original rate, negated VAT, and the
                            ' original discount.
                            koszt = pozycja_korekty.VatProcent

                            If Not IsDBNull(pozycja_korekty.VatId) Then
                                arkusz_FSEdi.Add(IIf(vat.Rows.Find(pozycja_korekty.VatId).Item("Vat_Symbol") = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                            Else
                                arkusz_FSEdi.Add("TAX+7+VAT++++E")
                            End If

                            koszt = -1 * pozycja_korekty.WartoscVatPoRabacie
                            arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))

                            arkusz_FSEdi.Add("ALC+A+++1+DI")
                            koszt = pozycja_korekty.RabatProcent
                            arkusz_FSEdi.Add("PCD+3:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = -1 * (pozycja_korekty.WartoscNettoPrzedRabatem - pozycja_korekty.WartoscNettoPoRabacie)
                            arkusz_FSEdi.Add("MOA+8:" & koszt.ToString("#0.00").Replace(",", "."))

                            ' The counter is advanced here and again after this branch, so each
                            ' foreign correction line uses two LIN numbers. For example, the
                            ' reversal of the first line is LIN 1, its corrected line is LIN 2,
                            ' and the next line starts at 3.
                            nr_pozycji = nr_pozycji + 1
                            kod = ""

                            If Not towar Is Nothing Then towar.Zamknij() : Marshal.ReleaseComObject(towar) : towar = Nothing
                            If pozycja_korekty.UslugaJednorazowa = False AndAlso Not IsDBNull(pozycja_korekty.TowarId) Then
                                towar = OSF.TwManager.WczytajTowar(pozycja_korekty.TowarId)
                                kod = obetnij(towar.KodyKreskowe.Podstawowy, 14)
                            Else
                                towar = Nothing
                            End If

                            arkusz_FSEdi.Add("LIN+" & nr_pozycji.ToString & "++" & obetnijEF(kod, 35) & ":EN")

                            ean_pojemn = ""
                            ddWyp = -1

                            ' The mapping lookup is repeated for the corrected line and can write
                            ' the unit back again, just as for the first LIN.
                            pozycja_org = pozycja_korekty.Lp
                            For Each DTR As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                                If DTR.Item("glg_iParam3") = pozycja_org Then
                                    If Not IsDBNull(DTR.Item("glg_KhId")) AndAlso DTR.Item("glg_KhId") > 0 AndAlso DTR.Item("glg_KhId") < 99999 Then
                                        ddWyp = DTR.Item("glg_KhId")
                                        If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
                                            If Not IsDBNull(DTR.Item("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(DTR.Item("glg_sParam1").ToString.Trim) Then
                                                ean_pojemn = DTR.Item("glg_sParam1").ToString.Trim
                                            End If
                                        End If
                                        If Not String.IsNullOrEmpty(ean_pojemn.Trim) Then
                                            Exit For
                                        End If
                                        ean_pojemn = sgt2ecod_jm(pozycja_korekty.Jm, jm_typ)
                                        DTR.Item("glg_sParam1") = ean_pojemn
                                        Exit For
                                    End If
                                End If
                            Next

                            If String.IsNullOrEmpty(ean_pojemn.Trim) Then
                                ean_pojemn = sgt2ecod_jm(pozycja_korekty.Jm, jm_typ)
                            End If


                            If IsDBNull(pozycja_korekty.TowarId) OrElse pozycja_korekty.UslugaJednorazowa = True Then
                                symbol = ""
                            Else
                                symbol = get_bic_towar(towar, pod_op)
                            End If

                            bufor_FSEdiPoz.Clear()

                            If Not String.IsNullOrEmpty(symbol) Then
                                bufor_FSEdiPoz.Add(obetnijEF(symbol, 35) & ":BP")
                            End If

                            'tekst SA
                            If IsDBNull(pozycja_korekty.TowarId) OrElse pozycja_korekty.UslugaJednorazowa = True Then
                                symbol = "JEDNORAZOWY"
                            Else
                                symbol = PodajSymbolSubiektaTowaruDoECOD(pozycja_korekty.TowarId, pod_op, pod_dos)
                            End If

                            If Not String.IsNullOrEmpty(symbol) Then
                                bufor_FSEdiPoz.Add(obetnijEF(symbol, 35) & ":SA")
                            End If

                            If pozycja_korekty.UslugaJednorazowa = True Then

                                If Not String.IsNullOrEmpty(pozycja_korekty.UslJednPKWiU) Then
                                    bufor_FSEdiPoz.Add(obetnijEF(If(NIPNab_VSTR, pozycja_korekty.UslJednPKWiU.ToString.Replace(".", "-").Replace(" ", "-"), pozycja_korekty.UslJednPKWiU), 35) & ":GN")
                                End If
                            Else
                                If Not String.IsNullOrEmpty(PodajPWKiUCnWaga(pozycja_korekty.TowarId).KodPKWiUCN) Then

                                    bufor_FSEdiPoz.Add(obetnijEF(If(NIPNab_VSTR, PodajPWKiUCnWaga(pozycja_korekty.TowarId).KodPKWiUCN.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(pozycja_korekty.TowarId).KodPKWiUCN.Trim), 35) & ":" & If(PodajPWKiUCnWaga(pozycja_korekty.TowarId).OpisPola = "CN", "TSP", "GN"))
                                End If
                            End If

                            If bufor_FSEdiPoz.Count > 0 Then
                                pozycja_opak = "PIA+1"
                                For Each pojem In bufor_FSEdiPoz
                                    pozycja_opak &= "+" & pojem
                                Next

                                arkusz_FSEdi.Add(pozycja_opak)

                            End If


                            ' The original line number is sent with LI so that the corrected line
                            ' can be matched to the line it replaces.
                            arkusz_FSEdi.Add("PIA+1+" & pozycja_org.ToString & ":LI")


                            If pozycja_korekty.UslugaJednorazowa Then
                                nazwaUslugi = pozycja_korekty.UslJednNazwa
                            Else
                                If CzyTowarJednorazowy(pozycja_korekty.TowarId) Then
                                    nazwaUslugi = pozycja_korekty.Opis
                                Else
                                    nazwaUslugi = pozycja_korekty.TowarNazwa
                                End If
                            End If

                            arkusz_FSEdi.Add("IMD+A++CU:::" & PodzielStringEdiFact(nazwaUslugi, 35, 2))

                            If Not IsDBNull(pozycja_korekty.TowarId) Then
                                koszt = PodajPWKiUCnWaga(pozycja_korekty.TowarId).WagaKg
                            Else
                                koszt = 0
                            End If

                            If koszt > 0 AndAlso pozycja_korekty.IloscPoKorekcie > 0 Then
                                koszt = koszt * pozycja_korekty.IloscPoKorekcie
                                arkusz_FSEdi.Add("MEA+PD+AAC+KGM:" & koszt.ToString("#0.000").Replace(",", "."))
                            End If

                            ' The corrected line carries positive corrected quantity, amounts,
                            ' prices and VAT.
                            koszt = pozycja_korekty.IloscJmPoKorekcie

                            arkusz_FSEdi.Add("QTY+47:" & koszt.ToString("#0.000").Replace(",", ".") & ":" & ean_pojemn)


                            If konf2.VInt2 <> 0 Then
                                If IsDBNull(pozycja_korekty.TowarId) OrElse pozycja_korekty.UslugaJednorazowa = True Then
                                    symbol = ""
                                    kod_jm = ""
                                Else
                                    symbol = TwIloscDetalZbiorcza(pozycja_korekty.TowarId)
                                    kod_jm = TwJednMiaryDetalZbiorcza(pozycja_korekty.TowarId)
                                End If

                                If Not String.IsNullOrEmpty(symbol) Then
                                    arkusz_FSEdi.Add("QTY+59:" & symbol & If(String.IsNullOrEmpty(kod_jm), "", ":" & sgt2ecod_jm(kod_jm, jm_typ)))
                                End If
                            End If

                            koszt = pozycja_korekty.WartoscNettoPoRabaciePoKorekcie

                            arkusz_FSEdi.Add("MOA+203:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = pozycja_korekty.WartoscNettoPoRabaciePoKorekcie - pozycja_korekty.WartoscNettoPrzedRabatemPoKorekcie

                            arkusz_FSEdi.Add("MOA+131:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = pozycja_korekty.CenaNettoPrzedRabatemPoKorekcie

                            arkusz_FSEdi.Add("PRI+AAB:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                            koszt = pozycja_korekty.CenaNettoPoRabaciePoKorekcie

                            arkusz_FSEdi.Add("PRI+AAA:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)

                            If FsZam AndAlso Not IsDBNull(pozycja_korekty.Opis) AndAlso pozycja_korekty.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(pozycja_korekty.Opis) Then

                                tekst = pozycja_korekty.Opis
                                dSprData = ZnajdzZKNrOryg(tekst, oDoc.DataWystawienia).DokDataWyst

                                arkusz_FSEdi.Add("RFF+ON:" & If(NIPinc2, "", obetnijEF(tekst, 35)))
                                arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(If(dSprData < #1/1/2000#, oDoc.DataWystawienia, dSprData)) & ":102")
                            End If

                            koszt = pozycja_korekty.VatProcentPoKorekcie

                            If Not IsDBNull(pozycja_korekty.VatIdPoKorekcie) Then
                                arkusz_FSEdi.Add(IIf(vat.Rows.Find(pozycja_korekty.VatIdPoKorekcie).Item("Vat_Symbol") = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                            Else
                                arkusz_FSEdi.Add("TAX+7+VAT++++E")
                            End If

                            koszt = pozycja_korekty.WartoscVatPoRabaciePoKorekcie
                            arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))

                            arkusz_FSEdi.Add("ALC+A+++1+DI")
                            koszt = pozycja_korekty.RabatProcentPoKorekcie
                            arkusz_FSEdi.Add("PCD+3:" & koszt.ToString("#0.00").Replace(",", "."))
                            koszt = -1 * (pozycja_korekty.WartoscNettoPrzedRabatemPoKorekcie - pozycja_korekty.WartoscNettoPoRabaciePoKorekcie)
                            arkusz_FSEdi.Add("MOA+8:" & koszt.ToString("#0.00").Replace(",", "."))

                        End If

                        nr_pozycji = nr_pozycji + 1
                    End If

                Next
            Else
                ' OBSLUGA SPECYFICZNA DLA DOKUMENTOW INNYCH NIZ FAKTURY KORYGUJACE

                For Each pozycja In oDoc.Pozycje

                    kod = ""

                    If Demo And nr_pozycji > 1 Then
                        Exit For
                    End If

                    If Not towar Is Nothing Then towar.Zamknij() : Marshal.ReleaseComObject(towar) : towar = Nothing
                    If pozycja.UslugaJednorazowa = False AndAlso Not IsDBNull(pozycja.TowarId) Then
                        towar = OSF.TwManager.WczytajTowar(pozycja.TowarId)
                        kod = obetnij(towar.KodyKreskowe.Podstawowy, 14)
                    Else
                        towar = Nothing
                    End If

                    arkusz_FSEdi.Add("LIN+" & nr_pozycji.ToString & "++" & obetnijEF(kod, 35) & ":EN")

                    ean_pojemn = ""
                    ddWyp = -1

                    pozycja_org = pozycja.Lp

                    For Each DTR As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                        If DTR.Item("glg_iParam3") = pozycja_org Then
                            If Not IsDBNull(DTR.Item("glg_KhId")) AndAlso DTR.Item("glg_KhId") > 0 AndAlso DTR.Item("glg_KhId") < 99999 Then
                                ddWyp = DTR.Item("glg_KhId")
                                If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
                                    If Not IsDBNull(DTR.Item("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(DTR.Item("glg_sParam1").ToString.Trim) Then
                                        ean_pojemn = DTR.Item("glg_sParam1").ToString.Trim
                                    End If
                                End If
                                If Not String.IsNullOrEmpty(ean_pojemn.Trim) Then
                                    Exit For
                                End If
                                ean_pojemn = sgt2ecod_jm(pozycja.Jm, jm_typ)
                                DTR.Item("glg_sParam1") = ean_pojemn
                                Exit For
                            End If
                        End If
                    Next

                    If String.IsNullOrEmpty(ean_pojemn.Trim) Then
                        ean_pojemn = sgt2ecod_jm(pozycja.Jm, jm_typ)
                    End If


                    If IsDBNull(pozycja.TowarId) OrElse pozycja.UslugaJednorazowa = True Then
                        symbol = ""
                    Else
                        symbol = get_bic_towar(towar, pod_op)
                    End If

                    bufor_FSEdiPoz.Clear()

                    If Not String.IsNullOrEmpty(symbol) Then
                        bufor_FSEdiPoz.Add(obetnijEF(symbol, 35) & ":BP")
                    End If

                    'tekst SA
                    If IsDBNull(pozycja.TowarId) OrElse pozycja.UslugaJednorazowa = True Then
                        symbol = "JEDNORAZOWY"
                    Else
                        symbol = PodajSymbolSubiektaTowaruDoECOD(pozycja.TowarId, pod_op, pod_dos)
                    End If

                    If Not String.IsNullOrEmpty(symbol) Then
                        bufor_FSEdiPoz.Add(obetnijEF(symbol, 35) & ":SA")
                    End If

                    If pozycja.UslugaJednorazowa = True Then

                        If Not String.IsNullOrEmpty(pozycja.UslJednPKWiU) Then
                            bufor_FSEdiPoz.Add(obetnijEF(If(NIPNab_VSTR, pozycja.UslJednPKWiU.ToString.Replace(".", "-").Replace(" ", "-"), pozycja.UslJednPKWiU), 35) & ":GN")
                        End If
                    Else
                        If Not String.IsNullOrEmpty(PodajPWKiUCnWaga(pozycja.TowarId).KodPKWiUCN) Then

                            bufor_FSEdiPoz.Add(obetnijEF(If(NIPNab_VSTR, PodajPWKiUCnWaga(pozycja.TowarId).KodPKWiUCN.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(pozycja.TowarId).KodPKWiUCN.Trim), 35) & ":" & If(PodajPWKiUCnWaga(pozycja.TowarId).OpisPola = "CN", "TSP", "GN"))
                        End If
                    End If

                    If bufor_FSEdiPoz.Count > 0 Then
                        pozycja_opak = "PIA+1"
                        For Each pojem In bufor_FSEdiPoz
                            pozycja_opak &= "+" & pojem
                        Next

                        arkusz_FSEdi.Add(pozycja_opak)

                    End If


                    arkusz_FSEdi.Add("PIA+1+" & pozycja_org.ToString & ":LI")


                    If pozycja.UslugaJednorazowa Then
                        nazwaUslugi = pozycja.UslJednNazwa
                    Else
                        If CzyTowarJednorazowy(pozycja.TowarId) Then
                            nazwaUslugi = pozycja.Opis
                        Else
                            nazwaUslugi = pozycja.TowarNazwa
                        End If
                    End If

                    arkusz_FSEdi.Add("IMD+A++CU:::" & PodzielStringEdiFact(nazwaUslugi, 35, 2))

                    If Not IsDBNull(pozycja.TowarId) Then
                        koszt = PodajPWKiUCnWaga(pozycja.TowarId).WagaKg
                    Else
                        koszt = 0
                    End If

                    ' The weight here uses Ilosc, while the quantity segment below uses IloscJm.
                    If koszt > 0 AndAlso pozycja.Ilosc > 0 Then
                        koszt = koszt * pozycja.Ilosc
                        arkusz_FSEdi.Add("MEA+PD+AAC+KGM:" & koszt.ToString("#0.000").Replace(",", "."))
                    End If

                    koszt = pozycja.IloscJm

                    Odebrana_wartosc = Odebrana_wartosc + koszt
                    bufor_wartosc = bufor_wartosc + (pozycja.WartoscNettoPoRabacie - pozycja.WartoscNettoPrzedRabatem)

                    arkusz_FSEdi.Add("QTY+47:" & koszt.ToString("#0.000").Replace(",", ".") & ":" & ean_pojemn)


                    If konf2.VInt2 <> 0 Then
                        If IsDBNull(pozycja.TowarId) OrElse pozycja.UslugaJednorazowa = True Then
                            symbol = ""
                            kod_jm = ""
                        Else
                            symbol = TwIloscDetalZbiorcza(pozycja.TowarId)
                            kod_jm = TwJednMiaryDetalZbiorcza(pozycja.TowarId)
                        End If

                        If Not String.IsNullOrEmpty(symbol) Then
                            arkusz_FSEdi.Add("QTY+59:" & symbol & If(String.IsNullOrEmpty(kod_jm), "", ":" & sgt2ecod_jm(kod_jm, jm_typ)))
                        End If
                    End If

                    koszt = pozycja.WartoscNettoPoRabacie

                    arkusz_FSEdi.Add("MOA+203:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = pozycja.WartoscNettoPoRabacie - pozycja.WartoscNettoPrzedRabatem

                    arkusz_FSEdi.Add("MOA+131:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = pozycja.CenaNettoPrzedRabatem

                    arkusz_FSEdi.Add("PRI+AAB:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)
                    koszt = pozycja.CenaNettoPoRabacie

                    arkusz_FSEdi.Add("PRI+AAA:" & koszt.ToString("#0.00").Replace(",", ".") & ":::1:" & ean_pojemn)


                    ' The mapped line reference is zero-padded to five digits, for example 42
                    ' becomes "00042". The range check on glg_KhId keeps it within five digits.
                    If ddWyp > 0 Then
                        arkusz_FSEdi.Add("RFF+LI:" & ddWyp.ToString("00000"))
                    End If

                    ' In line-order mode the line description is sent as the order number, and the
                    ' order's date is looked up by that number. A date earlier than 2000 falls
                    ' back to the issue date.
                    If FsZam AndAlso Not IsDBNull(pozycja.Opis) AndAlso pozycja.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(pozycja.Opis) Then
                        tekst = pozycja.Opis
                        dSprData = ZnajdzZKNrOryg(tekst, oDoc.DataWystawienia).DokDataWyst

                        arkusz_FSEdi.Add("RFF+ON:" & If(NIPinc2, "", obetnijEF(tekst, 35)))
                        arkusz_FSEdi.Add("DTM+171:" & DateConvEdiF(If(dSprData < #1/1/2000#, oDoc.DataWystawienia, dSprData)) & ":102")
                    End If

                    koszt = pozycja.VatProcent

                    If Not IsDBNull(pozycja.VatId) Then
                        arkusz_FSEdi.Add(IIf(vat.Rows.Find(pozycja.VatId).Item("Vat_Symbol") = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                    Else
                        arkusz_FSEdi.Add("TAX+7+VAT++++E")
                    End If

                    koszt = pozycja.WartoscVatPoRabacie
                    arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))

                    arkusz_FSEdi.Add("ALC+A+++1+DI")
                    koszt = pozycja.RabatProcent
                    arkusz_FSEdi.Add("PCD+3:" & koszt.ToString("#0.00").Replace(",", "."))
                    ' Unlike the correction paths, this discount amount is positive (before
                    ' discount minus after discount).
                    koszt = pozycja.WartoscNettoPrzedRabatem - pozycja.WartoscNettoPoRabacie
                    arkusz_FSEdi.Add("MOA+8:" & koszt.ToString("#0.00").Replace(",", "."))

                    nr_pozycji = nr_pozycji + 1
                Next

            End If

            ' Releases the product object still held after the last loop pass.
            If Not towar Is Nothing Then
                towar.Zamknij()
                Marshal.ReleaseComObject(towar)
            End If

        Catch exc As Exception

            blad("Błąd tworzenia zawartości pozycji XML", exc, Nothing, Nothing)

            If pod_op.Identyfikator = pod_dos.Identyfikator Then
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
            Else
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
                If pod_dos IsNot Nothing Then
                    pod_dos.Zamknij()
                    Marshal.ReleaseComObject(pod_dos)
                End If
            End If

            Return False
        End Try

        Try

            ' UNS+S closes the detail section. CNT sends nr_pozycji minus one because the counter
            ' was already advanced after the last LIN. For example, three emitted lines leave it
            ' at 4 and send 3.
            arkusz_FSEdi.Add("UNS+S")

            'sumowanie
            arkusz_FSEdi.Add("CNT+2:" & (nr_pozycji - 1).ToString)

            If jest_KFS Then

                ' Domestic correction totals: gross, net and VAT before, after and the difference.
                ' Then, for each VAT rate in the accumulator, there are three tax groups for
                ' before, after and difference. An "ZW" symbol in any letter case is sent as
                ' exempt.
                If NIPWys_PL Then
                    koszt = vT.SumaBrutto

                    arkusz_FSEdi.Add("MOA+77X:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaBruttoPoKorekcie

                    arkusz_FSEdi.Add("MOA+77Y:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaBruttoPoKorekcie - vT.SumaBrutto

                    arkusz_FSEdi.Add("MOA+77:" & koszt.ToString("#0.00").Replace(",", "."))

                    koszt = vT.SumaNetto

                    arkusz_FSEdi.Add("MOA+79X:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaNettoPoKorekcie

                    arkusz_FSEdi.Add("MOA+79Y:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaNettoPoKorekcie - vT.SumaNetto

                    arkusz_FSEdi.Add("MOA+79:" & koszt.ToString("#0.00").Replace(",", "."))

                    koszt = vT.SumaVat

                    arkusz_FSEdi.Add("MOA+55X:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaVatPoKorekcie
                    arkusz_FSEdi.Add("MOA+55Y:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaVatPoKorekcie - vT.SumaVat
                    arkusz_FSEdi.Add("MOA+55:" & koszt.ToString("#0.00").Replace(",", "."))

                    For Each korekta_Vat In vT.Tabelka

                        koszt = korekta_Vat.vat_stawka
                        arkusz_FSEdi.Add(IIf(korekta_Vat.vat_symbol.ToUpper = "ZW", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))

                        koszt = korekta_Vat.vat_netto

                        arkusz_FSEdi.Add("MOA+79X:" & koszt.ToString("#0.00").Replace(",", "."))

                        koszt = korekta_Vat.vat_vat

                        arkusz_FSEdi.Add("MOA+55X:" & koszt.ToString("#0.00").Replace(",", "."))

                        koszt = korekta_Vat.vat_stawka

                        arkusz_FSEdi.Add(IIf(korekta_Vat.vat_symbol.ToUpper = "ZW", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))

                        koszt = korekta_Vat.vat_netto_pokorekcie

                        arkusz_FSEdi.Add("MOA+79Y:" & koszt.ToString("#0.00").Replace(",", "."))

                        koszt = korekta_Vat.vat_vat_pokorekcie

                        arkusz_FSEdi.Add("MOA+55Y:" & koszt.ToString("#0.00").Replace(",", "."))

                        koszt = korekta_Vat.vat_stawka
                        arkusz_FSEdi.Add(IIf(korekta_Vat.vat_symbol.ToUpper = "ZW", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))

                        koszt = korekta_Vat.vat_netto_pokorekcie - korekta_Vat.vat_netto
                        arkusz_FSEdi.Add("MOA+79:" & koszt.ToString("#0.00").Replace(",", "."))

                        koszt = korekta_Vat.vat_vat_pokorekcie - korekta_Vat.vat_vat

                        arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))

                    Next
                Else
                    ' Foreign correction totals send only the differences, under the same
                    ' qualifiers a normal invoice uses, followed by per-rate differences.
                    koszt = vT.SumaNettoPoKorekcie - vT.SumaNetto
                    arkusz_FSEdi.Add("MOA+79:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaVatPoKorekcie - vT.SumaVat
                    arkusz_FSEdi.Add("MOA+176:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaBruttoPoKorekcie - vT.SumaBrutto
                    arkusz_FSEdi.Add("MOA+77:" & koszt.ToString("#0.00").Replace(",", "."))

                    koszt = vT.SumaNettoPoKorekcie - vT.SumaNetto
                    arkusz_FSEdi.Add("MOA+125:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaVatPoKorekcie - vT.SumaVat
                    arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = vT.SumaBruttoPoKorekcie - vT.SumaBrutto
                    arkusz_FSEdi.Add("MOA+128:" & koszt.ToString("#0.00").Replace(",", "."))

                    For Each korekta_Vat In vT.Tabelka
                        koszt = korekta_Vat.vat_stawka
                        arkusz_FSEdi.Add(IIf(korekta_Vat.vat_symbol.ToUpper = "ZW", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                        koszt = korekta_Vat.vat_netto_pokorekcie - korekta_Vat.vat_netto
                        arkusz_FSEdi.Add("MOA+125:" & koszt.ToString("#0.00").Replace(",", "."))
                        koszt = korekta_Vat.vat_vat_pokorekcie - korekta_Vat.vat_vat
                        arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))
                    Next
                End If

            Else

                ' Normal invoice totals come straight from the document. Each VAT rate sends its
                ' net amount twice (79 and 125) and then its VAT amount.
                koszt = oDoc.WartoscNetto
                arkusz_FSEdi.Add("MOA+79:" & koszt.ToString("#0.00").Replace(",", "."))
                koszt = oDoc.WartoscVat
                arkusz_FSEdi.Add("MOA+176:" & koszt.ToString("#0.00").Replace(",", "."))
                koszt = oDoc.WartoscBrutto
                arkusz_FSEdi.Add("MOA+77:" & koszt.ToString("#0.00").Replace(",", "."))

                koszt = oDoc.WartoscNetto
                arkusz_FSEdi.Add("MOA+125:" & koszt.ToString("#0.00").Replace(",", "."))
                koszt = oDoc.WartoscVat
                arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))

                koszt = oDoc.WartoscBrutto
                arkusz_FSEdi.Add("MOA+128:" & koszt.ToString("#0.00").Replace(",", "."))

                For Each stawka_vat In oDoc.PozycjeVat
                    koszt = stawka_vat.VatProcent
                    arkusz_FSEdi.Add(IIf(stawka_vat.VatSymbol = "zw", "TAX+7+VAT++++E", "TAX+7+VAT+++:::" & koszt.ToString.Replace(",", ".") & "+S"))
                    koszt = stawka_vat.WartoscNetto
                    arkusz_FSEdi.Add("MOA+79:" & koszt.ToString("#0.00").Replace(",", "."))
                    arkusz_FSEdi.Add("MOA+125:" & koszt.ToString("#0.00").Replace(",", "."))
                    koszt = stawka_vat.WartoscVat
                    arkusz_FSEdi.Add("MOA+124:" & koszt.ToString("#0.00").Replace(",", "."))

                Next
            End If


            ' The count covers UNH through UNT: the list holds UNA and UNB before UNH, so the list
            ' size minus one includes UNT itself. For example, 40 entries here give "UNT+39".
            arkusz_FSEdi.Add("UNT+" & arkusz_FSEdi.Count - (1).ToString & "+" & ssfp)
            arkusz_FSEdi.Add("UNZ+1+" & ss)

        Catch exc As Exception
            blad("Błąd tworzenia zawartości podsumowania XML", exc, Nothing, Nothing)

            If pod_op.Identyfikator = pod_dos.Identyfikator Then
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
            Else
                If pod_op IsNot Nothing Then
                    pod_op.Zamknij()
                    Marshal.ReleaseComObject(pod_op)
                End If
                If pod_dos IsNot Nothing Then
                    pod_dos.Zamknij()
                    Marshal.ReleaseComObject(pod_dos)
                End If
            End If

            Return False
        End Try

        'zapis na dysku
        Try

            ' With the per-customer option on, files go to a subfolder named after the buyer's
            ' symbol. If that folder cannot be created, the export falls back to the main folder.
            If konf.VBool7 AndAlso Not String.IsNullOrEmpty(symbolKh) Then
                export_xml_FS = IO.Path.Combine(Me.export_xml_FS, symbolKh)
                If Not IO.Directory.Exists(export_xml_FS) Then
                    IO.Directory.CreateDirectory(export_xml_FS)
                End If
            End If
        Catch exc As Exception
            blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " & symbolKh & NewLine(1) & "Zapis zostanie dokonany w katalogu głównym", exc, Nothing, Nothing)
            export_xml_FS = Me.export_xml_FS
        End Try

        Try

            ' The file name is the type prefix, the issue date and the document number with
            ' slashes, question marks, spaces and colons replaced by underscores. For example "FV
            ' 7/X" becomes "FV_7_X".
            pamiec_symbol = IO.Path.Combine(export_xml_FS, IIf(jest_KFS, "KFS ", "FS ") & DateConv(oDoc.DataWystawienia) & "_" & oDoc.NumerPelny.ToString.Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_"))
            ' An existing file is never overwritten; "_nowy" is appended until the name is free,
            ' and can repeat, as in "_nowy_nowy".
            While IO.File.Exists(pamiec_symbol & ".edi")
                pamiec_symbol = pamiec_symbol & "_nowy"
            End While

            ' The file is written in ISO-8859-2, and each segment gets the apostrophe terminator
            ' on its own line.
            sw = New IO.StreamWriter(pamiec_symbol & ".edi", False, System.Text.Encoding.GetEncoding("ISO-8859-2"))
            For Each wiersz In arkusz_FSEdi
                sw.WriteLine(wiersz & "'")
            Next
            sw.Flush()
            sw.Close()
            sw.Dispose()

            ' The export flag is set only after the file has been written and closed, so a failed
            ' write leaves the document unmarked.
            UstawFlageKategorieEksport(Myconn.SqlConn, dok_Id, -1, 1, Date.MinValue, Nothing)

        Catch exc As Exception
            blad("Błąd zapisu pliku EDIFact", exc, Nothing, Nothing)
            zapisanoPlik = False
        End Try

        'zapis dokumentu FS/DM do późniejszego wykorzystania
        Try

            ' Logging runs only after a successful write and only for these two document types.
            ' The header entry uses the document type plus 100 as its kind, together with the
            ' packed ILN set.
            If zapisanoPlik Then

                If Not oDoc Is Nothing AndAlso Not IsDBNull(oDoc.Identyfikator) AndAlso Not (oDoc.Identyfikator Is Nothing) AndAlso (oDoc.Typ = 2 OrElse oDoc.Typ = 6) Then

                    Dim idDok As Integer = oDoc.Identyfikator
                    data_wyp = oDoc.DataWystawienia

                    Dim ilnDok As String = SpakujILN(DocInfZK.ILNBuyer, DocInfZK.ILNBuyerHQ, DocInfZK.ILNDeliveryPoint, DocInfZK.ILNInvoicee, DocInfZK.ILNInvoiceeNIP)

                    Dim idLogTMPFS As Integer = LogZKFS.DodajZapisLog(oDoc.Typ + 100, idDok, 0, 0, ilnDok, DocInfZK.IdZamLog, -1, -1, doc_ZamNr, NrAwi, "", data_wyp, Nothing)

                    If idLogTMPFS > 0 Then
                        'można zapisywać pozycje

                        If oDoc.Typ = 2 Then
                            ' Only this document type also logs its lines. Each line starts from
                            ' its own name, product id and unit, and a matching mapping row can
                            ' override them along with the line reference and glg_Status.
                            For Each pozycja In oDoc.Pozycje

                                pozycja_org = pozycja.Lp
                                ddWyp = -1
                                Dim nazwaPoz As String = If(pozycja.UslugaJednorazowa Or IsDBNull(pozycja.TowarId), pozycja.UslJednNazwa, pozycja.TowarNazwa)
                                Dim idTowaru As Integer = If(pozycja.UslugaJednorazowa Or IsDBNull(pozycja.TowarId), -1, pozycja.TowarId)

                                ean_pojemn = pozycja.Jm

                                Dim iloscInfo As Decimal = -1

                                For Each DTR As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                                    If DTR.Item("glg_iParam3") = pozycja_org Then

                                        If Not IsDBNull(DTR.Item("glg_KhId")) Then
                                            ddWyp = DTR.Item("glg_KhId")
                                        End If

                                        If Not IsDBNull(DTR.Item("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(DTR.Item("glg_sParam1").ToString.Trim) Then
                                            ean_pojemn = DTR.Item("glg_sParam1").ToString.Trim
                                        End If

                                        If Not IsDBNull(DTR.Item("glg_Info")) AndAlso Not String.IsNullOrEmpty(DTR.Item("glg_Info").ToString.Trim) Then
                                            nazwaPoz = DTR.Item("glg_Info").ToString.Trim
                                        End If

                                        If Not IsDBNull(DTR.Item("glg_iParam1")) Then
                                            idTowaru = DTR.Item("glg_iParam1")
                                        End If

                                        If Not IsDBNull(DTR.Item("glg_Status")) Then
                                            iloscInfo = DTR.Item("glg_Status")
                                        End If

                                        Exit For
                                    End If
                                Next

                                ' The quantity is stored as an integer scaled by 10000, so 2.5 is
                                ' stored as 25000. The first failed line stops the remaining lines
                                ' but does not change the return value.
                                If LogZKFS.DodajZapisLog(202, idLogTMPFS, iloscInfo, ddWyp, nazwaPoz, idTowaru, Int(pozycja.IloscJm * 10000), pozycja_org, ean_pojemn, If(IsDBNull(pozycja.Jm), "", pozycja.Jm), "", data_wyp, Nothing) < 0 Then
                                    blad("Błąd zapisu pozycji dokumentu Faktury do późniejszego wykorzystania", Nothing, Nothing, Nothing)
                                    Exit For
                                End If

                            Next
                        End If
                    Else
                        blad("Błąd zapisu dokumentu Faktury do późniejszego wykorzystania", Nothing, Nothing, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            blad("Błąd zapisu dokumentu/pozycji faktury do późniejszego wykorzystania", ex, Nothing, Nothing)
        End Try

        ' Final release mirrors the early-exit cleanup. The result reports only whether the file
        ' was written, not whether logging succeeded.
        If pod_op.Identyfikator <> pod_dos.Identyfikator Then
            pod_dos.Zamknij()
            Marshal.ReleaseComObject(pod_dos)
        End If
        pod_op.Zamknij()
        Marshal.ReleaseComObject(pod_op)
        Return zapisanoPlik
    End Function


#End Region

End Class
