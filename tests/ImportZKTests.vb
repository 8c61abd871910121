Imports System.Reflection
Imports fenrerex.Wspolne_RALSAZA
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Orders in (RB_ZK_IN). Order files in the orders folder (XML Document-Order,
''' EDIFACT ORDERS, a .zip holding them) picked with "Dodaj" as the user picks them, listed in the
''' grid with their customer and lines matched by GLN/EAN, then Generuj makes ZK documents in the
''' ERP stand-in, writes the log and deletes or archives the files; and the batch button. The
''' program runs as its users run it, under a Polish culture (decimal comma: the readers turn "."
''' into "," before parsing).
''' </summary>
Public Class ImportZKTests

    ' Sample data (stubs/SqlServer/schema.sql): customer 1 SIEC-MARKET has GLN 5901234000017 in
    ' kh_Pole1 (payer GLN field), customer 2 MARKET-KRK 5901234000024 in kh_Pole2 (delivery point
    ' field); products 1 KAWA-1KG and 2 HERB-100 with EANs 5901111001014 and 5901111001021.
    Private Const GlnSiec As String = "5901234000017"
    Private Const GlnSklep As String = "5901234000024"
    Private Const GlnMy As String = "5909999000013"
    Private Const EanKawa As String = "5901111001014"
    Private Const EanHerbata As String = "5901111001021"

#Region "Sample files, in the forms the readers expect"
    ''' <summary>Document-Order as DodajZK_XML (Form1.8.vb) and WczytajXMLFile (Form1.25.vb) read it.</summary>
    Private Shared Function ZamowienieXml(numer As String, data As String, glnKupujacego As String, ean As String, ilosc As String, cena As String) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<Document-Order><Order-Header><OrderNumber>" & numer & "</OrderNumber><OrderDate>" & data & "</OrderDate>" &
            "<ExpectedDeliveryDate>2026-03-05</ExpectedDeliveryDate><OrderCurrency>PLN</OrderCurrency>" &
            "<DocumentFunctionCode>O</DocumentFunctionCode><Remarks>Dostawa rano</Remarks></Order-Header>" &
            "<Order-Parties><Buyer><ILN>" & glnKupujacego & "</ILN><Name>Sieć Market</Name></Buyer>" &
            "<DeliveryPoint><ILN>" & GlnSklep & "</ILN><Name>Sklep nr 12</Name></DeliveryPoint><Seller><ILN>" & GlnMy & "</ILN></Seller></Order-Parties>" &
            "<Order-Lines><Line><Line-Item><LineNumber>1</LineNumber><EAN>" & ean & "</EAN><BuyerItemCode>100234</BuyerItemCode>" &
            "<ItemDescription>Towar z zamówienia</ItemDescription><OrderedQuantity>" & ilosc & "</OrderedQuantity>" &
            "<OrderedUnitNetPrice>" & cena & "</OrderedUnitNetPrice><UnitOfMeasure>szt</UnitOfMeasure></Line-Item></Line></Order-Lines>" &
            "<Order-Summary><TotalLines>1</TotalLines></Order-Summary></Document-Order>"
    End Function

    ''' <summary>
    ''' An EDIFACT ORDERS interchange in its usual one-line form, with the segments cEdiFact reads:
    ''' UNA, UNB (reference R1), one message (UNH ... UNT with its segment count), UNZ.
    ''' </summary>
    Private Shared Function ZamowienieEdifact(numer As String, Optional unt As Integer = 14, Optional unz As String = "UNZ+1+R1", Optional una As String = "UNA:+.? ") As String
        Return una & "'UNB+UNOC:3+" & GlnSiec & ":14+" & GlnMy & ":14+260302:1200+R1'" &
            "UNH+1+ORDERS:D:96A:UN:EAN008'BGM+220+" & numer & "+9'DTM+137:20260302:102'DTM+2:20260306:102'" &
            "NAD+BY+" & GlnSiec & "::9'NAD+DP+" & GlnSklep & "::9'NAD+SU+" & GlnMy & "::9'" &
            "LIN+1++" & EanHerbata & ":EN'IMD+F++:::Herbata czarna'QTY+21:4'PRI+AAA:11.25'" &
            "UNS+S'CNT+2:1'UNT+" & unt & "+1'" & unz & "'"
    End Function
#End Region

#Region "The user"
    ''' <summary>Presses a key on the control as the user does: its KeyDown handlers run.</summary>
    Private Shared Sub Klawisz(c As Control, k As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>In a picker (wybor_kh, wybor_tw) types the text into its search box, presses the keys and Enter twice, as the user chooses.</summary>
    Private Shared Function Wybierz(pole As String, tekst As String, ParamArray klawisze() As Keys) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim tx = f.Controls.Find(pole, True).Single()
                   tx.Text = tekst
                   For Each k In klawisze.Concat({Keys.Enter, Keys.Enter})
                       Klawisz(tx, k)
                   Next
                   Return True
               End Function
    End Function

    ''' <summary>The user's click on a Form1 button, with the windows it opens answered by u.</summary>
    Private Shared Sub Kliknij(p As ProgramStart, przycisk As String, u As UzytkownikImportu)
        Using New Odpowiadacz(AddressOf u.Odpowiedz)
            p.Kliknij(przycisk)
        End Using
        If u.Bledy.Count > 0 Then Throw New Exception("Answering a window failed", u.Bledy(0))
    End Sub

    ''' <summary>"Dodaj" in the orders mode: the open-file dialog starts in the orders folder, the user picks the file.</summary>
    Private Shared Function Dodaj(p As ProgramStart, plik As String, Optional u As UzytkownikImportu = Nothing) As UzytkownikImportu
        u = If(u, New UzytkownikImportu)
        u.Plik = plik
        Kliknij(p, "bt_dodaj", u)
        Return u
    End Function

    Private Shared Function Konf(p As ProgramStart, nazwa As String) As Konfiguracja_RALSAZA
        Return CType(p.Pole(nazwa), Konfiguracja_RALSAZA)
    End Function

    Private Shared Function Dokumenty(p As ProgramStart) As DataTable
        Return CType(p.Pole("DTdokumenty"), DataTable)
    End Function

    Private Shared Function Pozycje(p As ProgramStart) As DataTable
        Return CType(p.Pole("DTpozycje"), DataTable)
    End Function

    ''' <summary>One value of the new ZK (the sample ZKs are ids 1 and 2) with this original number.</summary>
    Private Shared Function ZK(p As ProgramStart, numer As String, kolumna As String) As Object
        Return Wartosc(p.Baza, "SELECT " & kolumna & " FROM dok__Dokument D LEFT JOIN dok_Pozycja P ON P.ob_DokId=D.dok_Id WHERE D.dok_Typ=16 AND D.dok_Id>2 AND D.dok_NrPelnyOryg='" & numer & "'")
    End Function
#End Region

    <Fact>
    Public Sub ZamowienieXmlZKataloguStajeSieDokumentemZK()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 2      ' processed files: archive
            Dim plik = Path.Combine(p.Katalog, "ZK", "zam1.xml")
            File.WriteAllText(plik, ZamowienieXml("ZAM/1/2026", "2026-03-02", GlnSiec, EanKawa, "3", "40.50"))

            Dim miesiac = File.GetLastWriteTime(plik).ToString("yyyy-MM")

            Dim u = Dodaj(p, "zam1.xml")
            Assert.Empty(u.Okna.Skip(1))    ' only the file dialog: customer and product matched without asking
            Dim dok = Dokumenty(p).Rows.Cast(Of DataRow).Single()
            Assert.Equal("SIEC-MARKET", dok("do_fikod"))
            Assert.Equal(GlnSklep, dok("do_GLNDP"))
            Dim poz = Pozycje(p).Rows.Cast(Of DataRow).Single()
            Assert.Equal("KAWA-1KG", poz("ob_twkod"))
            Assert.Equal(40.5D, CDec(poz("ob_CNetto")))
            Assert.Equal(1, CType(p.Pole("DGVdane"), DataGridView).Rows.Count)

            u = New UzytkownikImportu
            Kliknij(p, "bt_generuj", u)
            Assert.Contains(u.Okna, Function(t) t.Contains("Wersja Demo programu"))
            Assert.Equal(1, CInt(ZK(p, "ZAM/1/2026", "D.dok_PlatnikId")))
            Assert.Equal(#3/2/2026#, CDate(ZK(p, "ZAM/1/2026", "D.dok_DataWyst")))
            Assert.Equal(#3/5/2026#, CDate(ZK(p, "ZAM/1/2026", "D.dok_TerminRealizacji")))
            Assert.Equal(1, CInt(ZK(p, "ZAM/1/2026", "P.ob_TowId")))
            Assert.Equal(3D, CDec(ZK(p, "ZAM/1/2026", "P.ob_Ilosc")))
            Assert.Equal(40.5D, CDec(ZK(p, "ZAM/1/2026", "P.ob_CenaNetto")))
            ' The log: the ZK with its GLNs, and its order line (quantity x 10000).
            Dim id = CInt(ZK(p, "ZAM/1/2026", "D.dok_Id"))
            Assert.Equal(1, CInt(Wartosc(p.Baza, "SELECT COUNT(*) FROM ralsaza_LogEcodZKFS WHERE glg_DokId=" & id & " AND glg_sParam1='ZAM/1/2026'")))
            Assert.Equal(30000, CInt(Wartosc(p.Baza, "SELECT L.glg_Status FROM ralsaza_LogEcodZKFS L JOIN ralsaza_LogEcodZKFS Z ON L.glg_DokId=Z.glg_Id WHERE Z.glg_DokId=" & id)))
            Assert.Empty(Dokumenty(p).Rows)
            Assert.False(File.Exists(plik))
            Assert.True(File.Exists(Path.Combine(p.Katalog, "ZK", "Archiuwm", miesiac, "zam1.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub ZamowienieEdifactWJednejLiniiStajeSieDokumentemZK()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 1      ' processed files: delete
            Dim plik = Path.Combine(p.Katalog, "ZK", "orders.edi")
            File.WriteAllText(plik, ZamowienieEdifact("ZAM/E/7"))

            Dim u = Dodaj(p, "orders.edi")
            Assert.Empty(u.Okna.Skip(1))
            Dim dok = Dokumenty(p).Rows.Cast(Of DataRow).Single()
            Assert.Equal("SIEC-MARKET", dok("do_fikod"))
            Assert.Equal(GlnSklep, dok("do_GLNDP"))
            Assert.Equal("HERB-100", Pozycje(p).Rows.Cast(Of DataRow).Single()("ob_twkod"))

            Kliknij(p, "bt_generuj", New UzytkownikImportu)
            Assert.Equal(1, CInt(ZK(p, "ZAM/E/7", "D.dok_PlatnikId")))
            Assert.Equal(#3/2/2026#, CDate(ZK(p, "ZAM/E/7", "D.dok_DataWyst")))
            Assert.Equal(#3/6/2026#, CDate(ZK(p, "ZAM/E/7", "D.dok_TerminRealizacji")))
            Assert.Equal(2, CInt(ZK(p, "ZAM/E/7", "P.ob_TowId")))
            Assert.Equal(4D, CDec(ZK(p, "ZAM/E/7", "P.ob_Ilosc")))
            Assert.Equal(11.25D, CDec(ZK(p, "ZAM/E/7", "P.ob_CenaNetto")))
            Assert.False(File.Exists(plik))
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(p.Katalog, "ZK")))
        End Using
    End Sub

    <Fact>
    Public Sub PaczkaZipZZamowieniamiXmlIEdifact()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 2      ' processed files: archive
            Dim plik = Path.Combine(p.Katalog, "ZK", "ZAMOWIENIA.ZIP")
            Using zip As New ZipOutputStream(File.Create(plik))
                For Each wpis In {Tuple.Create("zam2.XML", ZamowienieXml("ZAM/2/2026", "2026-03-03", GlnSiec, EanKawa, "2", "40.50")),
                                  Tuple.Create("zam3.edi", ZamowienieEdifact("ZAM/E/8"))}
                    zip.PutNextEntry(New ZipEntry(wpis.Item1))
                    Dim bajty = Text.Encoding.UTF8.GetBytes(wpis.Item2)
                    zip.Write(bajty, 0, bajty.Length)
                Next
            End Using

            Dim u = Dodaj(p, "ZAMOWIENIA.ZIP")
            Assert.Empty(u.Okna.Skip(1))
            Assert.Equal({"ZAM/2/2026", "ZAM/E/8"}, Dokumenty(p).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("do_NrOryg"))))

            u = New UzytkownikImportu
            Kliknij(p, "bt_generuj", u)
            Assert.Single(u.Okna)           ' the demo notice only
            Assert.Equal(1, CInt(ZK(p, "ZAM/2/2026", "P.ob_TowId")))
            Assert.Equal(2, CInt(ZK(p, "ZAM/E/8", "P.ob_TowId")))
            ' The .zip itself is archived: it is what the user put in the folder.
            Assert.Equal({"ZAMOWIENIA.ZIP"}, Directory.GetFiles(Path.Combine(p.Katalog, "ZK"), "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)))
            Assert.False(File.Exists(plik))
        End Using
    End Sub

    <Fact>
    Public Sub DrugieZamowienieWyslanePoPierwszymMaTylkoSwojePozycje()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 1      ' processed files: delete
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zam1.xml"), ZamowienieXml("ZAM/1/2026", "2026-03-02", GlnSiec, EanKawa, "2", "40.50"))
            Dodaj(p, "zam1.xml")
            Kliknij(p, "bt_generuj", New UzytkownikImportu)
            ' Without clicking the mode again: the next order gets the first order's do_id again.
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zam2.xml"), ZamowienieXml("ZAM/2/2026", "2026-03-03", GlnSiec, EanHerbata, "7", "11.25"))
            Dodaj(p, "zam2.xml")
            Kliknij(p, "bt_generuj", New UzytkownikImportu)
            Assert.Equal(2, CInt(ZK(p, "ZAM/2/2026", "P.ob_TowId")))
            Assert.Equal(7D, CDec(ZK(p, "ZAM/2/2026", "P.ob_Ilosc")))
            Assert.Empty(Pozycje(p).Rows)
        End Using
    End Sub

#Region "The rules the job rests on"
    <Fact>
    Public Sub KlientIProduktBezDopasowaniaWybieraUzytkownikAGlnZostajeZapisany()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Const GlnNowy = "5901234000099"
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "nowy.xml"), ZamowienieXml("ZAM/N/1", "2026-03-02", GlnNowy, "5901111009999", "5", "3.40"))
            Dim u As New UzytkownikImportu
            ' The customer search: "market", the second found (the shop), chosen; the product search: "cukier".
            u.Wybory("wybor_kh") = Wybierz("tx_GTnazwa", "market", Keys.Down)
            u.Wybory("wybor_tw") = Wybierz("tx_GTNazwa", "cukier")
            u.Nie.Add("Czy zaktualizować kod towaru")
            Dodaj(p, "nowy.xml", u)
            Assert.Equal(5, u.Okna.Count)
            Assert.StartsWith("Dopasowanie Kontrahenta (PŁATNIKA)", u.Okna(1))
            Assert.Contains("Czy zaktulizować kod GLN/ILN", u.Okna(2))
            Assert.StartsWith("Dopasowanie towaru", u.Okna(3))
            Dim dok = Dokumenty(p).Rows.Cast(Of DataRow).Single()
            Assert.Equal("MARKET-KRK", dok("do_fikod"))
            Assert.Equal("CUKIER-1KG", Pozycje(p).Rows.Cast(Of DataRow).Single()("ob_twkod"))
            Assert.Equal(3.4D, CDec(Pozycje(p).Rows(0)("ob_CNetto")))
            ' The GLN is written on the chosen customer (payer GLN field kh_Pole1), so the next order from it matches.
            Assert.Equal(GlnNowy, Wartosc(p.Baza, "SELECT kh_Pole1 FROM kh__Kontrahent WHERE kh_Id=2"))
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "nowy2.xml"), ZamowienieXml("ZAM/N/2", "2026-03-02", GlnNowy, EanKawa, "1", "40.50"))
            Assert.Single(Dodaj(p, "nowy2.xml").Okna)
            Assert.Equal({"MARKET-KRK", "MARKET-KRK"}, Dokumenty(p).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("do_fikod"))))
        End Using
    End Sub

    <Fact>
    Public Sub PlatnikBezGlnZEdifactZnajdowanyPoSwoimNipie()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf").VBool4 = True       ' payer and recipient both matched: payer by kh_Pole1, delivery point by kh_Pole2
            ' The buyer has no GLN, only its NIP (RFF+VA): customer 3 DELTA, NIP 951-203-45-67.
            Dim edi = ZamowienieEdifact("ZAM/E/9", 15).Replace("NAD+BY+" & GlnSiec & "::9'", "NAD+BY+::9++Hurtownia Delta'RFF+VA:9512034567'")
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "orders.edi"), edi)
            Dim u As New UzytkownikImportu
            u.Wybory("wybor_kh") = Function(f)
                                       ProgramStart.Kliknij(Przycisk(f, "Anuluj"))
                                       Return True
                                   End Function
            Dodaj(p, "orders.edi", u)
            Assert.Single(u.Okna)
            Dim dok = Dokumenty(p).Rows.Cast(Of DataRow).Single()
            Assert.Equal("MARKET-KRK", dok("do_fikod"))
            Assert.Equal(3, CInt(dok("do_fiidodb")))
        End Using
    End Sub

    <Fact>
    Public Sub PowtorzoneZamowienieDodawaneTylkoZaZgoda()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zam1.xml"), ZamowienieXml("ZAM/1/2026", "2026-03-02", GlnSiec, EanKawa, "3", "40.50"))
            Dodaj(p, "zam1.xml")
            ' The same number again in the grid (spr_powt): the user refuses.
            Dim u As New UzytkownikImportu
            u.Nie.Add("jest już dodany")
            Dodaj(p, "zam1.xml", u)
            Assert.Contains("Dokument o numerze: ZAM/1/2026 jest już dodany", u.Okna(1))
            Assert.Single(Dokumenty(p).Rows)
            ' A number the ERP already has as this customer's order this year (sample ZK 1/2026): the user refuses.
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "stare.xml"), ZamowienieXml("ZAM/0017/2026", "2026-03-02", GlnSiec, EanKawa, "1", "40.50"))
            u = New UzytkownikImportu
            u.Nie.Add("Istnieje już w danych Subiekta")
            Dodaj(p, "stare.xml", u)
            Assert.Contains("ZK 1/2026", u.Okna(1))
            Assert.Single(Dokumenty(p).Rows)
            ' Accepted, the number is added again.
            Dodaj(p, "zam1.xml")
            Assert.Equal(2, Dokumenty(p).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EdifactZDwomaZamowieniamiWczytujeDrugiePoOdrzuconymPierwszym()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            ' One interchange, two orders: the first from a GLN nobody has (the user cancels the
            ' customer picker), the second with payment terms of two components only (PAI+1:14).
            Dim pierwsze = ZamowienieEdifact("ZAM/E/1").Replace("NAD+BY+" & GlnSiec, "NAD+BY+5901234000099")
            Dim drugie = ZamowienieEdifact("ZAM/E/2", 15).Replace("UNH+1+", "UNH+2+").Replace("+1'UNZ+1+", "+2'UNZ+2+").Replace("LIN+1+", "PAI+1:14'LIN+1+")
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "orders.edi"), pierwsze.Substring(0, pierwsze.IndexOf("UNZ")) & drugie.Substring(drugie.IndexOf("UNH")))
            Dim u As New UzytkownikImportu
            u.Wybory("wybor_kh") = Function(f)
                                       ProgramStart.Kliknij(Przycisk(f, "Anuluj"))
                                       Return True
                                   End Function
            Dodaj(p, "orders.edi", u)
            Assert.Equal(2, u.Okna.Count)
            Assert.Equal("ZAM/E/2", Dokumenty(p).Rows.Cast(Of DataRow).Single()("do_NrOryg"))
        End Using
    End Sub

    ''' <summary>
    ''' The customer of the second order is gone when Generuj reaches it: the run stops there, and
    ''' the first order, already saved, leaves the list with its lines.
    ''' </summary>
    <Fact>
    Public Sub KlientUsunietyPrzedZapisemDrugiegoZamowienia()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zam1.xml"), ZamowienieXml("ZAM/1/2026", "2026-03-02", GlnSiec, EanKawa, "2", "40.50"))
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zam2.xml"), ZamowienieXml("ZAM/2/2026", "2026-03-02", "5905555000015", EanHerbata, "1", "11.25"))
            Dodaj(p, "zam1.xml")
            Dodaj(p, "zam2.xml")
            Wartosc(p.Baza, "DELETE FROM kh__Kontrahent WHERE kh_Id=3")
            Dim u As New UzytkownikImportu
            Kliknij(p, "bt_generuj", u)
            Assert.Contains(u.Okna, Function(t) t.Contains("Zniknął kontrahent Zamawiający"))
            Assert.Equal(1, CInt(ZK(p, "ZAM/1/2026", "P.ob_TowId")))
            Assert.Equal("ZAM/2/2026", Dokumenty(p).Select().Single()("do_NrOryg"))
            Assert.Equal(2, CInt(Pozycje(p).Rows.Cast(Of DataRow).Single()("ob_twid")))
        End Using
    End Sub

    <Theory>
    <InlineData(14, "UNZ+2+R1", "UNA:+.? ", "(UNZ) nie jest powiązany z komunikatem rozpoczęcia")>
    <InlineData(13, "UNZ+1+R1", "UNA:+.? ", "(UNT)")>
    <InlineData(14, "UNZ+1+R1", "UNA:+,? ", "Musi być: UNA:+.? , a jest: UNA:+,? ")>
    Public Sub KopertaEdifactSprawdzanaPrzedWczytaniem(unt As Integer, unz As String, una As String, blad As String)
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "orders.edi"), ZamowienieEdifact("ZAM/E/1", unt, unz, una))
            Dim u = Dodaj(p, "orders.edi")
            Assert.Equal(2, u.Okna.Count)
            Assert.Contains("Błąd wczytania pliku w formacie EdiFact", u.Okna(1))
            Assert.Contains(blad, u.Okna(1))
            Assert.Empty(Dokumenty(p).Rows)
            Assert.Empty(CType(p.Pole("LSkasujPlikiXML"), List(Of String)))
        End Using
    End Sub
#End Region

    <Fact>
    Public Sub PrzyciskZbiorczyWczytujeIGenerujeZamowieniaZKatalogu()
        Using pl As New KulturaPolska(), p = ProgramStart.Uruchom()
            Konf(p, "konf3").VInt1 = 1      ' processed files: delete
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zamA.xml"), ZamowienieXml("ZAM/A", "2026-03-02", GlnSiec, EanKawa, "1", "40.50"))
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zamB.xml"), ZamowienieXml("ZAM/B", "2026-03-03", GlnSiec, EanHerbata, "6", "11.25"))
            Dim u As New UzytkownikImportu
            ' The log window: closed by the user once its close button shows (the run has ended).
            u.Wybory("LogResult") = Function(f)
                                        Dim zamknij = Przycisk(f, "Zamknij")
                                        If Not zamknij.Visible Then Return False
                                        ProgramStart.Kliknij(zamknij)
                                        Return True
                                    End Function
            Kliknij(p, "bt_DodajZbiorczo", u)
            Dim log = u.Okna.Last()
            Assert.Contains("zamA.xml...OK", log)
            Assert.Contains("zamB.xml...OK", log)
            Assert.Contains("Przesłano poprawnie dokumenty zamówień do Subiekta", log)
            Assert.Equal(1, CInt(ZK(p, "ZAM/A", "P.ob_TowId")))
            Assert.Equal(6D, CDec(ZK(p, "ZAM/B", "P.ob_Ilosc")))
            Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(p.Katalog, "ZK")))
            Assert.True(p.Form1.Visible)    ' NieWychodz: the program stays open
        End Using
    End Sub
End Class
