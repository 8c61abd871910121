Imports System.Reflection

Public Class NorvoRoTests

    ' Runs the host stand-in (stubs/Host) on a copy of norvoRo.dll in a new temp folder that holds
    ' the recorder (tests/ZapisArgumentow) as zentalio.exe. Gives the arguments the plug-in started
    ' zentalio.exe with, or Nothing when it started nothing; wyjscie is what the host printed.
    Private Shared Function Uruchom(ByRef wyjscie As String, ParamArray argumenty() As String) As String()
        Dim bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Dim testy = Path.GetFullPath(Path.Combine(bin, "..", "..", ".."))
        Dim wyniki = bin.Substring(testy.Length + 1)
        Dim host = Path.Combine(testy, "..", "stubs", "Host", wyniki)
        Dim dir = Path.Combine(Path.GetTempPath(), "norvoRo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(host, "norvoRo.dll"), Path.Combine(dir, "norvoRo.dll"))
        File.Copy(Path.Combine(testy, "ZapisArgumentow", wyniki, "ZapisArgumentow.exe"), Path.Combine(dir, "zentalio.exe"))
        Dim psi As New ProcessStartInfo(Path.Combine(host, "Host.exe"), String.Join(" ", argumenty) & " --operator 2 --serwer " & Serwer & " --dll " & Path.Combine(dir, "norvoRo.dll")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim tekst = p.StandardOutput.ReadToEndAsync()
            ' The host waits for the program it started; a window nobody answers would hold it.
            If Not p.WaitForExit(60000) Then p.Kill()
            wyjscie = tekst.Result
        End Using
        Dim plik = Path.Combine(dir, "args.txt")
        Dim wynik = If(File.Exists(plik), File.ReadAllLines(plik), Nothing)
        Directory.Delete(dir, True)
        Return wynik
    End Function

    <Theory>
    <InlineData("ClassZKEDI", "Wczytaj_Zamowienia_z_EDI", "/ZK")>
    <InlineData("ClassZKEDI", "Wyslij_Potwierdzenie_Zamowienia_Do_EDI", "/NPK TzNV1:2:")>
    <InlineData("ClassFSEDI", "Wyslij_Dokument_do_EDI", "/NFS TzNV1:2:")>
    <InlineData("ClassFSEDI", "Wyslij_Awizo_Wysylki_do_EDI", "/NAW TzNV1:2:")>
    <InlineData("ClassKFSEDI", "Wyslij_Dokument_do_EDI", "/NKS TzNV1:2:")>
    <InlineData("ClassWZEDI", "Wyslij_Awizo_Wysylki_do_EDI", "/NAW TzNV1:2:")>
    <InlineData("ClassZDEDI", "Wyslij_Dokument_do_EDI", "/NZD TzNV1:2:")>
    <InlineData("ClassFZEDI", "Wczytaj_FZ_z_EDI", "/FZ")>
    <InlineData("ClassKFZEDI", "Wczytaj_KFZ_z_EDI", "/KFZ")>
    Public Sub PrzyciskUruchamiaProgramZPrzelacznikiemIDokumentami(klasa As String, metoda As String, oczekiwane As String)
        Dim baza = NowaBaza(), wyjscie As String = ""
        Dim a = Uruchom(wyjscie, klasa, metoda, "1 2 --db", baza)
        Assert.True(a IsNot Nothing, wyjscie)
        Assert.Equal(oczekiwane, String.Join(" ", a.Skip(1)))
        ' The program's side reads the first argument back: database and operator.
        Using fm As New GT_BAZY_DANYCH.fm_konfiguracja_bazy
            Assert.True(CBool(fm.GetType().GetMethod("CzytajArgumentDll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fm, {a(0)})))
            Assert.Equal(baza, fm.SQLWybranaBaza)
            Assert.Equal(2, fm.com_GTUserID)
            Assert.Equal("Kowalski Jan", fm.com_GTUserNazwiskoImie)
        End Using
        ' A button that sends the selected documents starts nothing without a selection.
        If oczekiwane.Contains("TzNV") Then Assert.Null(Uruchom(wyjscie, klasa, metoda, "--db", baza))
    End Sub

    ''' <summary>
    ''' Dane → Konfiguracja, tab 3, as the user sees it: the attribute for the automatic send
    ''' (lk_NaviKhCh) "enabled:text". With wybor the user chooses that attribute in its menu and
    ''' saves, else cancels.
    ''' </summary>
    Private Shared Function CechaWKonfiguracji(p As ProgramStart, Optional wybor As String = Nothing) As String
        Dim stan As String = Nothing
        Using New Odpowiadacz(Function(f)
                                  If Not ProgramStart.Gotowe(f) Then Return False
                                  If f.GetType().Name <> "fm_konfiguracja" Then Return OdpowiedzNaLiscie(f, Nothing)
                                  Dim lk = CType(f.Controls.Find("lk_NaviKhCh", True).Single(), LinkLabel)
                                  stan = lk.Enabled & ":" & lk.Text
                                  If wybor IsNot Nothing Then
                                      GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lk, {New LinkLabelLinkClickedEventArgs(lk.Links(0))})
                                      Dim cmb = f.GetType().GetField("cmbM_KhCechaNV", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
                                      Dim menu = CType(cmb.GetType().GetField("menu", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(cmb), ContextMenuStrip)
                                      menu.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = wybor).PerformClick()
                                      menu.Close()
                                  End If
                                  ProgramStart.Kliknij(f.Controls.Find(If(wybor Is Nothing, "bt_anuluj", "Zapisz_konfig"), True).Single())
                                  Return True
                              End Function)
            p.Kliknij("mnu_konfiguracja")
        End Using
        Return stan
    End Function

    <Fact>
    Public Sub NaBazieNavireoCechaZKonfiguracjiProponujeWysylkeZapisanejFaktury()
        ' A Subiekt database (as GTDEMO): the attribute can't be chosen.
        Using p = ProgramStart.Uruchom()
            Assert.StartsWith("False:", CechaWKonfiguracji(p))
        End Using
        ' The Navireo sample database: the user chooses the attribute that customer 1 (FS 1/2026,
        ' id 3) holds and customer 3 (FS 2/2026, id 5) doesn't; it is kept after a restart.
        Dim baza = NowaBaza("NAVDEMO")
        Using p = ProgramStart.Uruchom(baza)
            Assert.Equal("True:Nie używaj integracji z Navireo", CechaWKonfiguracji(p, "EDI automatycznie"))
            p.Ponownie()
            Assert.Equal("True:EDI automatycznie", CechaWKonfiguracji(p))
        End Using
        Dim wyjscie As String = ""
        Assert.Equal({"/NFS", "TzNV3:"}, Uruchom(wyjscie, "ClassEDIDokZdarzenie PoZapisieObiektu 3 --odpowiedz tak --db", baza).Skip(1))
        Assert.Contains("Czy wysłać dokument: FS 1/2026 do EDI", wyjscie)
        Assert.Null(Uruchom(wyjscie, "ClassEDIDokZdarzenie PoZapisieObiektu 5 --odpowiedz tak --db", baza))
        Assert.DoesNotContain("Pytanie", wyjscie)
    End Sub

    <Fact>
    Public Sub DekodujDokIdBierzeTylkoDodatnieLiczbyPoPrzedrostku()
        Dim fm = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(zentalio.Form1))
        Dim dekoduj = Function(s As String) CType(GetType(zentalio.Form1).GetMethod("DekodujDokId", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fm, {s}), List(Of Integer))
        Assert.Equal({12, 34, 12}, dekoduj("TzNV12:0:x:-5::34:12:"))
        Assert.Empty(dekoduj("tznv12:"))
        Assert.Empty(dekoduj("TzNV"))
        Assert.Empty(dekoduj("12:34"))
    End Sub
End Class
