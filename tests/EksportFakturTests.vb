Imports System.Globalization
Imports System.Reflection
Imports System.Xml
Imports fenrerex

''' <summary>
''' Sales invoices and corrections written from the main window as a
''' user does it (the mode button, bt_dodaj with the document picker, bt_generuj), the written file
''' read back; the grid keys F3/F4/F5. The sample documents: FS 1/2026 (id 3, payer 1 SIEC-MARKET,
''' recipient 2 MARKET-KRK), FS 2/2026 (id 5, customer 3 DELTA), KFS 1/2026 (id 6, corrects FS
''' 1/2026: coffee 10 -> 8). The program runs as the unlicensed demo: 1 line per document.
''' </summary>
Public Class EksportFakturTests

    <Fact>
    Public Sub FakturaXml_PlikFlagaKategoriaLog()
        Using p = ProgramStart.Uruchom()
            Dim k2 = Konf(p, "konf2")
            k2.VInt6 = 1    ' export flag "Pilne" (number 1)
            k2.VInt7 = 1    ' export category "Sprzedaż"
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026")
            Dim okna = Generuj(p)

            Assert.Contains(okna, Function(t) t.Contains("Wersja Demo programu"))
            Dim plik = Path.Combine(p.Katalog, "FS", "FS 2026-01-15_FS_1_2026.xml")
            Assert.Equal({plik}, Directory.GetFiles(p.Katalog, "*", SearchOption.AllDirectories))
            Dim x As New XmlDocument
            x.Load(plik)
            Dim h = "/Document-Invoice/Invoice-Header/"
            Assert.Equal("FS 1/2026", W(x, h & "InvoiceNumber"))
            Assert.Equal("2026-01-15", W(x, h & "InvoiceDate"))
            Assert.Equal("2026-01-29", W(x, h & "InvoicePaymentDueDate"))
            Assert.Equal("14", W(x, h & "InvoicePaymentTerms"))
            Assert.Equal("O", W(x, h & "DocumentFunctionCode"))
            Assert.Equal("ZAM/0017/2026", W(x, h & "Order/BuyerOrderNumber"))
            Assert.Equal("2026-01-12", W(x, h & "Order/BuyerOrderDate"))
            Assert.Equal("5901234000024", W(x, h & "Delivery/DeliveryLocationNumber"))
            Assert.Equal("Kraków", W(x, h & "Delivery/CityName"))
            Dim s = "/Document-Invoice/Invoice-Parties/"
            Assert.Equal("5901234000017", W(x, s & "Buyer/ILN"))
            Assert.Equal("6770023454", W(x, s & "Buyer/TaxID"))
            Assert.Equal("Sieć Market Sp. z o.o.", W(x, s & "Buyer/Name"))
            Assert.Equal("5909999000013", W(x, s & "Seller/ILN"))
            Assert.Equal("7251801126", W(x, s & "Seller/TaxID"))
            Assert.Equal("100234", W(x, s & "Seller/CodeByBuyer"))
            Dim linie = x.SelectNodes("/Document-Invoice/Invoice-Lines/Line/Line-Item")
            Assert.Equal(1, linie.Count)     ' demo: the first line only
            Assert.Equal("5901111001014", linie(0)("EAN").InnerText)
            Assert.Equal("10.000", linie(0)("InvoiceQuantity").InnerText)
            Assert.Equal("PCE", linie(0)("UnitOfMeasure").InnerText)
            Assert.Equal("40.50", linie(0)("InvoiceUnitNetPrice").InnerText)
            Assert.Equal("23.00", linie(0)("TaxRate").InnerText)
            Assert.Equal("93.15", linie(0)("TaxAmount").InnerText)
            Assert.Equal("405.00", linie(0)("NetAmount").InnerText)
            Dim z = "/Document-Invoice/Invoice-Summary/"
            Assert.Equal("1", W(x, z & "TotalLines"))
            Assert.Equal("575.00", W(x, z & "TotalNetAmount"))
            Assert.Equal("106.75", W(x, z & "TotalTaxAmount"))
            Assert.Equal("681.75", W(x, z & "TotalGrossAmount"))
            Assert.Equal({"23.00:405.00:93.15", "8.00:170.00:13.60"},
                         x.SelectNodes(z & "Tax-Summary/Tax-Summary-Line").Cast(Of XmlNode).Select(Function(n) n("TaxRate").InnerText & ":" & n("TaxableAmount").InnerText & ":" & n("TaxAmount").InnerText))

            ' flagged, categorised, logged; the document left the list
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT dok_KatId FROM dok__Dokument WHERE dok_Id=3")))
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM fl_Wartosc WHERE flw_IdObiektu=3 AND flw_IdGrupyFlag=4 AND flw_IdFlagi=1")))
            Assert.Equal("ZAM/0017/2026", CStr(Wartosc(p.Baza, "SELECT glg_sParam1 FROM ralsaza_LogEcodZKFS WHERE glg_Rodzaj=102 AND glg_DokId=3")))
            Assert.Equal(2L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM ralsaza_LogEcodZKFS L JOIN ralsaza_LogEcodZKFS H ON L.glg_DokId=H.glg_Id WHERE L.glg_Rodzaj=202 AND H.glg_Rodzaj=102")))
            Assert.Empty(CType(p.Pole("DTdokumenty"), DataTable).Select())
        End Using
    End Sub

    <Fact>
    Public Sub FakturaEdifact_SegmentyIlosciSumy()
        Using p = ProgramStart.Uruchom()
            WersjaEdiKontrahenta(p, 1, 5)
            Ustaw(p, "WersjaUprawenien", 320)   ' EDIFACT needs the licence level 320
            IloscDetalicznaTowaru(p, 1, "kg", 1D)
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026")
            Generuj(p)

            Dim seg = Segmenty(Path.Combine(p.Katalog, "FS", "FS 2026-01-15_FS_1_2026.edi"))
            Assert.Equal("UNA:+.? ", seg(0))
            Assert.StartsWith("UNB+UNOD:3+5909999000013:14+5901234000017:14+", seg(1))
            Assert.Matches("^UNH\+\d{12}\+INVOIC:D:96A:UN:EAN008$", seg(2))
            Assert.Equal("BGM+380+FS 1/2026+9", seg(3))
            Assert.Contains("DTM+137:20260115:102", seg)
            Assert.Contains("PAI+1:14:42", seg)           ' credit: payment to a bank account
            Assert.Contains("RFF+DQ:FS 1/2026", seg)
            Assert.Equal("DTM+171:20260112:102", seg(seg.IndexOf("RFF+ON:ZAM/0017/2026") + 1))
            Assert.Contains("NAD+BY+5901234000017::9++Sieć Market Sp. z o.o.+Handlowa 10+Warszawa++02-001+PL", seg)
            Assert.Contains("NAD+DP+5901234000024::9++Sieć Market Sp. z o.o. Sklep nr 12:Kraków+Długa 12/3+Kraków++31-147+PL", seg)
            Assert.Contains("NAD+SU+5909999000013::9++Hurtownia Spożywcza Przykład Sp. z:o.o.+ul. Magazynowa 5+Poznań++61-001+PL", seg)
            Assert.Contains("RFF+VA:7251801126", seg)
            Assert.Contains("PAT+1++5:3:D:14", seg)
            Assert.Contains("DTM+13:20260129:102", seg)
            Dim lin = seg.IndexOf("LIN+1++5901111001014:EN")
            Assert.True(lin > 0)
            Dim linia = seg.Skip(lin).TakeWhile(Function(t) t <> "UNS+S").ToList()
            Assert.Single(seg.Where(Function(t) t.StartsWith("LIN+")))      ' demo: one line
            Assert.Contains("QTY+47:10.000:PCE", linia)
            Assert.Contains("QTY+59:1.000:KGM", linia)    ' retail units in the unit: their count and unit
            Assert.Contains("MOA+203:405.00", linia)
            Assert.Contains("PRI+AAA:40.50:::1:PCE", linia)
            Assert.Contains("MOA+124:93.15", linia)
            Dim uns = seg.IndexOf("UNS+S")
            Assert.Equal("CNT+2:1", seg(uns + 1))
            Assert.Contains("MOA+79:575.00", seg.Skip(uns))
            Assert.Contains("MOA+176:106.75", seg.Skip(uns))
            Assert.Contains("MOA+77:681.75", seg.Skip(uns))
            ' envelope: UNT counts UNH .. UNT, UNT and UNZ repeat the references of UNH and UNB
            Dim unt = seg(seg.Count - 2).Split("+"c)
            Assert.Equal("UNT", unt(0))
            Assert.Equal(seg.Count - 3, CInt(unt(1)))
            Assert.Equal(seg(2).Split("+"c)(1), unt(2))
            Assert.Equal("UNZ+1+" & seg(1).Split("+"c)(5), seg(seg.Count - 1))
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM ralsaza_LogEcodZKFS WHERE glg_Rodzaj=102 AND glg_DokId=3")))
        End Using
    End Sub

    ''' <summary>
    ''' fs_xml picks the format by the customer's EDI version (its custom field, else the version of
    ''' the configuration): XML for customer 1 (none set), KC-Firma text for customer 3 (6); EDIFACT
    ''' (5) is refused below the licence level 320.
    ''' </summary>
    <Fact>
    Public Sub WyborFormatuWgWersjiEdi_KCFirma_EdifactTylkoOd320()
        Using p = ProgramStart.Uruchom()
            WersjaEdiKontrahenta(p, 3, 6)
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026", "FS 2/2026")
            Zaznacz(p, 1)       ' the user looks at the second row before writing: the rows go, the program stays
            Generuj(p)

            Dim fs = Path.Combine(p.Katalog, "FS")
            Assert.Equal({"FS 2026-01-15_FS_1_2026.xml", "FS 2026-01-22_FS_2_2026.txt"}, Directory.GetFiles(fs).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            ' KC-Firma: one line per invoice line (demo: one), 8 fields, code page 852
            Dim linie = File.ReadAllLines(Path.Combine(fs, "FS 2026-01-22_FS_2_2026.txt"), Text.Encoding.GetEncoding(852))
            Dim pola = Assert.Single(linie).Split(";"c)
            Assert.Equal(8, pola.Length)
            Assert.Equal("5901111001021", pola(0))
            Assert.Equal(24D, Liczba(pola(1)))
            Assert.Equal("12,50", pola(2))
            Assert.Equal("Herbata czarna 100 torebek", pola(3))
            Assert.Equal(23D, Liczba(pola(4)))
            Assert.Equal("09023000", pola(5))
            Assert.Equal("szt", pola(6))
            Assert.Equal("FS 2/2026", pola(7))
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM ralsaza_LogEcodZKFS WHERE glg_Rodzaj=102 AND glg_DokId=5")))

            WersjaEdiKontrahenta(p, 3, 5)
            Dodaj(p, "FS 2/2026")
            Dim okna = Generuj(p)
            Assert.Contains(okna, Function(t) t.Contains("EDIFACT wymaga zakupu nowszej wersji"))
            Assert.Empty(Directory.GetFiles(fs, "*.edi"))
            Assert.Single(CType(p.Pole("DTdokumenty"), DataTable).Select())
        End Using
    End Sub

    ''' <summary>
    ''' File naming: the customer's subfolder (konf.VBool7), "_nowy" beside an existing file, and
    ''' "/" written as "-" in the number when the own NIP is on the program's list of such firms
    ''' (licence level above 320).
    ''' </summary>
    <Fact>
    Public Sub NazwaPliku_PodkatalogNowyMyslnik()
        Dim baza = NowaBaza("Z")
        Wartosc(baza, "UPDATE adr__Ewid SET adr_NIP='887-766-55-44' WHERE adr_Id=1")
        Using p = ProgramStart.Uruchom(baza)
            Ustaw(p, "WersjaUprawenien", 338)
            Konf(p, "konf").VBool7 = True
            Dim kat = Path.Combine(p.Katalog, "FS", "SIEC-MARKET")
            Directory.CreateDirectory(kat)
            File.WriteAllText(Path.Combine(kat, "FS 2026-01-15_FS_1-2026.xml"), "")
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026")
            Generuj(p)

            Dim plik = Path.Combine(kat, "FS 2026-01-15_FS_1-2026_nowy.xml")
            Assert.True(File.Exists(plik), String.Join(", ", Directory.GetFiles(p.Katalog, "*", SearchOption.AllDirectories)))
            Dim x As New XmlDocument
            x.Load(plik)
            Assert.Equal("FS 1-2026", W(x, "/Document-Invoice/Invoice-Header/InvoiceNumber"))
        End Using
    End Sub

    <Fact>
    Public Sub KorektaXml_PrzedPoRoznicaTabelaVat()
        Using p = ProgramStart.Uruchom()
            Konf(p, "konf2").VInt6 = 1
            p.Kliknij("RB_KFS_OUT")
            Dodaj(p, "KFS 1/2026")
            Generuj(p)

            Dim plik = Path.Combine(p.Katalog, "FS", "KFS 2026-01-28_KFS_1_2026.xml")
            Dim x As New XmlDocument
            x.Load(plik)
            Dim h = "/Document-Invoice/Invoice-Header/"
            Assert.Equal("KFS 1/2026", W(x, h & "InvoiceNumber"))
            Assert.Equal("C", W(x, h & "DocumentFunctionCode"))
            Assert.Equal("FS 1/2026", W(x, h & "Reference/InvoiceReferenceNumber"))
            Assert.Equal("2026-01-15", W(x, h & "Reference/InvoiceReferenceDate"))
            Assert.Equal("ZAM/0017/2026", W(x, h & "Order/BuyerOrderNumber"))
            Assert.Equal("5901234000017", W(x, "/Document-Invoice/Invoice-Parties/Buyer/ILN"))
            Dim l = Assert.Single(x.SelectNodes("/Document-Invoice/Invoice-Lines/Line/Line-Item").Cast(Of XmlNode))
            Assert.Equal("5901111001014", l("EAN").InnerText)
            Assert.Equal("8.000", l("InvoiceQuantity").InnerText)
            Assert.Equal("10.000", l("PreviousInvoiceQuantity").InnerText)
            Assert.Equal("-2.00", l("CorrectionInvoiceQuantity").InnerText)
            Assert.Equal("324.00", l("NetAmount").InnerText)
            Assert.Equal("405.00", l("PreviousNetAmount").InnerText)
            Assert.Equal("-81.00", l("CorrectionNetAmount").InnerText)
            Assert.Equal("-18.63", l("CorrectionTaxAmount").InnerText)
            ' the totals come from the VAT table of the whole document (before, after, difference)
            Dim z = "/Document-Invoice/Invoice-Summary/"
            Assert.Equal("494.00", W(x, z & "TotalNetAmount"))
            Assert.Equal("88.12", W(x, z & "TotalTaxAmount"))
            Assert.Equal("582.12", W(x, z & "TotalGrossAmount"))
            Assert.Equal("575.00", W(x, z & "PreviousTotalNetAmount"))
            Assert.Equal("681.75", W(x, z & "PreviousTotalGrossAmount"))
            Assert.Equal("-81.00", W(x, z & "CorrectionTotalNetAmount"))
            Assert.Equal("-18.63", W(x, z & "CorrectionTotalTaxAmount"))
            Assert.Equal("-99.63", W(x, z & "CorrectionTotalGrossAmount"))
            Assert.Equal({"23.00:324.00:405.00:-81.00", "8.00:170.00:170.00:0.00"},
                         x.SelectNodes(z & "Tax-Summary/Tax-Summary-Line").Cast(Of XmlNode).Select(Function(n) n("TaxRate").InnerText & ":" & n("TaxableAmount").InnerText & ":" & n("PreviousTaxableAmount").InnerText & ":" & n("CorrectionTaxableAmount").InnerText))
            ' a correction is flagged in its own flag group (5) and logged as 106
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM fl_Wartosc WHERE flw_IdObiektu=6 AND flw_IdGrupyFlag=5 AND flw_IdFlagi=2")))
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM ralsaza_LogEcodZKFS WHERE glg_Rodzaj=106 AND glg_DokId=6")))
        End Using
    End Sub

    <Fact>
    Public Sub KorektaEdifact_IlosciWartosciPrzedPoRoznica()
        Using p = ProgramStart.Uruchom()
            WersjaEdiKontrahenta(p, 1, 5)
            Ustaw(p, "WersjaUprawenien", 320)
            IloscDetalicznaTowaru(p, 1, "kg", 1D)
            p.Kliknij("RB_KFS_OUT")
            Dodaj(p, "KFS 1/2026")
            Generuj(p)

            Dim seg = Segmenty(Path.Combine(p.Katalog, "FS", "KFS 2026-01-28_KFS_1_2026.edi"))
            Assert.Equal("BGM+384+KFS 1/2026+9", seg(3))
            Assert.Contains("PAI+1:14:42", seg)
            Assert.Contains("RFF+IV:FS 1/2026", seg)
            Assert.Equal("DTM+171:20260115:102", seg(seg.IndexOf("RFF+IV:FS 1/2026") + 1))
            Assert.Contains("NAD+BY+5901234000017::9++Sieć Market Sp. z o.o.+Handlowa 10+Warszawa++02-001+PL", seg)
            Assert.Single(seg.Where(Function(t) t.StartsWith("LIN+")))
            Dim lin = seg.IndexOf("LIN+1++5901111001014:EN")
            Dim linia = seg.Skip(lin).TakeWhile(Function(t) t <> "UNS+S").ToList()
            ' a Polish buyer gets before (X), after (Y) and the difference
            Assert.Equal({"QTY+2X:10.000:PCE", "QTY+2Y:8.000:PCE", "QTY+2:-2.000:PCE", "QTY+59:1.000:KGM"}, linia.Where(Function(t) t.StartsWith("QTY+")))
            Assert.Equal({"MOA+66X:405.00:PLN", "MOA+66Y:324.00:PLN", "MOA+66:-81.00:PLN"}, linia.Where(Function(t) t.StartsWith("MOA+66")))
            Assert.Equal({"MOA+55X:93.15", "MOA+55Y:74.52", "MOA+55:-18.63"}, linia.Where(Function(t) t.StartsWith("MOA+55")))
            Dim uns = seg.IndexOf("UNS+S")
            Assert.Equal("CNT+2:1", seg(uns + 1))
            Assert.Equal({"MOA+79X:405.00", "MOA+79Y:324.00", "MOA+79:-81.00"}, seg.Skip(uns).Where(Function(t) t.StartsWith("MOA+79")).Take(3))
            Assert.Equal({"MOA+77X:498.15", "MOA+77Y:398.52", "MOA+77:-99.63"}, seg.Skip(uns).Where(Function(t) t.StartsWith("MOA+77")))
            Assert.Equal(seg.Count - 3, CInt(seg(seg.Count - 2).Split("+"c)(1)))
            Assert.Equal(1L, CLng(Wartosc(p.Baza, "SELECT COUNT(*) FROM ralsaza_LogEcodZKFS WHERE glg_Rodzaj=106 AND glg_DokId=6")))
        End Using
    End Sub

    ''' <summary>
    ''' A recipient whose NIP is on the list of firms without order numbers (konf.VStrL9) gets no
    ''' order reference, for an invoice and for a correction alike: the pickers read the
    ''' recipient's NIP from its address.
    ''' </summary>
    <Fact>
    Public Sub OdbiorcaNaLiscieBezNumeruZamowienia()
        Dim baza = NowaBaza("Z")
        Wartosc(baza, "UPDATE adr__Ewid SET adr_NIP='111-222-33-44' WHERE adr_IdObiektu=2 AND adr_TypAdresu=1")
        Using p = ProgramStart.Uruchom(baza)
            Konf(p, "konf").VStrL9 = "1112223344"
            For Each tryb In {"RB_FS_OUT|FS 1/2026", "RB_KFS_OUT|KFS 1/2026"}
                Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, Nothing))    ' "change the mode?" Yes
                    p.Kliknij(tryb.Split("|"c)(0))
                End Using
                Dodaj(p, tryb.Split("|"c)(1))
                Dim r = CType(p.Pole("DTdokumenty"), DataTable).Rows(0)
                Assert.Equal(tryb & ":False:", tryb & ":" & r("do_NrZamWym").ToString & ":" & r("do_NrZam").ToString)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The demo writes at most 2 documents per run, as its message says ("Przetworzone będą
    ''' maksymalnie 2 dokumenty"): the third invoice or correction in the list stays there unwritten.
    ''' </summary>
    <Fact>
    Public Sub DemoNajwyzejDwaDokumenty()
        Using p = ProgramStart.Uruchom()
            For Each tryb In {"RB_FS_OUT|FS 1/2026|FS 2/2026|FS 1/2026", "RB_KFS_OUT|KFS 1/2026|KFS 1/2026|KFS 1/2026"}
                Dim t = tryb.Split("|"c)
                Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, Nothing))
                    p.Kliknij(t(0))
                End Using
                For Each numer In t.Skip(1)
                    Dodaj(p, numer)     ' the same document again: "Dodać ponownie?" Yes
                Next
                Assert.Equal(3, CType(p.Pole("DTdokumenty"), DataTable).Select().Length)
                Dim przed = Directory.GetFiles(Path.Combine(p.Katalog, "FS")).Length
                Generuj(p)
                Assert.Equal(t(0) & " 2", t(0) & " " & (Directory.GetFiles(Path.Combine(p.Katalog, "FS")).Length - przed).ToString)
                Assert.Single(CType(p.Pole("DTdokumenty"), DataTable).Select())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Run with a log window (as the plug-in's button runs it): an invoice without its order
    ''' number is logged as lacking data, the complete one after it is not, and nothing is written.
    ''' </summary>
    <Fact>
    Public Sub LogBrakuDanychTylkoDlaNiepelnegoDokumentu()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026", "FS 2/2026")
            Dim dgv = CType(p.Pole("DGVdane"), DataGridView)
            Dim pierwszy = dgv.Rows(0).Cells("do_NrOryg").Value, drugi = dgv.Rows(1).Cells("do_NrOryg").Value
            dgv.Rows(0).Cells("do_NrZam").Value = ""
            Dim log As New LogResult
            Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, Nothing))
                Assert.False(CBool(Metoda("GenFS_INVOICE_File").Invoke(p.Form1, {log})))
            End Using
            Dim tekst = log.Controls.OfType(Of TextBox)().Single().Text
            Assert.Contains(pierwszy & " ===> BŁAD: BRAK WSZYSTKICH WYMAGANYCH DANYCH", tekst)
            Assert.DoesNotContain(drugi & " ===> BŁAD", tekst)
            Assert.Empty(Directory.GetFiles(Path.Combine(p.Katalog, "FS")))
        End Using
    End Sub

    ''' <summary>
    ''' The second invoice of the list is gone from the ERP when Generuj reaches it: the run stops
    ''' there, and the first one, already written, leaves the list.
    ''' </summary>
    <Fact>
    Public Sub DokumentUsunietyPrzedEksportemZatrzymujeAWyslanyZnikaZListy()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026", "FS 2/2026")
            Dim dgv = CType(p.Pole("DGVdane"), DataGridView)
            Dim drugi = dgv.Rows(1).Cells("do_NrOryg").Value
            Wartosc(p.Baza, "DELETE FROM dok__Dokument WHERE dok_Id=" & dgv.Rows(1).Cells("do_id_org").Value)
            Assert.Contains(Generuj(p), Function(t) t.Contains("Błąd wczytania dokumentu"))
            Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "FS")))
            Assert.Equal(drugi, CType(p.Pole("DTdokumenty"), DataTable).Select().Single()("do_NrOryg"))
        End Using
    End Sub

    ''' <summary>F3 opens the row's document, F4 the payer's card, F5 the recipient's card.</summary>
    <Fact>
    Public Sub KlawiszeF3F4F5()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_FS_OUT")
            Dodaj(p, "FS 1/2026")
            Zaznacz(p, 0)

            p.Wywolaj("OnKeyDown", New KeyEventArgs(Keys.F3))
            Assert.Equal(3, CInt(CType(p.Pole("PoDocTmp"), InsERT.SuDokument).Identyfikator))

            Dim karty As New List(Of String)
            For Each klawisz In {Keys.F4, Keys.F5}
                Using o As New Odpowiadacz(Function(f)
                                               If Not ProgramStart.Gotowe(f) OrElse f.GetType().Name <> "fm_parametry_kh" Then Return False
                                               karty.Add(f.Text.Substring(f.Text.LastIndexOf("("c)) & " " & f.Controls.Find("tx_KhSymbol", True)(0).Text)
                                               ProgramStart.Kliknij(f.Controls.Find("bt_Wyjdz", True)(0))
                                               Return True
                                           End Function)
                    p.Wywolaj("OnKeyDown", New KeyEventArgs(klawisz))
                End Using
            Next
            Assert.Equal({"(Płatnik/Kupujący) SIEC-MARKET", "(Odbiorca) MARKET-KRK"}, karty)
        End Using
    End Sub

    ''' <summary>The rules the formats rest on: units for EDI, EDIFACT escaping and components.</summary>
    <Fact>
    Public Sub JednostkiMiaryIEscapingEdifact()
        Using f As New zentalio.Form1
            Dim jm = Function(j As String, w As Integer) CStr(Metoda("sgt2ecod_jm").Invoke(f, {j, w}))
            Assert.Equal({"PCE", "PCE", "KGM", "MTK", "MTR", "LTR", "TNE", "PCE"}, {"szt", "usł.", "kg", "m2", "mb", "Litr ", "t.", "karton"}.Select(Function(j) jm(j, 1)))
            Assert.Equal({"PA", "PCE", "KMT", "PCE"}, {jm("op.", 0), jm("op.", 2), jm("km", 0), jm("km", 5)})
            Assert.Equal({"EA", "EA"}, {jm("kg", 3), jm("szt", 4)})

            Assert.Equal("A?+B?:C??D?'E", CStr(Metoda("strEF").Invoke(f, {"A+B:C?D'E"})))
            Dim podziel = Function(t As String, ile As Integer, sekcje As Integer) CStr(Metoda("PodzielStringEdiFact").Invoke(f, {t, ile, sekcje}))
            ' cut after the last space, dot or comma near the limit; each part escaped; the tail past the last part dropped
            Assert.Equal("Hurtownia Spożywcza Przykład Sp. z:o.o.", podziel("Hurtownia Spożywcza Przykład Sp. z o.o.", 35, 5))
            Assert.Equal("A?+B sp. k.:Kraków", podziel("A+B sp. k." & vbCrLf & "Kraków", 12, 2))
            Assert.Equal(New String("x"c, 35) & ":" & New String("x"c, 35), podziel(New String("x"c, 80), 35, 2))
        End Using
    End Sub

    ' ---------------------------------------------------------------- helpers

    ''' <summary>A click on a row of the grid: its cell becomes the current one, the row the selected one.</summary>
    Private Shared Sub Zaznacz(p As ProgramStart, wiersz As Integer)
        Dim dgv = CType(p.Pole("DGVdane"), DataGridView)
        dgv.CurrentCell = dgv.Rows(wiersz).Cells("do_NrOryg")
        dgv.Rows(wiersz).Selected = True
    End Sub

    Private Shared Function Metoda(nazwa As String) As MethodInfo
        Return GetType(zentalio.Form1).GetMethod(nazwa, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
    End Function

    Private Shared Function Konf(p As ProgramStart, nazwa As String) As Wspolne_RALSAZA.Konfiguracja_RALSAZA
        Return CType(p.Pole(nazwa), Wspolne_RALSAZA.Konfiguracja_RALSAZA)
    End Function

    Private Shared Sub Ustaw(p As ProgramStart, nazwa As String, wartosc As Object)
        p.Form1.GetType().GetField(nazwa, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(p.Form1, wartosc)
    End Sub

    Private Shared Function W(x As XmlDocument, xpath As String) As String
        Dim n = x.SelectSingleNode(xpath)
        Assert.True(n IsNot Nothing, xpath)
        Return n.InnerText
    End Function

    Private Shared Function Liczba(t As String) As Decimal
        Return Decimal.Parse(t.Replace(",", "."), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The segments of an EDIFACT file (ISO-8859-2) as written, release characters ("?x") kept.</summary>
    Private Shared Function Segmenty(plik As String) As List(Of String)
        Dim tekst = File.ReadAllText(plik, Text.Encoding.GetEncoding("ISO-8859-2")).Replace(vbCr, "").Replace(vbLf, "")
        Dim wynik As New List(Of String)
        Dim seg As New Text.StringBuilder
        Dim i = 0
        Do While i < tekst.Length
            Dim c = tekst(i)
            If c = "?"c AndAlso wynik.Count > 0 Then    ' UNA itself holds the release character
                seg.Append(c).Append(tekst(i + 1)) : i += 1
            ElseIf c = "'"c Then
                wynik.Add(seg.ToString) : seg.Clear()
            Else
                seg.Append(c)
            End If
            i += 1
        Loop
        Assert.Equal("", seg.ToString)
        Return wynik
    End Function

    ''' <summary>
    ''' The customer's own EDI version, as the customer dialog stores it: the program's custom
    ''' field "Wersja EDI dla kontrahenta" (made as the custom fields dialog makes it, chosen in the
    ''' configuration) holds it.
    ''' </summary>
    Private Shared Sub WersjaEdiKontrahenta(p As ProgramStart, khId As Integer, wersja As Integer)
        Dim k2 = Konf(p, "konf2")
        If k2.VInt5 <= 0 Then
            k2.VInt5 = Wspolne_RALSAZA.ZalozPoleWlasne(zentalio.Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.SQL, "Wersja EDI dla kontrahenta", "Kontrahenci", {-12}, False, True, True, 0, -1,
                "SELECT ecg_id, ecg_Wersja FROM (SELECT -1 as ecg_id, '(domyślny)' as ecg_Wersja UNION SELECT ecg_id, ecg_Wersja FROM dbo.ralsaza_ECODVer) as A ORDER BY ecg_id", Nothing)
            Assert.True(CBool(p.Wywolaj("load_initial_data", CByte(1))))
        End If
        Assert.True(CBool(p.Wywolaj("UpdateKhPoleWlasne", khId, 10, wersja.ToString, p.Wywolaj("PoleWlasneEDI"), False)))
    End Sub

    ''' <summary>
    ''' The product's retail unit and count in its unit: the product field tw_Pole2 and the
    ''' program's custom amount field "Ilość szt detalicznych w jm zbiorczej", chosen in the
    ''' configuration.
    ''' </summary>
    Private Shared Sub IloscDetalicznaTowaru(p As ProgramStart, twId As Integer, jm As String, ilosc As Decimal)
        Dim k2 = Konf(p, "konf2")
        k2.VInt1 = 2
        k2.VInt2 = Wspolne_RALSAZA.ZalozPoleWlasne(zentalio.Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.Kwota, "Ilość szt detalicznych w jm zbiorczej", "Towary", {-14}, False, True, True, 3, -1, "", Nothing)
        Assert.True(CBool(p.Wywolaj("load_initial_data", CByte(1))))
        Dim pole = CStr(Wartosc(p.Baza, "SELECT pwp_Pole FROM pw_Pole WHERE pwp_Id=" & k2.VInt2))
        Using c = Polaczenie(p.Baza)
            For Each polecenie In {"UPDATE tw__Towar SET tw_Pole2=@jm WHERE tw_Id=@id", "INSERT INTO pw_Dane (pwd_Id, pwd_TypObiektu, pwd_IdObiektu, " & pole & ") VALUES (900, -14, @id, @il)"}
                Using cmd As New SqlClient.SqlCommand(polecenie, c)
                    cmd.Parameters.AddWithValue("@jm", jm)
                    cmd.Parameters.AddWithValue("@id", twId)
                    cmd.Parameters.AddWithValue("@il", ilosc)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>bt_dodaj: in the document picker the user shows every period, ticks the documents of these numbers and presses OK; any other window is answered Yes/OK.</summary>
    Private Shared Function Dodaj(p As ProgramStart, ParamArray numery() As String) As List(Of String)
        Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, numery))
            p.Kliknij("bt_dodaj")
            Return o.Okna
        End Using
    End Function

    ''' <summary>bt_generuj; every window answered Yes/OK. Returns the texts of the windows.</summary>
    Private Shared Function Generuj(p As ProgramStart) As List(Of String)
        Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, Nothing))
            p.Kliknij("bt_generuj")
            Return o.Okna
        End Using
    End Function

End Class
