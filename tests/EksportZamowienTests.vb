Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports Microsoft.Win32
Imports fenrerex

''' <summary>
''' Order confirmations (XML or EDIFACT ORDRSP), despatch advices and
''' supplier orders, written from the main window as a user does it: the mode button, bt_dodaj
''' with the document picker, bt_generuj; then the written file is read back, with the flag,
''' category and log rows the export leaves in the database. The program runs as the unlicensed
''' demo: 1 line per document, at most 2 documents; EDIFACT needs the level set by the test.
''' </summary>
Public Class EksportZamowienTests

    Private Const NaszGLN As String = "5909999000013"     ' the company (pd__Podmiot), konf.VStr4

    <Fact>
    Public Sub PotwierdzeniaXmlNajwyzejDwaWDemo()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_ZK_POTW_OUT")
            ' ZK 1/2026 twice (the program asks whether to add it again: Yes) and ZK 2/2026.
            Dodaj(p, "ZK 1/2026")
            Dodaj(p, "ZK 1/2026", "ZK 2/2026")
            Assert.Equal(3, Dokumenty(p).Rows.Count)
            Dim okna = Generuj(p)
            Assert.Contains(okna, Function(t) t.Contains("Przetworzone będą maksymalnie 2 dokumenty"))

            ' The demo writes 2 documents; the third row stays in the grid.
            Dim pliki = Directory.GetFiles(Path.Combine(p.Katalog, "ZKPotw"))
            Assert.Equal({"ZK 2026-01-12_ZK_1_2026.xml", "ZK 2026-01-20_ZK_2_2026.xml"}, pliki.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
            Assert.Equal(1, CInt(Assert.Single(Dokumenty(p).Rows.Cast(Of DataRow)())("do_id_org")))
            Assert.Equal(1, CType(p.Pole("DGVdane"), DataGridView).Rows.Count)

            Dim x As New XmlDocument
            x.Load(pliki.Single(Function(f) f.EndsWith("ZK_1_2026.xml")))
            Dim naglowek = x.SelectSingleNode("/Document-OrderResponse/OrderResponse-Header")
            Assert.Equal("ZAM/0017/2026", naglowek("OrderNumber").InnerText)
            Assert.Equal("2026-01-12", naglowek("OrderDate").InnerText)
            Assert.Equal("2026-01-15", naglowek("ExpectedDeliveryDate").InnerText)
            Assert.Equal("PLN", naglowek("Currency").InnerText)
            Dim strony = x.SelectSingleNode("/Document-OrderResponse/OrderResponse-Parties")
            Assert.Equal("5901234000017", strony.SelectSingleNode("Buyer/ILN").InnerText)
            Assert.Equal("6770023454", strony.SelectSingleNode("Buyer/TaxID").InnerText)
            Assert.Equal(NaszGLN, strony.SelectSingleNode("Seller/ILN").InnerText)
            Assert.Equal("100234", strony.SelectSingleNode("Seller/CodeByBuyer").InnerText)
            Assert.Equal("5901234000024", strony.SelectSingleNode("DeliveryPoint/ILN").InnerText)
            Assert.Equal(NaszGLN, strony.SelectSingleNode("ShipFrom/ILN").InnerText)
            ' Demo: the first of the two lines only.
            Dim linia = x.SelectSingleNode("/Document-OrderResponse/OrderResponse-Lines/Line/Line-Item")
            Assert.Single(x.SelectNodes("//Line"))
            Assert.Equal("5901111001014", linia("EAN").InnerText)
            Assert.Equal("KAWA-1KG", linia("SupplierItemCode").InnerText)
            Assert.Equal("10.000", linia("OrderedQuantity").InnerText)
            Assert.Equal("10.000", linia("QuantityToBeDelivered").InnerText)
            Assert.Equal("0.000", linia("QuantityDifference").InnerText)
            Assert.Equal("PCE", linia("UnitOfMeasure").InnerText)
            Assert.Equal("40.50", linia("OrderedUnitNetPrice").InnerText)
            Assert.Equal("1", x.SelectSingleNode("//OrderResponse-Summary/TotalLines").InnerText)

            x.Load(pliki.Single(Function(f) f.EndsWith("ZK_2_2026.xml")))
            Assert.Equal("D-2026-0005", x.SelectSingleNode("//OrderResponse-Header/OrderNumber").InnerText)
            Assert.Equal("5905555000015", x.SelectSingleNode("//Buyer/ILN").InnerText)
            Assert.Equal("5905555000022", x.SelectSingleNode("//DeliveryPoint/ILN").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub PotwierdzenieEdifactZFlagaKategoriaILogiem()
        Dim poziom = Global.zentalio.Form1.WersjaUprawenien
        Try
            Using p = ProgramStart.Uruchom()
                Konf(p, "konf").VInt10 = 5                 ' EANCOM97/EDIFACT D.96A for every customer
                Konf(p, "konf2").VInt6 = 1                 ' flag "Pilne" (its number, in the ZK group)
                Konf(p, "konf2").VInt7 = 1                 ' category "Sprzedaż"
                Global.zentalio.Form1.WersjaUprawenien = 320
                p.Kliknij("RB_ZK_POTW_OUT")
                Dodaj(p, "ZK 1/2026")
                Generuj(p)

                Dim s = Segmenty(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "ZKPotw"), "ORDERSP 2026-01-12_ZK_1_2026.edi")))
                Assert.Equal("UNA:+.? ", s(0))
                Assert.StartsWith("UNB+UNOD:3+" & NaszGLN & ":14+5901234000017:14+", s(1))
                ' UNT counts the segments from UNH to UNT and repeats UNH's reference; UNZ repeats UNB's.
                Dim unh = s.FindIndex(Function(t) t.StartsWith("UNH+"))
                Dim unt = s.FindIndex(Function(t) t.StartsWith("UNT+"))
                Assert.Equal(s(unh).Split("+"c)(1), s(unt).Split("+"c)(2))
                Assert.Equal(unt - unh + 1, CInt(s(unt).Split("+"c)(1)))
                Assert.Equal(s(1).Split("+"c)(5), s.Last().Split("+"c)(2))
                Assert.EndsWith("+ORDRSP:D:96A:UN:EAN006", s(unh))
                Assert.Contains("BGM+231+ZK 1/2026+29", s)
                Assert.Contains("DTM+137:20260112:102", s)
                Assert.Contains("DTM+63:20260115:102", s)
                Assert.Contains("RFF+ON:ZAM/0017/2026", s)
                Assert.Contains(s, Function(t) t.StartsWith("NAD+SU+" & NaszGLN & "::9++"))
                Assert.Contains("NAD+BY+5901234000017::9++Sieć Market Sp. z o.o.+Handlowa 10+Warszawa++02-001+PL", s)
                Assert.Contains("NAD+DP+5901234000024::9++Sieć Market Sp. z o.o. Sklep nr 12:Kraków+Długa 12/3+Kraków++31-147+PL", s)
                Assert.Contains(s, Function(t) t.StartsWith("NAD+IV+5901234000017::9++"))
                Assert.Contains("CUX+2:PLN:4", s)
                ' Demo: one line, coffee 10 x 40.50.
                Assert.Equal({"LIN+1++5901111001014:EN"}, s.Where(Function(t) t.StartsWith("LIN+")).ToArray())
                Assert.Contains("QTY+21:10.000:PCE", s)
                Assert.Contains("MOA+203:405.00", s)
                Assert.Contains("PRI+AAA:40.50:::1:PCE", s)
                Assert.Contains("TAX+7+VAT+++:::23.00+S", s)
                Assert.Contains("MOA+124:93.15", s)
                Assert.Empty(Dokumenty(p).Rows)

                ' Flagged, categorised and logged: the confirmation (117) with its lines (217).
                Assert.Equal(1, CInt(Wartosc(p.Baza, "SELECT dok_KatId FROM dok__Dokument WHERE dok_Id=1")))
                Assert.Equal(3, CInt(Wartosc(p.Baza, "SELECT flw_IdFlagi FROM fl_Wartosc WHERE flw_IdGrupyFlag=8 AND flw_IdObiektu=1")))
                Dim log = Tabela(p.Baza, "SELECT * FROM ralsaza_LogEcodZKFS ORDER BY glg_Id")
                Assert.Equal({117, 217, 217}, log.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("glg_Rodzaj"))).ToArray())
                Assert.Equal(1, CInt(log.Rows(0)("glg_DokId")))
                Assert.Equal("ZAM/0017/2026", log.Rows(0)("glg_sParam1"))
                Assert.StartsWith("5901234000017", CStr(log.Rows(0)("glg_Info")))
                Assert.Equal({CInt(log.Rows(0)("glg_Id"))}, log.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) CInt(r("glg_DokId"))).Distinct().ToArray())
                Assert.Equal({100000, 500000}, log.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) CInt(r("glg_iParam2"))).ToArray())
            End Using
        Finally
            Global.zentalio.Form1.WersjaUprawenien = poziom
        End Try
    End Sub

    <Fact>
    Public Sub AwizoWysylkiZWZ()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_AW_Wysylka")
            p.Kliknij("RB_Awizo_WZ")
            Dodaj(p, "WZ 1/2026")
            ' The order is found through the invoice the WZ belongs to (WZ 1 -> FS 1 -> ZK 1).
            Dim wiersz = Dokumenty(p).Rows(0)
            Assert.Equal("ZAM/0017/2026", wiersz("do_NrZam"))
            Assert.Equal(1, CInt(wiersz("do_NrZamDokId")))
            Generuj(p)

            Dim x As New XmlDocument
            x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "AW"), "AW 2026-01-15_WZ_1_2026.xml")))
            Dim naglowek = x.SelectSingleNode("/Document-DespatchAdvice/DespatchAdvice-Header")
            Assert.Equal("WZ 1/2026", naglowek("DespatchAdviceNumber").InnerText)
            Assert.Equal("2026-01-15", naglowek("DespatchAdviceDate").InnerText)
            Assert.Equal("ZAM/0017/2026", naglowek("BuyerOrderNumber").InnerText)
            Assert.Equal("2026-01-12", naglowek("BuyerOrderDate").InnerText)
            Assert.Equal("DA", naglowek("MessageType").InnerText)
            Assert.Equal("5901234000017", x.SelectSingleNode("//DespatchAdvice-Parties/Buyer/ILN").InnerText)
            Assert.Equal(NaszGLN, x.SelectSingleNode("//DespatchAdvice-Parties/Seller/ILN").InnerText)
            Assert.Equal("5901234000024", x.SelectSingleNode("//DespatchAdvice-Parties/DeliveryPoint/ILN").InnerText)
            Assert.Equal("Kraków", x.SelectSingleNode("//DespatchAdvice-Parties/DeliveryPoint/CityName").InnerText)
            Assert.Single(x.SelectNodes("//Packing-Sequence/Line"))
            Dim linia = x.SelectSingleNode("//Packing-Sequence/Line")
            Assert.Equal("5901111001014", linia.SelectSingleNode("Line-Item/EAN").InnerText)
            Assert.Equal("10.000", linia.SelectSingleNode("Line-Item/QuantityDespatched").InnerText)
            Assert.Equal("PCE", linia.SelectSingleNode("Line-Item/UnitOfMeasure").InnerText)
            Assert.Equal("ZAM/0017/2026", linia.SelectSingleNode("Line-Order/BuyerOrderNumber").InnerText)
            Assert.Empty(Dokumenty(p).Rows)

            ' Logged for the order: the advice (117) with the WZ number and every line (217).
            Dim log = Tabela(p.Baza, "SELECT * FROM ralsaza_LogEcodZKFS ORDER BY glg_Id")
            Assert.Equal({117, 217, 217}, log.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("glg_Rodzaj"))).ToArray())
            Assert.Equal(1, CInt(log.Rows(0)("glg_DokId")))
            Assert.Equal("ZAM/0017/2026", log.Rows(0)("glg_sParam1"))
            Assert.Equal("WZ 1/2026", log.Rows(0)("glg_sParam2"))
            Assert.Equal({100000, 500000}, log.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) CInt(r("glg_iParam2"))).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' Order numbers taken from the lines (konf2.VBool5) and a WZ whose invoice has no order: each
    ''' line of the advice names the order its description holds, with that order's date.
    ''' </summary>
    <Fact>
    Public Sub AwizoZNumeremZamowieniaZOpisuPozycjiMaDateTegoZamowienia()
        Using p = ProgramStart.Uruchom()
            Konf(p, "konf2").VBool5 = True
            Wartosc(p.Baza, "UPDATE dok__Dokument SET dok_DoDokId=NULL WHERE dok_Id=3")
            Wartosc(p.Baza, "UPDATE dok_Pozycja SET ob_Opis='ZAM/0017/2026' WHERE ob_DokId=4")
            p.Kliknij("RB_AW_Wysylka")
            p.Kliknij("RB_Awizo_WZ")
            Dodaj(p, "WZ 1/2026")
            Assert.Equal("", Dokumenty(p).Rows(0)("do_NrZam").ToString)
            Generuj(p)

            Dim x As New XmlDocument
            x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "AW"))))
            Dim zamowienie = x.SelectSingleNode("//Packing-Sequence/Line/Line-Order")
            Assert.Equal("ZAM/0017/2026", zamowienie("BuyerOrderNumber").InnerText)
            Assert.Equal("2026-01-12", zamowienie("BuyerOrderDate").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub ZamowienieDoDostawcyZFlagaIKategoria()
        Using p = ProgramStart.Uruchom()
            Konf(p, "konf2").VInt6 = 1      ' flag number 1 "Pilne": in the supplier orders' group 9 it is flag 4
            Konf(p, "konf2").VInt7 = 2      ' category "Zakup"
            p.Kliknij("RB_ZD_OUT")
            Dodaj(p, "ZD 1/2026")
            Generuj(p)

            Dim x As New XmlDocument
            x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "ZD"), "ZD 2026-01-05_ZD_1_2026.xml")))
            Dim naglowek = x.SelectSingleNode("/Document-Order/Order-Header")
            Assert.Equal("ZD 1/2026", naglowek("OrderNumber").InnerText)
            Assert.Equal("2026-01-05", naglowek("OrderDate").InnerText)
            Assert.Equal("2026-01-09", naglowek("ExpectedDeliveryDate").InnerText)
            Assert.Equal("PLN", naglowek("OrderCurrency").InnerText)
            ' We buy: the buyer and the delivery point are our company, the seller the supplier.
            Assert.Equal(NaszGLN, x.SelectSingleNode("//Order-Parties/Buyer/ILN").InnerText)
            Assert.Equal("7251801126", x.SelectSingleNode("//Order-Parties/Buyer/TaxID").InnerText)
            Assert.Equal("5907777000019", x.SelectSingleNode("//Order-Parties/Seller/ILN").InnerText)
            Assert.Equal("7811903455", x.SelectSingleNode("//Order-Parties/Seller/TaxID").InnerText)
            Assert.Equal(NaszGLN, x.SelectSingleNode("//Order-Parties/DeliveryPoint/ILN").InnerText)
            Dim linia = x.SelectSingleNode("//Order-Lines/Line/Line-Item")
            Assert.Single(x.SelectNodes("//Order-Lines/Line"))
            Assert.Equal("5901111001014", linia("EAN").InnerText)
            Assert.Equal("KAWA-1KG", linia("BuyerItemCode").InnerText)
            Assert.Equal("100.000", linia("OrderedQuantity").InnerText)
            Assert.Equal("PCE", linia("UnitOfMeasure").InnerText)
            Assert.Equal("30.00", linia("OrderedUnitNetPrice").InnerText)
            Assert.Equal("1", x.SelectSingleNode("//Order-Summary/TotalLines").InnerText)
            Assert.Equal("100.0000", x.SelectSingleNode("//Order-Summary/TotalOrderedAmount").InnerText)
            Assert.Empty(Dokumenty(p).Rows)

            Assert.Equal(2, CInt(Wartosc(p.Baza, "SELECT dok_KatId FROM dok__Dokument WHERE dok_Id=7")))
            Assert.Equal(4, CInt(Wartosc(p.Baza, "SELECT flw_IdFlagi FROM fl_Wartosc WHERE flw_IdGrupyFlag=9 AND flw_IdObiektu=7")))
        End Using
    End Sub

    <Fact>
    Public Sub WersjaEdiKlientaWybieraFormatEdifactPoZakupieWersji()
        Dim poziom = Global.zentalio.Form1.WersjaUprawenien
        Try
            Using p = ProgramStart.Uruchom()
                ' Configuration, "Utwórz pola automatyczne": the customer field "Wersja EDI dla kontrahenta".
                Using New Odpowiadacz(Function(f)
                                          If Not ProgramStart.Gotowe(f) Then Return False
                                          If f.GetType().Name <> "fm_ZalozPolaWlasne" Then Return OdpowiedzNaLiscie(f, Nothing)
                                          ProgramStart.Kliknij(Wszystkie(Of Button)(f).Single(Function(b) b.Name = "bt_utworz"))
                                          Return True
                                      End Function)
                    p.Wywolaj("ZalozPolaWlasne", False)
                End Using
                ' The program reads its custom fields at the start; then the customer's card
                ' (fm_parametry_kh) saves version 5 for customer 1 as its Zapisz does.
                p.Ponownie()
                p.Wywolaj("UpdateKhPoleWlasne", 1, 10, "5", p.Wywolaj("PoleWlasneEDI"), False)
                Assert.Equal(5, CInt(p.Wywolaj("PodajWersjaEDI", 1)))
                Assert.Equal(1, CInt(p.Wywolaj("PodajWersjaEDI", 3)))     ' the program's version (konf.VInt10)

                p.Kliknij("RB_ZK_POTW_OUT")
                Dodaj(p, "ZK 1/2026", "ZK 2/2026")
                Dim okna = Generuj(p)
                ' The demo refuses EDIFACT for customer 1: its order stays in the grid; customer 3 gets XML.
                Assert.Contains(okna, Function(t) t.Contains("formacie EDIFACT wymaga zakupu nowszej wersji programu"))
                Dim katalog = Path.Combine(p.Katalog, "ZKPotw")
                Assert.Equal({"ZK 2026-01-20_ZK_2_2026.xml"}, Directory.GetFiles(katalog).Select(Function(f) Path.GetFileName(f)).ToArray())
                Assert.Equal(1, CInt(Assert.Single(Dokumenty(p).Rows.Cast(Of DataRow)())("do_id_org")))

                ' The refused order is the only row left in the grid; with the level bought it goes out.
                Assert.Equal(1, CType(p.Pole("DGVdane"), DataGridView).Rows.Count)
                Global.zentalio.Form1.WersjaUprawenien = 320
                Generuj(p)
                Assert.Equal({"ORDERSP 2026-01-12_ZK_1_2026.edi", "ZK 2026-01-20_ZK_2_2026.xml"}, Directory.GetFiles(katalog).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
                Assert.Empty(Dokumenty(p).Rows)
            End Using
        Finally
            Global.zentalio.Form1.WersjaUprawenien = poziom
        End Try
    End Sub

    <Fact>
    Public Sub AwizoZFSWersja3NumerDniaLinieZamowieniaIJednostkaEA()
        Using p = ProgramStart.Uruchom()
            Konf(p, "konf").VInt10 = 3       ' EDIXML for Sollemex (Comarch ECOD)
            p.Kliknij("RB_AW_Wysylka")
            p.Kliknij("RB_Awizo_FS")
            Dodaj(p, "FS 1/2026")
            Dim wiersz = Dokumenty(p).Rows(0)
            ' The advice number waits for the day's counter: CodeByBuyer, the delivery end date, AUTO.
            Assert.Equal("100234260115AUTO", wiersz("do_NumerWZ"))
            ' Version 3 needs the delivery date, given in the grid.
            wiersz("do_Duplikat") = True
            wiersz("do_DataDuplikat") = New Date(2026, 1, 16)
            ' No order came by EDI: the user maps the invoice lines to the buyer's order lines 10, 20.
            Dim mapowanie = GenerujZLiniamiZamowienia(p, Function(r) 10 * CInt(r("glg_iParam3")))
            Assert.Equal({"Kawa ziarnista 1 kg", "Cukier biały 1 kg"}, mapowanie.ToArray())

            Dim x As New XmlDocument
            x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "AW"), "AW 2026-01-15_FS_1_2026.xml")))
            Dim naglowek = x.SelectSingleNode("/Document-DespatchAdvice/DespatchAdvice-Header")
            Assert.Equal("1002342601150001", naglowek("DespatchAdviceNumber").InnerText)
            Assert.Equal("2026-01-16", naglowek("ExpectedDeliveryDate").InnerText)
            Assert.Equal("ZAM/0017/2026", naglowek("BuyerOrderNumber").InnerText)
            Assert.Null(naglowek("MessageType"))
            Dim linia = x.SelectSingleNode("//Packing-Sequence/Line/Line-Item")
            Assert.Equal("00010", linia("OrderLineNumber").InnerText)
            Assert.Equal("10.000", linia("OrderedQuantity").InnerText)
            Assert.Equal("EA", linia("UnitOfMeasure").InnerText)
            Dim log = Tabela(p.Baza, "SELECT * FROM ralsaza_LogEcodZKFS ORDER BY glg_Id")
            Assert.Equal(1, CInt(log.Rows(0)("glg_iParam2")))          ' the day's counter
            Assert.Equal({10, 20}, log.Rows.Cast(Of DataRow).Skip(1).Select(Function(r) CInt(r("glg_KhId"))).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ZnakiSpecjalneWNumerachEdifactINazwachPlikow()
        Dim poziom = Global.zentalio.Form1.WersjaUprawenien
        Try
            Using p = ProgramStart.Uruchom()
                ' Numbering with a colon in it; the customer's order number with EDIFACT's own signs.
                Using c = Polaczenie(p.Baza), cmd As New SqlClient.SqlCommand(
                    "UPDATE dok__Dokument SET dok_NrPelny='ZK 1:A/2026', dok_NrPelnyOryg='ZAM+17''A?' WHERE dok_Id=1; " &
                    "UPDATE dok__Dokument SET dok_NrPelny='ZD 1:A/2026' WHERE dok_Id=7", c)
                    cmd.ExecuteNonQuery()
                End Using
                Dim katalog = Path.Combine(p.Katalog, "ZKPotw")
                Konf(p, "konf").VInt10 = 5
                Global.zentalio.Form1.WersjaUprawenien = 320
                p.Kliknij("RB_ZK_POTW_OUT")
                Dodaj(p, "ZK 1:A/2026")
                Generuj(p)
                Dim s = Segmenty(Assert.Single(Directory.GetFiles(katalog, "ORDERSP 2026-01-12_ZK_1_A_2026.edi")))
                Assert.Contains("BGM+231+ZK 1?:A/2026+29", s)
                Assert.Contains("RFF+ON:ZAM?+17?'A??", s)

                Konf(p, "konf").VInt10 = 1
                Dodaj(p, "ZK 1:A/2026")
                Generuj(p)
                Dim x As New XmlDocument
                x.Load(Assert.Single(Directory.GetFiles(katalog, "ZK 2026-01-12_ZK_1_A_2026.xml")))
                Assert.Equal("ZAM+17'A?", x.SelectSingleNode("//OrderResponse-Header/OrderNumber").InnerText)

                p.Kliknij("RB_ZD_OUT")
                Dodaj(p, "ZD 1:A/2026")
                Generuj(p)
                x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "ZD"), "ZD 2026-01-05_ZD_1_A_2026.xml")))
                Assert.Equal("ZD 1:A/2026", x.SelectSingleNode("//Order-Header/OrderNumber").InnerText)
            End Using
        Finally
            Global.zentalio.Form1.WersjaUprawenien = poziom
        End Try
    End Sub

    <Fact>
    Public Sub LiniaBezJednostkiNieDostajeLiniiZamowieniaInnegoTowaru()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            ' Order NK/77/2026 of SIEC-MARKET: line 1 sugar without a unit, line 2 coffee in PCE.
            Dim linia = Function(lp As Integer, ean As String, ilosc As String, jm As String) "<Line><Line-Item><LineNumber>" & lp &
                "</LineNumber><EAN>" & ean & "</EAN><OrderedQuantity>" & ilosc & "</OrderedQuantity><OrderedUnitNetPrice>9.99</OrderedUnitNetPrice>" & jm & "</Line-Item></Line>"
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "nk77.xml"), "<?xml version=""1.0"" encoding=""UTF-8""?><Document-Order><Order-Header>" &
                "<OrderNumber>NK/77/2026</OrderNumber><OrderDate>2026-03-02</OrderDate><ExpectedDeliveryDate>2026-03-05</ExpectedDeliveryDate>" &
                "<OrderCurrency>PLN</OrderCurrency><DocumentFunctionCode>O</DocumentFunctionCode></Order-Header><Order-Parties><Buyer><ILN>5901234000017</ILN></Buyer>" &
                "<DeliveryPoint><ILN>5901234000024</ILN></DeliveryPoint><Seller><ILN>" & NaszGLN & "</ILN></Seller></Order-Parties><Order-Lines>" &
                linia(1, "5901111001038", "7", "") & linia(2, "5901111001014", "1", "<UnitOfMeasure>PCE</UnitOfMeasure>") &
                "</Order-Lines><Order-Summary><TotalLines>2</TotalLines></Order-Summary></Document-Order>")
            Using New Odpowiadacz(AddressOf New UzytkownikImportu With {.Plik = "nk77.xml"}.Odpowiedz)
                p.Kliknij("bt_dodaj")
                p.Kliknij("bt_generuj")
            End Using
            Konf(p, "konf").VInt10 = 3       ' EDIXML for Sollemex
            p.Kliknij("RB_ZK_POTW_OUT")
            Dodaj(p, "ZK 3/2026")
            ' The sugar line has no usable order line of its own: the user is asked and gives it line 1.
            Assert.Equal({"Cukier biały 1 kg"}, GenerujZLiniamiZamowienia(p, Function(r) 1).ToArray())
            Dim x As New XmlDocument
            x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "ZKPotw"))))
            Dim pozycja = x.SelectSingleNode("//OrderResponse-Lines/Line/Line-Item")
            Assert.Equal("5901111001038", pozycja("EAN").InnerText)
            Assert.Equal("00001", pozycja("OrderLineNumber").InnerText)
            Assert.Equal("7.000", pozycja("OrderedQuantity").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub JednostkiMiaryWgWersjiEdi()
        Using fm As New Global.zentalio.Form1
            Dim jm = GetType(Global.zentalio.Form1).GetMethod("sgt2ecod_jm", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim przypadki = {({"szt.", "1", "PCE"}), ({"mb", "1", "MTR"}), ({"m2", "2", "MTK"}), ({"Kg", "1", "KGM"}), ({"t", "1", "TNE"}),
                             ({"l", "1", "LTR"}), ({"km", "0", "KMT"}), ({"km", "1", "PCE"}), ({"op.", "0", "PA"}), ({"opk", "2", "PCE"}),
                             ({"karton", "1", "PCE"}), ({"kg", "3", "EA"}), ({"m", "4", "EA"})}
            For Each c In przypadki
                Assert.True(c(2) = CStr(jm.Invoke(fm, {c(0), CInt(c(1))})), String.Join(" ", c))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DemoWysylaNajwyzejDwaAwizaIZamowieniaDoDostawcy()
        Using p = ProgramStart.Uruchom()
            ' The same document three times (the program asks whether to add it again: Yes).
            For Each tryb In {({"RB_AW_Wysylka", "WZ 1/2026", "AW"}), ({"RB_ZD_OUT", "ZD 1/2026", "ZD"})}
                p.Kliknij(tryb(0))
                If tryb(2) = "AW" Then p.Kliknij("RB_Awizo_WZ")
                Dodaj(p, tryb(1))
                Dodaj(p, tryb(1))
                Dodaj(p, tryb(1))
                Assert.Equal(3, Dokumenty(p).Rows.Count)
                Generuj(p)
                Assert.Equal(2, Directory.GetFiles(Path.Combine(p.Katalog, tryb(2))).Length)
                Assert.Equal(1, Dokumenty(p).Rows.Count)
                Assert.Equal(1, CType(p.Pole("DGVdane"), DataGridView).Rows.Count)
            Next
        End Using
    End Sub

    ' ---------------------------------------------------------------- helpers

    Private Shared Function Konf(p As ProgramStart, nazwa As String) As Wspolne_RALSAZA.Konfiguracja_RALSAZA
        Return CType(p.Pole(nazwa), Wspolne_RALSAZA.Konfiguracja_RALSAZA)
    End Function

    Private Shared Function Dokumenty(p As ProgramStart) As DataTable
        Return CType(p.Pole("DTdokumenty"), DataTable)
    End Function

    Private Shared Function Tabela(baza As String, sql As String) As DataTable
        Dim dt As New DataTable
        Using c = Polaczenie(baza), da As New SqlClient.SqlDataAdapter(sql, c)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>The segments of an EDIFACT file (ISO 8859-2, one segment a line ending in its terminator).</summary>
    Private Shared Function Segmenty(plik As String) As List(Of String)
        Return File.ReadAllLines(plik, Encoding.GetEncoding("ISO-8859-2")).Select(Function(t) t.Substring(0, t.Length - 1)).ToList()
    End Function

    Private Const KluczListy As String = "Software\RALSAZA\GT_DokList"

    ''' <summary>
    ''' bt_dodaj: in the document picker the user shows every period, ticks the documents of these
    ''' numbers and presses OK; any other window is answered Yes, else OK. Returns the texts of the
    ''' windows. The picker keeps the period chosen under the caller's name: the user's settings
    ''' are put back as they were.
    ''' </summary>
    Private Shared Function Dodaj(p As ProgramStart, ParamArray numery() As String) As List(Of String)
        Dim byly As New Dictionary(Of String, Dictionary(Of String, Object))
        Using k = Registry.CurrentUser.OpenSubKey(KluczListy)
            If k IsNot Nothing Then
                For Each nazwa In k.GetSubKeyNames()
                    Using kk = k.OpenSubKey(nazwa)
                        byly(nazwa) = kk.GetValueNames().ToDictionary(Function(n) n, Function(n) kk.GetValue(n))
                    End Using
                Next
            End If
        End Using
        Try
            Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, numery))
                p.Kliknij("bt_dodaj")
                Return o.Okna
            End Using
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(KluczListy, False)
            For Each kv In byly
                Using kk = Registry.CurrentUser.CreateSubKey(KluczListy & "\" & kv.Key)
                    For Each w In kv.Value
                        kk.SetValue(w.Key, w.Value)
                    Next
                End Using
            Next
        End Try
    End Function

    ''' <summary>
    ''' bt_generuj, where the line-number window (fm_DokLpZam) asks: the user gives each document line
    ''' shown the order line numer(line); any other window Yes, else OK. Returns the lines asked about.
    ''' </summary>
    Private Shared Function GenerujZLiniamiZamowienia(p As ProgramStart, numer As Func(Of DataRow, Integer)) As List(Of String)
        Dim zapytano As New List(Of String)
        Using New Odpowiadacz(Function(f)
                                  If Not ProgramStart.Gotowe(f) Then Return False
                                  If f.GetType().Name <> "fm_DokLpZam" Then Return OdpowiedzNaLiscie(f, Nothing)
                                  For Each r As DataRow In CType(f.GetType().GetField("DtDokGT").GetValue(f), DataTable).Rows
                                      zapytano.Add(r("glg_Info").ToString)
                                      r("glg_KhId") = numer(r)
                                  Next
                                  ProgramStart.Kliknij(Wszystkie(Of Button)(f).Single(Function(b) b.Name = "bt_ok"))
                                  Return True
                              End Function)
            p.Kliknij("bt_generuj")
        End Using
        Return zapytano
    End Function

    ''' <summary>bt_generuj; every window answered Yes, else OK. Returns the texts of the windows.</summary>
    Private Shared Function Generuj(p As ProgramStart) As List(Of String)
        Using o As New Odpowiadacz(Function(f) OdpowiedzNaLiscie(f, Nothing))
            p.Kliknij("bt_generuj")
            Return o.Okna
        End Using
    End Function

End Class
