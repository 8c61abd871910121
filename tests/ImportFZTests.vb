Imports System.Globalization
Imports fenrerex.Wspolne_RALSAZA

''' <summary>
''' Purchase invoices in (RB_FZ_IN) and purchase corrections in
''' (RB_KFZ_IN). Document-Invoice files in the FZ folder, picked with "Dodaj" as the user picks
''' them, are listed in the grid with their supplier and lines (DodajFZ_XML, Form1.6.vb); Generuj
''' makes FZ documents (GenFZGT_Sfera, Form1.31.vb) or KFZ documents against the corrected invoice
''' (GenKFZGT_Sfera, Form1.30.vb) in the ERP stand-in, then deletes or archives the files
''' (Form1.29.vb). The program runs as the unlicensed demo; the KFZ import needs licence level 320,
''' which the KFZ tests set through their own call. Under a Polish culture, as its users run it
''' (the readers turn "." into "," before parsing).
''' </summary>
Public Class ImportFZTests

    ' Sample data (stubs/SqlServer/schema.sql): supplier 4 ALFA, GLN 5907777000019 in kh_Pole1,
    ' NIP 781-190-34-55; products 1 KAWA-1KG and 2 HERB-100 (EANs below), VAT 23% = vat_Id 1;
    ' invoice FZ 1/2026 from ALFA (its number FV/0042/2026 of 2026-01-09): 100 coffee at 30.00.
    Private Const GlnAlfa As String = "5907777000019"
    Private Const NipAlfa As String = "7811903455"
    Private Const EanKawa As String = "5901111001014"
    Private Const EanHerbata As String = "5901111001021"

