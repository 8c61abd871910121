Imports System.Data.SqlClient
Imports System.Reflection
Imports fenrerex
Imports GT_OTWARTE_DOKUMENTY
Imports GT_TOWARY

''' <summary>
''' The library's shared class and pickers, each through the program's own caller: cEdiFact's
''' dates, Form1's correction reasons, the customer and product search in wybor_kh and wybor_tw,
''' the product list behind F2, the document picker as the FS export calls it and the warehouse
''' choice on Form1.
''' </summary>
Public Class BibliotekaTests

    Private Shared Function Dzien(r As Integer, m As Integer, d As Integer) As Date
        Return New Date(r, m, d)
    End Function

    <Fact>
    Public Sub DatyEdifactWKazdymFormacie()
        Dim brak As New Date(1900, 1, 1)
        Dim przypadki As New List(Of Tuple(Of String, Date)) From {
            Tuple.Create("DTM+137:051026:2", Dzien(2026, 10, 5)),
            Tuple.Create("DTM+137:100526:3", Dzien(2026, 10, 5)),
            Tuple.Create("DTM+137:261005:101", Dzien(2026, 10, 5)),
            Tuple.Create("DTM+137:20261005:102", Dzien(2026, 10, 5)),
            Tuple.Create("DTM+137:2610051430:201", Dzien(2026, 10, 5)),
            Tuple.Create("DTM+137:202610051430:203", Dzien(2026, 10, 5)),
            Tuple.Create("DTM+137:20280229:102", Dzien(2028, 2, 29)),
            Tuple.Create("DTM+137:20260230:102", brak),
            Tuple.Create("DTM+137:2026105:102", brak),
            Tuple.Create("DTM+137:20261005:999", brak)}
        For Each p In przypadki
            Assert.True(p.Item2 = cEdiFact.cEdiDocument.DecodeDate(p.Item1), p.Item1)
        Next
        ' Ranges give their end, or their start when asked.
        Assert.Equal(Dzien(2026, 10, 31), cEdiFact.cEdiDocument.DecodeDate("DTM+324:261001-261031:717"))
        Assert.Equal(Dzien(2026, 10, 1), cEdiFact.cEdiDocument.DecodeDate("DTM+324:261001-261031:717", False))
        Assert.Equal(Dzien(2026, 10, 31), cEdiFact.cEdiDocument.DecodeDate("DTM+324:20261001-20261031:718"))
        Assert.Equal(Dzien(2026, 10, 1), cEdiFact.cEdiDocument.DecodeDate("DTM+324:20261001-20261031:718", False))
    End Sub

    <Fact>
    Public Sub PrzyczynaKorektyZApostrofemDodanaRazIOdnaleziona()
        Dim baza = NowaBaza()
        Using stan As New StanProgramu(baza, False), fm As New Form1
            BezOkien(Sub()
                         Dim id As Integer = fm.PodajPrzyczyneKorekty("  Zwrot klienta's ")
                         ' Ids 1-3 are the sample reasons: the new one takes the next id.
                         Assert.Equal(4, id)
                         Assert.Equal(id, fm.PodajPrzyczyneKorekty("ZWROT KLIENTA'S"))
                         Assert.Equal("Zwrot klienta's", fm.PodajPrzyczyneKorekty(id))
                         Assert.Equal(3, fm.PodajPrzyczyneKorekty("błędna cena"))
                         Assert.Equal("", fm.PodajPrzyczyneKorekty(99))
                     End Sub)
            Sprawdz()
            Assert.Equal(1, CInt(Wartosc(baza, "SELECT COUNT(*) FROM sl_PrzyczynaKorekty WHERE pkr_Nazwa='Zwrot klienta''s'")))
            Assert.Equal(4, CInt(Wartosc(baza, "SELECT COUNT(*) FROM sl_PrzyczynaKorekty")))
        End Using
    End Sub

    <Fact>
    Public Sub WyborKontrahentaWpisanaNazwaStrzalkaIDwaEnter()
        Using stan As New StanProgramu(NowaBaza(), True), fm As New wybor_kh
            Using New Odpowiadacz(Pewnie(Function(f)
                                             Dim tx = Kontrolka(Of TextBox)(f, "tx_GTnazwa")
                                             ' "Sieć Market" and "Sieć Market - sklep nr 12", in name order.
                                             tx.Text = "market"
                                             Klawisz(tx, Keys.Down)
                                             Klawisz(tx, Keys.Enter)
                                             Klawisz(tx, Keys.Enter)
                                             Return True
                                         End Function))
                fm.ShowDialog()
            End Using
            Sprawdz()
            Assert.Equal(2, fm.ZnalezionyKhId)
            Assert.Equal("MARKET-KRK", fm.ZnalezionyKhSymbol)
            Assert.Equal("Sieć Market - sklep nr 12", fm.ZnalezionyKhNazwa)
        End Using
    End Sub

    <Fact>
    Public Sub WyborTowaruWpisanaNazwaIDwaEnter()
        Using stan As New StanProgramu(NowaBaza(), True), fm As New wybor_tw
            Using New Odpowiadacz(Pewnie(Function(f)
                                             Dim tx = Kontrolka(Of TextBox)(f, "tx_GTNazwa")
                                             tx.Text = "kawa 1 kg"
                                             Klawisz(tx, Keys.Enter)
                                             Klawisz(tx, Keys.Enter)
                                             Return True
                                         End Function))
                fm.ShowDialog()
            End Using
            Sprawdz()
            Assert.Equal(1, fm.ZnalezionyTwId)
            Assert.Equal("KAWA-1KG", fm.ZnalezionyTwSymbol)
            Assert.Equal("Kawa ziarnista 1 kg", fm.ZnalezionyTwNazwa)
        End Using
    End Sub

    <Fact>
    Public Sub WyborTowaruZListyPodF2()
        Using stan As New StanProgramu(NowaBaza(), True), fm As New wybor_tw
            ' With this option F2 opens the product list instead of the ERP's new-product editor.
            Form1.konf2.VBool3 = True
            Dim lista As New List(Of String)
            Using New Odpowiadacz(Pewnie(Function(f)
                                             Dim tx = Kontrolka(Of TextBox)(f, "tx_GTNazwa")
                                             ' The list opens while this answer runs, so its own answerer
                                             ' chooses in it: the product found by the search, with Enter.
                                             Using odpListy As New Odpowiadacz(Pewnie(Function(l)
                                                                                          Dim txSzukaj = Wszystkie(Of TextBox)(l).Single()
                                                                                          txSzukaj.Text = "cukier"
                                                                                          Klawisz(txSzukaj, Keys.Enter)
                                                                                          Return True
                                                                                      End Function))
                                                 Klawisz(tx, Keys.F2)
                                                 lista.AddRange(odpListy.Okna)
                                             End Using
                                             BezOkien(Sub() Klawisz(tx, Keys.Enter))
                                             Return True
                                         End Function, False))
                fm.ShowDialog()
            End Using
            Sprawdz()
            Assert.StartsWith("Wybór towaru", Assert.Single(lista))
            Assert.Equal(3, fm.ZnalezionyTwId)
            Assert.Equal("CUKIER-1KG", fm.ZnalezionyTwSymbol)
        End Using
    End Sub

    <Fact>
    Public Sub WyborDokumentowFSZOkresuIMagazynu()
        Dim baza = NowaBaza()
        Using c = Polaczenie(baza), cmd As New SqlCommand(
            "INSERT INTO dok__Dokument (dok_Id, dok_Typ, dok_Podtyp, dok_MagId, dok_NrPelny, dok_DataWyst, dok_PlatnikId, dok_OdbiorcaId) VALUES " &
            "(9, 2, 0, 2, 'FS 1/WRO/2026', '2026-01-20', 3, 3), " &
            "(10, 11, 0, 1, 'WZ 2/2026', '2026-01-20', 3, 3), " &
            "(11, 2, 0, 1, 'FS 3/2026', '2026-02-01', 3, 3), " &
            "(12, 2, 1, 1, 'FS 4/2026', '2026-01-31', 1, 2)", c)
            cmd.ExecuteNonQuery()
        End Using
        ' The picker keeps the period chosen last under the caller's name: leave the user's
        ' settings as they were.
        Const Klucz As String = "Software\RALSAZA"
        Const KluczListy As String = Klucz & "\GT_DokList\DokWybrFS"
        Dim byl As Boolean = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Klucz) IsNot Nothing
        Dim bylaLista As Boolean = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KluczListy) IsNot Nothing
        Try
            Using stan As New StanProgramu(baza, True)
                Dim wynik As List(Of GT_DokList.StrDokResult)
                Using New Odpowiadacz(Pewnie(Function(f)
                                                 ' "Dowolny okres" from 16 to 31 January 2026, every row ticked, OK.
                                                 Wszystkie(Of ComboBox)(f).Single().SelectedIndex = 10
                                                 Dim daty = Wszystkie(Of DateTimePicker)(f).ToList()
                                                 daty(0).Value = Dzien(2026, 1, 16)
                                                 daty(1).Value = Dzien(2026, 1, 31)
                                                 Dim dgv = Wszystkie(Of DataGridView)(f).Single()
                                                 Dim klik = GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                 For i As Integer = 0 To dgv.Rows.Count - 1
                                                     klik.Invoke(dgv, {New DataGridViewCellEventArgs(0, i)})
                                                 Next
                                                 Wszystkie(Of Button)(f).Single(Function(b) b.Text = "&OK").PerformClick()
                                                 Return True
                                             End Function))
                    ' As Form1.DodajFSWZ_DT calls it for FS documents.
                    wynik = GT_DokList.GTDokListInit(Nothing, Form1.Myconn.SqlConn, {131072, 131073, 131074},
                                                     GT_DokList.RodzajWyboruDokumentowEnum.PodtypyDokumentow, True,
                                                     stan.OSF.MagazynId(), True, "DokWybrFS", True, True, True, True, False, "", 0, True)
                End Using
                Sprawdz()
                ' FS 2/2026 (22 Jan) and FS 4/2026 (31 Jan, subtype 1); not FS 1/2026 (15 Jan), the FS
                ' of warehouse 2, the WZ or the FS of February.
                Assert.Equal({5, 12}, wynik.Select(Function(r) r.DokId).OrderBy(Function(i) i).ToArray())
            End Using
        Finally
            If Not byl Then
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Klucz, False)
            ElseIf Not bylaLista Then
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(KluczListy, False)
            End If
        End Try
    End Sub

    <Fact>
    Public Sub ZmianaMagazynuNaFormie1PrzelaczaSesje()
        Using stan As New StanProgramu(NowaBaza(), False), fm As New Form1
            fm.OSF = stan.OSF
            Form1.konf = New Wspolne_RALSAZA.Konfiguracja_RALSAZA(Form1.Myconn.SqlConn, 1, 4)
            ' The chooser is shared by the class: drop what an earlier window registered, as the
            ' program does before it opens another database.
            Form1.cmbM_Magazyn.Zakoncz()
            Try
                BezOkien(Sub()
                             ' The company's data first (4), then countries, VAT rates and the warehouse (6).
                             Dim ladowanie = GetType(Form1).GetMethod("load_initial_data", BindingFlags.NonPublic Or BindingFlags.Instance)
                             Assert.True(CBool(ladowanie.Invoke(fm, {CByte(4)})))
                             Assert.True(CBool(ladowanie.Invoke(fm, {CByte(6)})))
                         End Sub)
                Sprawdz()
                Dim lk = Kontrolka(Of LinkLabel)(fm, "lk_Magazyn")
                Assert.Equal("MAG - Magazyn główny", lk.Text)
                ' A click on the label opens the menu of warehouses; choosing WRO switches the session.
                BezOkien(Sub()
                             GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lk, {New LinkLabelLinkClickedEventArgs(lk.Links(0))})
                             Dim menu = CType(GetType(GT_WyborMagazynu).GetField("menu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form1.cmbM_Magazyn), ContextMenuStrip)
                             Assert.Equal({"MAG - Magazyn główny", "WRO - Magazyn Wrocław"}, menu.Items.Cast(Of ToolStripItem).Select(Function(p) p.Text).ToArray())
                             menu.Items(1).PerformClick()
                             menu.Close()
                         End Sub)
                Sprawdz()
                Assert.Equal("WRO - Magazyn Wrocław", lk.Text)
                Assert.Equal(2, Form1.cmbM_Magazyn.MagazynId)
                Assert.Equal(2, stan.OSF.MagazynId)
            Finally
                ' As the program does before it opens another database.
                Form1.cmbM_Magazyn.Zakoncz()
            End Try
        End Using
    End Sub

    ' ---------------------------------------------------------------- helpers

    Private ReadOnly Bledy As New List(Of Exception)
    Private ReadOnly Niespodziewane As New List(Of String)

    ''' <summary>
    ''' Runs the action; a window it opens meanwhile (a message of the program) is closed and its
    ''' text kept for Sprawdz, so that the test goes on instead of waiting.
    ''' </summary>
    Private Sub BezOkien(akcja As Action)
        Using z As New Odpowiadacz(Function(f)
                                       f.Close()
                                       Return True
                                   End Function)
            Try
                akcja()
            Finally
                Niespodziewane.AddRange(z.Okna)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The answer, run as BezOkien runs it (unless the answer opens windows of its own); a failure
    ''' in it is kept for Sprawdz. The window is closed afterwards if the answer left it open, so
    ''' that the dialog ends.
    ''' </summary>
    Private Function Pewnie(odpowiedz As Func(Of Form, Boolean), Optional zamykaj As Boolean = True) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim wynik As Boolean = True
                   Try
                       If zamykaj Then
                           BezOkien(Sub() wynik = odpowiedz(f))
                       Else
                           wynik = odpowiedz(f)
                       End If
                   Catch ex As Exception
                       Bledy.Add(ex)
                       wynik = True
                   End Try
                   If wynik AndAlso f.Visible Then f.Close()
                   Return wynik
               End Function
    End Function

    ''' <summary>Fails with the first failure of an answer, or the texts of the windows closed by BezOkien.</summary>
    Private Sub Sprawdz()
        If Bledy.Count > 0 Then Throw New Exception("Odpowiedź na okno nie powiodła się.", Bledy(0))
        Assert.Empty(Niespodziewane)
    End Sub

    ''' <summary>
    ''' Presses a key on the control as the user would: its KeyDown handlers run.
    ''' </summary>
    Private Shared Sub Klawisz(c As Control, k As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {New KeyEventArgs(k)})
    End Sub

    Private Shared Function Kontrolka(Of T As Control)(f As Control, nazwa As String) As T
        Return CType(f.Controls.Find(nazwa, True).Single(), T)
    End Function

    ''' <summary>
    ''' What the program holds after its start, for the dialogs that read it through Form1:
    ''' Form1.Myconn connected to the database as operator 1, configuration record 2 (Form1.konf2)
    ''' and an ERP session (OSF), also put (with domyslnyForm1) into Form1's default instance,
    ''' where the dialogs reach it as Form1.OSF. Dispose puts back what was there before.
    ''' </summary>
    Private Class StanProgramu
        Implements IDisposable

        Public ReadOnly OSF As GT_SferaGT
        Private ReadOnly Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM
        Private ReadOnly Konf, Konf2 As Wspolne_RALSAZA.Konfiguracja_RALSAZA
        Private ReadOnly Domyslny As Form1
        Private ReadOnly DomyslnyOSF As GT_SferaGT

        Public Sub New(baza As String, domyslnyForm1 As Boolean)
            Myconn = Form1.Myconn
            Konf = Form1.konf
            Konf2 = Form1.konf2
            Dim mc As New Wspolne_RALSAZA.StructBazaSQL_NonCOM
            mc.SqlSrv = Serwer
            mc.SqlBaza = baza
            mc.SqlLogin = "sa"
            mc.SqlHaslo = "demo"
            mc.GTUserId = 1
            mc.GTUserHaslo = "szef"
            mc.SqlConn = Polaczenie(baza)
            Form1.Myconn = mc
            Form1.konf2 = New Wspolne_RALSAZA.Konfiguracja_RALSAZA(mc.SqlConn, 2, 4)
            OSF = New GT_SferaGT
            Assert.True(OSF.SferaStart(Form1.Myconn, InsERT.ProduktEnum.gtaProduktSubiekt, Nothing, True, False), OSF.OstatniKomunikatBledu)
            If domyslnyForm1 Then
                Dim my = GetType(Form1).Assembly.GetType("zentalio.My.MyProject")
                Dim forms = my.GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                Domyslny = CType(forms.GetType().GetProperty("Form1").GetValue(forms), Form1)
                DomyslnyOSF = Domyslny.OSF
                Domyslny.OSF = OSF
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Domyslny IsNot Nothing Then Domyslny.OSF = DomyslnyOSF
            OSF.ZamknijSfera()
            Form1.Myconn.SqlConn.Dispose()
            Form1.Myconn = Myconn
            Form1.konf = Konf
            Form1.konf2 = Konf2
        End Sub
    End Class
End Class
