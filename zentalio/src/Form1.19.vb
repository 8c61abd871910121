' Builds an EDI XML invoice, or a correction invoice, from a sales document and saves it to a
' file. fs_xml_edixml loads the buyer and the recipient, picks the function code and the format
' variant from DocInfZK.WersjaECOD, then fills the header, parties, lines and summary in that
' order. Each of those steps runs in its own Try that reports the error, closes and releases the
' COM objects and returns False. Line units come from the DTDaneMapowaniaDok mapping rows; the
' line loops may write to those rows, and the logging step reads them after saving. After saving
' under an unused name it sets the export flag and writes the document, and for invoices its lines
' too, to LogZKFS, using shared form state such as konf, konf2, podmiot, vat and Demo.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports fenrerex.Wspolne_RALSAZA
Imports ICSharpCode.SharpZipLib.Zip
Imports InsERT
Imports ADODB

Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Returns True only when the XML file was saved; a failure in the logging after the save still
	''' returns True. ent1, taken from DocInfZK.WersjaECOD, selects the layout throughout. With 0
	''' the parties carry only ILN and TaxID, and every line gets Line-Order and Line-Delivery
	''' blocks. Above 0 the parties get addresses and the header gets Remarks, Order and Delivery.
	''' With 3 or 4 there is also an Invoicee party, padded OrderLineNumber values and space-free
	''' numbers.
	''' </summary>
	Private Function fs_xml_edixml(oDoc As InsERT.SuDokument, doc_ZamNr As String, doc_ZamDt As Date, doc_ZamDokId As Integer, ByRef doc_Duplikat As Boolean, ByRef doc_Duplikat_dt As Date, doc_KorygowanyNr As String, doc_KorygowanyDt As Date, DocInf As DataGridViewRow, DocInfZK As cDokumentDaneKhZK) As Boolean
		Dim Xdoc As New System.Xml.XmlDocument
		Dim dt1 As Date
		Dim dkind As Byte
		Dim kod_funkcji As Char
		Dim ent1, kod As Integer
		Dim oKh, odbiorca As Kontrahent
		Dim oPoz As InsERT.SuPozycja
		Dim oPozK As InsERT.SuPozycjaKorekty
		Dim oVat As InsERT.SuVat
		Dim oTw As InsERT.Towar = Nothing
		' Target folder; it may switch to a per-buyer subfolder just before saving.
		Dim exp_path = export_xml_FS
		Dim wnr As String
		Dim ns, ns2 As String
		Dim elem, elem1, elem2, elem3, elem4, elem5, element6, element8, element9 As XmlElement
		Dim PT4 As String
		Dim l1 As Decimal
		' Running number of exported lines, starting at 1; it numbers each Line and yields
		' TotalLines afterwards.
		Dim lp As Short = 1
		Dim jm As String
		Dim wcotokorekta As Boolean = False
		Dim wnr_Wydania As String
		Dim korekta_Zam_trans_Id As Integer
		' Collects per-rate VAT totals from the correction lines; the summary uses it unless a
		' table rebuilt from the document's VAT rows replaces it.
		Dim TabelkaVatNaKorekty As New tabelka_Vat
		Dim Wart_dok_korekty As Decimal
		Wart_dok_korekty = 0

		Dim klucz_poz_idx As Integer

		Dim PrzyczynaKorekty As String
		Dim pozycje_identyczne As Boolean

		' Save result returned at the end; only the file-save step clears it.
		Dim XML_FS_Zap_ As Boolean = True

		Try
			' The document id read here keys the split-payment query and the export flag set after
			' saving; if it cannot be read, the function stops before building anything.
			korekta_Zam_trans_Id = oDoc.Identyfikator
		Catch ex As Exception
			Wspolne_RALSAZA.blad("Błąd odczytania typu dokumentu", Nothing, Nothing, Nothing)
			fs_xml_edixml = False
			Exit Function
		End Try

		Dim czy_coko_1_26 As Boolean
		czy_coko_1_26 = False
		Try
			' When the VAT operation kind is 1, 2, 3, 4 or 12, the seller TaxID gets the PL prefix
			' even without coko_dop1; if reading the kind fails, the flag stays False.
			If oDoc.TransakcjaRodzajOperacjiVat = 1 OrElse oDoc.TransakcjaRodzajOperacjiVat = 2 OrElse oDoc.TransakcjaRodzajOperacjiVat = 3 OrElse oDoc.TransakcjaRodzajOperacjiVat = 4 OrElse oDoc.TransakcjaRodzajOperacjiVat = 12 Then
				czy_coko_1_26 = True
			End If

		Catch ex As Exception

		End Try

		Try
			' Buyer and recipient are loaded as separate objects even when their ids match, and
			' every cleanup path depends on both being set. wnr, the buyer symbol, later names the
			' per-buyer export subfolder.
			oKh = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
			odbiorca = OSF.KhManager.WczytajKontrahenta(oDoc.OdbiorcaId)
			ent1 = DocInfZK.WersjaECOD
			wnr = oKh.Symbol
		Catch ex As Exception
			Wspolne_RALSAZA.blad("Błąd wczytania kontrahenta", ex, Nothing, Nothing)
			fs_xml_edixml = False
			Exit Function
		End Try


		' With konf2.VBool5 on and no order number passed in, each line with a filled Opis gets
		' its own Line-Order block. That block takes its order number from Opis and looks up the
		' order date; otherwise the document-level order number is used.
		Dim tylko_kopi_zam_bez_oryg = False
		If konf2.VBool5 = True Then
			If String.IsNullOrEmpty(doc_ZamNr) Then
				tylko_kopi_zam_bez_oryg = True
			Else
				tylko_kopi_zam_bez_oryg = False
			End If
		End If

		Dim coko_mpp, coko_dop1, coko_dop2, coko_dop3, coko_dop4, coko_dop5 As Boolean
		coko_mpp = False
		coko_dop1 = False
		coko_dop2 = False
		coko_dop3 = False
		coko_dop4 = False
		coko_dop5 = False
		' Typ 6 is handled as a correction. Function codes: a correction gets R as a duplicate and
		' C otherwise, and other documents get D as a duplicate and O as an original.
		If oDoc.Typ = 6 Then
			wcotokorekta = True
			If doc_Duplikat Then
				kod_funkcji = "R"c
			Else
				kod_funkcji = "C"c
			End If
			' coko_dop4 moves the correction reason to the header and suppresses per-line reasons.
			' coko_dop5 makes per-line reasons come from each line's correction reason id instead
			' of the grid text.
			If Not IsDBNull(DocInf.Cells("do_KFSWspolnyPowod").Value) AndAlso DocInf.Cells("do_KFSWspolnyPowod").Value Then
				coko_dop4 = True
			End If
			If Not IsDBNull(DocInf.Cells("do_KFSPowodKorektySubiekt").Value) AndAlso DocInf.Cells("do_KFSPowodKorektySubiekt").Value Then
				coko_dop5 = True
			End If
		Else
			If doc_Duplikat Then
				kod_funkcji = "D"c
			Else
				kod_funkcji = "O"c
			End If
		End If

		' A correction is refused with False when ent1 is 0, before any XML is built.
		If wcotokorekta = True And ent1 = 0 Then
			Wspolne_RALSAZA.blad("Korekta nie jest obsługiwana w tym formacie", Nothing, Nothing, Nothing)
			fs_xml_edixml = False
			Exit Function
		End If

		' The split-payment flag is read from the database only when GTWersja is above 5800. If
		' the query succeeds, the GoTo skips the reset so the value read stays; every other path
		' leaves coko_mpp False, which omits PaymentInformation.
		If Myconn.GTWersja > 5800 Then
			Dim tr_sql = "SELECT dok_MechanizmPodzielonejPlatnosci FROM dbo.dok__dokument WHERE dok_id=" +
						 korekta_Zam_trans_Id.ToString
			If sql_Select_Value(Myconn.SqlConn, True, coko_mpp, tr_sql, "dok_MechanizmPodzielonejPlatnosci", Nothing, Nothing, 1500) Then
				GoTo gr1
			End If
		End If
		coko_mpp = False