#Region "Sample files, in the form DodajFZ_XML and WczytajXMLFile read"
    ''' <summary>A purchase invoice with one line at 23%, its VAT summary as given (net, VAT, gross).</summary>
    Private Shared Function FakturaXml(numer As String, ean As String, ilosc As String, cena As String,
                                       netto As String, vat As String, brutto As String,
                                       Optional gln As String = GlnAlfa, Optional nip As String = NipAlfa) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<Document-Invoice><Invoice-Header><InvoiceNumber>" & numer & "</InvoiceNumber><InvoiceDate>2026-03-02</InvoiceDate>" &
            "<SalesDate>2026-03-01</SalesDate><InvoiceCurrency>PLN</InvoiceCurrency><InvoicePaymentDueDate>2026-03-16</InvoicePaymentDueDate>" &
            "<InvoicePaymentType>42</InvoicePaymentType><DocumentFunctionCode>O</DocumentFunctionCode><Remarks>Dostawa " & numer & "</Remarks>" &
            "<Order><BuyerOrderNumber>ZD 1/2026</BuyerOrderNumber><BuyerOrderDate>2026-01-05</BuyerOrderDate></Order></Invoice-Header>" &
            "<Invoice-Parties><Buyer><ILN>5909999000013</ILN></Buyer>" &
            "<Seller><ILN>" & gln & "</ILN><TaxID>" & nip & "</TaxID><Name>Alfa Dystrybucja Sp. z o.o.</Name><Country>PL</Country></Seller></Invoice-Parties>" &
            "<Invoice-Lines><Line><Line-Item><LineNumber>1</LineNumber><EAN>" & ean & "</EAN><ItemDescription>Towar</ItemDescription>" &
            "<InvoiceQuantity>" & ilosc & "</InvoiceQuantity><UnitOfMeasure>szt</UnitOfMeasure><InvoiceUnitNetPrice>" & cena & "</InvoiceUnitNetPrice>" &
            "<TaxRate>23</TaxRate><TaxCategoryCode>S</TaxCategoryCode><NetAmount>" & netto & "</NetAmount></Line-Item></Line></Invoice-Lines>" &
            "<Invoice-Summary><TotalLines>1</TotalLines><Tax-Summary><Tax-Summary-Line><TaxRate>23</TaxRate><TaxCategoryCode>S</TaxCategoryCode>" &
            "<TaxAmount>" & vat & "</TaxAmount><TaxableAmount>" & netto & "</TaxableAmount><GrossAmount>" & brutto & "</GrossAmount></Tax-Summary-Line></Tax-Summary>" &
            "</Invoice-Summary></Document-Invoice>"
    End Function

    ''' <summary>
    ''' A correction (function code C) of the supplier's invoice FV/0042/2026 (2026-01-09):
    ''' coffee at 30.00, quantity 100 before and <paramref name="ilosc"/> after, 23%.
    ''' </summary>
    Private Shared Function KorektaXml(numer As String, ean As String, ilosc As Integer, Optional gln As String = GlnAlfa) As String
        Dim nPo = ilosc * 30D, nPrzed = 3000D
        Dim t = Function(d As Decimal) d.ToString("0.00", CultureInfo.InvariantCulture)
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<Document-Invoice><Invoice-Header><InvoiceNumber>" & numer & "</InvoiceNumber><InvoiceDate>2026-03-10</InvoiceDate>" &
            "<InvoiceCurrency>PLN</InvoiceCurrency><InvoicePaymentType>42</InvoicePaymentType><DocumentFunctionCode>C</DocumentFunctionCode>" &
            "<CorrectionReason>Zwrot towaru</CorrectionReason><Remarks>Zwrot</Remarks>" &
            "<Reference><InvoiceReferenceNumber>FV/0042/2026</InvoiceReferenceNumber><InvoiceReferenceDate>2026-01-09</InvoiceReferenceDate></Reference></Invoice-Header>" &
            "<Invoice-Parties><Buyer><ILN>5909999000013</ILN></Buyer><Seller><ILN>" & gln & "</ILN><Name>Alfa</Name></Seller></Invoice-Parties>" &
            "<Invoice-Lines><Line><Line-Item><LineNumber>1</LineNumber><EAN>" & ean & "</EAN><ItemDescription>Kawa</ItemDescription>" &
            "<InvoiceQuantity>" & ilosc & "</InvoiceQuantity><UnitOfMeasure>szt</UnitOfMeasure><InvoiceUnitNetPrice>30.00</InvoiceUnitNetPrice><TaxRate>23</TaxRate><TaxCategoryCode>S</TaxCategoryCode>" &
            "<PreviousInvoiceQuantity>100</PreviousInvoiceQuantity><PreviousInvoiceUnitNetPrice>30.00</PreviousInvoiceUnitNetPrice><PreviousTaxRate>23</PreviousTaxRate><PreviousTaxCategoryCode>S</PreviousTaxCategoryCode>" &
            "<CorrectionInvoiceQuantity>" & (ilosc - 100) & "</CorrectionInvoiceQuantity><CorrectionNetAmount>" & t(nPo - nPrzed) & "</CorrectionNetAmount></Line-Item></Line></Invoice-Lines>" &
            "<Invoice-Summary><TotalLines>1</TotalLines><Tax-Summary><Tax-Summary-Line><TaxRate>23</TaxRate><TaxCategoryCode>S</TaxCategoryCode>" &
            "<TaxableAmount>" & t(nPo) & "</TaxableAmount><TaxAmount>" & t(nPo * 0.23D) & "</TaxAmount><GrossAmount>" & t(nPo * 1.23D) & "</GrossAmount>" &
            "<PreviousTaxRate>23</PreviousTaxRate><PreviousTaxCategoryCode>S</PreviousTaxCategoryCode><PreviousTaxableAmount>3000.00</PreviousTaxableAmount><PreviousTaxAmount>690.00</PreviousTaxAmount>" &
            "<CorrectionTaxableAmount>" & t(nPo - nPrzed) & "</CorrectionTaxableAmount><CorrectionTaxAmount>" & t((nPo - nPrzed) * 0.23D) & "</CorrectionTaxAmount>" &
            "<CorrectionGrossAmount>" & t((nPo - nPrzed) * 1.23D) & "</CorrectionGrossAmount></Tax-Summary-Line></Tax-Summary></Invoice-Summary></Document-Invoice>"
    End Function
#End Region

#Region "The user"
    ''' <summary>
    ''' The licence level the KFZ import needs (Form1.6.vb:25), set by the test's own call for the
    ''' time it lives; the program itself stays the unlicensed demo.
    ''' </summary>
    Private Class PoziomLicencji
        Implements IDisposable
        Private ReadOnly Pole As Reflection.FieldInfo = GetType(Global.zentalio.Form1).GetField("WersjaUprawenien")
        Private ReadOnly Poprzedni As Object = Pole.GetValue(Nothing)
        Public Sub New(poziom As Integer)
            Pole.SetValue(Nothing, poziom)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Pole.SetValue(Nothing, Poprzedni)
        End Sub
    End Class

    ''' <summary>The user's click on a Form1 control, with the windows it opens answered by u.</summary>
    Private Shared Function Kliknij(p As ProgramStart, nazwa As String, Optional u As UzytkownikImportu = Nothing) As UzytkownikImportu
        u = If(u, New UzytkownikImportu)
        Using New Odpowiadacz(AddressOf u.Odpowiedz)
            p.Kliknij(nazwa)
        End Using
        If u.Bledy.Count > 0 Then Throw New Exception("Answering a window failed", u.Bledy(0))
        Return u
    End Function

    ''' <summary>"Dodaj" in the FZ/KFZ mode: the open-file dialog starts in the FZ folder, the user picks the file(s).</summary>
    Private Shared Function Dodaj(p As ProgramStart, plik As String, Optional u As UzytkownikImportu = Nothing) As UzytkownikImportu
        u = If(u, New UzytkownikImportu)
        u.Plik = plik
        Return Kliknij(p, "bt_dodaj", u)
    End Function

    Private Shared Function Zapisz(p As ProgramStart, nazwa As String, tresc As String) As String
        Dim plik = Path.Combine(p.Katalog, "FZ", nazwa)
        File.WriteAllText(plik, tresc)
        Return plik
    End Function

    Private Shared Function Konf(p As ProgramStart, nazwa As String) As Konfiguracja_RALSAZA
        Return CType(p.Pole(nazwa), Konfiguracja_RALSAZA)
    End Function

    Private Shared Function Dokumenty(p As ProgramStart) As DataTable
        Return CType(p.Pole("DTdokumenty"), DataTable)
    End Function

    Private Const Pozycja As String = "JOIN dok_Pozycja P ON P.ob_DokId=D.dok_Id"
    Private Const Vat As String = "JOIN dok_Vat V ON V.dv_DokId=D.dok_Id"

    ''' <summary>One value of the new document of this type (the sample ones are ids 1-8) with this original number.</summary>
    Private Shared Function Dok(p As ProgramStart, typ As Integer, numer As String, wyrazenie As String, Optional zJoin As String = "") As Object
        Return Wartosc(p.Baza, "SELECT " & wyrazenie & " FROM dok__Dokument D " & zJoin & " WHERE D.dok_Typ=" & typ & " AND D.dok_Id>8 AND D.dok_NrPelnyOryg='" & numer & "'")
    End Function
