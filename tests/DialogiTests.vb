Imports System.Reflection
Imports System.Xml
Imports fenrerex

''' <summary>
''' The program's dialogs reached from the main window as a user reaches
''' them: the configuration (menu Konfiguracja), the customer's EDI parameters (menu and F5 on a
''' grid row), the custom fields (fm_ZalozPolaWlasne), the extra-data panel under the grid, the
''' line numbers of an order (fm_DokLpZam) and the pickers wybor_kh / wybor_tw. The results are read
''' back from the stand-in database, the folders file and the dialogs opened again. Sample data
''' (stubs/SqlServer/schema.sql): customers 1 SIEC-MARKET, 2 MARKET-KRK (no GLN in kh_Pole1), 3
''' DELTA; FS 1/2026 (id 3, payer 1, recipient 2, order ZK 1/2026 = ZAM/0017/2026); KFS 1/2026 (id
''' 6) corrects it. The first start configures konf.VInt4/5/6 = kh_Pole1/2/3 (GLN of the head
''' office, GLN of the branch, CodeByBuyer); the program runs as the unlicensed demo.
''' </summary>
Public Class DialogiTests

#Region "Configuration"
    <Fact>
    Public Sub Konfiguracja_KatalogIOpcjaZapisaneIWczytaneWNowymOknie()
        Using p = ProgramStart.Uruchom()
            Dim nowyFS = Path.Combine(p.Katalog, "FS2")
            Directory.CreateDirectory(nowyFS)
            Dim u As New Uzytkownik
            u.Wybory("fm_konfiguracja") = Sub(f)
                                              Kontrolka(Of TextBox)(f, "tx_exp_xml_FS_KFS").Text = nowyFS
                                              Kontrolka(Of ComboBox)(f, "cmb_tw_BiC").SelectedIndex = 3     ' Pole Własne 4: Kontrahent BIC
                                              Nacisnij(Kontrolka(Of Button)(f, "Zapisz_konfig"))
                                          End Sub
            u.Wykonaj(p, "mnu_konfiguracja")

            ' Stored: the folder in zentalio_DIR.xml, the option in the first configuration record; the main window uses both.
            Dim x As New XmlDocument
            x.Load(PlikKatalogow)
            Assert.Equal(nowyFS, x.SelectSingleNode("/ZENTALIO/Konfiguracja/DIR_Eksport_XML_FS").InnerText)
            Assert.Equal(Path.Combine(p.Katalog, "ZK"), x.SelectSingleNode("/ZENTALIO/Konfiguracja/DIR_Eksport_XML").InnerText)
            Assert.Equal(3, CInt(Wartosc(p.Baza, "SELECT konf_int8 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4 AND konf_KonfId=1")))
            Assert.Equal(nowyFS, p.Pole("export_xml_FS"))
            Assert.Equal(3, Konf(p, "konf").VInt8)

            ' A new configuration window shows them again.
            Dim wczytane As String = Nothing
            u = New Uzytkownik
            u.Wybory("fm_konfiguracja") = Sub(f)
                                              wczytane = Kontrolka(Of TextBox)(f, "tx_exp_xml_FS_KFS").Text & "|" & Kontrolka(Of ComboBox)(f, "cmb_tw_BiC").Text
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_anuluj"))
                                          End Sub
            u.Wykonaj(p, "mnu_konfiguracja")
            Assert.Equal(nowyFS & "|Pole Własne 4: Kontrahent BIC", wczytane)

            ' The next start reads them.
            p.Ponownie()
            Assert.Equal(nowyFS, p.Pole("export_xml_FS"))
            Assert.Equal(3, Konf(p, "konf").VInt8)
        End Using
    End Sub

    ''' <summary>
    ''' The folder check (a missing folder turns pink and locks saving), the uniqueness of the
    ''' customer fields (told at once by the combos' handlers, refused on saving), and the dialog
    ''' opening by itself at the start when the stored folders are missing.
    ''' </summary>
    <Fact>
    Public Sub Konfiguracja_KatalogiSprawdzanePolaWlasneUnikatowe()
        Using p = ProgramStart.Uruchom()
            Dim stan As New List(Of String)
            Dim podpowiedz As String = Nothing
            Dim u As New Uzytkownik
            u.Wybory("fm_konfiguracja") = Sub(f)
                                              Dim zk = Kontrolka(Of TextBox)(f, "tx_exp_xml_ZK")
                                              Dim zapisz = Kontrolka(Of Button)(f, "Zapisz_konfig")
                                              stan.Add(zk.BackColor.Name & ":" & zapisz.Enabled)
                                              zk.Text = Path.Combine(p.Katalog, "brak")
                                              stan.Add(zk.BackColor.Name & ":" & zapisz.Enabled)
                                              zk.Text = Path.Combine(p.Katalog, "ZK")
                                              stan.Add(zk.BackColor.Name & ":" & zapisz.Enabled)
                                              ' BuyerItemCode in field 2, the branch's GLN field: the tip at once, no saving.
                                              Kontrolka(Of ComboBox)(f, "cmb_tw_BiC").SelectedIndex = 1
                                              podpowiedz = TekstPodpowiedzi(f)
                                              Nacisnij(zapisz)
                                              stan.Add(Kontrolka(Of TabControl)(f, "tbc").SelectedTab.Name & ":" & f.Visible)
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_anuluj"))
                                          End Sub
            u.Wykonaj(p, "mnu_konfiguracja")
            Assert.Equal({"White:True", "LightPink:False", "White:True", "tb2:True"}, stan)
            Assert.Equal("Musi być wybrane unikatowe pole własne !", podpowiedz)
            Assert.Equal(8, CInt(Wartosc(p.Baza, "SELECT konf_int8 FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4 AND konf_KonfId=1")))

            ' The stored orders folder is gone: the start says so and opens the configuration.
            Directory.Delete(Path.Combine(p.Katalog, "ZK"))
            p.Ponownie()
            Assert.Contains(p.Okna, Function(t) t.Contains("Nie są poprawnie na tym stanowisku skonfigurowane katalogi"))
            Assert.Contains(p.Okna, Function(t) t.StartsWith("Konfiguracja"))
        End Using
    End Sub

    ''' <summary>
    ''' The links under "Oznacz flagą/kategorią": a free flag number is picked in fm_WybierzFlage and
    ''' the flag made for FS, KFS and ZD; the category made; both chosen in the dialog and kept by
    ''' saving. A second flag is refused.
    ''' </summary>
    <Fact>
    Public Sub Konfiguracja_TworzyFlageIKategorie()
        Using p = ProgramStart.Uruchom()
            Dim numery As New List(Of Integer)
            Dim wybrane As String = Nothing
            Dim u As New Uzytkownik
            u.Wybory("fm_WybierzFlage") = Sub(f)
                                              Dim dgv = Kontrolka(Of DataGridView)(f, "dgv")
                                              numery.AddRange(dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(r.Cells("ID").Value)))
                                              dgv.CurrentCell = dgv.Rows(1).Cells("flw")
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_OK"))
                                          End Sub
            u.Wybory("fm_konfiguracja") = Sub(f)
                                              Link(f, "lk_StworzFlage")
                                              Link(f, "lk_StworzKategorie")
                                              Link(f, "lk_StworzFlage")      ' again: refused
                                              wybrane = Kontrolka(Of CheckBox)(f, "ch_oznaczFlaga").Checked & ":" & Kontrolka(Of ComboBox)(f, "cmb_oznaczFlaga").Text & "|" &
                                                        Kontrolka(Of CheckBox)(f, "ch_oznaczKategoria").Checked & ":" & Kontrolka(Of ComboBox)(f, "cmb_oznaczKategoria").Text
                                              Nacisnij(Kontrolka(Of Button)(f, "Zapisz_konfig"))
                                          End Sub
            u.Wykonaj(p, "mnu_konfiguracja")

            ' Number 1 is taken by the sample flag "Pilne": 2..10 offered, the second row (3) chosen.
            Assert.Equal(Enumerable.Range(2, 9), numery)
            Assert.Equal("3:Wyeksportowany dokument:4|3:Wyeksportowany dokument:5|3:Wyeksportowany dokument:9",
                         String.Join("|", Tabela(p.Baza, "SELECT flg_Numer, flg_Text, flg_IdGrupy FROM dbo.fl__Flagi WHERE flg_Numer=3 ORDER BY flg_IdGrupy")))
            Dim idFlagi = CInt(Wartosc(p.Baza, "SELECT flg_Id FROM dbo.fl__Flagi WHERE flg_Numer=3 AND flg_IdGrupy=4"))
            Dim idKategorii = CInt(Wartosc(p.Baza, "SELECT kat_Id FROM dbo.sl_Kategoria WHERE kat_Nazwa='Wyeksportowany' AND kat_Typ=2"))
            Assert.Equal("True:Wyeksportowany dokument|True:Wyeksportowany", wybrane)
            Assert.Contains(u.Okna, Function(t) t.Contains("Flagi oznaczające Wyeksportowany dokument są założone"))
            Assert.Equal(3, CInt(Wartosc(p.Baza, "SELECT COUNT(*) FROM dbo.fl__Flagi WHERE flg_Text='Wyeksportowany dokument'")))
            Assert.Equal(idFlagi & ":" & idKategorii, CStr(Wartosc(p.Baza, "SELECT CAST(konf_int6 AS varchar(10)) + ':' + CAST(konf_int7 AS varchar(10)) FROM dbo.ralsaza_konfiguracja WHERE konf_prgId=4 AND konf_KonfId=2")))
        End Using
    End Sub
#End Region

#Region "Customer EDI parameters"
    <Fact>
    Public Sub ParametryKontrahenta_F5ZapisujeGlnOdbiorcyWJegoPoluWlasnym()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_FS_OUT")
            DodajDokument(p, "FS 1/2026")
            WejdzWWiersz(p, 0)
            Dim u As New Uzytkownik
            u.Wybory("fm_parametry_kh") = Sub(f)
                                              Assert.Equal("MARKET-KRK", Kontrolka(Of Label)(f, "tx_KhSymbol").Text)
                                              Kontrolka(Of TextBox)(f, "tx_ILNCentrala").Text = "5901234000031"
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_Zapisz"))
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_Wyjdz"))
                                          End Sub
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                p.Wywolaj("OnKeyDown", New KeyEventArgs(Keys.F5))
            End Using
            u.Sprawdz()
            Assert.Single(u.Okna)    ' saved without a refusal
            Assert.Equal("5901234000031", Wartosc(p.Baza, "SELECT kh_Pole1 FROM dbo.kh__Kontrahent WHERE kh_Id=2"))
            Assert.Equal("5901234000024", Wartosc(p.Baza, "SELECT kh_Pole2 FROM dbo.kh__Kontrahent WHERE kh_Id=2"))
            Assert.Equal("5901234000031", p.Wywolaj("PodajILNKhId", CByte(0), 2))
        End Using
    End Sub

    ''' <summary>
    ''' From the menu, the customer picked in the list: the per-customer product code field and
    ''' sync mode go into the customer fields the configuration names; the EDI version per customer
    ''' needs the licence level 260 (Sollemex versions 300), else nothing is saved.
    ''' </summary>
    <Fact>
    Public Sub ParametryKontrahenta_WersjaEdiWymagaPoziomuLicencji()
        Using p = ProgramStart.Uruchom()
            Dim k1 = Konf(p, "konf")
            k1.VInt7 = 4 : k1.VInt8 = 3        ' sync mode in kh_Pole5, product code field in kh_Pole4
            Dim k2 = Konf(p, "konf2")
            k2.VInt5 = Wspolne_RALSAZA.ZalozPoleWlasne(zentalio.Form1.Myconn.SqlConn, Wspolne_RALSAZA.PolaWlasneTypEnum.SQL, "Wersja EDI dla kontrahenta", "Kontrahenci", {-12}, False, True, True, 0, -1, "", Nothing)
            Assert.True(CBool(p.Wywolaj("load_initial_data", CByte(1))))
            Dim pole = CStr(p.Wywolaj("PoleWlasneEDI"))

            Dim proby As New List(Of String)
            Dim u As New Uzytkownik
            u.Wybory("GT_ListaWyboru") = Sub(f)
                                             Wszystkie(Of TextBox)(f).Single().Text = "delta"
                                             Nacisnij(Wszystkie(Of Button)(f).Single(Function(b) b.Text = "&OK"))
                                         End Sub
            u.Wybory("fm_parametry_kh") = Sub(f)
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_wybierz"))
                                              Assert.Equal("DELTA", Kontrolka(Of Label)(f, "tx_KhSymbol").Text)
                                              Kontrolka(Of ComboBox)(f, "cmb_tw_BiC").SelectedIndex = 2     ' product field tw_Pole2
                                              Kontrolka(Of ComboBox)(f, "cmb_tw_syn").SelectedIndex = 1
                                              Dim wersja = Kontrolka(Of ComboBox)(f, "cmb_kh_EcodVer")
                                              For Each proba In {Tuple.Create(0, 2), Tuple.Create(260, 2), Tuple.Create(260, 5), Tuple.Create(300, 5)}
                                                  Ustaw(p, "WersjaUprawenien", proba.Item1)
                                                  wersja.SelectedIndex = proba.Item2      ' row x-1 of ralsaza_ECODVer: 2 = ecg_id 1, 5 = ecg_id 4
                                                  Dim okna = u.Okna.Count
                                                  Nacisnij(Kontrolka(Of Button)(f, "bt_Zapisz"))
                                                  Application.DoEvents()
                                                  proby.Add(proba.Item1 & "/" & proba.Item2 & ":" & Convert.ToString(Wartosc(p.Baza, "SELECT " & pole & " FROM dbo.pw_Dane WHERE pwd_TypObiektu=-12 AND pwd_IdObiektu=3")))
                                              Next
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_Wyjdz"))
                                          End Sub
            u.Wykonaj(p, "UstawDaneKontrahentaToolStripMenuItem")
            Assert.Equal({"0/2:", "260/2:1", "260/5:1", "300/5:4"}, proby)
            Assert.Equal(2, u.Okna.Where(Function(t) t.Contains("wymaga")).Count)
            Assert.Equal("1", Wartosc(p.Baza, "SELECT kh_Pole4 FROM dbo.kh__Kontrahent WHERE kh_Id=3"))
            Assert.Equal("1", Wartosc(p.Baza, "SELECT kh_Pole5 FROM dbo.kh__Kontrahent WHERE kh_Id=3"))
            Assert.Equal(4, CInt(p.Wywolaj("PodajWersjaEDI", 3)))
        End Using
    End Sub
#End Region

#Region "Custom fields"
    ''' <summary>
    ''' The first start (the licence not yet read) makes the customer feature and leaves the
    ''' extended fields; the menu "Utwórz pola automatyczne" in the configuration, in the demo,
    ''' makes them and the configuration lists them.
    ''' </summary>
    <Fact>
    Public Sub PolaWlasne_PierwszyStartIMenuTworzaCechyIPolaRozszerzone()
        zentalio.Form1.WersjaUprawenien = 0     ' as in a new process: the first start reads it before the licence (an earlier test may have set it)
        Using p = ProgramStart.Uruchom()
            Dim cecha = CInt(Wartosc(p.Baza, "SELECT ckh_Id FROM dbo.sl_CechaKh WHERE ckh_Nazwa='EDI Wyślij Numer WZ'"))
            Assert.Equal(cecha, Konf(p, "konf").VInt9)
            Assert.Equal(0, CInt(Wartosc(p.Baza, "SELECT COUNT(*) FROM dbo.pw_Pole")))

            Dim doZalozenia As String = Nothing
            Dim wersjeEdi As String = Nothing
            Dim u As New Uzytkownik
            u.Wybory("fm_ZalozPolaWlasne") = Sub(f)
                                                 doZalozenia = String.Join(",", Wszystkie(Of CheckBox)(f).Where(Function(c) c.Enabled AndAlso c.Checked).Select(Function(c) c.Name).OrderBy(Function(n) n))
                                                 Kontrolka(Of CheckBox)(f, "ch_mag_gln").Checked = True      ' the warehouse GLN too
                                                 Nacisnij(Kontrolka(Of Button)(f, "bt_utworz"))
                                             End Sub
            u.Wybory("fm_konfiguracja") = Sub(f)
                                              CType(f.GetType().GetProperty("mnu_PolaAutomat", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), ToolStripMenuItem).PerformClick()
                                              wersjeEdi = String.Join("|", Kontrolka(Of ComboBox)(f, "cmb_kh_Schema").Items.Cast(Of Object))
                                              Nacisnij(Kontrolka(Of Button)(f, "bt_anuluj"))
                                          End Sub
            u.Wykonaj(p, "mnu_konfiguracja")

            Assert.Contains(u.Okna, Function(t) t.Contains("Pola własne były już prawdopodobnie zakładane"))
            ' Offered ticked: the extended fields the program recommends; the standard ones exist already.
            Assert.Equal("ch_kfs_zwr_dt,ch_kfs_zwrdok,ch_kh_ecodVer,ch_kh_rb", doZalozenia)
            Assert.Equal({"-12:6:Nr Rachunku Bankowego dla kontrahenta", "-12:6:Wersja EDI dla kontrahenta", "-150:3:GLN/ILN Magazynu",
                          "-26:1:Data Dokumentu Zwrotu", "-26:3:Nr Dokumentu Zwrotu", "-37:1:Data Dokumentu Zwrotu", "-37:3:Nr Dokumentu Zwrotu"},
                         Tabela(p.Baza, "SELECT pwp_TypObiektu, pwp_Typ, pwp_Nazwa FROM dbo.pw_Pole ORDER BY pwp_TypObiektu DESC, pwp_Typ, pwp_Nazwa").OrderBy(Function(s) s, StringComparer.Ordinal))
            Assert.Equal(CInt(Wartosc(p.Baza, "SELECT pwp_Id FROM dbo.pw_Pole WHERE pwp_Nazwa='Wersja EDI dla kontrahenta'")), Konf(p, "konf2").VInt5)
            Assert.Equal(CInt(Wartosc(p.Baza, "SELECT pwp_Id FROM dbo.pw_Pole WHERE pwp_Nazwa='GLN/ILN Magazynu'")), Konf(p, "konf3").VInt4)
            Assert.Equal("Nie używane|Pole Rozszerzone: Nr Rachunku Bankowego dla kontrahenta|Pole Rozszerzone: Wersja EDI dla kontrahenta", wersjeEdi)
        End Using
    End Sub
#End Region

#Region "Extra-data panel"
    <Fact>
    Public Sub DaneDodatkowe_NumerZamowieniaZapisanyWWierszu()
        Using p = ProgramStart.Uruchom()
            p.Kliknij("RB_FS_OUT")
            DodajDokument(p, "FS 1/2026")
            WejdzWWiersz(p, 0)
            Dim nrZam = CType(p.Pole("tx_DodZamNR"), TextBox)
            Assert.Equal("ZAM/0017/2026", nrZam.Text)
            Assert.True(nrZam.ReadOnly)

            p.Kliknij("bt_DodatkoweEdytuj")
            Assert.False(nrZam.ReadOnly)
            Assert.False(CType(p.Pole("PanelGrid"), Control).Enabled)
            nrZam.Text = "ZAM/9999"
            p.Kliknij("bt_DodatkoweEdytuj")      ' Zapisz
            Assert.True(nrZam.ReadOnly)
            Assert.Equal("ZAM/9999", CStr(Dokumenty(p).Rows(0)("do_NrZam")))

            ' Anuluj puts the stored text back and leaves the row as it was.
            p.Kliknij("bt_DodatkoweEdytuj")
            nrZam.Text = "ZAM/1"
            p.Kliknij("bt_DodatkoweAnuluj")
            Assert.Equal("ZAM/9999", nrZam.Text)
            Assert.Equal("ZAM/9999", CStr(Dokumenty(p).Rows(0)("do_NrZam")))
            Assert.True(CType(p.Pole("PanelGrid"), Control).Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' For a customer at an EDI version for Sollemex (3): the WZ number follows the WZ date
    ''' (CodeByBuyer, yyMMdd, the advice number of the day), and F2 in the correction reason picks a
    ''' code in fm_PowodKorektySolleMex; both stored on the row.
    ''' </summary>
    <Fact>
    Public Sub DaneDodatkowe_NumerWZZDatyIPowodKorektyZF2()
        Using p = ProgramStart.Uruchom()
            Konf(p, "konf").VInt10 = 3
            p.Kliknij("RB_KFS_OUT")
            DodajDokument(p, "KFS 1/2026")
            WejdzWWiersz(p, 0)
            Assert.True(CType(p.Pole("lb_DodPowodKorekty_F2"), Label).Visible)
            p.Kliknij("bt_DodatkoweEdytuj")
            CType(p.Pole("dt_DodWZDt"), DateTimePicker).Value = New Date(2026, 2, 3)
            Assert.Equal("1002342602030001", CType(p.Pole("tx_DodWZNR"), TextBox).Text)

            Dim kody As New List(Of String)
            Dim u As New Uzytkownik
            u.Wybory("fm_PowodKorektySolleMex") = Sub(f)
                                                      Dim dgv = Kontrolka(Of DataGridView)(f, "dgv")
                                                      kody.AddRange(dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("OPIS").Value).Split(" "c)(0)))
                                                      dgv.CurrentCell = dgv.Rows(2).Cells("OPIS")
                                                      Nacisnij(Kontrolka(Of Button)(f, "bt_OK"))
                                                  End Sub
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                Klawisz(CType(p.Pole("tx_DodPowodKorekty"), TextBox), Keys.F2)
            End Using
            u.Sprawdz()
            Assert.Equal({"CRMECOR", "INVOCOR", "INVOTAX", "SUBCCOR"}, kody)
            Assert.Equal("INVOTAX", CType(p.Pole("tx_DodPowodKorekty"), TextBox).Text)

            p.Kliknij("bt_DodatkoweEdytuj")      ' Zapisz
            Dim wiersz = Dokumenty(p).Rows(0)
            Assert.Equal("1002342602030001", wiersz("do_NumerWZ"))
            Assert.Equal(New Date(2026, 2, 3), CDate(wiersz("do_DataWZ")).Date)
            Assert.Equal(1, CInt(wiersz("do_NumerAWDnia")))
            Assert.Equal("INVOTAX", wiersz("do_PowodZwrotu"))

            ' A number typed by hand, then the date changed and the edit cancelled: the saved number comes back.
            Dim nrWZ = CType(p.Pole("tx_DodWZNR"), TextBox)
            p.Kliknij("bt_DodatkoweEdytuj")
            nrWZ.Text = "WZ/7/2026"
            p.Kliknij("bt_DodatkoweEdytuj")      ' Zapisz
            p.Kliknij("bt_DodatkoweEdytuj")
            CType(p.Pole("dt_DodWZDt"), DateTimePicker).Value = New Date(2026, 2, 4)
            p.Kliknij("bt_DodatkoweAnuluj")
            Assert.Equal("WZ/7/2026", nrWZ.Text)
        End Using
    End Sub
