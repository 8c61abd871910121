' Imports one purchase invoice or purchase-invoice correction from an XML file into three
' in-memory tables: a header row in DTdokumenty, a position row per invoice line in DTpozycje and
' a VAT row per tax summary line in DTsVat, all linked by the id from newiddok. DodajFZ_XML loads
' the XML, finds the header, lines, summary and parties sections, checks the document kind and
' required parts, then matches the seller to a contractor and each line to a product through
' OSF.KhManager and OSF.TwManager. Each validation failure reports through blad or a message box
' and returns False before any table row is created. On success the header row is added last, the
' file path is queued in LSkasujPlikiXML and True is returned. The contractor and product COM
' objects are closed with Zamknij and released with Marshal.ReleaseComObject on each return path
' after they are loaded.
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' dodaje XML
    ''' </summary>
    Private Function DodajFZ_XML(plik As String, CzyKorekta As Boolean) As Boolean
        Dim xmlFile As New Xml.XmlDocument
        Dim Nodes As Xml.XmlNodeList, SubNodes As Xml.XmlNodeList
        Try
            ' A file that is missing or is not well-formed XML throws here, and the function
            ' reports it and returns False.
            xmlFile.Load(plik)
        Catch ex As Exception
            Call blad("Błąd ładowania pliku xml: " & plik, ex, Nothing, Nothing)
            DodajFZ_XML = False
            Exit Function
        End Try

        'sprawdzam wersję
        If CzyKorekta = True AndAlso WersjaUprawenien < 320 Then
            Call blad("Wersja uprawnień zbyt niska aby wczytać Korektę Zakupu. Należy wykupić aktualizację programu.", Nothing, Nothing, Nothing)
            DodajFZ_XML = False
            Exit Function
        End If
        ' GetElementsByTagName searches the whole document and is case-sensitive. The child
        ' section names below are compared upper-cased, so they match in any letter case.
        Nodes = xmlFile.GetElementsByTagName("Document-Invoice")
        Dim MagID As Integer = -1
        If Nodes.Count < 1 Then
            Call blad("Podany plik nie jest plikiem " & If(CzyKorekta, "korekty ", "") & "faktury zakupu: " & plik, Nothing, Nothing, Nothing)
            DodajFZ_XML = False
            Exit Function
        End If

        Dim Nfn As Xml.XmlNode = Nothing, Nse As Xml.XmlNode = Nothing, Nlp As Xml.XmlNode = Nothing, NSSR As Xml.XmlNode = Nothing, Nra As Xml.XmlNode = Nothing
        Dim NZam As Xml.XmlNode = Nothing, Nsk As Xml.XmlNode = Nothing
        Dim i As Short, j As Short
        ' When more than one Document-Invoice element exists, each later one overwrites the
        ' section references, so the last one found wins.
        For i = 0 To Nodes.Count - 1
            SubNodes = Nodes(i).ChildNodes
            ' An element with no children is skipped through label e2.
            If SubNodes.Count < 1 Then GoTo e2
            For j = 0 To SubNodes.Count - 1
                Select Case SubNodes(j).Name.ToUpper
                    Case "Invoice-Header".ToUpper
                        Nfn = SubNodes(j)
                    Case "Invoice-Lines".ToUpper
                        Nse = SubNodes(j)
                    Case "Invoice-Summary".ToUpper
                        NSSR = SubNodes(j)
                    Case "Invoice-Parties".ToUpper
                        Nsk = SubNodes(j)
                End Select
            Next j
e2:
        Next i
        If NSSR Is Nothing Then GoTo e4
        SubNodes = NSSR.ChildNodes
        If SubNodes.Count < 1 Then GoTo e4
        For j = 0 To SubNodes.Count - 1
            Select Case SubNodes(j).Name.ToUpper
                Case "Tax-Summary".ToUpper
                    Nra = SubNodes(j)
            End Select
        Next j
e4:
        ' Order and Reference are optional children of the header. NZam supplies the order number
        ' and date, and Nlp supplies the corrected invoice reference.
        If Nfn Is Nothing Then GoTo e3
        SubNodes = Nfn.ChildNodes
        If SubNodes.Count < 1 Then GoTo e3
        For j = 0 To SubNodes.Count - 1
            Select Case SubNodes(j).Name.ToUpper
                Case "Order".ToUpper
                    NZam = SubNodes(j)
                Case "Reference".ToUpper
                    Nlp = SubNodes(j)
            End Select
        Next j
e3:
        ' Or does not short-circuit in VB, but each operand is only an Is Nothing test, so
        ' evaluating all of them is harmless.
        If Nfn Is Nothing Or Nse Is Nothing Or NSSR Is Nothing Or firmy Is Nothing Or Nra Is Nothing Then
            'brak sekcji naglowka
            Call blad("Błąd ładowania pliku xml: " & plik & Wspolne_RALSAZA.NewLine(1) & "Plik nie zawiera wszystkich niezbędnych sekcji", Nothing, Nothing, Nothing)
            DodajFZ_XML = False
            Exit Function
        End If
        Dim NSP As Xml.XmlNode = fm_konfiguracja.find_data_sub_xml(Nsk, "Buyer")
        Dim NSD As Xml.XmlNode = fm_konfiguracja.find_data_sub_xml(Nfn, "Delivery")
        Dim NSS As Xml.XmlNode = fm_konfiguracja.find_data_sub_xml(Nsk, "Seller")

        ' A Seller is always required. Buyer or Delivery may be missing, but not both.
        If NSS Is Nothing Or (NSP Is Nothing And NSD Is Nothing) Then
            Call blad("Błąd ładowania pliku xml:  " & plik & vbNewLine & "Plik nie zawiera wszystkich niezbędnych sekcji Sprzedawca/Kupujący", Nothing, Nothing, Nothing)
            DodajFZ_XML = False
            Exit Function
        End If
        'Sprawdzam czy jest płatność podzielona
        Dim VPZ As String
        Dim GLNODB, sVal1, sVal1b, sVal2, Wal As String, NrOrg, NrOrgSGT As String
        Dim VSpr As Integer
        Dim Ostr1, Ostr2, OstrKod, OstrMiasto, OStrNIP, OStrPanstwo, OstrExtID As String, NrKorekta, OpiszKorekty, DataKorekty As String
        Dim VSuma As Short
        Dim VVNetto, VVBrutto, VVVat, VVVNetto, VVVVat, VVPNetto, VVPBrutto, VVPVat As Decimal
        Dim VPDR, VPDR2, VKPI, KodVat, VNrZam, VMNR As String   'do pozycji
        Dim VkBrutto, VkClast, VkNetto, Vklacz, VkQlast, VkQLacz, VkPrClast, VkPrBrutto As Decimal 'do pozycji
        Dim SCValue3, SVVatStawka As Decimal 'do vat
        Dim SVNetto, SVBrutto, SPNetto, SPBrutto, SCNetto, SCBrutto As Decimal   'sumy
        Dim SVCodeKpi As String
        Dim SODB As InsERT.Kontrahent = Nothing
        Dim STW As InsERT.Towar = Nothing
        Dim Vidodb As String
        Dim VKlient, VKlientTmp, VVSG2 As String
        Dim MPPMech As Boolean = False
        Dim DCO, DWS, DGD, DWK, DWK2 As Date
        Dim VPDS, VPDP, VDEP, VPDC As String
        Dim NNrDok As Integer
        Dim BZM As Xml.XmlNode

        Dim LpPozAktualnego As Boolean

        ' -1 stays in VSpr when the seller has no Country element. Otherwise it is replaced by the
        ' id that PodajDanePanstwaWgISO returns.
        VSpr = -1
        SVBrutto = New Decimal
        SVNetto = New Decimal
        SCNetto = New Decimal
        SPNetto = New Decimal
        SCBrutto = New Decimal
        SPBrutto = New Decimal
        VPDR = ""
        VNrZam = ""
        ' 1900-01-01 is the marker for a date that is missing or failed to parse. Later code
        ' compares against it to choose fallbacks.
        DWK2 = New Date(1900, 1, 1)
        NrKorekta = ""
        OpiszKorekty = ""
        DataKorekty = ""
        DCO = New Date(1900, 1, 1)   'data wystawienia
        DWS = New Date(1900, 1, 1)   'data dostawy
        DGD = New Date(1900, 1, 1)   'termin płatności
        DWK = New Date(1900, 1, 1)   'data zamówienia

        If Not NZam Is Nothing Then
            VNrZam = fm_konfiguracja.find_data_xml(NZam, "BuyerOrderNumber")
            VPDR = fm_konfiguracja.find_data_xml(NZam, "BuyerOrderDate")
        End If

        SVCodeKpi = fm_konfiguracja.find_data_xml(Nfn, "DocumentFunctionCode")
        VPDP = fm_konfiguracja.find_data_xml(Nfn, "InvoicePaymentDueDate")
        Wal = fm_konfiguracja.find_data_xml(Nfn, "InvoiceCurrency")

        OStrNIP = fm_konfiguracja.find_data_xml(NSS, "ILN")
        OstrExtID = fm_konfiguracja.find_data_xml(NSS, "TaxID")
        Ostr1 = fm_konfiguracja.find_data_xml(NSS, "StreetAndNumber")
        OstrMiasto = fm_konfiguracja.find_data_xml(NSS, "CityName")
        OstrKod = fm_konfiguracja.find_data_xml(NSS, "PostalCode")
        OStrPanstwo = fm_konfiguracja.find_data_xml(NSS, "Country")

        If Not String.IsNullOrEmpty(OStrPanstwo) Then
            VSpr = PodajDanePanstwaWgISO(OStrPanstwo).Id
        End If

        Call fm_konfiguracja.find_data_xml(NSP, "ILN")
        GLNODB = fm_konfiguracja.find_data_xml(NSD, "DeliveryLocationNumber")
        If Not String.IsNullOrEmpty(GLNODB) Then
            ' MagID stays -1 unless the delivery location number is present. The result of
            ' MagIdFromGLN is written to do_MagId unchanged.
            MagID = MagIdFromGLN(GLNODB)
        End If
        ' Payment form falls back from InvoicePaymentType to InvoicePaymentMeans, and then to the
        ' fixed code "42" when both are blank.
        NrOrg = fm_konfiguracja.find_data_xml(Nfn, "InvoicePaymentType")

        If NrOrg.Trim.Length = 0 Then NrOrg = fm_konfiguracja.find_data_xml(Nfn, "InvoicePaymentMeans")

        If NrOrg.Trim.Length = 0 Then NrOrg = "42"

        VVSG2 = fm_konfiguracja.find_data_xml(Nfn, "Remarks")
        NrOrgSGT = fm_konfiguracja.find_data_xml(Nfn, "InvoiceNumber")
        sVal1 = fm_konfiguracja.find_data_xml(Nfn, "InvoiceDate")
        sVal1b = fm_konfiguracja.find_data_xml(Nfn, "SalesDate")
        ' Upper-casing lets the split-payment test match any letter case. For example "Mechanizm
        ' podzielonej płatności" becomes "MECHANIZM PODZIELONEJ PŁATNOŚCI". That text contains
        ' MECHANIZM, PODZIELONEJ and PŁATNOŚCI, so MPPMech becomes True. The unaccented PLATNOSCI
        ' spelling is accepted too.
        VPZ = fm_konfiguracja.find_data_xml(Nfn, "PaymentInformation").Trim.ToUpper
        If Not String.IsNullOrEmpty(VPZ) Then
            If (VPZ.Contains("MECHANIZM") Or VPZ.Contains("METODA")) AndAlso VPZ.Contains("PODZIELONEJ") AndAlso (VPZ.Contains("PŁATNOŚCI") Or VPZ.Contains("PLATNOSCI")) Then MPPMech = True
        End If
        Ostr2 = fm_konfiguracja.find_data_xml(NSS, "Name")

        ' The document kind must agree with the caller's choice. A correction needs the Reference
        ' section and code C or R, and a plain invoice needs code O or D. Any other combination is
        ' rejected before the contractor lookup.
        If CzyKorekta Then
            If Not Nlp Is Nothing AndAlso (SVCodeKpi = "C" OrElse SVCodeKpi = "R") Then
                NrKorekta = fm_konfiguracja.find_data_xml(Nlp, "InvoiceReferenceNumber")
                DataKorekty = fm_konfiguracja.find_data_xml(Nlp, "InvoiceReferenceDate")
                OpiszKorekty = fm_konfiguracja.find_data_xml(Nfn, "CorrectionReason")
            Else
                Call blad("Błedny rodzaj dokumentu. Nie jest to dokument korekty faktury", Nothing, Nothing, Nothing)
                DodajFZ_XML = False
                Exit Function
            End If
        Else
            If SVCodeKpi <> "O" AndAlso SVCodeKpi <> "D" Then
                'blad
                Call blad("Błedny rodzaj dokumentu. Nie jest to dokument faktury", Nothing, Nothing, Nothing)
                DodajFZ_XML = False
                Exit Function
            End If
        End If

        Try
            ' Each date that is empty, not recognised by IsDate or rejected by Date.TryParse under
            ' the current culture keeps the 1900-01-01 marker. The surrounding Try only stops an
            ' unexpected exception from aborting the import.
            If String.IsNullOrEmpty(sVal1) OrElse Not IsDate(sVal1) OrElse Not Date.TryParse(sVal1, DCO) Then DCO = New Date(1900, 1, 1)
            If String.IsNullOrEmpty(sVal1b) OrElse Not IsDate(sVal1b) OrElse Not Date.TryParse(sVal1b, DWS) Then DWS = New Date(1900, 1, 1)
            If String.IsNullOrEmpty(VPDP) OrElse Not IsDate(VPDP) OrElse Not Date.TryParse(VPDP, DGD) Then DGD = New Date(1900, 1, 1)
            If String.IsNullOrEmpty(VPDR) OrElse Not IsDate(VPDR) OrElse Not Date.TryParse(VPDR, DWK) Then DWK = New Date(1900, 1, 1)
            If String.IsNullOrEmpty(DataKorekty) OrElse Not IsDate(DataKorekty) OrElse Not Date.TryParse(DataKorekty, DWK2) Then DWK2 = New Date(1900, 1, 1)
        Catch ex As Exception
            'blad konwercji daty
        End Try

        ' VKlient is the contractor key used to load the contractor from OSF.KhManager. An empty
        ' result ends the import with False and no message.
        VKlient = ZnajdzKhGlnNIP(OStrNIP, Ostr2, konf.VInt4, "firmy", Ostr1, OstrKod, OstrMiasto, VSpr, OstrExtID, False)
        Try
            ' Val turns non-numeric text into 0, and CShort throws above 32767, which the Catch
            ' also turns into 0. A TotalLines of 0 ends the import at the next check.
            VSuma = CShort(Val(fm_konfiguracja.find_data_xml(NSSR, "TotalLines")))
        Catch ex As Exception
            VSuma = 0
        End Try
        If String.IsNullOrEmpty(VKlient) Or VSuma = 0 Then
            DodajFZ_XML = False
            Exit Function
        End If
        If String.IsNullOrEmpty(Wal) Then Wal = "PLN"

        ' The contractor must still exist in OSF.KhManager. SODB stays loaded until the final
        ' release, because its Identyfikator and Nazwa fill the header row.
        If OSF.KhManager.Istnieje(VKlient) Then
            SODB = OSF.KhManager.Wczytaj(VKlient)
        Else
            MsgBox("Problem ze Sferą lub kontrahent został skasowany", MsgBoxStyle.Critical, Reg_Proj)
            Try
                If Not SODB Is Nothing Then
                    SODB.Zamknij()
                    Marshal.ReleaseComObject(SODB)
                End If
            Catch ex As Exception

            End Try
            DodajFZ_XML = False
            Exit Function
        End If
        ' The first duplicate check uses only the original invoice number and lets the user choose
        ' to import it again. Answering No releases the contractor and returns False.
        If spr_powt(NrOrgSGT) = True Then
            If (MsgBox("Dokument o numerze: " & NrOrgSGT & " jest już dodany. Dodać ponownie ?", vbYesNo, Reg_Proj) = vbNo) Then
                Try
                    If Not SODB Is Nothing Then
                        SODB.Zamknij()
                        Marshal.ReleaseComObject(SODB)
                    End If
                Catch ex As Exception

                End Try
                DodajFZ_XML = False
                Exit Function
            End If
        End If

        'Sprawdzamy czy na dana firme nie jest sgt o taki numerze org
        VKlientTmp = VKlient
        If VKlientTmp.Trim.Length > 0 Then
            ' The second duplicate check is tied to this contractor and to the issue date. It
            ' passes 5 for corrections and 1 for invoices, and a hit returns False without asking
            ' the user.
            If SprPowtorzenieNumeruOrgSGT(NrOrgSGT, VKlientTmp, If(CzyKorekta, 5, 1), DCO, True) = True Then
                'juz jest taki
                Try
                    If Not SODB Is Nothing Then
                        SODB.Zamknij()
                        Marshal.ReleaseComObject(SODB)
                    End If
                Catch ex As Exception

                End Try
                DodajFZ_XML = False
                Exit Function
            End If
        End If
        If DCO = #1/1/1900# Then DCO = DCO
        ' A missing delivery date or payment due date falls back to the issue date, so the header
        ' never gets a 1900 date in these two fields unless the issue date itself is missing.
        If DWS = #1/1/1900# Then DWS = DCO
        If DGD = #1/1/1900# Then DGD = DCO
        ' The header row is filled now but added to DTdokumenty only at the end, after the
        ' position and VAT rows that carry NNrDok in ob_doid and vt_doid.
        Dim tedok As DataRow = DTdokumenty.NewRow
        NNrDok = newiddok()
        tedok("do_id") = NNrDok
        tedok("do_fikod") = VKlient
        tedok("do_fiid") = SODB.Identyfikator
        tedok("do_finazwa") = SODB.Nazwa
        tedok("do_DataWyst") = DCO
        tedok("do_DataDostawy") = DWS
        tedok("do_TerminPl") = DGD
        tedok("do_FormaPl") = NrOrg
        tedok("do_NrOryg") = NrOrgSGT
        tedok("do_Uwagi") = VVSG2
        tedok("do_lpoz") = VSuma
        tedok("do_fiidodb") = SODB.Identyfikator
        tedok("do_waluta") = Wal
        tedok("do_MPP") = MPPMech
        tedok("do_NrKoryg") = NrKorekta
        tedok("do_DataWystKoryg") = DWK2
        tedok("do_MagId") = MagID


        'pozycje
        For i = 0 To Nse.ChildNodes.Count - 1
            VVVNetto = New Decimal
            VVNetto = New Decimal
            Vklacz = New Decimal
            VkPrClast = New Decimal
            VVPNetto = New Decimal
            VkQlast = New Decimal
            VkPrBrutto = New Decimal
            VkNetto = New Decimal
            VVBrutto = New Decimal
            VkQLacz = New Decimal
            VkClast = New Decimal
            VVPBrutto = New Decimal
            VVVVat = New Decimal
            VVPVat = New Decimal
            ' All per-line values are reset each pass, so values from a correction line never
            ' carry into the next line.
            VMNR = ""
            If Nse.ChildNodes(i).Name.ToUpper = "LINE" Then
                BZM = fm_konfiguracja.find_data_sub_xml(Nse.ChildNodes(i), "Line-Item")

                Vidodb = fm_konfiguracja.find_data_xml(BZM, "EAN")
                VKPI = fm_konfiguracja.find_data_xml(BZM, "BuyerItemCode")
                VPDR2 = fm_konfiguracja.find_data_xml(BZM, "SupplierItemCode")

                VPDS = fm_konfiguracja.find_data_xml(BZM, "ItemDescription")
                ' NrOrg is reused here for the unit of measure. The header's payment form was
                ' already copied into tedok, so that value is not affected.
                NrOrg = fm_konfiguracja.find_data_xml(BZM, "UnitOfMeasure")
                ' The serial number is cut to 255 characters before it reaches the product lookup
                ' and ob_Serial.
                VDEP = Strings.Left(fm_konfiguracja.find_data_xml(BZM, "SerialNumber"), 255)

                ' Dots are replaced by commas before parsing so XML decimals such as 12.50 read
                ' correctly under a culture with a comma separator. Any value that is not numeric
                ' becomes 0.
                sVal1 = fm_konfiguracja.find_data_xml(BZM, "InvoiceQuantity").Replace(".", ",")
                Try
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, Vklacz) Then Vklacz = New Decimal
                Catch ex As Exception
                    Vklacz = New Decimal
                End Try

                sVal1 = fm_konfiguracja.find_data_xml(BZM, "InvoiceUnitNetPrice").Replace(".", ",")
                Try
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVVNetto) Then VVVNetto = New Decimal
                Catch ex As Exception
                    VVVNetto = New Decimal
                End Try

                sVal1 = fm_konfiguracja.find_data_xml(BZM, "NetAmount").Replace(".", ",")
                Try
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkClast) Then VkClast = New Decimal
                Catch ex As Exception
                    VkClast = New Decimal
                End Try

                sVal1 = fm_konfiguracja.find_data_xml(BZM, "TaxAmount").Replace(".", ",")
                Try
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVVVat) Then VVVVat = New Decimal
                Catch ex As Exception
                    VVVVat = New Decimal
                End Try

                ' Despite its name, VVNetto holds the line's tax rate in this loop. It is written
                ' to ob_stvat and passed through PodajVATid to the product lookup.
                sVal1 = fm_konfiguracja.find_data_xml(BZM, "TaxRate").Replace(".", ",")
                Try
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVNetto) Then VVNetto = New Decimal
                Catch ex As Exception
                    VVNetto = New Decimal
                End Try

                KodVat = fm_konfiguracja.find_data_xml(BZM, "TaxCategoryCode")
                ' Tax category E stores -1 in place of a rate, both here and for the previous rate
                ' in corrections.
                If KodVat = "E" Then VVNetto = -1

                LpPozAktualnego = True

                If CzyKorekta Then
                    'korekta

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousInvoiceQuantity").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkQlast) Then VkQlast = New Decimal
                    Catch ex As Exception
                        VkQlast = New Decimal
                    End Try

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousInvoiceUnitNetPrice").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkPrClast) Then VkPrClast = New Decimal
                    Catch ex As Exception
                        VkPrClast = New Decimal
                    End Try

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousNetAmount").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVPBrutto) Then VVPBrutto = New Decimal
                    Catch ex As Exception
                        VVPBrutto = New Decimal
                    End Try

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxAmount").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVPVat) Then VVPVat = New Decimal
                    Catch ex As Exception
                        VVPVat = New Decimal
                    End Try

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxRate").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVPNetto) Then VVPNetto = New Decimal
                    Catch ex As Exception
                        VVPNetto = New Decimal
                    End Try
                    VPDC = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxCategoryCode")
                    If VPDC = "E" Then VVPNetto = -1
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionInvoiceQuantity").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkQLacz) Then VkQLacz = New Decimal
                    Catch ex As Exception
                        VkQLacz = New Decimal
                    End Try
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionInvoiceUnitNetPrice").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkPrBrutto) Then VkPrBrutto = New Decimal
                    Catch ex As Exception
                        VkPrBrutto = New Decimal
                    End Try
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionInvoiceUnitNetPrice").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkPrBrutto) Then VkPrBrutto = New Decimal
                    Catch ex As Exception
                        VkPrBrutto = New Decimal
                    End Try
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionNetAmount").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkNetto) Then VkNetto = New Decimal
                    Catch ex As Exception
                        VkNetto = New Decimal
                    End Try
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionGrossAmount").Replace(".", ",")
                    Try
                        If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVBrutto) Then VVBrutto = New Decimal
                    Catch ex As Exception
                        VVBrutto = New Decimal
                    End Try

                    VMNR = fm_konfiguracja.find_data_xml(BZM, "CorrectionReason")

                    ' When konf2.VBool2 is set, a correction line whose previous quantity, price,
                    ' rate, category, net amount and tax equal the current ones is not added. The
                    ' product lookup and row filling below still run for that line.
                    If konf2.VBool2 Then
                        If VkQlast = Vklacz AndAlso VkPrClast = VVVNetto AndAlso VVPNetto = VVNetto AndAlso VVPBrutto = VkClast AndAlso VPDC = KodVat AndAlso VVVVat = VVPVat Then
                            LpPozAktualnego = False
                        End If
                    End If
                End If

                ' The serial number goes in the first of the two optional arguments when
                ' konf2.VMoney2 is 3 and in the second when it is 4. Otherwise both get an empty
                ' string.
                Vidodb = znajdz_tw(Vidodb, VKPI, VPDR2, VPDS, SODB, True, PodajVATid(VVNetto),
                                   If(konf2.VMoney2 = 3 AndAlso Not String.IsNullOrEmpty(VDEP), VDEP, ""),
                                   If(konf2.VMoney2 = 4 AndAlso Not String.IsNullOrEmpty(VDEP), VDEP, ""), VVVNetto, True, True)
                If Not String.IsNullOrEmpty(Vidodb) Then
                    If OSF.TwManager.Istnieje(Vidodb) Then
                        ' A single STW object is reused across lines. The previous product is
                        ' released before the next one is loaded, and the last one is released at
                        ' the end.
                        If Not STW Is Nothing Then
                            STW.Zamknij()
                            Marshal.ReleaseComObject(STW)
                        End If
                        STW = OSF.TwManager.Wczytaj(Vidodb)
                        Dim NTW As DataRow = DTpozycje.NewRow
                        NTW("ob_doid") = NNrDok
                        NTW("ob_twkod") = Vidodb
                        NTW("ob_twnazwa") = VPDS
                        NTW("ob_twid") = STW.Identyfikator
                        NTW("ob_twjm") = NrOrg
                        NTW("ob_il") = Vklacz
                        NTW("ob_CNetto") = VVVNetto
                        NTW("ob_stvat") = VVNetto
                        NTW("ob_Serial") = VDEP
                        NTW("ob_Pil") = VkQlast
                        NTW("ob_PCNetto") = VkPrClast
                        NTW("ob_Pstvat") = VVPNetto
                        NTW("ob_Cil") = VkQLacz
                        NTW("ob_CCNetto") = VkPrBrutto
                        NTW("ob_CWNetto") = VkNetto
                        NTW("ob_CWBrutto") = VVBrutto
                        ' A line without its own correction reason takes the document-level
                        ' CorrectionReason.
                        NTW("ob_CReason") = If(String.IsNullOrEmpty(VMNR.Trim), OpiszKorekty, VMNR)
                        If LpPozAktualnego Then DTpozycje.Rows.Add(NTW)
                    Else
                        ' A product that cannot be loaded only produces a message. That line gets
                        ' no position row, and the import continues.
                        MsgBox("Problem ze Sferą lub towar został skasowany: " & Vidodb, MsgBoxStyle.Critical, Reg_Proj)
                    End If
                End If
                ' When the header had no order number or no valid order date, each line's
                ' Line-Order is tried in turn. The search stops once both values are filled, and a
                ' later line can overwrite the number while the date is still missing.
                If VNrZam.Trim.Length = 0 Or DWK = #1/1/1900# Then
                    BZM = fm_konfiguracja.find_data_sub_xml(Nse.ChildNodes(i), "Line-Order")
                    If Not BZM Is Nothing Then

                        VNrZam = fm_konfiguracja.find_data_xml(BZM, "BuyerOrderNumber")

                        VPDR = fm_konfiguracja.find_data_xml(BZM, "BuyerOrderDate")
                        If String.IsNullOrEmpty(VPDR) OrElse Not IsDate(VPDR) OrElse Not Date.TryParse(VPDR, DWK) Then DWK = New Date(1900, 1, 1)
                    End If
                End If
            End If
        Next i

        ' The order fields are written only with a date after 2000-01-01, so the 1900 marker never
        ' reaches do_DataWystZM.
        If VNrZam.Trim.Length > 0 AndAlso DWK > New Date(2000, 1, 1) Then
            tedok("do_NrZam") = VNrZam
            tedok("do_DataWystZM") = DWK
        End If


        'vat
        For i = 0 To Nra.ChildNodes.Count - 1
            ' Only Tax-Summary-Line children produce VAT rows. Each row adds to the running net
            ' and gross totals for the header.
            If Nra.ChildNodes(i).Name.ToUpper = "Tax-Summary-Line".ToUpper Then

                VVNetto = New Decimal
                VkBrutto = New Decimal
                VVVat = New Decimal
                ' Both -100 defaults are overwritten: SVVatStawka always by the parse below, with
                ' 0 on failure, and VVPNetto only for corrections. A plain invoice therefore
                ' stores -100 in vt_Pstvat.
                SVVatStawka = -100
                VkQlast = New Decimal
                VVBrutto = New Decimal
                VVPVat = New Decimal
                VVPNetto = -100
                SCValue3 = New Decimal
                VkPrBrutto = New Decimal
                VkPrClast = New Decimal

                BZM = Nra.ChildNodes(i)
                sVal1 = fm_konfiguracja.find_data_xml(BZM, "TaxableAmount").Replace(".", ",")

                If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVNetto) Then VVNetto = New Decimal
                sVal1b = fm_konfiguracja.find_data_xml(BZM, "GrossAmount").Replace(".", ",")
                If String.IsNullOrEmpty(sVal1b) OrElse Not IsNumeric(sVal1b) OrElse Not Decimal.TryParse(sVal1b, VkBrutto) Then VkBrutto = New Decimal
                sVal2 = fm_konfiguracja.find_data_xml(BZM, "TaxAmount").Replace(".", ",")
                If String.IsNullOrEmpty(sVal2) OrElse Not IsNumeric(sVal2) OrElse Not Decimal.TryParse(sVal2, VVVat) Then VVVat = New Decimal
                sVal1 = fm_konfiguracja.find_data_xml(BZM, "TaxRate").Replace(".", ",")
                If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, SVVatStawka) Then SVVatStawka = New Decimal
                KodVat = fm_konfiguracja.find_data_xml(BZM, "TaxCategoryCode")
                ' For tax category E the rate is stored as -1 and the tax amount is forced to 0,
                ' whatever the XML says.
                If KodVat = "E" Then
                    SVVatStawka = -1
                    VVVat = New Decimal 'przypadek specjalny
                End If


                If CzyKorekta Then
                    'korekta

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxableAmount").Replace(".", ",")

                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkQlast) Then VkQlast = New Decimal
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxAmount").Replace(".", ",")
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVPVat) Then VVPVat = New Decimal
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxRate").Replace(".", ",")
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VVPNetto) Then VVPNetto = New Decimal

                    VPDC = fm_konfiguracja.find_data_xml(BZM, "PreviousTaxCategoryCode")
                    If VPDC = "E" Then
                        VVPNetto = -1 'przypadek specjalny
                        VVPVat = New Decimal  'przypadek specjalny
                    End If

                    'brutto
                    If VVBrutto = 0 AndAlso VkQlast > 0 Then
                        VVBrutto = VkQlast + VVPVat
                    End If

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionTaxAmount").Replace(".", ",")
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkPrClast) Then VkPrClast = New Decimal
                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionGrossAmount").Replace(".", ",")
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, VkPrBrutto) Then VkPrBrutto = New Decimal

                    sVal1 = fm_konfiguracja.find_data_xml(BZM, "CorrectionTaxableAmount").Replace(".", ",")
                    If String.IsNullOrEmpty(sVal1) OrElse Not IsNumeric(sVal1) OrElse Not Decimal.TryParse(sVal1, SCValue3) Then SCValue3 = New Decimal
                    ' A missing correction gross is rebuilt from the correction net and tax even
                    ' when they are negative. For example -10 and -2.30 give -12.30.
                    If VkPrBrutto = 0 AndAlso SCValue3 <> 0 Then
                        VkPrBrutto = SCValue3 + VkPrClast
                    End If
                End If


                ' A missing gross is rebuilt only for a positive net. For example net 200 and tax
                ' 46 give 246, while a zero or negative net with no gross keeps 0.
                If VkBrutto = 0 AndAlso VVNetto > 0 Then
                    VkBrutto = VVNetto + VVVat
                End If

                Dim NVAT As DataRow = DTsVat.NewRow
                NVAT("vt_doid") = NNrDok
                NVAT("vt_stvat") = SVVatStawka
                NVAT("vt_Netto") = VVNetto
                NVAT("vt_VAT") = VVVat
                NVAT("vt_Brutto") = VkBrutto
                NVAT("vt_Pstvat") = VVPNetto
                NVAT("vt_PNetto") = VkQlast
                NVAT("vt_PVAT") = VVPVat
                NVAT("vt_PBrutto") = VVBrutto
                NVAT("vt_CNetto") = SCValue3
                NVAT("vt_CVAT") = VkPrClast
                NVAT("vt_CBrutto") = VkPrBrutto
                DTsVat.Rows.Add(NVAT)
                SVNetto = SVNetto + VVNetto
                SVBrutto = SVBrutto + VkBrutto
                SPNetto = SPNetto + VkQlast
                SPBrutto = SPBrutto + VVBrutto
                SCNetto = SCNetto + SCValue3
                SCBrutto = SCBrutto + VkPrBrutto

            End If

        Next i

        ' For a correction, do_WartNetto and do_WartBrutto hold the correction differences, with
        ' the previous totals in the P columns and the current totals in the A columns. A plain
        ' invoice stores only the current totals.
        If CzyKorekta Then
            tedok("do_WartNetto") = SCNetto
            tedok("do_WartBrutto") = SCBrutto
            tedok("do_PWartNetto") = SPNetto
            tedok("do_PWartBrutto") = SPBrutto
            tedok("do_AWartNetto") = SVNetto
            tedok("do_AWartBrutto") = SVBrutto
        Else
            tedok("do_WartNetto") = SVNetto
            tedok("do_WartBrutto") = SVBrutto
        End If
        DTdokumenty.Rows.Add(tedok)
        ' Path.GetFullPath stores an absolute path, so the entry does not depend on the current
        ' directory.
        LSkasujPlikiXML.Add(Path.GetFullPath(plik))
        lb_GenEPP.Visible = True
        PGbar.Value = 0
        PGbar.Visible = False
        ' Errors while closing or releasing the COM objects are ignored, so the function still
        ' returns True once the rows are added.
        Try
            If Not STW Is Nothing Then
                STW.Zamknij()
                Marshal.ReleaseComObject(STW)
            End If
            If Not SODB Is Nothing Then
                SODB.Zamknij()
                Marshal.ReleaseComObject(SODB)
            End If
        Catch ex As Exception

        End Try
        DodajFZ_XML = True
        Exit Function


    End Function

End Class
