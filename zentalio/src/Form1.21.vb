' Builds an EDI purchase-order XML document from an InsERT order document and saves it to the
' export folder. The function loads the contractor and picks the EDI version from it, then rejects
' unsupported versions. It fills four sections under a Document-Order root: a header, the parties,
' one Line per document item, and a summary. Element names and optional fields depend on the
' version: 0 and 2 take one set and 1, 3 and 4 take another. It releases the contractor COM
' object, writes the file under a name that does not clash with an existing file, and marks the
' document as exported.
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False as soon as any stage fails, after reporting the error through blad. No file is
    ''' written and no export flag is set in that case. A subfolder error is the only failure that
    ''' lets the export continue.
    ''' </summary>
    Private Function fs_zam_ZD(ByVal oDoc As InsERT.SuDokument) As Boolean        'True=poprawne zapisanie
        Dim xmlDoke As New Xml.XmlDocument
        Dim xEl4 As Xml.XmlElement
        Dim dzisiaj As Date = Today
        ' Despite its name, this holds the contractor's Symbol from the party section onwards, and
        ' that symbol becomes the per-contractor subfolder name.
        Dim [datE] As String
        Dim wersja As Integer
        Dim TypZam As Integer
        Dim kontra As InsERT.Kontrahent, towar As InsERT.Towar = Nothing
        Dim szczeg As New DataTable
        Dim export_path As String = Me.export_xml_ZD
        Dim numerZ As String = ""
        Dim xEl1, xEl2, xEl3, xel9, xEl10 As Xml.XmlElement
        Dim pozZam As InsERT.SuPozycja
        Dim llPoz As Decimal
        ' Numbering starts at 1 and is incremented after each written line, so lnPoz - 1 is the
        ' number of lines written.
        Dim lnPoz As Short = 1
        ' Running total of all line quantities, reported as TotalOrderedAmount in the summary.
        Dim lnSumaIlosci As Decimal = 0
        Dim gIlble, gTWEanPod As String
        Dim TWEan_kod As Boolean = True
        ' When True, "PL" is prefixed to both tax IDs written for versions 1, 3 and 4.
        Dim NIP_NIEZALEZNY As Boolean
        Dim magazyn As cDaneMagazynu = Nothing

        NIP_NIEZALEZNY = False

        Try
            ' TypZam is kept so the export flag can be set on this document once the file has been
            ' saved.
            TypZam = CInt(oDoc.Identyfikator)
        Catch ex As Exception
            blad("Błąd odczytania typu dokumentu", Nothing, Nothing, Nothing)
            Return False
        End Try

        'if exists demo set flag
        If oDoc.DataWystawienia > DemoData Then
            ' In demo mode the item loop stops after the first line, so the summary then reports
            ' one line at most.
            Demo = True
            lb_werDemo.Visible = True
        End If

        Try
            ' The contractor is needed before anything else, because its ID selects the EDI
            ' version and its NIP selects the PL prefix.
            kontra = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
        Catch ex As Exception
            blad("Błąd wczytania kontrahenta", ex, Nothing, Nothing)
            Return False
        End Try

        wersja = PodajWersjaEDI(CInt(kontra.Identyfikator))

        ' Versions 5 and 6 end the export before any XML is built. Every other value reaches the
        ' version checks below, where 0 and 2 share one layout and 1, 3 and 4 share the other.
        Select Case wersja
            Case 5 'EANCOM97/EDIFACT D.96A
                blad("Eksport nie jest obsługiwany w tej wersji EDI: EANCOM97/EDIFACT D.96A", Nothing, Nothing, Nothing)
                Return False
            Case 6 'KC_Firma
                blad("Eksport nie jest obsługiwany w tej wersji EDI KC_Firma", Nothing, Nothing, Nothing)
                Return False
        End Select


        'sprawdz czy nip jest zawarty w stringu z nipami glowymi (sferaGT) dla których stosować prefiks PL

        If NIPZawarty(konf.VStr7, kontra.NIP.ToString, "") Then
            ' The contractor's NIP is looked up in the configured list konf.VStr7; a match turns
            ' on the PL prefix for tax IDs.
            NIP_NIEZALEZNY = True
        End If


        ' The four sections are appended to the root here, before they are filled, which fixes
        ' their order in the output whatever order the code fills them in.
        Dim dokument As Xml.XmlElement = xmlDoke.AppendChild(xmlDoke.CreateElement("Document-Order"))

        Dim naglowek1 As Xml.XmlElement = dokument.AppendChild(xmlDoke.CreateElement("Order-Header"))
        Dim naglowek2 As Xml.XmlElement = dokument.AppendChild(xmlDoke.CreateElement("Order-Parties"))
        Dim naglowek3 As Xml.XmlElement = dokument.AppendChild(xmlDoke.CreateElement("Order-Lines"))
        Dim naglowek4 As Xml.XmlElement = dokument.AppendChild(xmlDoke.CreateElement("Order-Summary"))

        Try

            If wersja = 0 Or wersja = 2 Then    'EANCOM D.01B i D.96A

                xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("OrderType"))
                xEl1.AppendChild(xmlDoke.CreateTextNode("220"))
            End If

            ' The original number wins when it is present and not empty. Otherwise the full
            ' document number is used, so OrderNumber is never built from an empty value unless
            ' both numbers are empty.
            If Not IsDBNull(oDoc.NumerOryginalny) AndAlso oDoc.NumerOryginalny.ToString.Length > 0 Then     ' NumerOryginalny != null/empty
                numerZ = oDoc.NumerOryginalny.ToString.Trim
            End If

            If numerZ.Trim.Length = 0 Then        ' numerZ == empty
                numerZ = oDoc.NumerPelny
            End If

            xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("OrderNumber"))
            ' The limit is 16 characters for version 0 and 35 for every other version.
            xEl1.AppendChild(xmlDoke.CreateTextNode(obetnij(numerZ, CShort(IIf(wersja = 0, 16, 35)))))

            xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("OrderDate"))
            xEl1.AppendChild(xmlDoke.CreateTextNode(DateConv(oDoc.DataWystawienia)))

            Select Case wersja
                Case 1, 3, 4
                    xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("ExpectedDeliveryDate"))        'data dostawy
                    xEl1.AppendChild(xmlDoke.CreateTextNode(DateConv(oDoc.TerminRealizacji)))
            End Select

            ' PromotionReference is always written as an empty element, and OrderPaymentType below
            ' is empty as well.
            xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("PromotionReference"))
            xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("DocumentFunctionCode"))
            xEl1.AppendChild(xmlDoke.CreateTextNode("O"))

            If wersja = 0 Or wersja = 2 Then
                xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("ResponseType"))
                xEl1.AppendChild(xmlDoke.CreateTextNode("AC"))      '"Auftragsbestätigung"
                xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("OrderPaymentType"))
            End If

            xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("Remarks"))
            ' CDATA lets the free-text remarks contain characters such as & or < without escaping
            ' them.
            xEl1.AppendChild(xmlDoke.CreateCDataSection(obetnij(oDoc.Uwagi, 350)))

            Select Case wersja
                Case 1, 3, 4
                    xEl1 = naglowek1.AppendChild(xmlDoke.CreateElement("OrderCurrency"))                'dla wersji zagranicznych waluta
                    xEl1.AppendChild(xmlDoke.CreateTextNode(obetnij(oDoc.WalutaSymbol, 3)))
            End Select

            ' Buyer is the own company, filled from podmiot row 0 and the ILN in konf.VStr4.
            ' Seller is the contractor, and DeliveryPoint is either the sending warehouse or the
            ' own company again.
            xEl1 = naglowek2.AppendChild(xmlDoke.CreateElement("Buyer"))
            xEl2 = naglowek2.AppendChild(xmlDoke.CreateElement("Seller"))
            xel3 = naglowek2.AppendChild(xmlDoke.CreateElement("DeliveryPoint"))

            xEl1.AppendChild(xmlDoke.CreateElement("ILN")).AppendChild(xmlDoke.CreateTextNode(obetnij(konf.VStr4.Trim, 13)))
            'wpisywanie ILN sieci

            Select Case wersja
                Case 1, 3, 4
                    ' Dashes and spaces are stripped from the NIP before the 13-character limit is
                    ' applied. For example, "123-456-32-18" with the prefix on becomes
                    ' "PL1234563218".
                    xEl1.AppendChild(xmlDoke.CreateElement("TaxID")).AppendChild(xmlDoke.CreateTextNode(obetnij(If(NIP_NIEZALEZNY, "PL", "") & podmiot.Rows(0)("adr_nip").ToString.Trim.Replace("-", "").Replace(" ", ""), 13)))        'PL+NIP
            End Select

            ' Versions 1, 3 and 4 use Name and PostalCode; the others use PartyName and PostCode.
            ' The same rule applies to every party below.
            xEl1.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "Name", "PartyName"))).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_NazwaPelna").ToString, 175)))
            xEl1.AppendChild(xmlDoke.CreateElement("StreetAndNumber")).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_Adres").ToString, 35)))            'ulica i numer (jeden string dla ECOD)

            xEl1.AppendChild(xmlDoke.CreateElement("CityName")).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_Miejscowosc").ToString, 35)))           'miejscowosc

            xEl1.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "PostalCode", "PostCode"))).AppendChild(xmlDoke.CreateTextNode(obetnij(podmiot.Rows(0)("adr_Kod").ToString, 9)))
            xEl1.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode(podmiot.Rows(0)("adr_Panstwo").ToString.Trim))

            xEl2.AppendChild(xmlDoke.CreateElement("ILN")).AppendChild(xmlDoke.CreateTextNode(podaj_iln_kh(0, kontra)))

            [datE] = kontra.Symbol


            Select Case wersja
                Case 1, 3, 4
                    xEl2.AppendChild(xmlDoke.CreateElement("TaxID")).AppendChild(xmlDoke.CreateTextNode(obetnij(If(NIP_NIEZALEZNY, "PL", "") & kontra.NIP.ToString.Replace("-", "").Replace(" ", ""), 13)))          'PL+NIP
            End Select

            xEl2.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "Name", "PartyName"))).AppendChild(xmlDoke.CreateCDataSection(obetnij(kontra.NazwaPelna, 175)))
            ' The street is joined from its parts, adding house and flat numbers only when they
            ' are present. For example, Ulica "Polna", NrDomu "5" and NrLokalu "2" give "Polna
            ' 5/2"; with no flat number the result is "Polna 5".
            xEl2.AppendChild(xmlDoke.CreateElement("StreetAndNumber")).AppendChild(xmlDoke.CreateCDataSection(obetnij(kontra.Ulica + IIf(String.IsNullOrEmpty(kontra.NrDomu), "", " " + kontra.NrDomu) + IIf(String.IsNullOrEmpty(kontra.NrLokalu), "", "/" + kontra.NrLokalu), 35)))            'ulica i numer (jeden string dla ECOD)
            xEl2.AppendChild(xmlDoke.CreateElement("CityName")).AppendChild(xmlDoke.CreateCDataSection(obetnij(kontra.Miejscowosc, 35)))                         'miejscowosc CreateCDataSection
            xEl2.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "PostalCode", "PostCode"))).AppendChild(xmlDoke.CreateTextNode(obetnij(kontra.KodPocztowy, 9)))                  'kod pocztowy

            ' A missing country, or one whose name contains NIEZNANE, falls back to "PL". Any
            ' other name is converted through PodajKodPanstwaISO3166.
            If IsDBNull(kontra.Panstwo) Then
                xEl2.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode("PL"))
            ElseIf kontra.Panstwo.ToString.ToUpper.Contains("NIEZNANE") Then
                xEl2.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode("PL"))
            Else
                xEl2.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode(PodajKodPanstwaISO3166(kontra.Panstwo)))                'nazwa kraju konwertowana z tabeli krajow GT
            End If

            Select Case wersja
                Case 1, 3, 4
                    xEl2.AppendChild(xmlDoke.CreateElement("CodeByBuyer")).AppendChild(xmlDoke.CreateTextNode(obetnij(podaj_iln_kh(2, kontra), 35)))
            End Select

            ' The warehouse data is read only when konf3.VInt4 is zero or more. Otherwise magazyn
            ' stays Nothing and the own-company branch below is taken.
            If konf3.VInt4 >= 0 Then
                magazyn = New cDaneMagazynu(CInt(oDoc.MagazynNadawczyId))
            End If

            ' The warehouse becomes the delivery point only when it has a non-empty GLN. Its name
            ' is still the own company's full name, and its country falls back to the company
            ' country when it has no ISO code.
            If Not magazyn Is Nothing AndAlso Not String.IsNullOrEmpty(magazyn.GLN) Then
                xEl3.AppendChild(xmlDoke.CreateElement("ILN")).AppendChild(xmlDoke.CreateTextNode(obetnij(magazyn.GLN.Trim, 13)))
                xEl3.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "Name", "PartyName"))).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_NazwaPelna").ToString, 175)))
                xEl3.AppendChild(xmlDoke.CreateElement("StreetAndNumber")).AppendChild(xmlDoke.CreateCDataSection(obetnij(magazyn.Adres, 35)))            'ulica i numer (jeden string dla ECOD)
                xEl3.AppendChild(xmlDoke.CreateElement("CityName")).AppendChild(xmlDoke.CreateCDataSection(obetnij(magazyn.Miejscowosc, 35)))           'miejscowosc
                xEl3.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "PostalCode", "PostCode"))).AppendChild(xmlDoke.CreateTextNode(obetnij(magazyn.KodPocztowy, 9)))
                If String.IsNullOrEmpty(magazyn.ISOPanstwo) Then
                    xEl3.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode(podmiot.Rows(0)("adr_Panstwo").ToString.Trim))
                Else
                    xEl3.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode(magazyn.ISOPanstwo.Trim))
                End If
            Else      'brak GLN magazynu - Deliverypoint to sami
                xel3.AppendChild(xmlDoke.CreateElement("ILN")).AppendChild(xmlDoke.CreateTextNode(obetnij(konf.VStr4.Trim, 13)))

                xel3.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "Name", "PartyName"))).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_NazwaPelna").ToString, 175)))
                xel3.AppendChild(xmlDoke.CreateElement("StreetAndNumber")).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_Adres").ToString, 35)))            'ulica i numer (jeden string dla ECOD)
                xel3.AppendChild(xmlDoke.CreateElement("CityName")).AppendChild(xmlDoke.CreateCDataSection(obetnij(podmiot.Rows(0)("adr_Miejscowosc").ToString, 35)))           'miejscowosc
                xel3.AppendChild(xmlDoke.CreateElement(If(1 = wersja Or 3 = wersja Or 4 = wersja, "PostalCode", "PostCode"))).AppendChild(xmlDoke.CreateTextNode(obetnij(podmiot.Rows(0)("adr_Kod").ToString, 9)))
                xel3.AppendChild(xmlDoke.CreateElement("Country")).AppendChild(xmlDoke.CreateTextNode(podmiot.Rows(0)("adr_Panstwo").ToString.Trim))
            End If

            ' ShipFrom is optional and repeats the seller's ILN, using the same lookup as the
            ' Seller element.
            If konf.VBool9 Then
                xEl4 = naglowek2.AppendChild(xmlDoke.CreateElement("ShipFrom"))
                xEl4.AppendChild(xmlDoke.CreateElement("ILN")).AppendChild(xmlDoke.CreateTextNode(podaj_iln_kh(0, kontra)))
            End If


        Catch ex As Exception
            blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
            ' Every failure path after the contractor has loaded closes and releases its COM
            ' object before returning.
            If Not IsNothing(kontra) Then
                kontra.Zamknij()
                Marshal.ReleaseComObject(kontra)
            End If
            Return False
        End Try

        Try

            'najpierw pozycje dokumentu
            For Each pozZam In oDoc.Pozycje 'zamowienie zakupu

                ' Reset for each line, so a one-off service or an item without a product ID writes
                ' an empty EAN.
                gIlble = ""

                If Demo And lnPoz > 1 Then Exit For

                ' The product from the previous line is closed and released before the next one is
                ' loaded, so no more than one product COM object is open at a time.
                If Not towar Is Nothing Then towar.Zamknij() : Marshal.ReleaseComObject(towar) : towar = Nothing
                If Not pozZam.UslugaJednorazowa AndAlso Not IsDBNull(pozZam.TowarId) Then
                    towar = OSF.TwManager.WczytajTowar(pozZam.TowarId)
                    gIlble = obetnij(towar.KodyKreskowe.Podstawowy, 14)
                Else
                    towar = Nothing
                End If


                'zaczynamy od naglowka pozycji:
                'najpierw jest Line-Item
                Dim lItem As Xml.XmlElement = naglowek3.AppendChild(xmlDoke.CreateElement("Line")).AppendChild(xmlDoke.CreateElement("Line-Item"))
                lItem.AppendChild(xmlDoke.CreateElement("LineNumber")).AppendChild(xmlDoke.CreateTextNode(lnPoz.ToString.Trim))
                lItem.AppendChild(xmlDoke.CreateElement("EAN")).AppendChild(xmlDoke.CreateTextNode(gIlble))

                ' One-off lines get the fixed buyer code "JEDNORAZOWY"; catalogue items get a code
                ' derived from the product and the contractor.
                If pozZam.UslugaJednorazowa OrElse IsDBNull(pozZam.TowarId) Then
                    gTWEanPod = "JEDNORAZOWY"
                Else
                    gTWEanPod = PodajSymbolSubiektaTowaruDoECOD(CInt(pozZam.TowarId), kontra, Nothing)
                End If

                lItem.AppendChild(xmlDoke.CreateElement("BuyerItemCode")).AppendChild(xmlDoke.CreateTextNode(obetnij(gTWEanPod, 26)))
                ' SupplierItemCode is always present, but it stays empty when get_bic_towar
                ' returns nothing and for one-off lines.
                Dim sItem As Xml.XmlElement = lItem.AppendChild(xmlDoke.CreateElement("SupplierItemCode"))

                If pozZam.UslugaJednorazowa OrElse IsDBNull(pozZam.TowarId) Then
                    gTWEanPod = ""
                Else
                    gTWEanPod = get_bic_towar(towar, kontra)
                End If
                If Not String.IsNullOrEmpty(gTWEanPod) Then sItem.AppendChild(xmlDoke.CreateTextNode(gTWEanPod))

                ' The description comes from the service name for one-off services, from the
                ' line's Opis for products that CzyTowarJednorazowy flags, and from the product
                ' name otherwise.
                If pozZam.UslugaJednorazowa Then
                    gTWEanPod = pozZam.UslJednNazwa
                Else
                    If CzyTowarJednorazowy(pozZam.TowarId) Then
                        gTWEanPod = pozZam.Opis
                    Else
                        gTWEanPod = pozZam.TowarNazwa
                    End If
                End If

                lItem.AppendChild(xmlDoke.CreateElement("ItemDescription")).AppendChild(xmlDoke.CreateCDataSection(obetnij(gTWEanPod, 70)))
                lItem.AppendChild(xmlDoke.CreateElement("ItemType")).AppendChild(xmlDoke.CreateTextNode("CU"))
                llPoz = CDec(pozZam.IloscJm)
                lnSumaIlosci += llPoz
                ' Quantities are written with three decimals and a dot separator whatever the
                ' culture. For example, 2.5 becomes "2,500" under a comma culture and is written
                ' as "2.500".
                lItem.AppendChild(xmlDoke.CreateElement("OrderedQuantity")).AppendChild(xmlDoke.CreateTextNode(llPoz.ToString("#0.000").Replace(",", ".")))

                ' With konf2.VInt2 set, the pack size comes from TwIloscDetalZbiorcza for
                ' catalogue items. For the one hard-coded NIP, "1" is written when no pack size is
                ' available, and always when the setting is off.
                If konf2.VInt2 <> 0 Then
                    If Not pozZam.UslugaJednorazowa AndAlso Not IsDBNull(pozZam.TowarId) Then
                        gTWEanPod = TwIloscDetalZbiorcza(pozZam.TowarId)
                    Else
                        gTWEanPod = ""
                    End If

                    If Not String.IsNullOrEmpty(gTWEanPod) Then
                        lItem.AppendChild(xmlDoke.CreateElement("OrderedUnitPacksize")).AppendChild(xmlDoke.CreateTextNode(gTWEanPod))
                    ElseIf obetnij(kontra.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Then
                        lItem.AppendChild(xmlDoke.CreateElement("OrderedUnitPacksize")).AppendChild(xmlDoke.CreateTextNode("1"))
                    End If
                ElseIf obetnij(kontra.NIP.ToString.Replace("-", "").Replace(" ", ""), 13) = "5220002860" Then
                    lItem.AppendChild(xmlDoke.CreateElement("OrderedUnitPacksize")).AppendChild(xmlDoke.CreateTextNode("1"))
                End If

                ' The unit of measure is mapped through sgt2ecod_jm, which also receives the EDI
                ' version.
                lItem.AppendChild(xmlDoke.CreateElement("UnitOfMeasure")).AppendChild(xmlDoke.CreateTextNode(sgt2ecod_jm(pozZam.Jm, wersja)))
                llPoz = CDec(pozZam.CenaNettoPoRabacie)
                ' The net price after discount is written with two decimals and a dot separator.
                lItem.AppendChild(xmlDoke.CreateElement("OrderedUnitNetPrice")).AppendChild(xmlDoke.CreateTextNode(llPoz.ToString("#0.00").Replace(",", ".")))
                If wersja = 0 Or wersja = 2 Then
                    ' Versions 0 and 2 carry the delivery date on each line; versions 1, 3 and 4
                    ' carry it once in the header.
                    lItem.AppendChild(xmlDoke.CreateElement("ExpectedDeliveryDate")).AppendChild(xmlDoke.CreateTextNode(DateConv(oDoc.TerminRealizacji)))
                End If
                lnPoz += 1
            Next

            ' The product from the last loop pass is still open here and is released now.
            If Not towar Is Nothing Then
                towar.Zamknij()
                Marshal.ReleaseComObject(towar)
            End If

        Catch ex As Exception
            blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
            If Not IsNothing(kontra) Then
                kontra.Zamknij()
                Marshal.ReleaseComObject(kontra)
            End If
            Return False
        End Try


        Try
            xel9 = naglowek4.AppendChild(xmlDoke.CreateElement("TotalLines"))
            ' Because lnPoz starts at 1, three written lines leave it at 4, which gives TotalLines
            ' = 3.
            xel9.AppendChild(xmlDoke.CreateTextNode((lnPoz - 1).ToString))
            xel10 = naglowek4.AppendChild(xmlDoke.CreateElement("TotalOrderedAmount"))
            ' The quantity total uses four decimals, while each line uses three.
            xel10.AppendChild(xmlDoke.CreateTextNode(lnSumaIlosci.ToString("#0.0000").Replace(",", ".")))
        Catch ex As Exception
            blad("Błąd tworzenia zawartości podsumowania XML", ex, Nothing, Nothing)
            If Not IsNothing(kontra) Then
                kontra.Zamknij()
                Marshal.ReleaseComObject(kontra)
            End If
            Return False
        End Try

        Try
            'zmiana path jesli flaga rozbitych plików ma wartosc TRUE
            If konf3.VBool7 AndAlso Not String.IsNullOrEmpty([datE]) Then
                export_path = IO.Path.Combine(Me.export_xml_ZD, [datE])
                If Not IO.Directory.Exists(export_path) Then
                    IO.Directory.CreateDirectory(export_path)
                End If
            End If
        Catch ex As Exception
            ' A subfolder failure does not stop the export; the file is written to the main export
            ' folder instead.
            blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " & [datE] & NewLine(1) & "Zapis zostanie dokonany w katalogu głównym", ex, Nothing, Nothing)
            export_path = Me.export_xml_ZD
        End Try

        ' The contractor is released before saving, so the save path needs no clean-up of it on
        ' failure.
        If Not IsNothing(kontra) Then
            kontra.Zamknij()
            Marshal.ReleaseComObject(kontra)
        End If
        Dim plik As String, plik2 As String
        Try
            'zapis xml
            plik = IO.Path.Combine(export_path, "ZD " & DateConv(oDoc.DataWystawienia) & "_" & oDoc.NumerPelny.ToString.Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_"))
            plik2 = plik
            ' An existing file is never overwritten. For example, if "x.xml" exists the file
            ' becomes "x_nowy.xml", and if that exists too it becomes "x_nowy_nowy.xml".
            While IO.File.Exists(plik2 & ".xml")
                plik2 = plik2 & "_nowy"
            End While
            ' The export flag is set to 1 only after Save returns, so a failed write leaves the
            ' document unmarked.
            xmlDoke.Save(plik2 & ".xml")     'zamow_nr

            'Zmiana flagi na zakończone(1)
            UstawFlageKategorieEksport(Myconn.SqlConn, TypZam, -1, 1, Date.MinValue, Nothing)

        Catch ex As Exception
            blad("Błąd zapisu pliku XML", ex, Nothing, Nothing)
            Return False
        End Try

        Return True

    End Function
End Class
