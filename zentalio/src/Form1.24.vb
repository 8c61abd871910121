' Builds an order-response XML document with the root element "Document-OrderResponse" from a
' Sfera order document and saves it to the confirmation export folder. The buyer and
' delivery-point contractors are loaded first. PodajWersjaEDI then picks a layout variant, and the
' header, parties, one Line per position and the summary are filled in that order, each in its own
' Try that returns False on failure. Mapping rows in DocInfZK.DTDaneMapowaniaDok supply original
' order line numbers, units and ordered quantities, and can be written back. Loaded COM objects
' are closed with Zamknij and freed with Marshal.ReleaseComObject before the function returns.
Imports System.Xml
Imports System.IO
Imports System.Runtime.InteropServices
Imports InsERT
Imports ecodLib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Potwierdzenia zamówień"
    ''' <summary>
    ''' doc_ZamNr and doc_ZamDT go into OrderNumber and OrderDate. potw_Zam_DT is only read, as the
    ''' expected delivery date: in the header for non-zero variants, and on each line for variant 0.
    ''' The result is False when a load or build step fails, otherwise CanExportZK, which reflects
    ''' whether the file was saved.
    ''' </summary>
    Private Function ZK_Potw_EDIXML_ORDERSP(ByVal oDoc As SuDokument, ByVal doc_ZamNr As String, doc_ZamDT As Date, ByRef potw_Zam_DT As Date,
                                         DocInfZK As cDokumentDaneKhZK) As Boolean


        ' The document is kept in memory and written only in the last Try, so a failure in any
        ' earlier section leaves no file behind.
        Dim xmlDoc As New XmlDocument()
        Dim wersjaECOD As Integer
        ' Starts as the main confirmation folder and may later be replaced by a subfolder named
        ' after the buyer's symbol.
        Dim export_catalog As String = export_xml_ZKPotw

        Dim oKh As Kontrahent
        Dim oKhOdb As Kontrahent
        Dim oTw As Towar = Nothing

        Dim dtKhOdb As New DataTable

        Dim kh_symbolProducent As String
        Dim rootNode As XmlElement
        Dim headNode As XmlElement
        Dim deliveryNode As XmlElement
        Dim bodyNode As XmlElement
        Dim partiesNode As XmlElement
        Dim summaryNode As XmlElement
        Dim buyerNode As XmlElement
        Dim sellerNode As XmlElement
        Dim sfNode As XmlElement
        Dim odbNode As XmlElement
        Dim itemNode As XmlElement
        Dim lineitemNode As XmlElement
        Dim positem As SuPozycja
        ' Set when NIPZawarty matches the buyer's NIP against konf.VStr7. Its only effect is the
        ' "PL" prefix on the seller TaxID in non-zero variants.
        Dim dokImportowany As Boolean = False

        Dim illosc As Decimal
        Dim cena As Decimal
        ' Counts the emitted lines from 1. After the loop, lp - 1 is the number of Line elements,
        ' and lp is also the fallback OrderLineNumber.
        Dim lp As Short = 1

        Dim ilosc_total As Integer = 0
        Dim node_text As String


        Dim xmlNazwaPliku As String
        Dim CanExportZK As Boolean = True

        ' An issue date after DemoData switches on the form-level Demo flag and label. With Demo
        ' on, the line loop stops after the first position.
        If oDoc.DataWystawienia > DemoData Then
            Demo = True
            lb_werDemo.Visible = True
        End If

        Try

            ' KontrahentId is the buyer, used for Buyer data, the variant and the folder symbol.
            ' OdbiorcaId fills DeliveryPoint.
            oKh = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
            oKhOdb = OSF.KhManager.WczytajKontrahenta(oDoc.OdbiorcaId)

        Catch ex As Exception
            blad("Błąd wczytania kontrahenta", ex, Nothing, Nothing)
            If oKh IsNot Nothing Then
                oKh.Zamknij()
                Marshal.ReleaseComObject(oKh)
            End If
            Return False
        End Try

        If NIPZawarty(konf.VStr7, oKh.NIP.ToString, "") Then
            dokImportowany = True
        End If


        ' The variant drives the whole layout. Variant 0 adds DetailsOfTransport, PartyName, empty
        ' TelephoneNo/FaxNo and per-line delivery dates. Other values use TaxID, Name, a header
        ' delivery date and LineItemStatus, and variants 1, 3 and 4 write PostalCode instead of
        ' PostCode.
        wersjaECOD = PodajWersjaEDI(oKh.Identyfikator)
        kh_symbolProducent = oKh.Symbol


        ' The top-level sections are appended here in their final order, and children are added
        ' into these nodes later, so output order follows this sequence and not the order of
        ' filling.
        rootNode = xmlDoc.AppendChild(xmlDoc.CreateElement("Document-OrderResponse"))


        headNode = rootNode.AppendChild(xmlDoc.CreateElement("OrderResponse-Header"))
        If wersjaECOD = 0 Then
            deliveryNode = rootNode.AppendChild(xmlDoc.CreateElement("DetailsOfTransport"))

        Else
            ' deliveryNode is only dereferenced inside the wersjaECOD = 0 branch below.
            deliveryNode = Nothing
        End If
        partiesNode = rootNode.AppendChild(xmlDoc.CreateElement("OrderResponse-Parties"))

        bodyNode = rootNode.AppendChild(xmlDoc.CreateElement("OrderResponse-Lines"))
        summaryNode = rootNode.AppendChild(xmlDoc.CreateElement("OrderResponse-Summary"))


        Try


            ' The variant 0 header writes the fixed codes "231" and "O" and leaves
            ' PromotionReference, OrderPaymentType and Remarks empty. OrderResponseNumber is
            ' DocInfZK.IdZam passed through obetnij with 35.
            If wersjaECOD = 0 Then

                Dim docTypeNode = headNode.AppendChild(xmlDoc.CreateElement("OrderResponseType"))
                docTypeNode.AppendChild(xmlDoc.CreateTextNode("231"))
                Dim OrderResponseNumberNode = headNode.AppendChild(xmlDoc.CreateElement("OrderResponseNumber"))
                OrderResponseNumberNode.AppendChild(xmlDoc.CreateTextNode(obetnij(DocInfZK.IdZam.ToString, 35)))
                Dim OrderResponseDateNode = headNode.AppendChild(xmlDoc.CreateElement("OrderResponseDate"))
                OrderResponseDateNode.AppendChild(xmlDoc.CreateTextNode(DateConv(Date.Today)))
                Dim OrderNumberNode As XmlElement = headNode.AppendChild(xmlDoc.CreateElement("OrderNumber"))
                OrderNumberNode.AppendChild(xmlDoc.CreateTextNode(obetnij(doc_ZamNr, 35)))
                Dim OrderDateNode As XmlElement = headNode.AppendChild(xmlDoc.CreateElement("OrderDate"))
                OrderDateNode.AppendChild(xmlDoc.CreateTextNode(DateConv(doc_ZamDT)))
                Dim PromotionReferencNode = headNode.AppendChild(xmlDoc.CreateElement("PromotionReference"))
                Dim DocumentFuncitomCodeNode = headNode.AppendChild(xmlDoc.CreateElement("DocumentFunctionCode"))
                DocumentFuncitomCodeNode.AppendChild(xmlDoc.CreateTextNode("O"))
                Dim PaymentTypeNode As XmlElement = headNode.AppendChild(xmlDoc.CreateElement("OrderPaymentType"))
                Dim remarksNode = headNode.AppendChild(xmlDoc.CreateElement("Remarks"))

                ' Transport elements are emitted empty; only their presence is required by this
                ' layout.
                Dim transportnumberNode = deliveryNode.AppendChild(xmlDoc.CreateElement("TermsOfDelivery"))
                Dim carriernameNode = deliveryNode.AppendChild(xmlDoc.CreateElement("CarrierName"))
            Else

                ' Non-zero variants carry the expected delivery date in the header with a fixed
                ' "00:00" time, the fixed MessageType "OR" and ResponseType "29", and Currency
                ' from the document's currency symbol through obetnij with 3.
                Dim OrderResponseNumberNode = headNode.AppendChild(xmlDoc.CreateElement("OrderResponseNumber"))
                OrderResponseNumberNode.AppendChild(xmlDoc.CreateTextNode(obetnij(DocInfZK.IdZam.ToString, 35)))
                Dim OrderResponseDateNode = headNode.AppendChild(xmlDoc.CreateElement("OrderResponseDate"))
                OrderResponseDateNode.AppendChild(xmlDoc.CreateTextNode(DateConv(Date.Today)))
                Dim ExpectedDeliveryDateNode = headNode.AppendChild(xmlDoc.CreateElement("ExpectedDeliveryDate"))
                ExpectedDeliveryDateNode.AppendChild(xmlDoc.CreateTextNode(DateConv(potw_Zam_DT)))

                Dim ExpectedDeliveryTimeNode = headNode.AppendChild(xmlDoc.CreateElement("ExpectedDeliveryTime"))
                ExpectedDeliveryTimeNode.AppendChild(xmlDoc.CreateTextNode("00:00"))

                Dim OrderNumberNode As XmlElement = headNode.AppendChild(xmlDoc.CreateElement("OrderNumber"))
                OrderNumberNode.AppendChild(xmlDoc.CreateTextNode(obetnij(doc_ZamNr, 35)))
                Dim OrderDateNode As XmlElement = headNode.AppendChild(xmlDoc.CreateElement("OrderDate"))
                OrderDateNode.AppendChild(xmlDoc.CreateTextNode(DateConv(doc_ZamDT)))
                Dim MessageTypeNode = headNode.AppendChild(xmlDoc.CreateElement("MessageType"))
                MessageTypeNode.AppendChild(xmlDoc.CreateTextNode("OR"))
                Dim ResponseType = headNode.AppendChild(xmlDoc.CreateElement("ResponseType"))
                ResponseType.AppendChild(xmlDoc.CreateTextNode("29"))
                Dim remarksNode = headNode.AppendChild(xmlDoc.CreateElement("Remarks"))
                Dim CurrencyNode = headNode.AppendChild(xmlDoc.CreateElement("Currency"))

                CurrencyNode.AppendChild(xmlDoc.CreateTextNode(obetnij(oDoc.WalutaSymbol, 3)))


            End If

            ' All four party elements are created before filling, so Buyer, Seller, DeliveryPoint
            ' and ShipFrom keep this order.
            buyerNode = partiesNode.AppendChild(xmlDoc.CreateElement("Buyer"))
            sellerNode = partiesNode.AppendChild(xmlDoc.CreateElement("Seller"))
            odbNode = partiesNode.AppendChild(xmlDoc.CreateElement("DeliveryPoint"))
            sfNode = partiesNode.AppendChild(xmlDoc.CreateElement("ShipFrom"))

            'Buyer
            buyerNode.AppendChild(xmlDoc.CreateElement("ILN")).AppendChild(xmlDoc.CreateTextNode(obetnij(DocInfZK.ILNBuyer, 13)))

            ' Names go into CDATA sections, so characters such as "&" or "<" in a name need no
            ' escaping. TaxID drops dashes and spaces, so "123-456-78-90" becomes "1234567890".
            If wersjaECOD = 0 Then
                buyerNode.AppendChild(xmlDoc.CreateElement("PartyName")).AppendChild(xmlDoc.CreateCDataSection(obetnij(oKh.NazwaPelna, 175)))
            Else
                buyerNode.AppendChild(xmlDoc.CreateElement("TaxID")).AppendChild(xmlDoc.CreateTextNode(obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13)))
                buyerNode.AppendChild(xmlDoc.CreateElement("Name")).AppendChild(xmlDoc.CreateCDataSection(obetnij(oKh.NazwaPelna, 175)))
            End If
            ' The address is built as Ulica, then " " + NrDomu if present, then "/" + NrLokalu if
            ' present. "Polna", "5", "2" gives "Polna 5/2", and with an empty NrLokalu it gives
            ' "Polna 5".
            buyerNode.AppendChild(xmlDoc.CreateElement("StreetAndNumber")).AppendChild(xmlDoc.CreateCDataSection(
                                                            obetnij(oKh.Ulica + IIf(String.IsNullOrEmpty(oKh.NrDomu), "", " " + oKh.NrDomu) +
                                                                    IIf(String.IsNullOrEmpty(oKh.NrLokalu), "", "/" + oKh.NrLokalu), 35)))


            buyerNode.AppendChild(xmlDoc.CreateElement("CityName")).AppendChild(xmlDoc.CreateCDataSection(obetnij(oKh.Miejscowosc, 35)))
            buyerNode.AppendChild(xmlDoc.CreateElement(IIf(wersjaECOD = 1 Or wersjaECOD = 3 Or wersjaECOD = 4, "PostalCode", "PostCode"))).AppendChild(xmlDoc.CreateTextNode(obetnij(oKh.KodPocztowy, 9)))

            ' A DBNull country falls back to "PL". Otherwise PodajKodPanstwaISO3166 maps the
            ' stored country.
            If IsDBNull(oKh.Panstwo) Then
                buyerNode.AppendChild(xmlDoc.CreateElement("Country")).AppendChild(xmlDoc.CreateTextNode("PL"))
            Else
                buyerNode.AppendChild(xmlDoc.CreateElement("Country")).AppendChild(xmlDoc.CreateTextNode(PodajKodPanstwaISO3166(oKh.Panstwo)))
            End If
            If wersjaECOD = 0 Then
                buyerNode.AppendChild(xmlDoc.CreateElement("TelephoneNo"))
                buyerNode.AppendChild(xmlDoc.CreateElement("FaxNo"))
            End If
            'Seller'a wyciagamy ze sferyGT - z danych firmy dla ktorej produkujemy
            sellerNode.AppendChild(xmlDoc.CreateElement("ILN")).AppendChild(xmlDoc.CreateTextNode(obetnij(konf.VStr4.Trim, 13)))
            ' Seller data comes from the first row of the podmiot table, not from a contractor
            ' object, and the ILN from konf.VStr4. podmiot must have at least one row, or the
            ' header Try fails.
            If wersjaECOD = 0 Then
                sellerNode.AppendChild(xmlDoc.CreateElement(If(wersjaECOD = 0, "PartyName", "Name"))).AppendChild(xmlDoc.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_NazwaPelna").ToString, 175)))
            Else
                ' The TaxID is "PL" when dokImportowany is set, followed by adr_nip without dashes
                ' or spaces, and the whole string goes through obetnij with 13. CodeByBuyer is
                ' added only when DocInfZK provides one.
                sellerNode.AppendChild(xmlDoc.CreateElement("TaxID")).AppendChild(xmlDoc.CreateTextNode(obetnij(If(dokImportowany, "PL", "") + podmiot.Rows(0)("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", ""), 13)))
                If Not String.IsNullOrEmpty(DocInfZK.CodeByBuyer) Then sellerNode.AppendChild(xmlDoc.CreateElement("CodeByBuyer")).AppendChild(xmlDoc.CreateTextNode(obetnij(DocInfZK.CodeByBuyer, 35)))

                sellerNode.AppendChild(xmlDoc.CreateElement("Name")).AppendChild(xmlDoc.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_NazwaPelna").ToString, 175)))
            End If
            sellerNode.AppendChild(xmlDoc.CreateElement("StreetAndNumber")).AppendChild(xmlDoc.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_Adres").ToString, 35)))

            sellerNode.AppendChild(xmlDoc.CreateElement("CityName")).AppendChild(xmlDoc.CreateTextNode(obetnij(podmiot.Rows(0)("adr_Miejscowosc").ToString, 35)))

            sellerNode.AppendChild(xmlDoc.CreateElement(IIf(wersjaECOD = 1 Or wersjaECOD = 3 Or wersjaECOD = 4, "PostalCode", "PostCode"))).AppendChild(xmlDoc.CreateTextNode(obetnij(podmiot.Rows(0)("adr_Kod").ToString, 9)))
            ' Unlike the buyer and delivery point, the seller country is written as stored, only
            ' trimmed, without ISO mapping or a "PL" fallback.
            sellerNode.AppendChild(xmlDoc.CreateElement("Country")).AppendChild(xmlDoc.CreateTextNode(podmiot.Rows(0)("adr_Panstwo").ToString.Trim))
            If wersjaECOD = 0 Then
                sellerNode.AppendChild(xmlDoc.CreateElement("TelephoneNo"))
                sellerNode.AppendChild(xmlDoc.CreateElement("FaxNo"))
            End If

            ' DeliveryPoint takes its ILN from DocInfZK and its address from the OdbiorcaId
            ' contractor. Here the postal code is also guarded against DBNull, with an empty
            ' string.
            odbNode.AppendChild(xmlDoc.CreateElement("ILN")).AppendChild(xmlDoc.CreateTextNode(obetnij(DocInfZK.ILNDeliveryPoint, 13)))
            odbNode.AppendChild(xmlDoc.CreateElement(If(wersjaECOD = 0, "PartyName", "Name"))).AppendChild(xmlDoc.CreateCDataSection(obetnij(oKhOdb.NazwaPelna, 175)))

            odbNode.AppendChild(xmlDoc.CreateElement("StreetAndNumber")).AppendChild(xmlDoc.CreateCDataSection(obetnij(oKhOdb.Ulica + IIf(String.IsNullOrEmpty(oKhOdb.NrDomu), "", " " + oKhOdb.NrDomu) +
                                                                                                                       IIf(String.IsNullOrEmpty(oKhOdb.NrLokalu), "", "/" + oKhOdb.NrLokalu), 35)))
            odbNode.AppendChild(xmlDoc.CreateElement("CityName")).AppendChild(xmlDoc.CreateTextNode(obetnij(oKhOdb.Miejscowosc, 35)))

            odbNode.AppendChild(xmlDoc.CreateElement(IIf(wersjaECOD = 1 Or wersjaECOD = 3 Or wersjaECOD = 4, "PostalCode", "PostCode"))).AppendChild(xmlDoc.CreateTextNode(obetnij(If(IsDBNull(oKhOdb.KodPocztowy), "", oKhOdb.KodPocztowy), 9)))
            If IsDBNull(oKhOdb.Panstwo) Then
                odbNode.AppendChild(xmlDoc.CreateElement("Country")).AppendChild(xmlDoc.CreateTextNode("PL"))
            Else
                odbNode.AppendChild(xmlDoc.CreateElement("Country")).AppendChild(xmlDoc.CreateTextNode(PodajKodPanstwaISO3166(oKhOdb.Panstwo)))
            End If
            If wersjaECOD = 0 Then
                odbNode.AppendChild(xmlDoc.CreateElement("TelephoneNo"))
                odbNode.AppendChild(xmlDoc.CreateElement("FaxNo"))
            End If
            'ShipFrom'a wyciagamy ze sferyGT tylko tak jak Seller
            sfNode.AppendChild(xmlDoc.CreateElement("ILN")).AppendChild(xmlDoc.CreateTextNode(obetnij(konf.VStr4.Trim, 13)))
        Catch ex As Exception
            ' On a header failure, both contractors are released and False is returned before any
            ' line is built or any file written.
            blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
            If oKhOdb IsNot Nothing Then
                oKhOdb.Zamknij()
                Marshal.ReleaseComObject(oKhOdb)
            End If
            If oKh IsNot Nothing Then
                oKh.Zamknij()
                Marshal.ReleaseComObject(oKh)
            End If
            Return False
        End Try

        Try
            'ORDRSPLines
            For Each positem In oDoc.Pozycje

                ' node_text is scratch text reused for EAN, BuyerItemCode, description and pack
                ' size, so it is reset for each position.
                node_text = ""

                ' The check comes before any Towar is loaded, so in demo mode only one Line is
                ' produced and TotalLines is 1.
                If (Demo And lp > 1) Then Exit For
                ' Goods positions load the Towar to read its primary barcode (through obetnij with
                ' 14) for EAN. One-off services and positions without TowarId get an empty EAN and
                ' no Towar object.
                If Not positem.UslugaJednorazowa AndAlso Not IsDBNull(positem.TowarId) Then
                    oTw = OSF.TwManager.WczytajTowar(positem.TowarId)
                    node_text = obetnij(oTw.KodyKreskowe.Podstawowy, 14)
                Else
                    oTw = Nothing
                End If

                Dim OrderedUnitOfMeasure As String = ""

                ' -1 marks "no mapping found". lineDocLine then falls back to lp, and Illosc_zam
                ' falls back to the delivered quantity.
                Dim lineDocNum As Integer = -1
                Dim lineDocLine As Integer = -1

                ' Mapping rows are matched by glg_iParam3 equal to the position's Lp.
                lineDocNum = CInt(positem.Lp)
                Dim Illosc_zam As Decimal = -1


                For Each lineDataRow As DataRow In DocInfZK.DTDaneMapowaniaDok.Rows
                    If lineDataRow("glg_iParam3") = lineDocNum Then

                        ' Only a glg_KhId between 1 and 99998 is taken as the original order line
                        ' number. Rows outside that range are skipped, and the search goes on.
                        If Not IsDBNull(lineDataRow("glg_KhId")) AndAlso (lineDataRow("glg_KhId") > 0 AndAlso lineDataRow("glg_KhId") < 99999) Then

                            lineDocLine = CInt(lineDataRow("glg_KhId"))

                            'jm oryginalna w enovie
                            If (DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4) AndAlso
                                (
                                  Not IsDBNull(lineDataRow("glg_sParam1")) AndAlso Not String.IsNullOrEmpty(lineDataRow("glg_sParam1").ToString.Trim)
                                 ) Then
                                ' glg_Status holds the ordered quantity times 10000, rounded to 3
                                ' decimals, so 25000 becomes 2.5. A negative status keeps -1,
                                ' meaning the delivered quantity is used.
                                OrderedUnitOfMeasure = lineDataRow("glg_sParam1").ToString.Trim
                                Illosc_zam = If(lineDataRow("glg_Status") < 0, -1, Math.Round(lineDataRow("glg_Status") / 10000, 3))
                            End If

                            ' A unit taken from the mapping row is kept as it is. Otherwise the
                            ' Sfera unit is converted and written back into the mapping row, which
                            ' changes the caller's DocInfZK table. If no row matches the line, the
                            ' Sfera unit is converted below.
                            If Not String.IsNullOrEmpty(OrderedUnitOfMeasure) Then Exit For

                            OrderedUnitOfMeasure = sgt2ecod_jm(positem.Jm, wersjaECOD)
                            lineDataRow("glg_sParam1") = OrderedUnitOfMeasure

                            ' Only the first qualifying row for a position is used; later rows
                            ' with the same glg_iParam3 are ignored.
                            Exit For
                        End If
                    End If
                Next
                ' When no row qualified, the converted Sfera unit is used for this line only and
                ' is not stored in the mapping table.
                If String.IsNullOrEmpty(OrderedUnitOfMeasure) Then OrderedUnitOfMeasure = sgt2ecod_jm(positem.Jm, wersjaECOD)

                lineitemNode = bodyNode.AppendChild(xmlDoc.CreateElement("Line"))
                itemNode = lineitemNode.AppendChild(xmlDoc.CreateElement("Line-Item"))


                ' LineNumber is the running output counter, not positem.Lp, so it stays gapless
                ' even when position numbers are not.
                itemNode.AppendChild(xmlDoc.CreateElement("LineNumber")).AppendChild(xmlDoc.CreateTextNode(lp.ToString.Trim))


                If DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4 Or DocInfZK.WersjaECOD = 1 Then
                    If lineDocLine > 0 Then
                        itemNode.AppendChild(xmlDoc.CreateElement("OrderLineNumber")).AppendChild(xmlDoc.CreateTextNode(If(DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4, lineDocLine.ToString("00000"), lineDocLine.ToString)))
                    Else
                        itemNode.AppendChild(xmlDoc.CreateElement("OrderLineNumber")).AppendChild(xmlDoc.CreateTextNode(If(DocInfZK.WersjaECOD = 3 Or DocInfZK.WersjaECOD = 4, lp.ToString("00000"), lp.ToString)))
                    End If
                End If


                itemNode.AppendChild(xmlDoc.CreateElement("EAN")).AppendChild(xmlDoc.CreateTextNode(node_text))
                If wersjaECOD > 0 Then

                    itemNode.AppendChild(xmlDoc.CreateElement("LineItemStatus")).AppendChild(xmlDoc.CreateTextNode("5"))

                End If
                ' One-off services and positions without TowarId get the literal "JEDNORAZOWY".
                ' Other positions use PodajSymbolSubiektaTowaruDoECOD for the buyer, through
                ' obetnij with 26.
                itemNode.AppendChild(xmlDoc.CreateElement("SupplierItemCode")).AppendChild(xmlDoc.CreateTextNode(obetnij(If(IsDBNull(positem.TowarId) OrElse positem.UslugaJednorazowa, "JEDNORAZOWY", PodajSymbolSubiektaTowaruDoECOD(positem.TowarId, oKh, Nothing)), 26)))
                ' The BuyerItemCode element is always emitted, but it gets text only when
                ' get_bic_towar returns a non-empty code for a goods position.
                Dim nodeBuyerItemCode As XmlElement = itemNode.AppendChild(xmlDoc.CreateElement("BuyerItemCode"))
                If IsDBNull(positem.TowarId) OrElse positem.UslugaJednorazowa Then
                    node_text = ""
                Else
                    node_text = get_bic_towar(oTw, oKh)
                End If
                If Not String.IsNullOrEmpty(node_text) Then
                    nodeBuyerItemCode.AppendChild(xmlDoc.CreateTextNode(node_text))
                End If

                ' The description comes from the one-off service name, from the position's Opis
                ' for goods marked by CzyTowarJednorazowy, or else from the goods name. It goes
                ' into CDATA through obetnij with 70.
                If positem.UslugaJednorazowa Then
                    node_text = positem.UslJednNazwa
                Else
                    If CzyTowarJednorazowy(positem.TowarId) Then
                        node_text = positem.Opis
                    Else
                        node_text = positem.TowarNazwa
                    End If
                End If

                itemNode.AppendChild(xmlDoc.CreateElement("ItemDescription")).AppendChild(xmlDoc.CreateCDataSection(obetnij(node_text, 70)))
                If wersjaECOD = 0 Then
                    itemNode.AppendChild(xmlDoc.CreateElement("SubstituteEAN"))
                    itemNode.AppendChild(xmlDoc.CreateElement("BuyerSubstituteItemCode"))
                    itemNode.AppendChild(xmlDoc.CreateElement("SubstituteItemDescription"))
                    itemNode.AppendChild(xmlDoc.CreateElement("ItemStatus")).AppendChild(xmlDoc.CreateTextNode("5"))
                    itemNode.AppendChild(xmlDoc.CreateElement("ItemType")).AppendChild(xmlDoc.CreateTextNode("CU"))
                End If
                ' Without a mapped quantity, ordered equals delivered and the difference is 0.
                ' With ordered 10 and delivered 8, the line writes "10.000", "8.000" and "2.000".
                ' Replacing "," with "." keeps a dot separator under a Polish culture.
                illosc = CDec(positem.IloscJm)
                ilosc_total += illosc
                If Illosc_zam < 0 Then Illosc_zam = illosc


                itemNode.AppendChild(xmlDoc.CreateElement("OrderedQuantity")).AppendChild(xmlDoc.CreateTextNode(Illosc_zam.ToString("#0.000").Replace(",", ".")))

                itemNode.AppendChild(xmlDoc.CreateElement("QuantityToBeDelivered")).AppendChild(xmlDoc.CreateTextNode(illosc.ToString("#0.000").Replace(",", ".")))
                illosc = Illosc_zam - illosc
                itemNode.AppendChild(xmlDoc.CreateElement("QuantityDifference")).AppendChild(xmlDoc.CreateTextNode(illosc.ToString("#0.000").Replace(",", ".")))

                ' With konf2.VInt2 non-zero, OrderedUnitPacksize comes from TwIloscDetalZbiorcza.
                ' For the buyer whose cleaned NIP equals the literal in the code, "1" is written
                ' when no pack size is available, in either branch.
                If konf2.VInt2 <> 0 Then

                    If IsDBNull(positem.TowarId) OrElse positem.UslugaJednorazowa Then
                        node_text = ""
                    Else
                        node_text = TwIloscDetalZbiorcza(positem.TowarId)
                    End If

                    If Not String.IsNullOrEmpty(node_text) Then
                        itemNode.AppendChild(xmlDoc.CreateElement("OrderedUnitPacksize")).AppendChild(xmlDoc.CreateTextNode(node_text))
                    ElseIf obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Then 'odbiorca nie uzupełnia ilości detalicznego towaru
                        itemNode.AppendChild(xmlDoc.CreateElement("OrderedUnitPacksize")).AppendChild(xmlDoc.CreateTextNode("1"))
                    End If
                Else
                    If obetnij(oKh.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Then 'odbiorca nie uzupełnia ilości detalicznego towaru
                        itemNode.AppendChild(xmlDoc.CreateElement("OrderedUnitPacksize")).AppendChild(xmlDoc.CreateTextNode("1"))
                    End If
                End If


                itemNode.AppendChild(xmlDoc.CreateElement("UnitOfMeasure")).AppendChild(xmlDoc.CreateTextNode(OrderedUnitOfMeasure))

                ' The net price after discount is written with two decimals and a dot, so 12.5
                ' becomes "12.50". Discount stays empty.
                cena = CDec(positem.CenaNettoPoRabacie)
                itemNode.AppendChild(xmlDoc.CreateElement("OrderedUnitNetPrice")).AppendChild(xmlDoc.CreateTextNode(cena.ToString("#0.00").Replace(",", ".")))

                itemNode.AppendChild(xmlDoc.CreateElement("Discount"))

                ' Variant 0 repeats the expected delivery date on every line instead of in the
                ' header.
                If wersjaECOD = 0 Then
                    itemNode.AppendChild(xmlDoc.CreateElement("ExpectedDeliveryDate")).AppendChild(xmlDoc.CreateTextNode(DateConv(potw_Zam_DT)))
                    itemNode.AppendChild(xmlDoc.CreateElement("ExpectedDeliveryTime")).AppendChild(xmlDoc.CreateTextNode("00:00"))

                End If
                ' The Towar is released at the end of each iteration, so at most one goods COM
                ' object is open at a time.
                If oTw IsNot Nothing Then
                    oTw.Zamknij()
                    Marshal.ReleaseComObject(oTw)
                    oTw = Nothing
                End If
                lp += 1


            Next
            ' This releases a Towar still held if the loop ended while oTw was not yet cleared.
            If oTw IsNot Nothing Then
                oTw.Zamknij()
                Marshal.ReleaseComObject(oTw)
            End If
        Catch ex As Exception
            ' On a line failure, the current Towar and both contractors are released and False is
            ' returned; nothing is saved.
            blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
            If oTw IsNot Nothing Then
                oTw.Zamknij()
                Marshal.ReleaseComObject(oTw)
            End If
            If oKhOdb IsNot Nothing Then
                oKhOdb.Zamknij()
                Marshal.ReleaseComObject(oKhOdb)
            End If

            If oKh IsNot Nothing Then
                oKh.Zamknij()
                Marshal.ReleaseComObject(oKh)
            End If
            Return False

        End Try

        Try
            ' Three positions leave lp at 4, so TotalLines is "3".
            summaryNode.AppendChild(xmlDoc.CreateElement("TotalLines")).AppendChild(xmlDoc.CreateTextNode((lp - 1).ToString))
        Catch ex As Exception
            blad("Błąd tworzenia zawartości podsumowania XML", ex, Nothing, Nothing)
            If oKhOdb IsNot Nothing Then
                oKhOdb.Zamknij()
                Marshal.ReleaseComObject(oKhOdb)
            End If


            If oKh IsNot Nothing Then
                oKh.Zamknij()
                Marshal.ReleaseComObject(oKh)
            End If
            Return False
        End Try


        Try
            ' When konf.VBool6 is set, files go into a subfolder named after the buyer's Symbol,
            ' created if missing. An empty symbol keeps the main folder.
            If konf.VBool6 AndAlso Not String.IsNullOrEmpty(kh_symbolProducent) Then
                export_catalog = Path.Combine(export_xml_ZKPotw, kh_symbolProducent)
                If Not Directory.Exists(export_catalog) Then
                    Directory.CreateDirectory(export_catalog)
                End If
            End If
        Catch ex As Exception
            ' A folder error does not stop the export: the message is shown and saving goes on in
            ' the main folder.
            blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " + kh_symbolProducent + NewLine(1) + "Zapis zostanie dokonany w katalogu głównym", ex, Nothing, Nothing)
            export_catalog = export_xml_ZKPotw
        End Try


        Try
            ' Backslash, slash, question mark, space and colon in the document number become "_",
            ' so "ZK 7/A" becomes "ZK_7_A".
            xmlNazwaPliku = Path.Combine(export_catalog, "ZK " + DateConv(CDate(oDoc.DataWystawienia)) + "_" + oDoc.NumerPelny.ToString.Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_"))
            ' Existing files are never overwritten. "_nowy" is appended until the name is free, so
            ' X.xml becomes X_nowy.xml and then X_nowy_nowy.xml.
            While File.Exists(xmlNazwaPliku + ".xml")
                xmlNazwaPliku += "_nowy"
            End While
            xmlDoc.Save(xmlNazwaPliku + ".xml")
        Catch ex As Exception
            blad("Błąd zapisu pliku XML", ex, Nothing, Nothing)
            ' A save failure only changes the result; the contractors are still released below.
            CanExportZK = False
        End Try

        ' This releases both contractors on the path where all build steps succeeded, whether or
        ' not the save worked.
        If oKhOdb IsNot Nothing Then
            oKhOdb.Zamknij()
            Marshal.ReleaseComObject(oKhOdb)
        End If
        If oKh IsNot Nothing Then
            oKh.Zamknij()
            Marshal.ReleaseComObject(oKh)
        End If
        Return CanExportZK
    End Function

#End Region
End Class