#End Region

    <Fact>
    Public Sub FakturyZakupuZKataloguStajaSieDokumentamiFZ()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 2      ' processed files: archive
            p.Kliknij("RB_FZ_IN")
            Dim f1 = Zapisz(p, "fv1.xml", FakturaXml("FV/0100/2026", EanKawa, "10", "30.00", "300.00", "69.00", "369.00"))
            Dim f2 = Zapisz(p, "fv2.xml", FakturaXml("FV/0101/2026", EanHerbata, "24", "8.00", "192.00", "44.16", "236.16"))

            Dim u = Dodaj(p, """fv1.xml"" ""fv2.xml""")
            Assert.Single(u.Okna)           ' only the file dialog: supplier and products matched without asking
            Assert.Equal({"FV/0100/2026", "FV/0101/2026"}, Dokumenty(p).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("do_NrOryg"))))
            Assert.Equal({"ALFA", "ALFA"}, Dokumenty(p).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("do_fikod"))))

            u = Kliknij(p, "bt_generuj")
            Assert.Contains("Wersja Demo programu", Assert.Single(u.Okna))
            Const Kawa = "FV/0100/2026"
            Assert.Equal(4, CInt(Dok(p, 1, Kawa, "dok_PlatnikId")))
            Assert.Equal(#3/2/2026#, CDate(Dok(p, 1, Kawa, "dok_DataWyst")))
            Assert.Equal(#3/1/2026#, CDate(Dok(p, 1, Kawa, "dok_DataZakonczenia")))
            Assert.Equal("Dostawa FV/0100/2026", Dok(p, 1, Kawa, "dok_Uwagi"))
            Assert.Equal(369D, CDec(Dok(p, 1, Kawa, "dok_KwKredyt")))
            Assert.Equal(#3/16/2026#, CDate(Dok(p, 1, Kawa, "dok_PlatTermin")))
            Assert.Equal("1|10|30|1", Dok(p, 1, Kawa, "P.ob_TowId || '|' || P.ob_Ilosc || '|' || P.ob_CenaNetto || '|' || P.ob_VatId", Pozycja))
            Assert.Equal("1|300|69|369", Dok(p, 1, Kawa, "COUNT(*) || '|' || SUM(V.dv_WartNetto) || '|' || SUM(V.dv_WartVat) || '|' || SUM(V.dv_WartBrutto)", Vat))
            Assert.Equal("2|24|8", Dok(p, 1, "FV/0101/2026", "P.ob_TowId || '|' || P.ob_Ilosc || '|' || P.ob_CenaNetto", Pozycja))
            Assert.Equal(236.16D, CDec(Dok(p, 1, "FV/0101/2026", "dok_WartBrutto")))
            Assert.Empty(Dokumenty(p).Rows)
            Assert.False(File.Exists(f1) OrElse File.Exists(f2))
            Dim archiwum = Path.Combine(p.Katalog, "FZ", "Archiuwm")
            Assert.Equal({"fv1.xml", "fv2.xml"}, Directory.GetFiles(archiwum, "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        End Using
    End Sub

    <Fact>
    Public Sub KorektaZakupuStajeSieDokumentemKFZDoFaktury()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom(), poziom As New PoziomLicencji(320)
            Konf(p, "konf3").VInt1 = 1      ' processed files: delete
            p.Kliknij("RB_KFZ_IN")
            Dim plik = Zapisz(p, "kor1.xml", KorektaXml("KOR/0005/2026", EanKawa, 90))

            Assert.Single(Dodaj(p, "kor1.xml").Okna)
            Dim r = Dokumenty(p).Rows.Cast(Of DataRow).Single()
            Assert.Equal("FV/0042/2026", r("do_NrKoryg"))
            Assert.Equal(-300D, CDec(r("do_WartNetto")))

            Assert.Contains("Wersja Demo programu", Assert.Single(Kliknij(p, "bt_generuj").Okna))
            Const Kor = "KOR/0005/2026"
            Assert.Equal("FV/0042/2026", Dok(p, 5, Kor, "dok_DoDokNrPelny"))
            Assert.Equal(#1/9/2026#, CDate(Dok(p, 5, Kor, "dok_DoDokDataWyst")))
            Assert.Equal(4, CInt(Dok(p, 5, Kor, "dok_PlatnikId")))
            Assert.Equal(-369D, CDec(Dok(p, 5, Kor, "dok_WartBrutto")))
            ' The line: 100 before, 90 after, at 30.00 and 23% on both sides, reason "Zwrot towaru".
            Assert.Equal("1|100|90|30|30|1|1|1", Dok(p, 5, Kor, "P.ob_TowId || '|' || P.ob_Ilosc || '|' || P.ob_IloscPoKorekcie || '|' || P.ob_CenaNetto || '|' || " &
                                                             "P.ob_CenaNettoPoKorekcie || '|' || P.ob_VatId || '|' || P.ob_VatIdPoKorekcie || '|' || P.ob_PrzyczynaKorektyId", Pozycja))
            ' The VAT summary: before, correction (as in the file), after.
            Assert.Equal("3000/690/3690 -300/-69/-369 2700/621/3321",
                         Dok(p, 5, Kor, "GROUP_CONCAT(V.dv_WartNetto || '/' || V.dv_WartVat || '/' || V.dv_WartBrutto, ' ')", Vat & " AND V.dv_VatId=1"))
            Assert.Empty(Dokumenty(p).Rows)
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(p.Katalog, "FZ")))
        End Using
    End Sub

    ''' <summary>
    ''' The second correction goes to the warehouse of its delivery place (WRO, GLN in the
    ''' warehouse's description), and its product is gone when Generuj adds its line: the run stops
    ''' there, the chosen warehouse is back, and the first correction, already saved, leaves the list.
    ''' </summary>
    <Fact>
    Public Sub BladPozycjiDrugiejKorektyPrzywracaMagazynIZdejmujeZapisana()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom(), poziom As New PoziomLicencji(320)
            Konf(p, "konf3").VInt4 = 0      ' warehouse GLN: the warehouse's description
            p.Kliknij("RB_KFZ_IN")
            Zapisz(p, "kor1.xml", KorektaXml("KOR/0007/2026", EanKawa, 90))
            Zapisz(p, "kor2.xml", KorektaXml("KOR/0008/2026", EanHerbata, 80).Replace("<Remarks>", "<Delivery><DeliveryLocationNumber>5909999000129</DeliveryLocationNumber></Delivery><Remarks>"))
            Dodaj(p, """kor1.xml"" ""kor2.xml""")
            Wartosc(p.Baza, "DELETE FROM tw__Towar WHERE tw_Id=2")
            Dim u = Kliknij(p, "bt_generuj")
            Assert.Contains(u.Okna, Function(t) t.Contains("Magazyn Wrocław"))
            Assert.Contains(u.Okna, Function(t) t.Contains("Błąd przenoszenia danych pozycji"))
            Assert.Equal(1, CInt(p.Pole("OSF").MagazynId))
            Assert.Equal(1, CInt(Dok(p, 5, "KOR/0007/2026", "COUNT(*)")))
            Assert.Equal("KOR/0008/2026", Dokumenty(p).Select().Single()("do_NrOryg"))
        End Using
    End Sub

#Region "The rules the jobs rest on"
    <Fact>
    Public Sub PodsumowanieVatZPlikuZastepujeWyliczoneGdyRozne()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            p.Kliknij("RB_FZ_IN")
            ' 3 x 10.33 = 30.99 at 23% is 7.13 VAT; the supplier's summary says 7.12.
            Zapisz(p, "fv.xml", FakturaXml("FV/0300/2026", EanKawa, "3", "10.33", "30.99", "7.12", "38.11"))
            Dodaj(p, "fv.xml")
            Kliknij(p, "bt_generuj")
            Assert.Equal("1|30.99|7.12|38.11", Dok(p, 1, "FV/0300/2026", "COUNT(*) || '|' || SUM(V.dv_WartNetto) || '|' || SUM(V.dv_WartVat) || '|' || SUM(V.dv_WartBrutto)", Vat))
            Assert.Equal(38.11D, CDec(Dok(p, 1, "FV/0300/2026", "dok_WartBrutto")))
            Assert.Equal(38.11D, CDec(Dok(p, 1, "FV/0300/2026", "dok_KwKredyt")))
            Assert.Equal(30.99D, CDec(Dok(p, 1, "FV/0300/2026", "P.ob_WartNetto", Pozycja)))
        End Using
    End Sub

    <Fact>
    Public Sub DostawcaPoGlnAGdyBrakGlnPoNipie()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            p.Kliknij("RB_FZ_IN")
            ' No GLN, the NIP written another way: found by NIP.
            Zapisz(p, "nip.xml", FakturaXml("FV/0400/2026", EanKawa, "1", "30.00", "30.00", "6.90", "36.90", gln:="", nip:="PL 781-190-34-55"))
            Assert.Single(Dodaj(p, "nip.xml").Okna)
            Assert.Equal("ALFA", Dokumenty(p).Rows.Cast(Of DataRow).Single()("do_fikod"))
            ' A GLN nobody has: the supplier picker opens (the NIP is not tried); cancelled, nothing is added.
            Zapisz(p, "gln.xml", FakturaXml("FV/0401/2026", EanKawa, "1", "30.00", "30.00", "6.90", "36.90", gln:="5900000000999"))
            Dim u As New UzytkownikImportu
            u.Wybory("wybor_kh") = Function(f)
                                       ProgramStart.Kliknij(Przycisk(f, "Anuluj"))
                                       Return True
                                   End Function
            Dodaj(p, "gln.xml", u)
            Assert.Contains("Nie znaleziono firmy w Subiekcie", u.Okna(1))
            Assert.Contains("5900000000999", u.Okna(1))
            Assert.Single(Dokumenty(p).Rows)
        End Using
    End Sub

    <Fact>
    Public Sub FakturaJuzZaksiegowanaLubDodanaNieDodawanaBezZgody()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            p.Kliknij("RB_FZ_IN")
            ' FV/0042/2026 from ALFA is already in the ERP this year (sample FZ 1/2026): the user refuses.
            Zapisz(p, "stara.xml", FakturaXml("FV/0042/2026", EanKawa, "1", "30.00", "30.00", "6.90", "36.90"))
            Dim u As New UzytkownikImportu
            u.Nie.Add("Istnieje już w danych Subiekta")
            Dodaj(p, "stara.xml", u)
            Assert.Contains("FZ 1/2026", u.Okna(1))
            Assert.Empty(Dokumenty(p).Rows)
            ' The same invoice twice in the list (spr_powt): the user refuses.
            Zapisz(p, "nowa.xml", FakturaXml("FV/0500/2026", EanKawa, "1", "30.00", "30.00", "6.90", "36.90"))
            Dodaj(p, "nowa.xml")
            u = New UzytkownikImportu
            u.Nie.Add("jest już dodany")
            Dodaj(p, "nowa.xml", u)
            Assert.Contains("Dokument o numerze: FV/0500/2026 jest już dodany", u.Okna(1))
            Assert.Single(Dokumenty(p).Rows)
            ' The batch button (the list is dropped: "change mode?" Yes) skips the booked invoice
            ' without asking and imports the new one.
            u = New UzytkownikImportu
            u.Wybory("LogResult") = Function(f)
                                        Dim zamknij = Przycisk(f, "Zamknij")
                                        If Not zamknij.Visible Then Return False
                                        ProgramStart.Kliknij(zamknij)
                                        Return True
                                    End Function
            Kliknij(p, "bt_DodajZbiorczo", u)
            Dim log = u.Okna.Last()
            Assert.Contains("nowa.xml...OK", log)
            Assert.DoesNotContain("stara.xml", log)
            Assert.DoesNotContain(u.Okna, Function(t) t.Contains("Istnieje już"))
            Assert.Equal(1, CInt(Dok(p, 1, "FV/0500/2026", "COUNT(*)")))
            Assert.Equal(0, CInt(Dok(p, 1, "FV/0042/2026", "COUNT(*)")))
        End Using
    End Sub

    <Fact>
    Public Sub PlikBezPodsumowaniaOdrzucanyKomunikatem()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            p.Kliknij("RB_FZ_IN")
            Dim xml = FakturaXml("FV/0600/2026", EanKawa, "1", "30.00", "30.00", "6.90", "36.90")
            Zapisz(p, "bez.xml", xml.Substring(0, xml.IndexOf("<Invoice-Summary>")) & "</Document-Invoice>")
            Dim u = Dodaj(p, "bez.xml")
            Assert.Contains("Plik nie zawiera wszystkich niezbędnych sekcji", u.Okna(1))
            Assert.Empty(Dokumenty(p).Rows)
        End Using
    End Sub

    <Fact>
    Public Sub KorektaOdrzuconaLubNiezapisanaZostajeWKatalogu()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 1      ' processed files: delete
            p.Kliknij("RB_KFZ_IN")
            Dim plik = Zapisz(p, "kor.xml", KorektaXml("KOR/0006/2026", "5901111009999", 90))
            ' The unlicensed demo refuses corrections.
            Dim u = Dodaj(p, "kor.xml")
            Assert.Contains("Wersja uprawnień zbyt niska aby wczytać Korektę Zakupu", u.Okna(1))
            Assert.Empty(Dokumenty(p).Rows)
            Using poziom As New PoziomLicencji(320)
                ' An unknown product, the picker cancelled: the correction is listed without lines.
                u = New UzytkownikImportu
                u.Wybory("wybor_tw") = Function(f)
                                           ProgramStart.Kliknij(Przycisk(f, "Anuluj"))
                                           Return True
                                       End Function
                Dodaj(p, "kor.xml", u)
                Assert.Single(Dokumenty(p).Rows)
                ' It cannot be saved: the user is told and asked about the file, answers No.
                u = New UzytkownikImportu
                u.Nie.Add("Wystąpił błąd w przesyłaniu dokumentów")
                Kliknij(p, "bt_generuj", u)
                Assert.Contains(u.Okna, Function(t) t.Contains("Bład próbnego zapisu dokumentu"))
                Assert.Contains(u.Okna, Function(t) t.Contains("Skasować pliki XML"))
                Assert.Equal(0, CInt(Dok(p, 5, "KOR/0006/2026", "COUNT(*)")))
                Assert.Single(Dokumenty(p).Rows)
                Assert.True(File.Exists(plik))
            End Using
        End Using
    End Sub
#End Region
End Class