#End Region

#Region "Line numbers of an order, pickers"
    ''' <summary>
    ''' A document for a Sollemex customer (EDI version 3) whose lines match no line of the
    ''' customer's order: fm_DokLpZam shows both, the user gives each line the order's line number
    ''' (the order's unit and status come with it), OK returns the mapping; a line left without one
    ''' keeps the dialog open; Anuluj gives nothing.
    ''' </summary>
    <Fact>
    Public Sub NumeryPozycjiZamowienia_UzytkownikPodajeLpZZamowienia()
        Using p = ProgramStart.Uruchom()
            Konf(p, "konf").VInt10 = 3
            ' The order ZK 1/2026 (id 1) as the import logged it: its lines 1 and 2, with other products than the invoice's.
            Dim log = CStr(p.Pole("LogZKFS").GetType().GetProperty("LogTableName").GetValue(p.Pole("LogZKFS")))
            Using c = Polaczenie(p.Baza)
                Wykonaj(c, "INSERT INTO " & log & " (glg_PrgId, glg_Rodzaj, glg_DokId, glg_Status, glg_KhId, glg_Info, glg_iParam1, glg_iParam2, glg_iParam3, glg_sParam2, glg_DateTime) VALUES (4, 116, 1, 0, 1, '', 0, 0, 0, 'ZAM/0017/2026', '20260112')")
                Dim idZam = CInt(Wartosc(p.Baza, "SELECT glg_Id FROM " & log & " WHERE glg_Rodzaj=116"))
                For Each lp In {1, 2}
                    Wykonaj(c, "INSERT INTO " & log & " (glg_PrgId, glg_Rodzaj, glg_DokId, glg_Status, glg_KhId, glg_Info, glg_iParam1, glg_iParam2, glg_iParam3, glg_sParam1, glg_sParam2) VALUES (4, 216, " & idZam & ", " & (10 + lp) & ", " & lp & ", 'Pozycja " & lp & "', " & (4 + lp) & ", 12500, " & lp & ", 'PCE', 'szt')")
                Next
            End Using

            Dim edi As String = Nothing
            Dim zamkniety As New List(Of Boolean)
            Dim u As New Uzytkownik
            u.Wybory("fm_DokLpZam") = Sub(f)
                                          Dim dok = Kontrolka(Of DataGridView)(f, "dgvDok")
                                          Dim ediGrid = Kontrolka(Of DataGridView)(f, "dgvDokEDI")
                                          edi = String.Join(",", ediGrid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("glg_KhId").Value & ":" & r.Cells("glg_sParam1").Value & ":" & CDec(r.Cells("IloscM").Value).ToString("0.00", Globalization.CultureInfo.InvariantCulture)))
                                          dok.Rows(0).Cells("glg_KhId").Value = 2
                                          Nacisnij(Kontrolka(Of Button)(f, "bt_ok"))     ' the second line has no number yet
                                          zamkniety.Add(f.Visible)
                                          dok.Rows(1).Cells("glg_KhId").Value = 1
                                          Nacisnij(Kontrolka(Of Button)(f, "bt_ok"))
                                      End Sub
            Dim wynik As Object
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                wynik = DaneZZamowienia(p, 3, 1)
            End Using
            u.Sprawdz()
            Assert.True(wynik IsNot Nothing, String.Join(" | ", u.Okna))
            Assert.Equal("1:PCE:1.25,2:PCE:1.25", edi)     ' the order's quantities, 1.25 each
            Assert.Equal({True}, zamkniety)
            Dim mapa = CType(wynik.GetType().GetField("DTDaneMapowaniaDok").GetValue(wynik), DataTable)
            Assert.Equal({"1:2:PCE:12:3", "2:1:PCE:11:3"}, mapa.Rows.Cast(Of DataRow).Select(Function(r) r("glg_iParam3") & ":" & r("glg_KhId") & ":" & r("glg_sParam1") & ":" & r("glg_Status") & ":" & r("glg_PrgId")))

            u = New Uzytkownik
            u.Wybory("fm_DokLpZam") = Sub(f) Nacisnij(Kontrolka(Of Button)(f, "bt_anuluj"))
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                wynik = DaneZZamowienia(p, 3, 1)
            End Using
            u.Sprawdz()
            Assert.Single(u.Okna)
            Assert.Null(wynik)
        End Using
    End Sub

    ''' <summary>
    ''' A GLN no customer has: the user picks the customer in wybor_kh; its own GLN is replaced only
    ''' when the user agrees to overwrite it.
    ''' </summary>
    <Fact>
    Public Sub WyborKontrahenta_GlnZapisanyNaWybranymTylkoZaZgodaNaNadpisanie()
        Using p = ProgramStart.Uruchom()
            For Each nadpisz In {False, True}
                Dim u As New Uzytkownik
                u.Wybory("wybor_kh") = Sub(f)
                                           Dim tx = Kontrolka(Of TextBox)(f, "tx_GTnazwa")
                                           tx.Text = "delta"
                                           Klawisz(tx, Keys.Enter)
                                           Klawisz(tx, Keys.Enter)
                                       End Sub
                If Not nadpisz Then u.Nie.Add("Czy zaktualizować mimo to")
                Dim symbol As Object
                Using New Odpowiadacz(AddressOf u.Odpowiedz)
                    symbol = p.Wywolaj("ZnajdzKhGlnNIP", "5901234000093", "Delta Hurt", 0, "firmy", "", "", "", -1, "", False)
                End Using
                u.Sprawdz()
                Assert.Equal("DELTA", symbol)
                Assert.Contains(u.Okna, Function(t) t.Contains("posiada kod GLN/ILN:  5905555000015"))
                Assert.Equal(If(nadpisz, "5901234000093", "5905555000015"), Wartosc(p.Baza, "SELECT kh_Pole1 FROM dbo.kh__Kontrahent WHERE kh_Id=3"))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Products matched by the buyer's code kept in a product field (tw_Pole1): a code no product
    ''' has is given to the product the user picks in wybor_tw, so the next search finds it.
    ''' </summary>
    <Fact>
    Public Sub WyborTowaru_KodKupujacegoZapisanyWPoluWybranegoTowaru()
        Using p = ProgramStart.Uruchom()
            Dim k1 = Konf(p, "konf")
            k1.VInt3 = 1 : k1.VInt1 = 2        ' buyer's code, in tw_Pole1
            Dim u As New Uzytkownik
            u.Wybory("wybor_tw") = Sub(f)
                                       Dim tx = Kontrolka(Of TextBox)(f, "tx_GTNazwa")
                                       tx.Text = "cukier"
                                       Klawisz(tx, Keys.Enter)
                                       Klawisz(tx, Keys.Enter)
                                   End Sub
            Dim symbol As Object
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                symbol = Znajdz(p, "K-7777")
            End Using
            u.Sprawdz()
            Assert.Equal("CUKIER-1KG", symbol)
            Assert.Contains(u.Okna, Function(t) t.Contains("Czy zaktualizować kod towaru ECOD/EDI"))
            Assert.Equal("K-7777", Wartosc(p.Baza, "SELECT tw_Pole1 FROM dbo.tw__Towar WHERE tw_Id=3"))
            ' Found now without a picker.
            u = New Uzytkownik
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                symbol = Znajdz(p, "K-7777")
            End Using
            Assert.Empty(u.Okna)
            Assert.Equal("CUKIER-1KG", symbol)
        End Using
    End Sub

    ''' <summary>
    ''' A product taken with Enter, then a name no product has entered: OK confirms nothing and the
    ''' picker, cancelled, gives no product.
    ''' </summary>
    <Fact>
    Public Sub WyborTowaru_NazwaBezTowaruPoWybranymNieZatwierdzaWybranego()
        Using p = ProgramStart.Uruchom()
            Dim k1 = Konf(p, "konf")
            k1.VInt3 = 1 : k1.VInt1 = 2
            Dim podpowiedz As String = Nothing
            Dim u As New Uzytkownik
            u.Wybory("wybor_tw") = Sub(f)
                                       Dim tx = Kontrolka(Of TextBox)(f, "tx_GTNazwa")
                                       tx.Text = "cukier"
                                       Klawisz(tx, Keys.Enter)
                                       tx.Text = "brak takiego"
                                       Klawisz(tx, Keys.Enter)
                                       Nacisnij(Kontrolka(Of Button)(f, "bt_ok"))
                                       podpowiedz = TekstPodpowiedzi(f)
                                       If podpowiedz IsNot Nothing Then Nacisnij(Kontrolka(Of Button)(f, "bt_anuluj"))
                                   End Sub
            Dim symbol As Object
            Using New Odpowiadacz(AddressOf u.Odpowiedz)
                symbol = Znajdz(p, "K-7777")
            End Using
            u.Sprawdz()
            Assert.Equal("Nie ma takiego towaru", podpowiedz)
            Assert.Equal("", symbol)
            Assert.True(IsDBNull(Wartosc(p.Baza, "SELECT tw_Pole1 FROM dbo.tw__Towar WHERE tw_Id=3")))
        End Using
    End Sub
