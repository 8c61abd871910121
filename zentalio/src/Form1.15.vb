' Builds a despatch advice (Awizo) XML for an InsERT sales document and its source order, saves it
' to the export folder, and records it in the order log table. AwizoWysylkiXML first loads the
' order's mapping data through PodajDaneDokumentuzZK and loads the buyer and recipient Kontrahent
' objects. It then fills the header, the parties and one Line per document position in a single
' XmlDocument. The WZ number is worked out before any XML is written and returned through NumerWZ,
' because the header, the log rows and the final UPDATE all use it. After the file is saved, a 117
' log row, one 217 row per position and an update of the order's 116 row tie the advice to the
' order.
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports InsERT

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Returns True when the XML file is saved; failures in the logging stage after the save are
    ''' reported but do not change the result. doc_ZamNr and doc_ZamDt identify the order printed in
    ''' the header and in each line. DocInf is the grid row that supplies do_DataWZ, do_NumerWZ and
    ''' do_NumerAWDnia. NumerWZ is an output. PodanaDataWysylki and DataWysylki are only read here,
    ''' to add delivery dates and the day count in the log.
    ''' </summary>
    Private Function AwizoWysylkiXML(ByVal oDoc As SuDokument, ByVal doc_ZamNr As String _
                                    , ByVal doc_AwizoDt As DateTime _
                                    , ByVal doc_ZamDt As DateTime _
                                    , ByVal doc_ZamDokId As Integer _
                                    , ByRef PodanaDataWysylki As Boolean, ByRef DataWysylki As Date, ByVal DocInf As DataGridViewRow, ByRef NumerWZ As String) As Boolean

        ' The whole advice is built in memory in this document and written to disk only near the
        ' end, so any earlier Return False leaves no file behind.
        Dim xmlConfDoc As XmlDocument = New XmlDocument()

        ' Running line counter starting at 1. It numbers the Line elements, serves as the fallback
        ' OrderLineNumber and, in demo mode, stops the loop after the first line.
        Dim nSrcDocPoz As Short = 1

        Dim Adr_K0 As Kontrahent
        Dim Adr_k1 As Kontrahent
        Dim oPoz As SuPozycja
        Dim oTow As Towar = Nothing

        ' The target folder defaults to the export root. It is replaced by the per-company
        ' subfolder when that option is on and the folder can be created.
        Dim xmlPlikiEDI As String = export_xml_AW

        Dim xmlSDK_GT_RODZ As New DataTable

        Dim xmlScSymbolFirmy As String
        Dim xmlScpath As String

        Dim elXML_root As XmlElement
        Dim elXML_doc_naglowek As XmlElement
        Dim elXML_doc_firmy As XmlElement
        Dim poz_parent As XmlElement
        Dim elem_1s As XmlElement
        Dim elem_2 As XmlElement
        Dim elem_3 As XmlElement
        Dim elem_4 As XmlElement
        Dim elem_5 As XmlElement
        Dim elem_6 As XmlElement
        Dim elem_7 As XmlElement

        Dim poz_CenaNetto As Decimal
        Dim poz_IloscZam As Decimal
        Dim doc_IloscDoFaktury As Decimal = 0

        Dim doc_DataWZ As Date
        Dim PozVat As New tabelka_Vat
        Dim nPozPlatId As Integer
        Dim nPozPlatStVat As Integer
        Dim nZKRodzTransakcji As Integer
        Dim poz_KodEAN As String
        Dim poz_KodKatal As String

        Dim NumerAWDnia As Integer
        Dim doc_DataDostawy As Date
        Dim doc_NumerKolejny As Integer
        Dim doc_KodMiejscoDostawy As String
        Dim doc_NazwaMiejscoDostawy As String
        Dim doc_MiastoMiejscoDostawy As String
        Dim doc_KodPocztowyMiejscoDostawy As String
        Dim doc_CountryMiejscoDostawy As String
        Dim doc_JestBliskoscUE As Boolean
        Dim doc_JestFirmaUE As Boolean
        Dim doc_WyslacAwizo As Boolean
        Dim doc_KorektaNotyPrzeciw As Boolean
        Dim tmpAdrKh As String

        Dim rDaneZK As cDokumentDaneKhZK

        ' The result starts as True. Only the save step sets it to False later; every earlier
        ' failure returns False directly.
        AwizoWysylkiXML = True

        'Dane Dokumentu
        'Sprawdzenie poprawności danych wejściowych - odpowiednik potwierdzenia
        If konf2.VBool5 AndAlso String.IsNullOrEmpty(doc_ZamNr) Then
            doc_KorektaNotyPrzeciw = True
        Else
            doc_KorektaNotyPrzeciw = False
        End If
        If Not doc_KorektaNotyPrzeciw Then
            ' Order dates before 1980 count as absent. The user may still continue, but No is the
            ' default button, so pressing Enter cancels.
            If String.IsNullOrEmpty(doc_ZamNr) OrElse doc_ZamDt < New Date(1980, 1, 1) Then
                If MsgBox("Brak istotnych danych zamówienia: data/numer" & Wspolne_RALSAZA.NewLine(1) & _
                    "Czy kontynuować tworzenie Awizo ?", vbYesNo + vbQuestion + vbDefaultButton2, "Pytanie") = MsgBoxResult.No Then
                    Return False
                End If
            End If
        End If

        ' The order data drives the rest of the function: the EDI version (WersjaECOD), the ILN
        ' codes, CodeByBuyer, the order log id and the per-line mapping table DTDaneMapowaniaDok.
        rDaneZK = PodajDaneDokumentuzZK(oDoc, doc_ZamDokId, 1, doc_ZamNr, doc_ZamDt, True)
        If rDaneZK Is Nothing Then
            blad("Błąd wczytania danych dokumentu źródłowego")
            Return False
        End If
        ' Versions 5 and 6 have no despatch advice export here. They stop before any Kontrahent is
        ' loaded.
        Select Case rDaneZK.WersjaECOD
            Case 5
                blad("Eksport nie jest obsługiwany w tej wersji EDI: EANCOM97/EDIFACT D.96A")
                Return False
            Case 6
                blad("Eksport nie jest obsługiwany w tej wersji EDI: KC-Firma")
                Return False
        End Select
        Try
            ' Adr_K0 is the document's buyer and Adr_k1 its recipient. Both are COM objects that
            ' the exit paths below close and release. The buyer's symbol also names the optional
            ' per-company subfolder.
            Adr_K0 = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
            Adr_k1 = OSF.KhManager.WczytajKontrahenta(oDoc.OdbiorcaId)
            xmlScSymbolFirmy = Adr_K0.Symbol
        Catch ex As Exception
            blad("Błąd wczytania kontrahenta", ex)
            Return False
        End Try

        Dim czyJestPlPrefix As Boolean = False
        Dim czyLeadingHash As Boolean = False

        elXML_root = xmlConfDoc.AppendChild(xmlConfDoc.CreateElement("Document-DespatchAdvice"))

        ' A document issued after DemoData switches the form into demo mode. This shows the label
        ' and, in the line loop, limits the output to one line.
        If (oDoc.DataWystawienia > DemoData) Then
            Demo = True
            lb_werDemo.Visible = True
        End If

        'ustalenie daty i numeru WZ
        doc_DataWZ = If(Not IsDBNull(DocInf.Cells("do_DataWZ").Value) AndAlso DocInf.Cells("do_DataWZ").Value > New Date(1990, 1, 1), DocInf.Cells("do_DataWZ").Value, oDoc.DataMagazynowa)

        ' doc_DataWZ comes from the grid when it holds a date after 1990, otherwise from the
        ' document's warehouse date. For versions 3 and 4 with no stored WZ number, a number is
        ' generated from CodeByBuyer, the WZ date as six yyMMdd digits and the day's advice
        ' counter padded to four digits; counter 7 ends the number with 0007.
        If (rDaneZK.WersjaECOD = 3 Or rDaneZK.WersjaECOD = 4) AndAlso (IsDBNull(DocInf.Cells("do_NumerWZ").Value) OrElse String.IsNullOrEmpty(DocInf.Cells("do_NumerWZ").Value.ToString.Trim)) Then
            NumerAWDnia = fnNumerAwizoWDniu(doc_DataWZ)
            NumerWZ = rDaneZK.CodeByBuyer & doc_DataWZ.ToString("yyMMdd") & NumerAWDnia.ToString("0000")
        Else
            'WZ w dokumencie
            'Konstruowanie numeru WZ
            NumerWZ = NumerPelnyObciety(DocInf.Cells("do_NumerWZ").Value.ToString, Adr_K0.NIP.ToString, Adr_k1.NIP.ToString)
            ' The stored day counter is used when it is positive, otherwise -1. That value is what
            ' the header log row records unless an AUTO placeholder is replaced below.
            NumerAWDnia = If(Not IsDBNull(DocInf.Cells("do_NumerAWDnia").Value) AndAlso DocInf.Cells("do_NumerAWDnia").Value > 0, DocInf.Cells("do_NumerAWDnia").Value, -1)
            If rDaneZK.WersjaECOD = 3 Or rDaneZK.WersjaECOD = 4 Then
                ' A stored number ending in AUTO has that text replaced by a fresh four-digit day
                ' counter. For example, WZ/12/AUTO with counter 3 becomes WZ/12/0003.
                If Strings.Right(NumerWZ, 4) = "AUTO" Then
                    NumerAWDnia = fnNumerAwizoWDniu(doc_DataWZ)
                    NumerWZ = NumerWZ.Replace("AUTO", NumerAWDnia.ToString("0000"))
                End If
            End If
        End If


        Try
            ' The delivery point uses the recipient's separate delivery address when it has one,
            ' falling back to the full name when the delivery name is empty; otherwise it uses the
            ' main address. Street, house and flat are joined as street, space, house number,
            ' slash, flat, with empty parts left out. A DBNull country becomes PL; any other value
            ' goes through PodajKodPanstwaISO3166.
            If Adr_k1.AdresDostawy Then
                tmpAdrKh = Adr_k1.AdrDostNazwa
                If String.IsNullOrEmpty(tmpAdrKh) Then tmpAdrKh = Adr_k1.NazwaPelna
                doc_NazwaMiejscoDostawy = tmpAdrKh
                doc_KodMiejscoDostawy = Adr_k1.AdrDostUlica +
                    IIf(String.IsNullOrEmpty(Adr_k1.AdrDostNrDomu), "", " " + Adr_k1.AdrDostNrDomu) +
                    IIf(String.IsNullOrEmpty(Adr_k1.AdrDostNrLokalu), "", "/" + Adr_k1.AdrDostNrLokalu)
                doc_MiastoMiejscoDostawy = Adr_k1.AdrDostMiejscowosc
                doc_KodPocztowyMiejscoDostawy = Adr_k1.AdrDostKodPocztowy
                If IsDBNull(Adr_k1.AdrDostPanstwo) Then
                    doc_CountryMiejscoDostawy = "PL"
                Else
                    doc_CountryMiejscoDostawy = PodajKodPanstwaISO3166(Adr_k1.AdrDostPanstwo)
                End If
            Else
                tmpAdrKh = Adr_k1.NazwaPelna
                doc_NazwaMiejscoDostawy = tmpAdrKh
                doc_KodMiejscoDostawy = Adr_k1.Ulica +
                    IIf(String.IsNullOrEmpty(Adr_k1.NrDomu), "", " " + Adr_k1.NrDomu) +
                    IIf(String.IsNullOrEmpty(Adr_k1.NrLokalu), "", "/" + Adr_k1.NrLokalu)
                doc_MiastoMiejscoDostawy = Adr_k1.Miejscowosc
                doc_KodPocztowyMiejscoDostawy = Adr_k1.KodPocztowy
                If IsDBNull(Adr_k1.Panstwo) Then
                    doc_CountryMiejscoDostawy = "PL"
                Else
                    doc_CountryMiejscoDostawy = PodajKodPanstwaISO3166(Adr_k1.Panstwo)
                End If
            End If
        Catch ex As Exception
            blad("Bład przygotowania danych adresu dostawy", ex)
            ' This release rule is shared by each failure path and by the end of the function.
            ' When buyer and recipient have the same Identyfikator, only Adr_K0 is closed and
            ' released; otherwise both are.
            If Adr_K0.Identyfikator = Adr_k1.Identyfikator Then
                If Adr_K0 IsNot Nothing Then
                    Adr_K0.Zamknij()
                    Marshal.ReleaseComObject(Adr_K0)
                End If
            Else
                If Adr_K0 IsNot Nothing Then
                    Adr_K0.Zamknij()
                    Marshal.ReleaseComObject(Adr_K0)
                End If
                If Adr_k1 IsNot Nothing Then
                    Adr_k1.Zamknij()
                    Marshal.ReleaseComObject(Adr_k1)
                End If
            End If
            Return False
        End Try

        ' Root layout: a header, the parties, and a Consignment holding one Packing-Sequence into
        ' which every Line is appended.
        elXML_doc_naglowek = elXML_root.AppendChild(xmlConfDoc.CreateElement("DespatchAdvice-Header"))
        elXML_doc_firmy = elXML_root.AppendChild(xmlConfDoc.CreateElement("DespatchAdvice-Parties"))
        Dim elXML_doc_pozycje = elXML_root.AppendChild(xmlConfDoc.CreateElement("DespatchAdvice-Consignment")).AppendChild(xmlConfDoc.CreateElement("Packing-Sequence"))

        'Definicja struktury elementów nagłówka dokumentu
        Try
            ' Both flags come from NIPZawarty, which checks the recipient and buyer NIPs against
            ' configured values. The first flag prefixes TaxID values with PL; the second writes
            ' BuyerOrderNumber as empty text in the header and in every line.
            If NIPZawarty(konf.VStr7, Adr_k1.NIP.ToString, Adr_K0.NIP.ToString) Then czyJestPlPrefix = True

            If NIPZawarty(konf.VStrL9, Adr_k1.NIP.ToString, Adr_K0.NIP.ToString) Then czyLeadingHash = True

            ' The WZ number fills both DespatchAdviceNumber and DespatchNumber, passed through
            ' obetnij with 35. The WZ date fills both matching date fields.
            elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("DespatchAdviceNumber")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(NumerWZ, 35)))
            elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("DespatchAdviceDate")).AppendChild(xmlConfDoc.CreateTextNode(DateConv(doc_DataWZ)))

            ' A given shipment date is written identically as the expected, estimated and earliest
            ' delivery date.
            If PodanaDataWysylki = True Then
                elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("ExpectedDeliveryDate")).AppendChild(xmlConfDoc.CreateTextNode(DateConv(DataWysylki)))
                elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("EstimatedDeliveryDate")).AppendChild(xmlConfDoc.CreateTextNode(DateConv(DataWysylki)))
                elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("EarliestDeliveryDate")).AppendChild(xmlConfDoc.CreateTextNode(DateConv(DataWysylki)))
            End If

            If Not doc_KorektaNotyPrzeciw Then
                ' Version 4 leaves the order reference out of the header, although each Line-Order
                ' still carries it. Order dates before 2000 are written as empty text.
                If rDaneZK.WersjaECOD <> 4 Then
                    elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("BuyerOrderNumber")).AppendChild(xmlConfDoc.CreateTextNode(If(czyLeadingHash, "", obetnij(doc_ZamNr, 35))))
                End If
                If rDaneZK.WersjaECOD <> 4 Then
                    elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("BuyerOrderDate")).AppendChild(xmlConfDoc.CreateTextNode(If(doc_ZamDt < New DateTime(2000, 1, 1), "", DateConv(doc_ZamDt))))
                End If
            End If

            elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("DespatchNumber")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(NumerWZ, 35)))
            elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("DespatchDate")).AppendChild(xmlConfDoc.CreateTextNode(DateConv(doc_DataWZ)))

            ' Dla wersji D1.97 z 24-11-2016
            If rDaneZK.WersjaECOD <> 3 And rDaneZK.WersjaECOD <> 4 Then
                elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("MessageType")).AppendChild(xmlConfDoc.CreateTextNode("DA"))
            End If

            elXML_doc_naglowek.AppendChild(xmlConfDoc.CreateElement("DocumentFunctionCode")).AppendChild(xmlConfDoc.CreateTextNode("O"))

            ' Buyer data comes from Adr_K0 and the order's ILNBuyer. Seller data comes from
            ' configuration and the first row of podmiot. DeliveryPoint comes from the address
            ' prepared above and from ILNDeliveryPoint.
            elem_2 = elXML_doc_firmy.AppendChild(xmlConfDoc.CreateElement("Buyer"))
            elem_3 = elXML_doc_firmy.AppendChild(xmlConfDoc.CreateElement("Seller"))
            elem_4 = elXML_doc_firmy.AppendChild(xmlConfDoc.CreateElement("DeliveryPoint"))


            elem_2.AppendChild(xmlConfDoc.CreateElement("ILN")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(rDaneZK.ILNBuyer, 13)))
            ' TaxID strips dashes and spaces, adds the optional PL prefix and passes the result
            ' through obetnij with 13. For example, 123-45-67-890 with the prefix becomes
            ' PL1234567890.
            elem_2.AppendChild(xmlConfDoc.CreateElement("TaxID")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(If(czyJestPlPrefix, "PL", "") & Adr_K0.NIP.ToString.Replace("-", "").Replace(" ", ""), 13)))
            elem_2.AppendChild(xmlConfDoc.CreateElement("Name")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(Adr_K0.NazwaPelna, 175)))
            elem_2.AppendChild(xmlConfDoc.CreateElement("StreetAndNumber")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(Adr_K0.Ulica + IIf(String.IsNullOrEmpty(Adr_K0.NrDomu), "", " " + Adr_K0.NrDomu) + IIf(String.IsNullOrEmpty(Adr_K0.NrLokalu), "", "/" + Adr_K0.NrLokalu), 35)))
            elem_2.AppendChild(xmlConfDoc.CreateElement("CityName")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(Adr_K0.Miejscowosc, 35)))
            ' PostalCode elements are created even when the code is missing; they are then left
            ' empty.
            elem_5 = elem_2.AppendChild(xmlConfDoc.CreateElement("PostalCode"))
            If Not String.IsNullOrEmpty(Adr_K0.KodPocztowy) Then elem_5.AppendChild(xmlConfDoc.CreateTextNode(obetnij(Adr_K0.KodPocztowy, 9)))
            If IsDBNull(Adr_K0.Panstwo) Then
                elem_2.AppendChild(xmlConfDoc.CreateElement("Country")).AppendChild(xmlConfDoc.CreateTextNode("PL"))
            Else
                elem_2.AppendChild(xmlConfDoc.CreateElement("Country")).AppendChild(xmlConfDoc.CreateTextNode(PodajKodPanstwaISO3166(Adr_K0.Panstwo)))
            End If

            'Dane K0
            elem_3.AppendChild(xmlConfDoc.CreateElement("ILN")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(konf.VStr4.Trim(), 13)))
            ' The seller TaxID uses the adr_nip column of podmiot's first row, cleaned the same
            ' way as the buyer's. The seller Country is taken as stored, without ISO conversion.
            elem_3.AppendChild(xmlConfDoc.CreateElement("TaxID")).AppendChild(xmlConfDoc.CreateTextNode(obetnij((If(czyJestPlPrefix, "PL", "") & podmiot.Rows(0).Item("adr_nip").ToString().Trim.Replace("-", "").Replace(" ", "")), 13)))
            ' The CodeByBuyer element is present even when the order provides no code.
            elem_5 = elem_3.AppendChild(xmlConfDoc.CreateElement("CodeByBuyer"))
            If Not String.IsNullOrEmpty(rDaneZK.CodeByBuyer) Then elem_5.AppendChild(xmlConfDoc.CreateTextNode(obetnij(rDaneZK.CodeByBuyer, 35)))

            elem_3.AppendChild(xmlConfDoc.CreateElement("Name")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(podmiot.Rows(0).Item("adr_NazwaPelna").ToString(), 175)))
            elem_3.AppendChild(xmlConfDoc.CreateElement("StreetAndNumber")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(podmiot.Rows(0).Item("adr_Adres").ToString, 35)))
            elem_3.AppendChild(xmlConfDoc.CreateElement("CityName")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(podmiot.Rows(0).Item("adr_Miejscowosc").ToString, 35)))
            elem_5 = elem_3.AppendChild(xmlConfDoc.CreateElement("PostalCode"))
            If Not String.IsNullOrEmpty(podmiot.Rows(0).Item("adr_Kod").ToString) Then elem_5.AppendChild(xmlConfDoc.CreateTextNode(obetnij(podmiot.Rows(0).Item("adr_Kod").ToString, 9)))
            elem_3.AppendChild(xmlConfDoc.CreateElement("Country")).AppendChild(xmlConfDoc.CreateTextNode(podmiot.Rows(0).Item("adr_Panstwo").ToString.Trim()))

            'Miejsce dostawy z OdbiorcyHandl lub Odbiorcy
            elem_4.AppendChild(xmlConfDoc.CreateElement("ILN")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(rDaneZK.ILNDeliveryPoint, 13)))
            elem_4.AppendChild(xmlConfDoc.CreateElement("Name")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(doc_NazwaMiejscoDostawy, 175)))
            elem_4.AppendChild(xmlConfDoc.CreateElement("StreetAndNumber")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(doc_KodMiejscoDostawy, 35)))
            elem_4.AppendChild(xmlConfDoc.CreateElement("CityName")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(doc_MiastoMiejscoDostawy, 35)))
            elem_5 = elem_4.AppendChild(xmlConfDoc.CreateElement("PostalCode"))
            If Not String.IsNullOrEmpty(doc_KodPocztowyMiejscoDostawy) Then elem_5.AppendChild(xmlConfDoc.CreateTextNode(obetnij(doc_KodPocztowyMiejscoDostawy, 9)))
            elem_4.AppendChild(xmlConfDoc.CreateElement("Country")).AppendChild(xmlConfDoc.CreateTextNode(doc_CountryMiejscoDostawy))

        Catch ex As Exception
            blad("Błąd tworzenia nagłówka XML", ex)

            If Adr_K0.Identyfikator = Adr_k1.Identyfikator Then
                If Adr_K0 IsNot Nothing Then
                    Adr_K0.Zamknij()
                    Marshal.ReleaseComObject(Adr_K0)
                End If
            Else
                If Adr_K0 IsNot Nothing Then
                    Adr_K0.Zamknij()
                    Marshal.ReleaseComObject(Adr_K0)
                End If
                If Adr_k1 IsNot Nothing Then
                    Adr_k1.Zamknij()
                    Marshal.ReleaseComObject(Adr_k1)
                End If
            End If
            Return False
        End Try

        Try
            ' Version 4 adds a Packing-Reference with ParentId 1 ahead of the lines.
            If rDaneZK.WersjaECOD = 4 Then
                Dim Pack_Ref As XmlElement = elXML_doc_pozycje.AppendChild(xmlConfDoc.CreateElement("Packing-Reference"))
                Pack_Ref.AppendChild(xmlConfDoc.CreateElement("ParentId")).AppendChild(xmlConfDoc.CreateTextNode("1"))
            End If

            'Definicja struktury elementów lini dokumentu

            For Each oPoz In oDoc.Pozycje
                Dim bufGTIN As String = ""


                ' In demo mode the counter is 2 once the first line is built, so only one Line is
                ' produced.
                If Demo And nSrcDocPoz > 1 Then Exit For

                'zmiana zasad - nie przekazujemy eanu dla usług
                If oTow IsNot Nothing Then
                    oTow.Zamknij()
                    Marshal.ReleaseComObject(oTow)
                    oTow = Nothing
                End If
                If Not oPoz.UslugaJednorazowa AndAlso Not IsDBNull(oPoz.TowarId) Then
                    oTow = OSF.TwManager.WczytajTowar(oPoz.TowarId)
                    bufGTIN = obetnij(oTow.KodyKreskowe.Podstawowy, 14)  'GTIN KOD TOWARU
                Else
                    oTow = Nothing
                End If

                ' Each Line gets a Line-Item for the product and quantities, and a Line-Order for
                ' the order reference, which is filled at the end of the iteration.
                Dim poz_parentXml As XmlElement = elXML_doc_pozycje.AppendChild(xmlConfDoc.CreateElement("Line"))

                'Dodatkowa delarcja numeru pozycji wymagana w wersji D.97
                elem_1s = poz_parentXml.AppendChild(xmlConfDoc.CreateElement("Line-Item"))
                Dim elem_1z = poz_parentXml.AppendChild(xmlConfDoc.CreateElement("Line-Order"))

                elem_1s.AppendChild(xmlConfDoc.CreateElement("LineNumber")).AppendChild(xmlConfDoc.CreateTextNode(nSrcDocPoz.ToString))

                Dim poz_Jm As String = ""
                Dim nPozPoz As Integer
                Dim nKhIdOrig As Integer = -1
                Dim poz_numer As Integer
                Dim poz_OrderQty As Decimal

                ' Lp links the position to mapping rows through glg_iParam3, both here and in the
                ' log loop after the save.
                poz_numer = oPoz.Lp

                ' MinusOne means the order gave no ordered quantity; OrderedQuantity then falls
                ' back to the despatched amount.
                poz_OrderQty = Decimal.MinusOne
                ' Mapping rows match the line when glg_iParam3 equals its Lp. glg_KhId between 1
                ' and 99998 is taken as the original order line number. glg_Status holds the
                ' ordered quantity times 10000, so 125000 means 12.5; a negative value means
                ' unknown (-1). If no row matches, the line's Jm is converted below.
                For Each PozDane As DataRow In rDaneZK.DTDaneMapowaniaDok.Rows
                    If PozDane("glg_iParam3") = poz_numer Then
                        If Not IsDBNull(PozDane("glg_KhId")) AndAlso PozDane("glg_KhId") > 0 AndAlso PozDane("glg_KhId") < 99999 Then
                            nKhIdOrig = PozDane("glg_KhId")
                            ' Only versions 3 and 4 take the stored unit and ordered quantity from
                            ' the mapping row. A non-empty stored unit ends the search.
                            If (rDaneZK.WersjaECOD = 3 Or rDaneZK.WersjaECOD = 4) AndAlso Not IsDBNull(PozDane("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(PozDane("glg_sParam1").ToString.Trim) Then
                                poz_Jm = PozDane("glg_sParam1").ToString.Trim
                                poz_OrderQty = If(PozDane("glg_Status") < 0, -1, Math.Round(PozDane("glg_Status") / 10000, 3))
                            End If
                            If Not String.IsNullOrEmpty(poz_Jm) Then
                                Exit For
                            End If
                            ' Otherwise the line's unit is converted with sgt2ecod_jm and written
                            ' back into the row's glg_sParam1. The log loop after the save then
                            ' records the converted unit for this line.
                            poz_Jm = sgt2ecod_jm(oPoz.Jm, rDaneZK.WersjaECOD)
                            PozDane("glg_sParam1") = poz_Jm
                            Exit For
                        End If
                    End If
                Next
                ' Lines with no usable mapping row still get a converted unit.
                If String.IsNullOrEmpty(poz_Jm) Then poz_Jm = sgt2ecod_jm(oPoz.Jm, rDaneZK.WersjaECOD)

                If rDaneZK.WersjaECOD = 3 Or rDaneZK.WersjaECOD = 4 Then
                    If nKhIdOrig > 0 Then
                        elem_1s.AppendChild(xmlConfDoc.CreateElement("OrderLineNumber")).AppendChild(xmlConfDoc.CreateTextNode(nKhIdOrig.ToString("00000")))
                    Else
                        elem_1s.AppendChild(xmlConfDoc.CreateElement("OrderLineNumber")).AppendChild(xmlConfDoc.CreateTextNode(nSrcDocPoz.ToString("00000")))
                    End If
                End If

                elem_1s.AppendChild(xmlConfDoc.CreateElement("EAN")).AppendChild(xmlConfDoc.CreateTextNode(bufGTIN))

                elem_5 = elem_1s.AppendChild(xmlConfDoc.CreateElement("BuyerItemCode"))
                ' BuyerItemCode stays empty for one-off services and for lines without a product;
                ' otherwise get_bic_towar supplies it from the loaded Towar and the buyer.
                poz_KodKatal = If(IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa, "", get_bic_towar(oTow, Adr_K0))
                If Not String.IsNullOrEmpty(poz_KodKatal) Then elem_5.AppendChild(xmlConfDoc.CreateTextNode(poz_KodKatal))

                ' SupplierItemCode is JEDNORAZOWY for one-off services and lines without a
                ' product. For other lines it is the output of PodajSymbolSubiektaTowaruDoECOD,
                ' passed through obetnij with 26.
                elem_1s.AppendChild(xmlConfDoc.CreateElement("SupplierItemCode")).AppendChild(xmlConfDoc.CreateTextNode(obetnij(If(IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa, "JEDNORAZOWY", PodajSymbolSubiektaTowaruDoECOD(oPoz.TowarId, Adr_K0, Adr_k1)), 26)))

                ' The despatched quantity is the position's quantity in its own unit.
                poz_IloscZam = oPoz.IloscJm

                doc_IloscDoFaktury = doc_IloscDoFaktury + poz_IloscZam

                ' Quantities use three decimals and a dot whatever the culture, so 2.5 becomes
                ' 2.500.
                elem_1s.AppendChild(xmlConfDoc.CreateElement("QuantityDespatched")).AppendChild(xmlConfDoc.CreateTextNode(poz_IloscZam.ToString("#0.000").Replace(",", ".")))

                If rDaneZK.WersjaECOD = 3 Then
                    ' Version 3 only: OrderedQuantity is the mapped order quantity, or the
                    ' despatched quantity when the mapped quantity is unknown (negative).
                    elem_1s.AppendChild(xmlConfDoc.CreateElement("OrderedQuantity")).AppendChild(xmlConfDoc.CreateTextNode(If(poz_OrderQty < 0, poz_IloscZam, poz_OrderQty).ToString("#0.000").Replace(",", ".")))
                End If

                ' With konf2.VInt2 set, UnitPacksize comes from TwIloscDetalZbiorcza when that
                ' yields text; otherwise 1.00 is written.
                If konf2.VInt2 <> 0 Then
                    poz_KodKatal = If(IsDBNull(oPoz.TowarId) OrElse oPoz.UslugaJednorazowa, "", TwIloscDetalZbiorcza(oPoz.TowarId))
                    If Not String.IsNullOrEmpty(poz_KodKatal) Then
                        elem_1s.AppendChild(xmlConfDoc.CreateElement("UnitPacksize")).AppendChild(xmlConfDoc.CreateTextNode(poz_KodKatal))
                    ElseIf obetnij(Adr_K0.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Or True Then
                        elem_1s.AppendChild(xmlConfDoc.CreateElement("UnitPacksize")).AppendChild(xmlConfDoc.CreateTextNode("1.00"))
                    End If
                ElseIf obetnij(Adr_K0.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Or True Then
                    elem_1s.AppendChild(xmlConfDoc.CreateElement("UnitPacksize")).AppendChild(xmlConfDoc.CreateTextNode("1.00"))
                End If

                elem_1s.AppendChild(xmlConfDoc.CreateElement("UnitOfMeasure")).AppendChild(xmlConfDoc.CreateTextNode(poz_Jm))
                Dim nazwa_towaru As String
                ' The name comes from the service name for one-off services, from Opis for
                ' products that CzyTowarJednorazowy reports as one-off, and from the product name
                ' otherwise. It is passed through obetnij with 70.
                If oPoz.UslugaJednorazowa Then
                    nazwa_towaru = oPoz.UslJednNazwa
                Else
                    If CzyTowarJednorazowy(oPoz.TowarId) Then
                        nazwa_towaru = oPoz.Opis
                    Else
                        nazwa_towaru = oPoz.TowarNazwa
                    End If
                End If
                elem_1s.AppendChild(xmlConfDoc.CreateElement("ItemDescription")).AppendChild(xmlConfDoc.CreateCDataSection(obetnij(nazwa_towaru, 70)))
                ' ItemType CU is written only outside versions 3 and 4.
                If Not (rDaneZK.WersjaECOD = 3 Or rDaneZK.WersjaECOD = 4) Then elem_1s.AppendChild(xmlConfDoc.CreateElement("ItemType")).AppendChild(xmlConfDoc.CreateTextNode("CU"))

                Dim Pozycja_ZK_NrOrg As Integer
                Dim ZK_NrOrg As String
                Dim ZK_WystawionyOrg As Date

                ' In the doc_KorektaNotyPrzeciw case, each line's Opis holds the original order
                ' number, and its date is looked up. That date is left empty when it is before
                ' 2000.
                If doc_KorektaNotyPrzeciw AndAlso Not IsDBNull(oPoz.Opis) AndAlso oPoz.Opis IsNot Nothing AndAlso Not String.IsNullOrEmpty(oPoz.Opis) Then
                    ' The date is taken from the order that ZnajdzZKNrOryg finds for this number,
                    ' searched relative to the document's issue date.
                    ZK_NrOrg = oPoz.Opis
                    ZK_WystawionyOrg = ZnajdzZKNrOryg(ZK_NrOrg, oDoc.DataWystawienia).DokDataWyst
                    elem_1z.AppendChild(xmlConfDoc.CreateElement("BuyerOrderNumber")).AppendChild(xmlConfDoc.CreateTextNode(If(czyLeadingHash, "", obetnij(ZK_NrOrg, 35))))
                    elem_1z.AppendChild(xmlConfDoc.CreateElement("BuyerOrderDate")).AppendChild(xmlConfDoc.CreateTextNode(If(ZK_WystawionyOrg < New DateTime(2000, 1, 1), "", DateConv(ZK_WystawionyOrg))))
                Else
                    elem_1z.AppendChild(xmlConfDoc.CreateElement("BuyerOrderNumber")).AppendChild(xmlConfDoc.CreateTextNode(If(czyLeadingHash, "", obetnij(doc_ZamNr, 35))))
                    elem_1z.AppendChild(xmlConfDoc.CreateElement("BuyerOrderDate")).AppendChild(xmlConfDoc.CreateTextNode(If(doc_ZamDt < New DateTime(2000, 1, 1), "", DateConv(doc_ZamDt))))
                End If

                ' The counter advances only after a full Line has been built.
                nSrcDocPoz += 1
            Next


            ' This releases the Towar left open by the last line.
            If oTow IsNot Nothing Then
                oTow.Zamknij()
                Marshal.ReleaseComObject(oTow)
            End If

        Catch ex As Exception
            blad("Błąd tworzenia zawartości pozycji XML", ex)

            If Adr_K0.Identyfikator = Adr_k1.Identyfikator Then
                If Adr_K0 IsNot Nothing Then
                    Adr_K0.Zamknij()
                    Marshal.ReleaseComObject(Adr_K0)
                End If
            Else
                If Adr_K0 IsNot Nothing Then
                    Adr_K0.Zamknij()
                    Marshal.ReleaseComObject(Adr_K0)
                End If
                If Adr_k1 IsNot Nothing Then
                    Adr_k1.Zamknij()
                    Marshal.ReleaseComObject(Adr_k1)
                End If
            End If
            Return False
        End Try


        Try
            ' With konf3.VBool6 set and a non-empty buyer symbol, files go to a subfolder of the
            ' export root named after that symbol, created on demand. If creation fails, the catch
            ' below falls back to the root.
            If konf3.VBool6 AndAlso Not String.IsNullOrEmpty(xmlScSymbolFirmy) Then
                'jesli włączona obsługa podkatalogu dla plików xml se tworzymy podkatalog dla firmy i zapisujemy do niego
                xmlScpath = Path.Combine(export_xml_AW, xmlScSymbolFirmy)
                If Not Directory.Exists(xmlScpath) Then Directory.CreateDirectory(xmlScpath)
                xmlPlikiEDI = xmlScpath
            End If
        Catch ex As Exception
            blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " & xmlScSymbolFirmy & Wspolne_RALSAZA.NewLine(1) & _
                  "Zapis zostanie dokonany w katalogu głównym", ex)
            xmlPlikiEDI = export_xml_AW
        End Try
        Dim xmlPlikid As String

        Try
            ' The file name is AW, a space, the issue date from DateConv, an underscore, and the
            ' document number with backslash, slash, question mark, space and colon turned into
            ' underscores; FS 12/A gives FS_12_A. An existing name gets _nowy appended until it is
            ' free, so earlier files are not overwritten.
            xmlPlikid = Path.Combine(xmlPlikiEDI, "AW ") & _
                       DateConv(oDoc.DataWystawienia) & "_" & _
                       oDoc.NumerPelny.ToString.Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_")
            While File.Exists(xmlPlikid & ".xml")
                xmlPlikid = xmlPlikid & "_nowy"
            End While

            xmlConfDoc.Save(xmlPlikid & ".xml")
        Catch ex As Exception
            blad("Błąd zapisu pliku XML", ex)
            ' Only a failed save makes the result False, and the logging block below then skips.
            AwizoWysylkiXML = False
        End Try

        'Rozbudowa 4.2.0.2
        Try
            ' Logging runs only after the file was saved and the document has an identifier.
            If AwizoWysylkiXML = True AndAlso oDoc IsNot Nothing AndAlso Not IsDBNull(oDoc.Identyfikator) AndAlso oDoc.Identyfikator IsNot Nothing Then
                Dim bError As Boolean = False
                Dim id_docg As Integer
                Dim id_poz As Integer
                Dim nPozNo As Integer
                Dim ZK_NrPoz As Integer
                Dim Ecod_sParam1 As String
                Dim Ecod_Info As String
                Dim Ecod_iParam1 As Integer
                Dim dblStatus As Decimal
                ' SpakujILN combines the order's ILN codes and NIP into one string that is stored
                ' with the header log row.
                Dim strCC As String = SpakujILN(rDaneZK.ILNBuyer, rDaneZK.ILNBuyerHQ, rDaneZK.ILNDeliveryPoint, rDaneZK.ILNInvoicee, rDaneZK.ILNInvoiceeNIP)

                ' The header log row of kind 117 links to the order through IdZam and IdZamLog. It
                ' stores the day counter, the order and WZ numbers, the WZ date, and the shipment
                ' date as whole days since 1 Jan 2010, or -1 when none is given; a shipment date
                ' ten days after that base stores 10.
                id_docg = LogZKFS.DodajZapisLog(117, rDaneZK.IdZam, 0, 0, strCC, rDaneZK.IdZamLog, NumerAWDnia, CInt(If(PodanaDataWysylki, DataWysylki.Subtract(New Date(2010, 1, 1)).TotalDays, -1)), doc_ZamNr, NumerWZ, "", doc_DataWZ)
                If id_docg > 0 Then
                    ' A second pass over the positions writes one row of kind 217 per line under
                    ' id_docg. Values from the first mapping row with the same Lp override
                    ' defaults taken from the position.
                    For Each oPoz In oDoc.Pozycje
                        nPozNo = oPoz.Lp
                        ZK_NrPoz = -1

                        ' Defaults: one-off services and lines without a product use the service
                        ' name and -1; other lines use the product name and TowarId.
                        Ecod_Info = If(oPoz.UslugaJednorazowa Or IsDBNull(oPoz.TowarId), oPoz.UslJednNazwa, oPoz.TowarNazwa)
                        Ecod_iParam1 = If(oPoz.UslugaJednorazowa Or IsDBNull(oPoz.TowarId), -1, oPoz.TowarId)

                        Ecod_sParam1 = oPoz.Jm
                        ' Without a mapping row, -1 is logged for the ordered quantity. With one,
                        ' glg_Status is copied as stored, that is, the quantity times 10000.
                        dblStatus = Decimal.MinusOne 'do braku danej z ZK

                        For Each PozDane As DataRow In rDaneZK.DTDaneMapowaniaDok.Rows
                            If PozDane("glg_iParam3") = nPozNo Then
                                If Not IsDBNull(PozDane("glg_KhId")) Then
                                    ZK_NrPoz = PozDane("glg_KhId")
                                End If
                                If Not IsDBNull(PozDane("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(PozDane("glg_sParam1").ToString.Trim) Then
                                    Ecod_sParam1 = PozDane("glg_sParam1").ToString.Trim
                                End If
                                If Not IsDBNull(PozDane("glg_Info")) AndAlso Not String.IsNullOrEmpty(PozDane("glg_Info").ToString.Trim) Then
                                    Ecod_Info = PozDane("glg_Info").ToString.Trim
                                End If
                                If Not IsDBNull(PozDane("glg_iParam1")) Then
                                    Ecod_iParam1 = PozDane("glg_iParam1")
                                End If
                                If Not IsDBNull(PozDane("glg_Status")) Then
                                    dblStatus = PozDane("glg_Status")
                                End If

                                Exit For
                            End If
                        Next

                        ' The despatched quantity is stored as an integer times 10000, with Int
                        ' cutting off the rest: 2.5 gives 25000 and 1.23456 gives 12345.
                        id_poz = LogZKFS.DodajZapisLog(217, id_docg, dblStatus, ZK_NrPoz, _
                                                       Ecod_Info, Ecod_iParam1, _
                                                       Int(oPoz.IloscJm * 10000), _
                                                       nPozNo, Ecod_sParam1, If(IsDBNull(oPoz.Jm), "", oPoz.Jm), "", doc_DataWZ)

                        ' The first failed line stops further line rows. Rows already written stay
                        ' in place, and the order row update below is skipped.
                        If id_poz < 0 Then
                            blad("Błąd zapisu pozycji dokumentu Avizo do późniejszego wykorzystania")
                            bError = True
                            Exit For
                        End If
                    Next

                    If Not bError Then
                        ' This marks the order's log row of kind 116 with the WZ number, the
                        ' advice header id and the WZ date, so the order records which advice
                        ' covers it.
                        sql_Exec(Myconn.SqlConn, True, "UPDATE " & LogZKFS.LogTableName & " SET " &
                                 "glg_sParam2=" & str2sqlQuot(NumerWZ) & ", " &
                                 "glg_iParam1=" & id_docg.ToString() & ", " &
                                 "glg_DateTime=" & dt2str(doc_DataWZ, Daty2StrEnum.Dt2StrSQLCast) &
                                 " WHERE glg_Rodzaj=116 AND glg_id=" & rDaneZK.IdZamLog.ToString,
                                 "Błąd aktualizacji informacji o ZK o wystawieniu Awizo")
                    End If

                Else
                    blad("Błąd zapisu dokumentu Avizo Do późniejszego wykorzystania")
                End If
            End If
        Catch ex As Exception
            ' Logging failures are reported but leave the saved file and the True result
            ' unchanged.
            blad("Błąd zapisu dokumentu/pozycji Avizo Do późniejszego wykorzystania", ex)
        End Try
        ' The final release follows the same rule as the failure paths: Adr_k1 is released
        ' separately only when its identifier differs from the buyer's.
        If Adr_K0.Identyfikator <> Adr_k1.Identyfikator Then
            Adr_k1.Zamknij()
            Marshal.ReleaseComObject(Adr_k1)
        End If
        Adr_K0.Zamknij()
        Marshal.ReleaseComObject(Adr_K0)
        Return AwizoWysylkiXML
    End Function


End Class