gr1:
		' The four sections are appended right below in header, parties, lines, summary order, so
		' the output keeps that order however they are filled later.
		Dim elem0 As XmlElement = Xdoc.AppendChild(Xdoc.CreateElement("Document-Invoice"))

		' Documents issued after DemoData switch Demo on, which limits both line loops to the
		' first line; this method sets Demo but never clears it.
		If oDoc.DataWystawienia > DemoData Then
			Demo = True
			lb_werDemo.Visible = True
		End If
		Dim Dnav As Date
		' Dnav, used for delivery and despatch dates, is the do_DataWZ cell when it is present and
		' after 1990, otherwise the document's warehouse date.
		If IsDBNull(DocInf.Cells("do_DataWZ").Value) = False AndAlso DocInf.Cells("do_DataWZ").Value > New Date(1990, 1, 1) Then
			Dnav = DocInf.Cells("do_DataWZ").Value
		Else
			Dnav = oDoc.DataMagazynowa
		End If

		' The despatch number comes from the grid and is written in Delivery and Line-Delivery.
		wnr_Wydania = NumerPelnyObciety(DocInf.Cells("do_NumerWZ").Value.ToString, oKh.NIP.ToString, odbiorca.NIP.ToString)
		ns = oDoc.NumerPelny
		If WersjaUprawenien > 320 Then
			' Applies when WersjaUprawenien is above 320 and NIPZawarty matches the issuing
			' company's NIP, stripped of dashes, spaces and PL, against
			' KlientNIPFSKFSMyslnikShlash. Slashes in the document number then become dashes, so
			' 12/A becomes 12-A, both in InvoiceNumber and in the file name.
			If NIPZawarty(KlientNIPFSKFSMyslnikShlash, podmiot.Rows(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", "").Replace("PL", ""), "") Then
				ns = ns.Replace("/", "-")
			End If
		End If
		elem = elem0.AppendChild(Xdoc.CreateElement("Invoice-Header"))
		elem1 = elem0.AppendChild(Xdoc.CreateElement("Invoice-Parties"))
		elem2 = elem0.AppendChild(Xdoc.CreateElement("Invoice-Lines"))
		elem3 = elem0.AppendChild(Xdoc.CreateElement("Invoice-Summary"))
		Dim PDf_nazw, PDf_ul, PDf_miejsc, PDf_kod, PDf_kraj As String
		Try
			' The delivery address is the recipient's delivery address when AdresDostawy is set,
			' its main address otherwise. The street is the street name, then a space and the
			' house number, then a slash and the flat number, skipping empty parts. Street Long,
			' house 5, flat 2 gives Long 5/2; without a house number it gives Long/2. A DBNull
			' country becomes PL, otherwise PodajKodPanstwaISO3166 converts it.
			If odbiorca.AdresDostawy Then
				PDf_nazw = odbiorca.AdrDostNazwa
				' An empty delivery name falls back to the recipient's full name.
				If String.IsNullOrEmpty(PDf_nazw) Then
					PDf_nazw = odbiorca.NazwaPelna
				End If
				PDf_ul = odbiorca.AdrDostUlica + IIf(String.IsNullOrEmpty(odbiorca.AdrDostNrDomu), "", " " + odbiorca.AdrDostNrDomu) + IIf(String.IsNullOrEmpty(odbiorca.AdrDostNrLokalu), "", "/" + odbiorca.AdrDostNrLokalu)
				PDf_miejsc = odbiorca.AdrDostMiejscowosc

				PDf_kod = odbiorca.AdrDostKodPocztowy
				If IsDBNull(odbiorca.AdrDostPanstwo) Then
					PDf_kraj = "PL"
				Else
					PDf_kraj = PodajKodPanstwaISO3166(odbiorca.AdrDostPanstwo)
				End If
			Else
				PDf_nazw = odbiorca.NazwaPelna
				PDf_ul = odbiorca.Ulica + IIf(String.IsNullOrEmpty(odbiorca.NrDomu), "", " " + odbiorca.NrDomu) + IIf(String.IsNullOrEmpty(odbiorca.NrLokalu), "", "/" + odbiorca.NrLokalu)
				PDf_miejsc = odbiorca.Miejscowosc

				PDf_kod = odbiorca.KodPocztowy
				If IsDBNull(odbiorca.Panstwo) Then
					PDf_kraj = "PL"
				Else
					PDf_kraj = PodajKodPanstwaISO3166(odbiorca.Panstwo)
				End If
			End If
		Catch ex As Exception
			blad("Bład przygotowania danych adresu dostawy", ex, Nothing, Nothing)
			' Before returning False, the buyer and recipient COM objects are closed and released:
			' once when both have the same id, separately otherwise.
			If oKh.Identyfikator = odbiorca.Identyfikator Then
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
			Else
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
				If Not odbiorca Is Nothing Then
					odbiorca.Zamknij()
					Marshal.ReleaseComObject(odbiorca)
				End If
			End If

			fs_xml_edixml = False
			Exit Function
		End Try
		Try
			'------------naglowek------------
			doc_KorygowanyNr = NumerPelnyObciety(doc_KorygowanyNr, odbiorca.NIP.ToString, oKh.NIP.ToString)
			' Per-buyer options are set when NIPZawarty matches the recipient and buyer NIPs
			' against configured lists. coko_dop1 adds PL to tax ids, coko_dop2 turns dots and
			' spaces in PKWiU/CN codes into dashes, and coko_dop3 empties BuyerOrderNumber.
			If NIPZawarty(konf.VStr7, odbiorca.NIP.ToString, oKh.NIP.ToString) Then coko_dop1 = True
			If NIPZawarty(konf.VStrL8, odbiorca.NIP.ToString, oKh.NIP.ToString) Then coko_dop2 = True
			If NIPZawarty(konf.VStrL9, odbiorca.NIP.ToString, oKh.NIP.ToString) Then coko_dop3 = True
			' Variants 3 and 4 strip all spaces from the invoice number and the corrected invoice
			' number.
			If ent1 = 3 Or ent1 = 4 Then
				elem.AppendChild(Xdoc.CreateElement("InvoiceNumber")).AppendChild(Xdoc.CreateTextNode(NumerPelnyObciety(ns.ToString, odbiorca.NIP.ToString, oKh.NIP.ToString).Replace(" ", "")))
				doc_KorygowanyNr = doc_KorygowanyNr.Replace(" ", "")
			Else
				elem.AppendChild(Xdoc.CreateElement("InvoiceNumber")).AppendChild(Xdoc.CreateTextNode(NumerPelnyObciety(ns, odbiorca.NIP.ToString, oKh.NIP.ToString)))
			End If
			elem.AppendChild(Xdoc.CreateElement("InvoiceDate")).AppendChild(Xdoc.CreateTextNode(DateConv(oDoc.DataWystawienia)))
			' SalesDate is the document's delivery completion date; the sentinel compared here
			' counts as no date and is replaced by the warehouse date.
			Dim dok_DataZakDost As Date = DokDataZakonczeniaDostawy(oDoc.Identyfikator)
			If dok_DataZakDost = New Date(1900, 1, 1) Then dok_DataZakDost = oDoc.DataMagazynowa

			elem.AppendChild(Xdoc.CreateElement("SalesDate")).AppendChild(Xdoc.CreateTextNode(DateConv(dok_DataZakDost)))   'Data wykonania usl./dostawy
			If doc_Duplikat Then elem.AppendChild(Xdoc.CreateElement("InvoiceDuplicateDate")).AppendChild(Xdoc.CreateTextNode(DateConv(doc_Duplikat_dt)))

			elem.AppendChild(Xdoc.CreateElement("InvoiceCurrency")).AppendChild(Xdoc.CreateTextNode(obetnij(oDoc.WalutaSymbol, 3)))

			' A nonzero credit amount sets the due date to the credit term and the payment type to
			' 42; otherwise the due date is the issue date and the type is 10.
			If Not IsDBNull(oDoc.PlatnoscKredytKwota) AndAlso oDoc.PlatnoscKredytKwota <> 0 Then
				dt1 = oDoc.PlatnoscKredytTermin
				dkind = 42
			Else
				dt1 = oDoc.DataWystawienia
				dkind = 10
			End If
			elem.AppendChild(Xdoc.CreateElement("InvoicePaymentDueDate")).AppendChild(Xdoc.CreateTextNode(DateConv(dt1)))

			Dim tElement As XmlNode = elem.AppendChild(Xdoc.CreateElement("InvoicePaymentTerms"))
			' Payment terms are the whole days between the issue date and the credit term, so a
			' term 14 days after issue gives 14.
			tElement.AppendChild(Xdoc.CreateTextNode(CDate(oDoc.PlatnoscKredytTermin).Subtract(oDoc.DataWystawienia).Days.ToString()))
			' The payment type is written only for variants 0 and 2.
			If ent1 = 0 OrElse ent1 = 2 Then elem.AppendChild(Xdoc.CreateElement("InvoicePaymentType")).AppendChild(Xdoc.CreateTextNode(dkind.ToString()))
			If coko_mpp = True Then elem.AppendChild(Xdoc.CreateElement("PaymentInformation")).AppendChild(Xdoc.CreateTextNode("mechanizm podzielonej płatności"))
			elem.AppendChild(Xdoc.CreateElement("DocumentFunctionCode")).AppendChild(Xdoc.CreateTextNode(CStr(kod_funkcji)))
			' A header-level CorrectionReason appears only for corrections with ent1 above 0, a
			' non-empty do_PowodZwrotu and coko_dop4 set.
			If wcotokorekta = True Then
				If ent1 > 0 Then
					If Not IsDBNull(DocInf.Cells("do_PowodZwrotu").Value) AndAlso Not String.IsNullOrEmpty(DocInf.Cells("do_PowodZwrotu").Value.ToString) Then
						If coko_dop4 = True Then
							elem.AppendChild(Xdoc.CreateElement("CorrectionReason")).AppendChild(Xdoc.CreateTextNode(obetnij(DocInf.Cells("do_PowodZwrotu").Value.ToString, 350)))
						End If
					End If
				End If
			End If
			If ent1 > 0 Then
				' Remarks go into a CDATA section, so the free text needs no escaping.
				elem.AppendChild(Xdoc.CreateElement("Remarks")).AppendChild(Xdoc.CreateCDataSection(obetnij(CStr(oDoc.Uwagi), 500)))
			End If

			Dim buyer, invoicee, seller As XmlElement

			' Parties are appended as Buyer, then Invoicee for variants 3 and 4 only, then Seller.
			' invoicee stays Nothing otherwise and is used only under the same condition below.
			buyer = elem1.AppendChild(Xdoc.CreateElement("Buyer"))
			If ent1 = 3 Or ent1 = 4 Then
				invoicee = elem1.AppendChild(Xdoc.CreateElement("Invoicee"))
			Else
				invoicee = Nothing
			End If
			seller = elem1.AppendChild(Xdoc.CreateElement("Seller"))

			buyer.AppendChild(Xdoc.CreateElement("ILN")).AppendChild(Xdoc.CreateTextNode(obetnij(DocInfZK.ILNBuyer, 13)))

			' Buyer TaxID is the buyer NIP without dashes or spaces, prefixed with PL when
			' coko_dop1 is set.
			buyer.AppendChild(Xdoc.CreateElement("TaxID")).AppendChild(Xdoc.CreateTextNode(obetnij((If(coko_dop1 = True, "PL", "")) + oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13)))
			If ent1 > 0 Then
				buyer.AppendChild(Xdoc.CreateElement("Name")).AppendChild(Xdoc.CreateCDataSection(obetnij(CStr(oKh.NazwaPelna), 175)))
				buyer.AppendChild(Xdoc.CreateElement("StreetAndNumber")).AppendChild(Xdoc.CreateCDataSection(obetnij(oKh.Ulica + IIf(String.IsNullOrEmpty(oKh.NrDomu), "", " " + oKh.NrDomu) + IIf(String.IsNullOrEmpty(oKh.NrLokalu), "", "/" + oKh.NrLokalu), 35)))
				buyer.AppendChild(Xdoc.CreateElement("CityName")).AppendChild(Xdoc.CreateCDataSection(obetnij(oKh.Miejscowosc, 35)))
				element9 = buyer.AppendChild(Xdoc.CreateElement("PostalCode"))
				If Not String.IsNullOrEmpty(oKh.KodPocztowy) Then
					element9.AppendChild(Xdoc.CreateTextNode(obetnij(oKh.KodPocztowy, 9)))
				End If
				If IsDBNull(oKh.Panstwo) Then
					buyer.AppendChild(Xdoc.CreateElement("Country")).AppendChild(Xdoc.CreateTextNode("PL"))
				Else
					buyer.AppendChild(Xdoc.CreateElement("Country")).AppendChild(Xdoc.CreateTextNode(PodajKodPanstwaISO3166(CInt(oKh.Panstwo))))
				End If
			End If

			'invoicee

			If ent1 = 3 Or ent1 = 4 Then
				' Invoicee ILN falls back to the buyer ILN when the invoicee ILN is blank; the
				' rest of the block repeats the buyer's own data.
				invoicee.AppendChild(Xdoc.CreateElement("ILN")).AppendChild(Xdoc.CreateTextNode(obetnij(If(String.IsNullOrEmpty(DocInfZK.ILNInvoicee.Trim), DocInfZK.ILNBuyer, DocInfZK.ILNInvoicee), 13)))

				invoicee.AppendChild(Xdoc.CreateElement("TaxID")).AppendChild(Xdoc.CreateTextNode(obetnij((If(coko_dop1 = True, "PL", "")) + oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13)))

				invoicee.AppendChild(Xdoc.CreateElement("Name")).AppendChild(Xdoc.CreateCDataSection(obetnij(CStr(oKh.NazwaPelna), 175)))
				invoicee.AppendChild(Xdoc.CreateElement("StreetAndNumber")).AppendChild(Xdoc.CreateCDataSection(obetnij(oKh.Ulica + IIf(String.IsNullOrEmpty(oKh.NrDomu), "", " " + oKh.NrDomu) + IIf(String.IsNullOrEmpty(oKh.NrLokalu), "", "/" + oKh.NrLokalu), 35)))
				invoicee.AppendChild(Xdoc.CreateElement("CityName")).AppendChild(Xdoc.CreateCDataSection(obetnij(oKh.Miejscowosc, 35)))
				element9 = invoicee.AppendChild(Xdoc.CreateElement("PostalCode"))
				If Not String.IsNullOrEmpty(oKh.KodPocztowy) Then
					element9.AppendChild(Xdoc.CreateTextNode(obetnij(oKh.KodPocztowy, 9)))
				End If
				If IsDBNull(oKh.Panstwo) Then
					invoicee.AppendChild(Xdoc.CreateElement("Country")).AppendChild(Xdoc.CreateTextNode("PL"))
				Else
					invoicee.AppendChild(Xdoc.CreateElement("Country")).AppendChild(Xdoc.CreateTextNode(PodajKodPanstwaISO3166(CInt(oKh.Panstwo))))
				End If
			End If

			'seller
			seller.AppendChild(Xdoc.CreateElement("ILN")).AppendChild(Xdoc.CreateTextNode(obetnij(konf.VStr4.Trim, 13)))             'ILN sprzedawcy 
			' Seller TaxID comes from the first podmiot row and gets PL when coko_dop1 or one of
			' the VAT operation kinds above applies.
			seller.AppendChild(Xdoc.CreateElement("TaxID")).AppendChild(Xdoc.CreateTextNode(obetnij((If(coko_dop1 = True Or czy_coko_1_26 = True, "PL", "")) + podmiot.Rows(0).Item("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", ""), 13)))
			seller.AppendChild(Xdoc.CreateElement("AccountNumber")).AppendChild(Xdoc.CreateTextNode(NumerKontaKh(oKh.Identyfikator, numer_konta)))
			If ent1 > 0 Then
				element9 = seller.AppendChild(Xdoc.CreateElement("CodeByBuyer"))
				If Not String.IsNullOrEmpty(DocInfZK.CodeByBuyer) Then
					element9.AppendChild(Xdoc.CreateTextNode(obetnij(DocInfZK.CodeByBuyer, 35)))
				End If

				seller.AppendChild(Xdoc.CreateElement("Name")).AppendChild(Xdoc.CreateCDataSection(obetnij(CStr(podmiot.Rows(0).Item("adr_NazwaPelna").ToString), 175)))
				seller.AppendChild(Xdoc.CreateElement("StreetAndNumber")).AppendChild(Xdoc.CreateCDataSection(obetnij(podmiot.Rows(0).Item("adr_Adres").ToString, 35)))
				seller.AppendChild(Xdoc.CreateElement("CityName")).AppendChild(Xdoc.CreateCDataSection(obetnij(podmiot.Rows(0).Item("adr_Miejscowosc").ToString, 35)))
				element9 = seller.AppendChild(Xdoc.CreateElement("PostalCode"))
				If Not String.IsNullOrEmpty(podmiot.Rows(0).Item("adr_Kod").ToString) Then
					element9.AppendChild(Xdoc.CreateTextNode(obetnij(podmiot.Rows(0).Item("adr_Kod").ToString, 9)))
				End If
				' The seller country is written as stored in adr_Panstwo; the buyer's is converted
				' through PodajKodPanstwaISO3166.
				seller.AppendChild(Xdoc.CreateElement("Country")).AppendChild(Xdoc.CreateTextNode(podmiot.Rows(0).Item("adr_Panstwo").ToString.Trim))
				' UtilizationRegisterNumber is written only when konf.VStr6 has text.
				If IsDBNull(konf.VStr6) = False AndAlso konf.VStr6.Trim.Length > 0 Then
					seller.AppendChild(Xdoc.CreateElement("UtilizationRegisterNumber")).AppendChild(Xdoc.CreateTextNode(konf.VStr6.Trim))
				End If
				'order
				elem4 = elem.AppendChild(Xdoc.CreateElement("Order"))
				If coko_dop3 = True Then
					elem4.AppendChild(Xdoc.CreateElement("BuyerOrderNumber")).AppendChild(Xdoc.CreateTextNode(""))
				Else
					elem4.AppendChild(Xdoc.CreateElement("BuyerOrderNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(doc_ZamNr, 35)))
				End If
				' Order dates before 2000 count as unset and are replaced by the issue date.
				If doc_ZamDt < New Date(2000, 1, 1) Then
					elem4.AppendChild(Xdoc.CreateElement("BuyerOrderDate")).AppendChild(Xdoc.CreateTextNode(DateConv(oDoc.DataWystawienia)))
				Else
					elem4.AppendChild(Xdoc.CreateElement("BuyerOrderDate")).AppendChild(Xdoc.CreateTextNode(DateConv(doc_ZamDt)))
				End If

				' Corrections reference the corrected invoice number and date, and the number goes
				' through NumerPelnyObciety again here.
				If wcotokorekta = True Then
					doc_KorygowanyNr = NumerPelnyObciety(doc_KorygowanyNr, odbiorca.NIP.ToString, oKh.NIP.ToString)
					elem5 = elem.AppendChild(Xdoc.CreateElement("Reference"))
					If ent1 = 3 Or ent1 = 4 Then
						elem5.AppendChild(Xdoc.CreateElement("InvoiceReferenceNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(NumerPelnyObciety(doc_KorygowanyNr.ToString.Replace(" ", ""), odbiorca.NIP.ToString, oKh.NIP.ToString), 35)))
					Else
						elem5.AppendChild(Xdoc.CreateElement("InvoiceReferenceNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(doc_KorygowanyNr, 35)))
					End If

					elem5.AppendChild(Xdoc.CreateElement("InvoiceReferenceDate")).AppendChild(Xdoc.CreateTextNode(DateConv(doc_KorygowanyDt)))

				End If
				'delivery
				elem5 = elem.AppendChild(Xdoc.CreateElement("Delivery"))
				elem5.AppendChild(Xdoc.CreateElement("DeliveryLocationNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(DocInfZK.ILNDeliveryPoint, 13)))
				' Delivery and despatch dates use the notice dates from DocInfZK unless they are
				' before 2010; in that case Dnav is used.
				elem5.AppendChild(Xdoc.CreateElement("DeliveryDate")).AppendChild(Xdoc.CreateTextNode(DateConv(If(DocInfZK.DataDostawyAwizo < New Date(2010, 1, 1), Dnav, DocInfZK.DataDostawyAwizo))))	'data dostawy
				elem5.AppendChild(Xdoc.CreateElement("DespatchNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(wnr_Wydania, 35)))
				elem5.AppendChild(Xdoc.CreateElement("DespatchDate")).AppendChild(Xdoc.CreateTextNode(DateConv(If(DocInfZK.DataAwizo < New Date(2010, 1, 1), Dnav, DocInfZK.DataAwizo))))
				elem5.AppendChild(Xdoc.CreateElement("Name")).AppendChild(Xdoc.CreateCDataSection(obetnij(PDf_nazw, 175)))		'nazwa miejsca dostawy
				elem5.AppendChild(Xdoc.CreateElement("StreetAndNumber")).AppendChild(Xdoc.CreateCDataSection(obetnij(PDf_ul, 35)))                      'ulica i numer dostawy
				elem5.AppendChild(Xdoc.CreateElement("CityName")).AppendChild(Xdoc.CreateCDataSection(obetnij(PDf_miejsc, 35)))                         'miasto dostawy
				element9 = elem5.AppendChild(Xdoc.CreateElement("PostalCode"))
				If Not String.IsNullOrEmpty(PDf_kod) Then
					element9.AppendChild(Xdoc.CreateTextNode(obetnij(PDf_kod, 9)))
				End If

				elem5.AppendChild(Xdoc.CreateElement("Country")).AppendChild(Xdoc.CreateTextNode(PDf_kraj))                         'PL, DE

				If wcotokorekta = True Then

					' The Returns block is written only when the grid has a return number and a
					' return date after 2000.
					If Not IsDBNull(DocInf.Cells("do_DokZwrotNr").Value) AndAlso Not String.IsNullOrEmpty(DocInf.Cells("do_DokZwrotNr").Value.ToString) Then
						If Not IsDBNull(DocInf.Cells("do_DokZwrotData").Value) AndAlso DocInf.Cells("do_DokZwrotData").Value > New Date(2000, 1, 1) Then
							elem5 = elem.AppendChild(Xdoc.CreateElement("Returns"))
							elem5.AppendChild(Xdoc.CreateElement("ReturnsNoticeNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(DocInf.Cells("do_DokZwrotNr").Value.ToString, 35)))
							elem5.AppendChild(Xdoc.CreateElement("ReturnsNoticeDate")).AppendChild(Xdoc.CreateTextNode(DateConv(DocInf.Cells("do_DokZwrotData").Value)))
						End If
					End If
				End If

			End If


		Catch ex As Exception
			blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
			If oKh.Identyfikator = odbiorca.Identyfikator Then
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
			Else
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
				If Not odbiorca Is Nothing Then
					odbiorca.Zamknij()
					Marshal.ReleaseComObject(odbiorca)
				End If
			End If

			fs_xml_edixml = False
			Exit Function
		End Try
		Try
			Dim Opi As String
			Dim DataZamowienia As Date

			Dim cena_msc As String


			' Corrections and ordinary invoices use two separate loops over oDoc.Pozycje with the
			' same line layout. The correction loop also writes Previous and Correction values for
			' each line.
			If wcotokorekta = True Then
				'korekcja----------------------------------------------------------------
				For Each oPozK In oDoc.Pozycje
					' pozycje_identyczne ends up False only when every compared before/after value
					' matches and both VAT ids and percentages are present. In that case the
					' line's reason becomes Nie skorygowano, unless coko_dop4 is set.
					pozycje_identyczne = True
					If oPozK.CenaNettoPoRabacie = oPozK.CenaNettoPoRabaciePoKorekcie _
					AndAlso oPozK.CenaNettoPrzedRabatem = oPozK.CenaNettoPrzedRabatemPoKorekcie _
					AndAlso oPozK.CenaBruttoPoRabacie = oPozK.CenaBruttoPoRabaciePoKorekcie _
					AndAlso oPozK.CenaBruttoPrzedRabatem = oPozK.CenaBruttoPrzedRabatemPoKorekcie _
					AndAlso oPozK.IloscJm = oPozK.IloscJmPoKorekcie _
					AndAlso oPozK.RabatProcent = oPozK.RabatProcentPoKorekcie _
					AndAlso oPozK.WartoscNettoPoRabacie = oPozK.WartoscNettoPoRabaciePoKorekcie _
					AndAlso oPozK.WartoscVatPoRabacie = oPozK.WartoscVatPoRabaciePoKorekcie _
					AndAlso oPozK.WartoscBruttoPoRabacie = oPozK.WartoscBruttoPoRabaciePoKorekcie _
					AndAlso IsDBNull(oPozK.VatId) = False AndAlso IsDBNull(oPozK.VatIdPoKorekcie) = False AndAlso oPozK.VatId = oPozK.VatIdPoKorekcie _
					AndAlso IsDBNull(oPozK.VatProcent) = False AndAlso IsDBNull(oPozK.VatProcentPoKorekcie) = False AndAlso oPozK.VatProcent = oPozK.VatProcentPoKorekcie Then
						pozycje_identyczne = False
					End If

					jm = ""
					If Demo And lp > 1 Then Exit For

					' Each correction line is added to TabelkaVatNaKorekty, which feeds the
					' summary unless the VAT-row rebuild after the loop succeeds.
					TabelkaVatNaKorekty.DodajKorPoz(oPozK)
					jm = ""
					' The previous line's product object is closed and released before the next
					' one is loaded, so at most one is held; the last is released after the loop.
					If Not oTw Is Nothing Then oTw.Zamknij() : Marshal.ReleaseComObject(oTw) : oTw = Nothing
					If oPozK.UslugaJednorazowa = False Then
						If IsDBNull(oPozK.TowarId) = False Then
							oTw = OSF.TwManager.WczytajTowar(oPozK.TowarId)
							' jm holds the product's primary barcode, written as EAN; it stays
							' empty for one-off services and for lines without a product.
							jm = obetnij(oTw.KodyKreskowe.Podstawowy, 14)
						Else
							oTw = Nothing
						End If
					Else
						oTw = Nothing
					End If

					elem = elem2.AppendChild(Xdoc.CreateElement("Line"))
					elem1 = elem.AppendChild(Xdoc.CreateElement("Line-Item"))
					elem1.AppendChild(Xdoc.CreateElement("LineNumber")).AppendChild(Xdoc.CreateTextNode(lp.ToString))

					cena_msc = ""
					kod = -1
					klucz_poz_idx = CInt(oPozK.Lp)
					' Mapping rows are matched by glg_iParam3 equal to the line's Lp, and only the
					' first such row with glg_KhId between 1 and 99998 is used. It supplies kod,
					' and for variants 3 and 4 also the unit from glg_sParam1. Without a unit,
					' sgt2ecod_jm converts the line unit and writes it back into the row, where
					' the logging step reads it.
					For Each row As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
						If row.Item("glg_iParam3") = klucz_poz_idx Then
							If Not IsDBNull(row.Item("glg_KhId")) AndAlso row.Item("glg_KhId") > 0 AndAlso row.Item("glg_KhId") < 99999 Then
								kod = CInt(row.Item("glg_KhId"))
								If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
									If Not IsDBNull(row.Item("glg_sParam1")) AndAlso (Not String.IsNullOrEmpty(row.Item("glg_sParam1").ToString.Trim)) Then
										cena_msc = row.Item("glg_sParam1").ToString.Trim
									End If
								End If
								If String.IsNullOrEmpty(cena_msc) Then
									cena_msc = sgt2ecod_jm(oPozK.Jm, ent1)
									row.Item("glg_sParam1") = cena_msc
								End If
								Exit For
							End If
						End If
					Next
					' Lines with no usable mapping row still get a converted unit.
					If String.IsNullOrEmpty(cena_msc.Trim) Then
						cena_msc = sgt2ecod_jm(oPozK.Jm, ent1)
					End If

					If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
						If kod > 0 Then
							elem1.AppendChild(Xdoc.CreateElement("OrderLineNumber")).AppendChild(Xdoc.CreateTextNode(kod.ToString("00000")))
						Else
							elem1.AppendChild(Xdoc.CreateElement("OrderLineNumber")).AppendChild(Xdoc.CreateTextNode(lp.ToString("00000")))
						End If
					End If

					elem1.AppendChild(Xdoc.CreateElement("EAN")).AppendChild(Xdoc.CreateTextNode(jm))
					element9 = elem1.AppendChild(Xdoc.CreateElement("BuyerItemCode"))
					' BuyerItemCode stays an empty element when the line has no product or
					' get_bic_towar returns nothing.
					If IsDBNull(oPozK.TowarId) OrElse oPozK.UslugaJednorazowa = True Then
						PT4 = ""
					Else

						PT4 = get_bic_towar(oTw, oKh)
					End If
					If Not String.IsNullOrEmpty(PT4) Then
						element9.AppendChild(Xdoc.CreateTextNode(PT4))
					End If
					' One-off lines use the literal JEDNORAZOWY as supplier code.
					If IsDBNull(oPozK.TowarId) OrElse oPozK.UslugaJednorazowa = True Then
						PT4 = "JEDNORAZOWY"
					Else
						PT4 = PodajSymbolSubiektaTowaruDoECOD(oPozK.TowarId, oKh, odbiorca)
					End If
					elem1.AppendChild(Xdoc.CreateElement("SupplierItemCode")).AppendChild(Xdoc.CreateTextNode(obetnij(PT4, 26)))


					' The description is the service name for one-off services, the line's Opis
					' for products CzyTowarJednorazowy reports, and the product name otherwise.
					If oPozK.UslugaJednorazowa = True Then
						PT4 = oPozK.UslJednNazwa
					ElseIf CzyTowarJednorazowy(oPozK.TowarId) Then
						PT4 = oPozK.Opis
					Else
						PT4 = oPozK.TowarNazwa
					End If
					elem1.AppendChild(Xdoc.CreateElement("ItemDescription")).AppendChild(Xdoc.CreateCDataSection(obetnij(PT4, 70)))
					elem1.AppendChild(Xdoc.CreateElement("ItemType")).AppendChild(Xdoc.CreateTextNode("CU"))           'CU - kod towaru J - kod uslugi

					l1 = CDec(oPozK.IloscJmPoKorekcie)
					Wart_dok_korekty = Wart_dok_korekty + l1

					' Quantities use three decimals, and a comma decimal separator is replaced by
					' a dot, so 2.5 gives 2.500 whatever the culture.
					elem1.AppendChild(Xdoc.CreateElement("InvoiceQuantity")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.000").Replace(",", ".")))       'ilosc
					elem1.AppendChild(Xdoc.CreateElement("UnitOfMeasure")).AppendChild(Xdoc.CreateTextNode(cena_msc))
					' With konf2.VInt2 set, the pack size comes from TwIloscDetalZbiorcza. When
					' that is empty, or the option is off, 1 is written for the buyer NIP compared
					' here and for variants 3 and 4. Those two variants also get
					' PackItemUnitOfMeasure equal to the line unit.
					If konf2.VInt2 <> 0 Then
						If IsDBNull(oPozK.TowarId) OrElse oPozK.UslugaJednorazowa = True Then
							PT4 = ""
						Else
							PT4 = TwIloscDetalZbiorcza(oPozK.TowarId)
						End If
						If Not String.IsNullOrEmpty(PT4) Then
							elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitPacksize")).AppendChild(Xdoc.CreateTextNode(PT4))
						Else
							If obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Or ent1 = 3 Or ent1 = 4 Then
								elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitPacksize")).AppendChild(Xdoc.CreateTextNode("1"))
							End If
							If ent1 = 3 Or ent1 = 4 Then
								elem1.AppendChild(Xdoc.CreateElement("PackItemUnitOfMeasure")).AppendChild(Xdoc.CreateTextNode(cena_msc))
							End If
						End If

					Else
						If obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Or ent1 = 3 Or ent1 = 4 Then
							elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitPacksize")).AppendChild(Xdoc.CreateTextNode("1"))
						End If
						If ent1 = 3 Or ent1 = 4 Then
							elem1.AppendChild(Xdoc.CreateElement("PackItemUnitOfMeasure")).AppendChild(Xdoc.CreateTextNode(cena_msc))
						End If
					End If

					' With konf2.VInt1 set, the product's pack unit is converted by sgt2ecod_jm
					' and added as PackItemUnitOfMeasure.
					If konf2.VInt1 <> 0 Then
						If IsDBNull(oPozK.TowarId) OrElse oPozK.UslugaJednorazowa = True Then
							PT4 = ""
						Else
							PT4 = TwJednMiaryDetalZbiorcza(oPozK.TowarId)
						End If
						If Not String.IsNullOrEmpty(PT4) Then
							elem1.AppendChild(Xdoc.CreateElement("PackItemUnitOfMeasure")).AppendChild(Xdoc.CreateTextNode(sgt2ecod_jm(PT4, ent1)))
						End If
					End If
					l1 = oPozK.CenaNettoPoRabaciePoKorekcie
					elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitNetPrice")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))

					l1 = oPozK.VatProcentPoKorekcie
					elem1.AppendChild(Xdoc.CreateElement("TaxRate")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					If Not IsDBNull(oPozK.VatIdPoKorekcie) Then
						' The tax category is E when the VAT table row found by id has symbol zw,
						' S otherwise, and E when the line has no VAT id; vat.Rows.Find needs the
						' id to be the table's primary key.
						elem1.AppendChild(Xdoc.CreateElement("TaxCategoryCode")).AppendChild(Xdoc.CreateTextNode(IIf(vat.Rows.Find(oPozK.VatIdPoKorekcie)("Vat_Symbol") = "zw", "E", "S")))
					Else
						elem1.AppendChild(Xdoc.CreateElement("TaxCategoryCode")).AppendChild(Xdoc.CreateTextNode("E"))
					End If
					' TaxReference is written only when a PKWiU/CN code exists. One-off services
					' use their own code and the field description from PodajPWKiUCnWaga(-1). With
					' coko_dop2, 10.71 11 becomes 10-71-11.
					If oPozK.UslugaJednorazowa = True Then
						If Not String.IsNullOrEmpty(oPozK.UslJednPKWiU) Then
							element6 = elem1.AppendChild(Xdoc.CreateElement("TaxReference"))
							element6.AppendChild(Xdoc.CreateElement("ReferenceType")).AppendChild(Xdoc.CreateTextNode(PodajPWKiUCnWaga(-1).OpisPola))
							element6.AppendChild(Xdoc.CreateElement("ReferenceNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(If(coko_dop2 = True, oPozK.UslJednPKWiU.ToString.Replace(".", "-").Replace(" ", "-"), oPozK.UslJednPKWiU.ToString), 35)))
						End If
					Else
						If Not (String.IsNullOrEmpty(PodajPWKiUCnWaga(oPozK.TowarId).KodPKWiUCN.Trim)) Then
							element6 = elem1.AppendChild(Xdoc.CreateElement("TaxReference"))
							element6.AppendChild(Xdoc.CreateElement("ReferenceType")).AppendChild(Xdoc.CreateTextNode(PodajPWKiUCnWaga(oPozK.TowarId).OpisPola))
							element6.AppendChild(Xdoc.CreateElement("ReferenceNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(If(coko_dop2 = True, PodajPWKiUCnWaga(oPozK.TowarId).KodPKWiUCN.Trim.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(oPozK.TowarId).KodPKWiUCN.Trim), 35)))
						End If
					End If

					l1 = oPozK.WartoscVatPoRabaciePoKorekcie
					elem1.AppendChild(Xdoc.CreateElement("TaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = oPozK.WartoscNettoPoRabaciePoKorekcie
					elem1.AppendChild(Xdoc.CreateElement("NetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie
					' Previous values are the line as it was before correction.
					l1 = oPozK.IloscJm
					elem1.AppendChild(Xdoc.CreateElement("PreviousInvoiceQuantity")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.000").Replace(",", ".")))
					l1 = oPozK.CenaNettoPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("PreviousInvoiceUnitNetPrice")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = oPozK.VatProcent
					elem1.AppendChild(Xdoc.CreateElement("PreviousTaxRate")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					If Not IsDBNull(oPozK.VatId) Then
						elem1.AppendChild(Xdoc.CreateElement("PreviousTaxCategoryCode")).AppendChild(Xdoc.CreateTextNode(IIf(vat.Rows.Find(oPozK.VatId)("Vat_Symbol") = "zw", "E", "S")))
					Else
						elem1.AppendChild(Xdoc.CreateElement("PreviousTaxCategoryCode")).AppendChild(Xdoc.CreateTextNode("E"))
					End If
					l1 = oPozK.WartoscVatPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("PreviousTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie
					l1 = oPozK.WartoscNettoPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("PreviousNetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie
					' Correction values are after minus before: quantity 10 corrected to 8 gives
					' -2.00, with two decimals here instead of three.
					l1 = oPozK.IloscJmPoKorekcie - oPozK.IloscJm
					elem1.AppendChild(Xdoc.CreateElement("CorrectionInvoiceQuantity")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = oPozK.CenaNettoPoRabaciePoKorekcie - oPozK.CenaNettoPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("CorrectionInvoiceUnitNetPrice")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = oPozK.WartoscVatPoRabaciePoKorekcie - oPozK.WartoscVatPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("CorrectionTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie
					l1 = oPozK.WartoscNettoPoRabaciePoKorekcie - oPozK.WartoscNettoPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("CorrectionNetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie

					' Without coko_dop4, the per-line reason is taken from one of two sources.
					' With coko_dop5 it is the text for the line's correction reason id; otherwise
					' it is the grid's do_PowodZwrotu. Unchanged lines override either with Nie
					' skorygowano, and an empty result writes no element.
					If coko_dop4 = False Then
						PrzyczynaKorekty = ""
						If coko_dop5 = True Then
							If Not IsDBNull(oPozK.PrzyczynaKorektyId) AndAlso oPozK.PrzyczynaKorektyId > 0 Then
								PrzyczynaKorekty = PodajPrzyczyneKorekty(oPozK.PrzyczynaKorektyId)
							End If
						Else
							If Not IsDBNull(DocInf.Cells("do_PowodZwrotu").Value) AndAlso Not String.IsNullOrEmpty(DocInf.Cells("do_PowodZwrotu").Value.ToString) Then
								PrzyczynaKorekty = DocInf.Cells("do_PowodZwrotu").Value.ToString.Trim
							End If
						End If
						If pozycje_identyczne = False Then PrzyczynaKorekty = "Nie skorygowano"
						If Not String.IsNullOrEmpty(PrzyczynaKorekty.Trim) Then
							elem1.AppendChild(Xdoc.CreateElement("CorrectionReason")).AppendChild(Xdoc.CreateTextNode(obetnij(PrzyczynaKorekty.Trim, 350)))
						End If
					End If
					' In corrections, a per-line Line-Order follows Line-Item in the same Line. It
					' is written only for lines with Opis when per-line order numbers are on.
					If tylko_kopi_zam_bez_oryg AndAlso (Not IsDBNull(oPozK.Opis)) AndAlso oPozK.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(oPozK.Opis) Then
						elem4 = elem.AppendChild(Xdoc.CreateElement("Line-Order"))
						Opi = oPozK.Opis
						DataZamowienia = ZnajdzZKNrOryg(Opi, oDoc.DataWystawienia).DokDataWyst
						elem4.AppendChild(Xdoc.CreateElement("BuyerOrderNumber")).AppendChild(Xdoc.CreateTextNode(If(coko_dop3 = True, "", obetnij(Opi, 35))))
						' The order date is that order's, looked up by its number, and is left
						' empty when it is before 2000.
						elem4.AppendChild(Xdoc.CreateElement("BuyerOrderDate")).AppendChild(Xdoc.CreateTextNode(If(DataZamowienia < New Date(2000, 1, 1), "", DateConv(DataZamowienia))))

					End If
					' lp is incremented only after a line is complete, so TotalLines can be
					' computed as lp - 1.
					lp += 1

				Next

			Else
				' Ordinary invoice lines follow the correction layout without Previous or
				' Correction values and without a correction reason.
				For Each oPoz In oDoc.Pozycje
					jm = ""
					If Demo And lp > 1 Then Exit For

					If Not oTw Is Nothing Then oTw.Zamknij() : Marshal.ReleaseComObject(oTw) : oTw = Nothing
					If oPoz.UslugaJednorazowa = False AndAlso Not IsDBNull(oPoz.TowarId) Then
						oTw = OSF.TwManager.WczytajTowar(oPoz.TowarId)
						jm = obetnij(oTw.KodyKreskowe.Podstawowy, 14)
					Else
						oTw = Nothing
					End If

					elem = elem2.AppendChild(Xdoc.CreateElement("Line"))
					elem1 = elem.AppendChild(Xdoc.CreateElement("Line-Item"))
					elem1.AppendChild(Xdoc.CreateElement("LineNumber")).AppendChild(Xdoc.CreateTextNode(lp.ToString))
					cena_msc = ""
					kod = -1
					klucz_poz_idx = CInt(oPoz.Lp)
					For Each row As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
						If row.Item("glg_iParam3") = klucz_poz_idx Then
							If Not IsDBNull(row.Item("glg_KhId")) AndAlso row.Item("glg_KhId") > 0 AndAlso row.Item("glg_KhId") < 99999 Then
								kod = CInt(row.Item("glg_KhId"))
								If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
									If Not IsDBNull(row.Item("glg_sParam1")) AndAlso (Not String.IsNullOrEmpty(row.Item("glg_sParam1").ToString.Trim)) Then
										cena_msc = row.Item("glg_sParam1").ToString.Trim
									End If
								End If
								If String.IsNullOrEmpty(cena_msc.Trim) Then
									cena_msc = sgt2ecod_jm(oPoz.Jm, ent1)
									row.Item("glg_sParam1") = cena_msc
								End If
								Exit For
							End If
						End If
					Next
					If String.IsNullOrEmpty(cena_msc.Trim) Then
						cena_msc = sgt2ecod_jm(oPoz.Jm, ent1)
					End If

					If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Then
						If kod > 0 Then
							elem1.AppendChild(Xdoc.CreateElement("OrderLineNumber")).AppendChild(Xdoc.CreateTextNode(kod.ToString("00000")))
						Else
							elem1.AppendChild(Xdoc.CreateElement("OrderLineNumber")).AppendChild(Xdoc.CreateTextNode(lp.ToString("00000")))
						End If
					End If
					elem1.AppendChild(Xdoc.CreateElement("EAN")).AppendChild(Xdoc.CreateTextNode(jm))
					element9 = elem1.AppendChild(Xdoc.CreateElement("BuyerItemCode"))
					If IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa = True Then
						PT4 = ""
					Else

						PT4 = get_bic_towar(oTw, oKh)
					End If
					If Not String.IsNullOrEmpty(PT4) Then
						element9.AppendChild(Xdoc.CreateTextNode(PT4))
					End If
					If IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa = True Then
						PT4 = "JEDNORAZOWY"
					Else
						PT4 = PodajSymbolSubiektaTowaruDoECOD(oPoz.TowarId, oKh, odbiorca)
					End If
					elem1.AppendChild(Xdoc.CreateElement("SupplierItemCode")).AppendChild(Xdoc.CreateTextNode(obetnij(PT4, 26)))

					If oPoz.UslugaJednorazowa = True Then
						PT4 = oPoz.UslJednNazwa
					ElseIf CzyTowarJednorazowy(oPoz.TowarId) Then
						PT4 = oPoz.Opis
					Else
						PT4 = oPoz.TowarNazwa
					End If
					elem1.AppendChild(Xdoc.CreateElement("ItemDescription")).AppendChild(Xdoc.CreateCDataSection(obetnij(PT4, 70)))
					elem1.AppendChild(Xdoc.CreateElement("ItemType")).AppendChild(Xdoc.CreateTextNode("CU"))           'CU - kod towaru J - kod uslugi
					l1 = CDec(oPoz.IloscJm)
					Wart_dok_korekty = Wart_dok_korekty + l1
					elem1.AppendChild(Xdoc.CreateElement("InvoiceQuantity")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.000").Replace(",", ".")))       'ilosc
					elem1.AppendChild(Xdoc.CreateElement("UnitOfMeasure")).AppendChild(Xdoc.CreateTextNode(cena_msc))
					If konf2.VInt2 <> 0 Then
						If IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa = True Then
							PT4 = ""
						Else
							PT4 = TwIloscDetalZbiorcza(oPoz.TowarId)
						End If
						If Not String.IsNullOrEmpty(PT4) Then
							elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitPacksize")).AppendChild(Xdoc.CreateTextNode(PT4))
						Else
							If obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Or ent1 = 3 Or ent1 = 4 Then
								elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitPacksize")).AppendChild(Xdoc.CreateTextNode("1"))
							End If

						End If
					Else
						If obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Or ent1 = 3 Or ent1 = 4 Then
							elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitPacksize")).AppendChild(Xdoc.CreateTextNode("1"))
						End If
					End If
					If konf2.VInt1 <> 0 Then
						If IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa = True Then
							PT4 = ""
						Else
							PT4 = TwJednMiaryDetalZbiorcza(oPoz.TowarId)
						End If
						If Not String.IsNullOrEmpty(PT4) Then
							elem1.AppendChild(Xdoc.CreateElement("PackItemUnitOfMeasure")).AppendChild(Xdoc.CreateTextNode(sgt2ecod_jm(PT4, ent1)))
						End If
					End If
					l1 = oPoz.CenaNettoPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("InvoiceUnitNetPrice")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = CDec(oPoz.VatProcent)
					elem1.AppendChild(Xdoc.CreateElement("TaxRate")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					If Not IsDBNull(oPoz.VatId) Then
						elem1.AppendChild(Xdoc.CreateElement("TaxCategoryCode")).AppendChild(Xdoc.CreateTextNode(IIf(vat.Rows.Find(oPoz.VatId)("Vat_Symbol") = "zw", "E", "S")))
					Else
						elem1.AppendChild(Xdoc.CreateElement("TaxCategoryCode")).AppendChild(Xdoc.CreateTextNode("E"))
					End If
					If oPoz.UslugaJednorazowa = True Then
						If Not String.IsNullOrEmpty(oPoz.UslJednPKWiU) Then
							element6 = elem1.AppendChild(Xdoc.CreateElement("TaxReference"))
							element6.AppendChild(Xdoc.CreateElement("ReferenceType")).AppendChild(Xdoc.CreateTextNode(PodajPWKiUCnWaga(-1).OpisPola))
							element6.AppendChild(Xdoc.CreateElement("ReferenceNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(If(coko_dop2 = True, oPoz.UslJednPKWiU.ToString.Replace(".", "-").Replace(" ", "-"), oPoz.UslJednPKWiU), 35)))
						End If
					Else
						If Not (String.IsNullOrEmpty(PodajPWKiUCnWaga(oPoz.TowarId).KodPKWiUCN.Trim)) Then
							element6 = elem1.AppendChild(Xdoc.CreateElement("TaxReference"))
							element6.AppendChild(Xdoc.CreateElement("ReferenceType")).AppendChild(Xdoc.CreateTextNode(PodajPWKiUCnWaga(oPoz.TowarId).OpisPola))
							element6.AppendChild(Xdoc.CreateElement("ReferenceNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(If(coko_dop2 = True, PodajPWKiUCnWaga(oPoz.TowarId).KodPKWiUCN.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(oPoz.TowarId).KodPKWiUCN.Trim), 35)))
						End If
					End If

					l1 = oPoz.WartoscVatPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("TaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = oPoz.WartoscNettoPoRabacie
					elem1.AppendChild(Xdoc.CreateElement("NetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie
					' Variant 0 always gets Line-Order and Line-Delivery for every line. The order
					' comes from Opis when per-line order numbers apply, otherwise from the
					' document's order number and date. Delivery carries the recipient ILN from
					' podaj_iln_kh, Dnav and the despatch number. Other variants add Line-Order
					' only for lines with Opis.
					If ent1 = 0 Then
						elem4 = elem.AppendChild(Xdoc.CreateElement("Line-Order"))
						elem5 = elem.AppendChild(Xdoc.CreateElement("Line-Delivery"))
						If tylko_kopi_zam_bez_oryg AndAlso (Not IsDBNull(oPoz.Opis)) AndAlso oPoz.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(oPoz.Opis) Then
							Opi = oPoz.Opis
							DataZamowienia = ZnajdzZKNrOryg(Opi, oDoc.DataWystawienia).DokDataWyst
							elem4.AppendChild(Xdoc.CreateElement("BuyerOrderNumber")).AppendChild(Xdoc.CreateTextNode(If(coko_dop3 = True, "", obetnij(Opi, 35))))
							elem4.AppendChild(Xdoc.CreateElement("BuyerOrderDate")).AppendChild(Xdoc.CreateTextNode(If(DataZamowienia < New Date(2000, 1, 1), "", DateConv(DataZamowienia))))
						Else
							elem4.AppendChild(Xdoc.CreateElement("BuyerOrderNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(doc_ZamNr, 35)))
							elem4.AppendChild(Xdoc.CreateElement("BuyerOrderDate")).AppendChild(Xdoc.CreateTextNode(DateConv(doc_ZamDt)))
						End If

						' OrderLineNumber here is the plain running number, without the five-digit
						' padding of variants 3 and 4.
						elem4.AppendChild(Xdoc.CreateElement("OrderLineNumber")).AppendChild(Xdoc.CreateTextNode(lp.ToString))

						elem5.AppendChild(Xdoc.CreateElement("DeliveryLocationNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(podaj_iln_kh(1, odbiorca), 13)))
						elem5.AppendChild(Xdoc.CreateElement("DeliveryDate")).AppendChild(Xdoc.CreateTextNode(DateConv(Dnav)))
						elem5.AppendChild(Xdoc.CreateElement("DespatchNumber")).AppendChild(Xdoc.CreateTextNode(obetnij(wnr_Wydania, 35)))

					Else
						If tylko_kopi_zam_bez_oryg AndAlso (Not IsDBNull(oPoz.Opis)) AndAlso oPoz.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(oPoz.Opis) Then
							elem4 = elem.AppendChild(Xdoc.CreateElement("Line-Order"))
							Opi = oPoz.Opis
							DataZamowienia = ZnajdzZKNrOryg(Opi, oDoc.DataWystawienia).DokDataWyst
							elem4.AppendChild(Xdoc.CreateElement("BuyerOrderNumber")).AppendChild(Xdoc.CreateTextNode(If(coko_dop3 = True, "", obetnij(Opi, 35))))
							elem4.AppendChild(Xdoc.CreateElement("BuyerOrderDate")).AppendChild(Xdoc.CreateTextNode(If(DataZamowienia < New Date(2000, 1, 1), "", DateConv(DataZamowienia))))
						End If
					End If
					lp = lp + 1

				Next
			End If

			' Releases the product object of the last line.
			If Not oTw Is Nothing Then
				oTw.Zamknij()
				Marshal.ReleaseComObject(oTw)
			End If
		Catch ex As Exception
			blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
			' On error, the current product object is released along with the parties.
			If Not oTw Is Nothing Then
				oTw.Zamknij()
				Marshal.ReleaseComObject(oTw)
			End If
			If oKh.Identyfikator = odbiorca.Identyfikator Then
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
			Else
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
				If Not odbiorca Is Nothing Then
					odbiorca.Zamknij()
					Marshal.ReleaseComObject(odbiorca)
				End If
			End If

			fs_xml_edixml = False
			Exit Function
		End Try

		'-----------sumy ----------
		Try
			' TotalLines is lp - 1, the number of lines written; in demo mode it is at most 1.
			elem3.AppendChild(Xdoc.CreateElement("TotalLines")).AppendChild(Xdoc.CreateTextNode((lp - 1).ToString))
			If wcotokorekta = True Then
				' When the document's VAT row count is a multiple of three, the rows are read as
				' consecutive triples from index 1 and passed to DodajKorektaTabelkaVat. With 6
				' rows, for example, the triples are 1-3 and 4-6. The rebuilt table replaces the
				' per-line one only if no triple reports an error or throws. With zero rows the
				' loop does not run, and the empty table replaces it.
				If oDoc.PozycjeVat.Liczba Mod 3 = 0 Then
					Dim idx_vat As Integer
					idx_vat = 1
					Dim TabelkaVatTymcz As New tabelka_Vat
					Dim Wystapil_blad As Boolean = False
					Try
						While idx_vat < oDoc.PozycjeVat.Liczba
							Wystapil_blad = TabelkaVatTymcz.DodajKorektaTabelkaVat(oDoc.PozycjeVat.Item(idx_vat), oDoc.PozycjeVat.Item(idx_vat + 1), oDoc.PozycjeVat.Item(idx_vat + 2))
							If Wystapil_blad = True Then Exit While
							idx_vat = idx_vat + 3
						End While
					Catch ex As Exception
						Wystapil_blad = True
					End Try
					If Wystapil_blad = False Then
						TabelkaVatNaKorekty = TabelkaVatTymcz
					End If

				End If
				' Current totals are the after-correction sums, Previous totals the
				' before-correction sums, and Correction totals their difference: net 100.00
				' before and 80.00 after gives -20.00. Net is written both as amount and as
				' taxable basis.
				l1 = TabelkaVatNaKorekty.SumaNettoPoKorekcie
				elem3.AppendChild(Xdoc.CreateElement("TotalNetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       '123.45
				elem3.AppendChild(Xdoc.CreateElement("TotalTaxableBasis")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				l1 = TabelkaVatNaKorekty.SumaVatPoKorekcie
				elem3.AppendChild(Xdoc.CreateElement("TotalTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       'wart w walucie
				l1 = TabelkaVatNaKorekty.SumaBruttoPoKorekcie
				elem3.AppendChild(Xdoc.CreateElement("TotalGrossAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       'wart w walucie

				l1 = TabelkaVatNaKorekty.SumaNetto
				elem3.AppendChild(Xdoc.CreateElement("PreviousTotalNetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				elem3.AppendChild(Xdoc.CreateElement("PreviousTotalTaxableBasis")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				l1 = TabelkaVatNaKorekty.SumaVat
				elem3.AppendChild(Xdoc.CreateElement("PreviousTotalTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				l1 = TabelkaVatNaKorekty.SumaBrutto
				elem3.AppendChild(Xdoc.CreateElement("PreviousTotalGrossAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))

				l1 = TabelkaVatNaKorekty.SumaNettoPoKorekcie - TabelkaVatNaKorekty.SumaNetto
				elem3.AppendChild(Xdoc.CreateElement("CorrectionTotalNetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       '123.45
				elem3.AppendChild(Xdoc.CreateElement("CorrectionTotalTaxableBasis")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				l1 = TabelkaVatNaKorekty.SumaVatPoKorekcie - TabelkaVatNaKorekty.SumaVat
				elem3.AppendChild(Xdoc.CreateElement("CorrectionTotalTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       'wart w walucie
				l1 = TabelkaVatNaKorekty.SumaBruttoPoKorekcie - TabelkaVatNaKorekty.SumaBrutto
				elem3.AppendChild(Xdoc.CreateElement("CorrectionTotalGrossAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))

				element9 = elem3.AppendChild(Xdoc.CreateElement("Tax-Summary"))
				' Writes one Tax-Summary-Line per entry in the correction table; the current and
				' previous rate and category both come from the entry's single rate and symbol.
				For Each elk1 As tabelka_Vat.Korekta_Vat In TabelkaVatNaKorekty.Tabelka
					element8 = element9.AppendChild(Xdoc.CreateElement("Tax-Summary-Line"))
					l1 = elk1.vat_stawka
					element8.AppendChild(Xdoc.CreateElement("TaxRate")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					' The symbol is compared case-insensitively here, so ZW or zw gives E; the
					' document VAT rows below compare with lowercase zw only.
					element8.AppendChild(Xdoc.CreateElement("TaxCategoryCode")).AppendChild(Xdoc.CreateTextNode(IIf(elk1.vat_symbol.ToUpper = "ZW", "E", "S")))

					l1 = elk1.vat_vat_pokorekcie
					element8.AppendChild(Xdoc.CreateElement("TaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = elk1.vat_netto_pokorekcie
					element8.AppendChild(Xdoc.CreateElement("TaxableAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))

					l1 = elk1.vat_stawka
					element8.AppendChild(Xdoc.CreateElement("PreviousTaxRate")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					element8.AppendChild(Xdoc.CreateElement("PreviousTaxCategoryCode")).AppendChild(Xdoc.CreateTextNode(IIf(elk1.vat_symbol.ToUpper = "ZW", "E", "S")))

					l1 = elk1.vat_vat
					element8.AppendChild(Xdoc.CreateElement("PreviousTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))         'wart w walucie
					l1 = elk1.vat_netto
					element8.AppendChild(Xdoc.CreateElement("PreviousTaxableAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))

					l1 = elk1.vat_vat_pokorekcie - elk1.vat_vat
					element8.AppendChild(Xdoc.CreateElement("CorrectionTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))

					l1 = elk1.vat_netto_pokorekcie - elk1.vat_netto
					element8.AppendChild(Xdoc.CreateElement("CorrectionTaxableAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				Next
			Else
				' Invoice totals come straight from the document; TotalTaxableBasis, TaxableBasis
				' and GrossAmount are written only when ent1 is above 0.
				l1 = oDoc.WartoscNetto
				elem3.AppendChild(Xdoc.CreateElement("TotalNetAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       '123.45
				If ent1 > 0 Then
					elem3.AppendChild(Xdoc.CreateElement("TotalTaxableBasis")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
				End If
				l1 = oDoc.WartoscVat
				elem3.AppendChild(Xdoc.CreateElement("TotalTaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       'wart w walucie
				l1 = oDoc.WartoscBrutto
				elem3.AppendChild(Xdoc.CreateElement("TotalGrossAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))       'wart w walucie
				element9 = elem3.AppendChild(Xdoc.CreateElement("Tax-Summary"))
				For Each oVat In oDoc.PozycjeVat
					element8 = element9.AppendChild(Xdoc.CreateElement("Tax-Summary-Line"))
					l1 = oVat.VatProcent
					element8.AppendChild(Xdoc.CreateElement("TaxRate")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					element8.AppendChild(Xdoc.CreateElement("TaxCategoryCode")).AppendChild(Xdoc.CreateTextNode(IIf(oVat.VatSymbol = "zw", "E", "S")))

					l1 = oVat.WartoscVat
					element8.AppendChild(Xdoc.CreateElement("TaxAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					l1 = oVat.WartoscNetto
					If ent1 > 0 Then
						element8.AppendChild(Xdoc.CreateElement("TaxableBasis")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					End If
					element8.AppendChild(Xdoc.CreateElement("TaxableAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					If ent1 > 0 Then
						l1 = oVat.WartoscBrutto
						element8.AppendChild(Xdoc.CreateElement("GrossAmount")).AppendChild(Xdoc.CreateTextNode(l1.ToString("#0.00").Replace(",", ".")))
					End If         'wart w walucie
				Next
			End If
		Catch ex As Exception
			blad("Błąd tworzenia zawartości podsumowania XML", ex, Nothing, Nothing)
			If oKh.Identyfikator = odbiorca.Identyfikator Then
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
			Else
				If Not oKh Is Nothing Then
					oKh.Zamknij()
					Marshal.ReleaseComObject(oKh)
				End If
				If Not odbiorca Is Nothing Then
					odbiorca.Zamknij()
					Marshal.ReleaseComObject(odbiorca)
				End If
			End If

			fs_xml_edixml = False
			Exit Function
		End Try

		'-------------------------------------------------------------
		Try
			' With konf.VBool7 set and a buyer symbol present, files go into a subfolder named
			' after the symbol, created if missing; if that fails, the root folder is used and
			' saving continues.
			If konf.VBool7 Then
				If Not String.IsNullOrEmpty(wnr) Then
					exp_path = Path.Combine(export_xml_FS, wnr)
					If Not Directory.Exists(exp_path) Then
						Directory.CreateDirectory(exp_path)
					End If
				End If

			End If
		Catch ex As Exception
			blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " & wnr + Wspolne_RALSAZA.NewLine(1) + "Zapis zostanie dokonany w katalogu głównym", ex, Nothing, Nothing)
			exp_path = export_xml_FS
		End Try

		Try
			' The file name is KFS or FS, the issue date from DateConv, an underscore, then the
			' document number with backslash, slash, question mark, space and colon changed to
			' underscores. A number FS 12/A, for example, gives FS_12_A.
			ns2 = Path.Combine(exp_path, (IIf(wcotokorekta, "KFS ", "FS ") & DateConv(oDoc.DataWystawienia) & "_" & ns.ToString.Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_")))
			' An existing file is never overwritten: _nowy is appended until the name is free,
			' giving name, name_nowy, name_nowy_nowy and so on.
			While File.Exists(ns2 & ".xml")
				ns2 = ns2 & "_nowy"
			End While
			Xdoc.Save(ns2 & ".xml")
			' The export flag is set only after Save returns, since a throwing Save skips this
			' call.
			UstawFlageKategorieEksport(Myconn.SqlConn, korekta_Zam_trans_Id, -1, 1, Date.MinValue, Nothing)
		Catch ex As Exception
			blad("Błąd zapisu pliku XML", ex, Nothing, Nothing)
			XML_FS_Zap_ = False
		End Try
		Try
			' Logging runs only after a successful save and only for document types 2 and 6; its
			' errors are reported but do not change the result.
			If XML_FS_Zap_ AndAlso Not oDoc Is Nothing AndAlso Not IsDBNull(oDoc.Identyfikator) AndAlso Not (oDoc.Identyfikator Is Nothing) Then
				If oDoc.Typ = 2 OrElse oDoc.Typ = 6 Then
					Dim id_log As Integer
					Dim il As String
					Dim pNr As String
					Dim pData As Date = oDoc.DataWystawienia
					' SpakujILN packs the ILN values into one string, which is stored with the log
					' entry.
					il = SpakujILN(DocInfZK.ILNBuyer, DocInfZK.ILNBuyerHQ, DocInfZK.ILNDeliveryPoint, DocInfZK.ILNInvoicee, DocInfZK.ILNInvoiceeNIP)

					' The header entry is logged with type 100 plus the document type, giving 102
					' or 106. Its id becomes the parent of the line entries, which only type 2
					' documents get.
					id_log = LogZKFS.DodajZapisLog(oDoc.Typ + 100, CInt(oDoc.Identyfikator), 0, 0, il, DocInfZK.IdZamLog, -1, -1, doc_ZamNr, wnr_Wydania, "", pData, Nothing)
					If id_log > 0 Then
						If oDoc.Typ = 2 Then
							For Each oPoz In oDoc.Pozycje
								klucz_poz_idx = CInt(oPoz.Lp)
								kod = -1
								Dim pNazw As String
								' Defaults come from the line: name, product id (-1 for one-off or
								' productless lines) and unit. A mapping row matched by
								' glg_iParam3 overrides them and supplies kod and the quantity
								' from glg_Status, which stays -1 without a row.
								pNazw = If(oPoz.UslugaJednorazowa = True Or IsDBNull(oPoz.TowarId), oPoz.UslJednNazwa, oPoz.TowarNazwa)
								Dim pID As Integer
								pID = If(oPoz.UslugaJednorazowa = True Or IsDBNull(oPoz.TowarId), -1, oPoz.TowarId)
								pNr = oPoz.Jm
								Dim pIlosc As Decimal = -1
								For Each row As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
									If row.Item("glg_iParam3") = klucz_poz_idx Then
										If Not IsDBNull(row.Item("glg_KhId")) Then
											kod = CInt(row.Item("glg_KhId"))
										End If
										If Not IsDBNull(row.Item("glg_sParam1")) AndAlso (Not String.IsNullOrEmpty(row.Item("glg_sParam1").ToString.Trim)) Then
											pNr = row.Item("glg_sParam1").ToString.Trim
										End If
										If Not IsDBNull(row.Item("glg_Info")) AndAlso (Not String.IsNullOrEmpty(row.Item("glg_Info").ToString.Trim)) Then
											pNazw = row.Item("glg_Info").ToString.Trim
										End If
										If Not IsDBNull(row.Item("glg_iParam1")) Then
											pID = CInt(row.Item("glg_iParam1"))
										End If
										If IsDBNull(row.Item("glg_Status")) = False Then
											pIlosc = CDec(row.Item("glg_Status"))
										End If
										Exit For
									End If
								Next
								' Each line is logged as type 202 under id_log. The quantity is
								' multiplied by 10000 and floored, so 1.23456 gives 12345; the
								' first failed line stops the loop with an error.
								If LogZKFS.DodajZapisLog(202, id_log, Convert.ToInt32(pIlosc), kod, pNazw, pID, CInt(Int(oPoz.IloscJm * 10000)), CInt(oPoz.Lp), pNr, If(IsDBNull(oPoz.Jm), "", oPoz.Jm), "", pData, Nothing) < 0 Then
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
		' Releases the recipient only when its id differs from the buyer's, then the buyer, and
		' returns the save result.
		If oKh.Identyfikator <> odbiorca.Identyfikator Then
			odbiorca.Zamknij()
			Marshal.ReleaseComObject(odbiorca)
		End If
		oKh.Zamknij()
		Marshal.ReleaseComObject(oKh)
		fs_xml_edixml = XML_FS_Zap_
	End Function

End Class