#End Region

#Region "The user"
    Private Shared ReadOnly PlikKatalogow As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RALSAZA", "ZENTALIO", "zentalio_DIR.xml")

    ''' <summary>
    ''' Answers the windows that open as the user does: a window of a type in Wybory gets that
    ''' action (run after the current message, so it may open further windows); a question gets
    ''' No (Nie) when its text holds one of Nie, else Yes (Tak); a message OK. Okna: the texts of the windows
    ''' answered; Bledy: what failed in an action (the window is then closed).
    ''' </summary>
    Private Class Uzytkownik
        Public ReadOnly Wybory As New Dictionary(Of String, Action(Of Form))
        Public ReadOnly Nie As New List(Of String)
        Public ReadOnly Okna As New List(Of String)
        Public ReadOnly Bledy As New List(Of Exception)

        Public Function Odpowiedz(f As Form) As Boolean
            If Not ProgramStart.Gotowe(f) Then Return False
            Dim tekst = TekstOkna(f)
            Okna.Add(tekst)
            Dim akcja As Action(Of Form) = Nothing
            If Wybory.TryGetValue(f.GetType().Name, akcja) Then
                f.BeginInvoke(New Action(Sub()
                                             Try
                                                 akcja(f)
                                             Catch ex As Exception
                                                 Bledy.Add(ex)
                                                 f.Close()
                                             End Try
                                         End Sub))
            Else
                Dim odmowa = Nie.Any(Function(t) tekst.Contains(t))
                Dim b = If(Przycisk(f, If(odmowa, "No", "Yes")), Przycisk(f, If(odmowa, "Nie", "Tak")))
                If b Is Nothing Then b = Przycisk(f, "OK")
                If b IsNot Nothing Then ProgramStart.Kliknij(b) Else f.BeginInvoke(New Action(AddressOf f.Close))
            End If
            Return True
        End Function

        ''' <summary>A user's click on a Form1 control or menu item, with the windows it opens answered.</summary>
        Public Sub Wykonaj(p As ProgramStart, nazwa As String)
            Using New Odpowiadacz(AddressOf Odpowiedz)
                p.Kliknij(nazwa)
            End Using
            Sprawdz()
        End Sub

        Public Sub Sprawdz()
            If Bledy.Count > 0 Then Throw New Exception("Answering a window failed; windows: " & String.Join(" | ", Okna), Bledy(0))
        End Sub
    End Class

    Private Shared Function Kontrolka(Of T As Control)(f As Form, nazwa As String) As T
        Return CType(f.Controls.Find(nazwa, True).Single(), T)
    End Function

    ''' <summary>The user's click, now: the control's Click handlers run (a window they open is answered by the timer).</summary>
    Private Shared Sub Nacisnij(c As Control)
        c.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>A click on the link of a LinkLabel: its LinkClicked handlers run.</summary>
    Private Shared Sub Link(f As Form, nazwa As String)
        Dim l = Kontrolka(Of LinkLabel)(f, nazwa)
        GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l, {New LinkLabelLinkClickedEventArgs(l.Links(0))})
    End Sub

    ''' <summary>A key pressed in the control: its KeyDown handlers run.</summary>
    Private Shared Sub Klawisz(c As Control, k As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    ''' <summary>The text of the tip the dialog's ToolTip1 shows now (Mono's tooltip window), Nothing when none shows.</summary>
    Private Shared Function TekstPodpowiedzi(f As Form) As String
        Dim tt = CType(f.GetType().GetProperty("ToolTip1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), ToolTip)
        Dim okno = CType(GetType(ToolTip).GetField("tooltip_window", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(tt), Control)
        Return If(okno IsNot Nothing AndAlso okno.Visible, okno.Text, Nothing)
    End Function

    ''' <summary>bt_dodaj: in the document picker every period is shown, the document of this number ticked, OK.</summary>
    Private Shared Sub DodajDokument(p As ProgramStart, numer As String)
        Dim u As New Uzytkownik
        u.Wybory("GT_ListaWyboru") = Sub(f)
                                         Wszystkie(Of ComboBox)(f).Single().SelectedIndex = 0     ' Nieokreślony: every date
                                         Dim dgv = Wszystkie(Of DataGridView)(f).Single()
                                         Dim i = dgv.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(CType(r.DataBoundItem, DataRowView)("dok_NrPelny")) = numer).Index
                                         GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgv, {New DataGridViewCellEventArgs(0, i)})
                                         Nacisnij(Wszystkie(Of Button)(f).Single(Function(b) b.Text = "&OK"))
                                     End Sub
        u.Wykonaj(p, "bt_dodaj")
        Assert.Equal(1, Dokumenty(p).Rows.Count)
    End Sub

    ''' <summary>The user clicks a row of the grid: the extra-data panel shows it.</summary>
    Private Shared Sub WejdzWWiersz(p As ProgramStart, wiersz As Integer)
        Dim dgv = CType(p.Pole("DGVdane"), DataGridView)
        dgv.CurrentCell = dgv.Rows(wiersz).Cells("do_NrOryg")
        dgv.Rows(wiersz).Selected = True
        p.Wywolaj("dane_Enter", dgv, New DataGridViewCellEventArgs(dgv.CurrentCell.ColumnIndex, wiersz))
    End Sub

    Private Shared Function Dokumenty(p As ProgramStart) As DataTable
        Return CType(p.Pole("DTdokumenty"), DataTable)
    End Function

    ''' <summary>Form1.PodajDaneDokumentuzZK for a document id as the invoice export calls it (line mapping shown when needed).</summary>
    Private Shared Function DaneZZamowienia(p As ProgramStart, dokId As Integer, zkId As Integer) As Object
        Dim m = p.Form1.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic).
            Single(Function(x) x.Name = "PodajDaneDokumentuzZK" AndAlso x.GetParameters()(0).ParameterType Is GetType(Integer))
        Return m.Invoke(p.Form1, {dokId, zkId, 1, "ZAM/0017/2026", New Date(2026, 1, 12), True})
    End Function

    ''' <summary>Form1.znajdz_tw for an order line with only this buyer's code, as the order import calls it.</summary>
    Private Shared Function Znajdz(p As ProgramStart, kodKupujacego As String) As Object
        Return p.Wywolaj("znajdz_tw", "", kodKupujacego, "", "Cukier biały", Nothing, False, -1, "", "", 0D, False, False)
    End Function

    Private Shared Function Konf(p As ProgramStart, nazwa As String) As Wspolne_RALSAZA.Konfiguracja_RALSAZA
        Return CType(p.Pole(nazwa), Wspolne_RALSAZA.Konfiguracja_RALSAZA)
    End Function

    Private Shared Sub Ustaw(p As ProgramStart, nazwa As String, wartosc As Object)
        p.Form1.GetType().GetField(nazwa, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(p.Form1, wartosc)
    End Sub

    Private Shared Sub Wykonaj(c As SqlClient.SqlConnection, sql As String)
        Using cmd As New SqlClient.SqlCommand(sql, c)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The rows of a query, each as its values joined with ":".</summary>
    Private Shared Function Tabela(baza As String, sql As String) As List(Of String)
        Dim wynik As New List(Of String)
        Using c = Polaczenie(baza), cmd As New SqlClient.SqlCommand(sql, c), r = cmd.ExecuteReader()
            Do While r.Read()
                wynik.Add(String.Join(":", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r.GetValue(i)))))
            Loop
        End Using
        Return wynik
    End Function
#End Region
End Class
