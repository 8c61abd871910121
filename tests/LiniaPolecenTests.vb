Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>
''' The program started by the plug-in with a command-line mode. The ERP
''' host's stand-in (stubs/Host) presses a plug-in button on a database the program was set up on
''' (its first start, ProgramStart, as a user does once by hand); the plug-in starts the real
''' zentalio.exe next to norvoRo.dll, which runs the mode unattended in its log window, waits for
''' the user to close the log and exits (or, after a failure, opens its main window). The program
''' is a process of its own on the test's X display, so the test answers its windows as a user at
''' that display does: it closes each window whose frame offers closing (see UzytkownikX).
''' </summary>
Public Class LiniaPolecenTests

    Private Const TytulLogu As String = "ECOD GT - przebieg operacji"

    ''' <summary>
    ''' The user at the X display. Every viewable top-level window of another program whose frame
    ''' offers closing (the Motif hints a window manager reads, function "close") is closed as its
    ''' close box closes it: the message WM_DELETE_WINDOW. A message box offers it at once (closing
    ''' it is its OK); the log window offers it only when the run is over, when it also shows
    ''' Zamknij (LogResult.LogPrzyciski); before that it has no close box. Okna: the titles of the
    ''' windows closed, in order.
    ''' </summary>
    Private Class UzytkownikX
        Implements IDisposable

        <DllImport("libX11.so.6")> Private Shared Function XOpenDisplay(nazwa As IntPtr) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XCloseDisplay(ekran As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XDefaultRootWindow(ekran As IntPtr) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XQueryTree(ekran As IntPtr, okno As IntPtr, ByRef korzen As IntPtr, ByRef rodzic As IntPtr, ByRef dzieci As IntPtr, ByRef ile As Integer) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XGetWindowAttributes(ekran As IntPtr, okno As IntPtr, atrybuty As Integer()) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XInternAtom(ekran As IntPtr, nazwa As String, tylkoIstniejacy As Boolean) As IntPtr
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XGetWindowProperty(ekran As IntPtr, okno As IntPtr, wlasnosc As IntPtr, odItemu As IntPtr, ile As IntPtr, usun As Boolean, typ As IntPtr, ByRef typWlasnosci As IntPtr, ByRef format As Integer, ByRef itemow As IntPtr, ByRef bajtowDalej As IntPtr, ByRef dane As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XSendEvent(ekran As IntPtr, okno As IntPtr, dalej As Boolean, maska As IntPtr, zdarzenie As Long()) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XFlush(ekran As IntPtr) As Integer
        End Function
        <DllImport("libX11.so.6")> Private Shared Function XFree(dane As IntPtr) As Integer
        End Function

        Private Const ClientMessage As Long = 33, IsViewable As Integer = 2, MwmFuncClose As Long = &H20
        Private ReadOnly Ekran As IntPtr
        Private ReadOnly WmHints, WmName, Utf8String, WmProtocols, WmDeleteWindow As IntPtr
        Private ReadOnly Wlasne As New HashSet(Of Long)
        Private ReadOnly Zamkniete As New HashSet(Of Long)
        Public ReadOnly Okna As New List(Of String)

        Public Sub New()
            Ekran = XOpenDisplay(IntPtr.Zero)
            If Ekran = IntPtr.Zero Then Throw New InvalidOperationException("No X display: DISPLAY=" & Environment.GetEnvironmentVariable("DISPLAY"))
            WmHints = XInternAtom(Ekran, "_MOTIF_WM_HINTS", False)
            WmName = XInternAtom(Ekran, "_NET_WM_NAME", False)
            Utf8String = XInternAtom(Ekran, "UTF8_STRING", False)
            WmProtocols = XInternAtom(Ekran, "WM_PROTOCOLS", False)
            WmDeleteWindow = XInternAtom(Ekran, "WM_DELETE_WINDOW", False)
            ' The test process's own windows (a form's handle and its frame window) are not answered.
            For Each f As Form In Application.OpenForms
                If f.IsHandleCreated Then Wlasne.Add(f.Handle.ToInt64) : Wlasne.Add(Rodzic(f.Handle).ToInt64)
            Next
        End Sub

        Private Function Rodzic(okno As IntPtr) As IntPtr
            Dim korzen, rodzic_, dzieci As IntPtr, ile As Integer
            If XQueryTree(Ekran, okno, korzen, rodzic_, dzieci, ile) <> 0 AndAlso dzieci <> IntPtr.Zero Then XFree(dzieci)
            Return rodzic_
        End Function

        ''' <summary>One look at the screen: closes the windows that offer closing.</summary>
        Public Sub Odpowiedz()
            Dim korzen, rodzic_, dzieci As IntPtr, ile As Integer
            If XQueryTree(Ekran, XDefaultRootWindow(Ekran), korzen, rodzic_, dzieci, ile) = 0 Then Return
            Dim szczyt(ile - 1) As IntPtr
            For i = 0 To ile - 1
                szczyt(i) = Marshal.ReadIntPtr(dzieci, i * IntPtr.Size)
            Next
            If dzieci <> IntPtr.Zero Then XFree(dzieci)
            For Each okno In szczyt
                If Wlasne.Contains(okno.ToInt64) OrElse Zamkniete.Contains(okno.ToInt64) Then Continue For
                Dim atrybuty(63) As Integer
                If XGetWindowAttributes(Ekran, okno, atrybuty) = 0 OrElse atrybuty(23) <> IsViewable Then Continue For   ' map_state
                If (FunkcjeRamki(okno) And MwmFuncClose) = 0 Then Continue For
                Dim napis = Tytul(okno)
                If napis = "" Then Continue For
                ' XClientMessageEvent: type, serial, send_event, display, window, message_type, format, data.l(0), data.l(1)
                Dim zdarzenie(23) As Long
                zdarzenie(0) = ClientMessage : zdarzenie(2) = 1 : zdarzenie(3) = Ekran.ToInt64 : zdarzenie(4) = okno.ToInt64
                zdarzenie(5) = WmProtocols.ToInt64 : zdarzenie(6) = 32 : zdarzenie(7) = WmDeleteWindow.ToInt64
                XSendEvent(Ekran, okno, False, IntPtr.Zero, zdarzenie)
                XFlush(Ekran)
                Zamkniete.Add(okno.ToInt64)
                Okna.Add(napis)
            Next
        End Sub

        ''' <summary>The window's title (_NET_WM_NAME, UTF-8).</summary>
        Private Function Tytul(okno As IntPtr) As String
            Dim typ, itemow, dalej, dane As IntPtr, format As Integer, wynik As String = ""
            If XGetWindowProperty(Ekran, okno, WmName, IntPtr.Zero, New IntPtr(1024), False, Utf8String, typ, format, itemow, dalej, dane) = 0 AndAlso dane <> IntPtr.Zero Then
                If format = 8 Then
                    Dim bajty(CInt(itemow.ToInt64) - 1) As Byte
                    Marshal.Copy(dane, bajty, 0, bajty.Length)
                    wynik = Text.Encoding.UTF8.GetString(bajty)
                End If
                XFree(dane)
            End If
            Return wynik
        End Function

        ''' <summary>The "functions" field of the window's _MOTIF_WM_HINTS (0 when it has none).</summary>
        Private Function FunkcjeRamki(okno As IntPtr) As Long
            Dim typ, itemow, dalej, dane As IntPtr, format As Integer, wynik As Long = 0
            If XGetWindowProperty(Ekran, okno, WmHints, IntPtr.Zero, New IntPtr(5), False, IntPtr.Zero, typ, format, itemow, dalej, dane) = 0 AndAlso dane <> IntPtr.Zero Then
                If format = 32 AndAlso itemow.ToInt64 >= 2 AndAlso (Marshal.ReadIntPtr(dane).ToInt64 And 1) <> 0 Then wynik = Marshal.ReadIntPtr(dane, IntPtr.Size).ToInt64
                XFree(dane)
            End If
            Return wynik
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            XCloseDisplay(Ekran)
        End Sub
    End Class

    ''' <summary>
    ''' The ERP user presses the plug-in's button in the host's stand-in (the real zentalio.exe is
    ''' next to norvoRo.dll in its output folder) with these documents selected, on the database the
    ''' program was set up on; the test answers the program's windows until the host ends (it waits
    ''' for the program it started). Gives the titles of the windows answered; wyjscie is what the
    ''' host printed.
    ''' </summary>
    Private Shared Function NacisnijPrzycisk(p As ProgramStart, ByRef wyjscie As String, klasa As String, metoda As String, ParamArray dokumenty() As Integer) As List(Of String)
        ' The program that set the database up is closed first, as its user closes it before
        ' working in the ERP.
        If p.Form1 IsNot Nothing Then
            p.Form1.Close()
            p.Form1.Dispose()
            p.Form1 = Nothing
            Application.DoEvents()
        End If

        Dim bin = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Dim testy = Path.GetFullPath(Path.Combine(bin, "..", "..", ".."))
        Dim host = Path.Combine(testy, "..", "stubs", "Host", bin.Substring(testy.Length + 1), "Host.exe")
        Dim psi As New ProcessStartInfo(host, klasa & " " & metoda & " " & String.Join(" ", dokumenty) & " --db " & p.Baza & " --serwer " & Serwer) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' The program's users run it on Polish systems (decimal comma in the numbers it reads).
        psi.EnvironmentVariables("LANG") = "pl_PL.UTF-8"
        Using u As New UzytkownikX, host_ = Process.Start(psi)
            Dim tekst = host_.StandardOutput.ReadToEndAsync(), bledy = host_.StandardError.ReadToEndAsync()
            Dim koniec = Date.Now.AddSeconds(120)
            Do Until host_.WaitForExit(200)
                u.Odpowiedz()
                If Date.Now > koniec Then
                    For Each dziecko In Dzieci(host_.Id)
                        Process.GetProcessById(dziecko).Kill()
                    Next
                    host_.Kill()
                    host_.WaitForExit()
                    Throw New TimeoutException("The program did not end; windows answered: " & String.Join(" | ", u.Okna) & vbLf & tekst.Result & bledy.Result)
                End If
            Loop
            wyjscie = tekst.Result & bledy.Result
            Assert.True(host_.ExitCode = 0, wyjscie)
            Return u.Okna
        End Using
    End Function

    ''' <summary>The ids of a process's children (Linux /proc).</summary>
    Private Shared Function Dzieci(rodzic As Integer) As List(Of Integer)
        Dim wynik As New List(Of Integer)
        For Each d In Directory.GetDirectories("/proc")
            Try
                Dim stat = File.ReadAllText(Path.Combine(d, "stat"))
                If stat.Substring(stat.LastIndexOf(")"c) + 2).Split(" "c)(1) = rodzic.ToString Then wynik.Add(CInt(Path.GetFileName(d)))
            Catch ex As Exception
            End Try
        Next
        Return wynik
    End Function

    <Fact>
    Public Sub PrzyciskFakturWysylaDwieFakturyIProgramKonczySiePoZamknieciuLogu()
        Using p = ProgramStart.Uruchom()
            Dim wyjscie As String = ""
            Dim okna = NacisnijPrzycisk(p, wyjscie, "ClassFSEDI", "Wyslij_Dokument_do_EDI", 3, 5)

            ' The demo's notice, then the log once the run was over; the program ended without
            ' opening its main window.
            Assert.True(okna.SequenceEqual({"ECOD GT", TytulLogu}), String.Join(" | ", okna) & vbLf & wyjscie)
            Dim pliki = Directory.GetFiles(Path.Combine(p.Katalog, "FS"))
            Assert.Equal(2, pliki.Length)
            Dim numery = pliki.Select(Function(f)
                                          Dim x As New XmlDocument
                                          x.Load(f)
                                          Return x.SelectSingleNode("/Document-Invoice/Invoice-Header/InvoiceNumber").InnerText
                                      End Function).OrderBy(Function(n) n)
            Assert.Equal({"FS 1/2026", "FS 2/2026"}, numery)
        End Using
    End Sub

    <Fact>
    Public Sub PrzyciskAwizaZWZWysylaAwizoZZamowieniemTejWZ()
        Using p = ProgramStart.Uruchom()
            Dim wyjscie As String = ""
            Dim okna = NacisnijPrzycisk(p, wyjscie, "ClassWZEDI", "Wyslij_Awizo_Wysylki_do_EDI", 4)

            ' The demo's notice, then the log; the run ends without the main window.
            Assert.True(okna.SequenceEqual({"ECOD GT", TytulLogu}), String.Join(" | ", okna) & vbLf & wyjscie)
            Dim x As New XmlDocument
            x.Load(Assert.Single(Directory.GetFiles(Path.Combine(p.Katalog, "AW"), "AW 2026-01-15_WZ_1_2026.xml")))
            Assert.Equal("ZAM/0017/2026", x.SelectSingleNode("//DespatchAdvice-Header/BuyerOrderNumber").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub FakturaBezZamowieniaZostawiaOtwartyProgramDoRecznejWysylki()
        Using p = ProgramStart.Uruchom()
            ' FS 2/2026 (id 5) loses its order ZK 2/2026: its order number is missing.
            Using c = Polaczenie(p.Baza), cmd As New SqlClient.SqlCommand("UPDATE dok__Dokument SET dok_DoDokId=NULL WHERE dok_Id=@id", c)
                cmd.Parameters.AddWithValue("@id", 5)
                cmd.ExecuteNonQuery()
            End Using
            Dim wyjscie As String = ""
            Dim okna = NacisnijPrzycisk(p, wyjscie, "ClassFSEDI", "Wyslij_Dokument_do_EDI", 3, 5)

            ' After the log the program opens its main window for the user to finish by hand (the
            ' user then closes it); no invoice is written, as the data are checked before writing.
            Assert.True(okna.Count = 3 AndAlso okna(0) = "ECOD GT" AndAlso okna(1) = TytulLogu AndAlso okna(2).StartsWith("ECOD GT - "), String.Join(" | ", okna) & vbLf & wyjscie)
            Assert.Empty(Directory.GetFiles(Path.Combine(p.Katalog, "FS")))
        End Using
    End Sub

    <Fact>
    Public Sub PrzyciskZamowienWczytujeZamowienieZKataloguRaz()
        Using p = ProgramStart.Uruchom()
            ' An order (Document-Order) of customer 1 (GLN 5901234000017) for 3 x product 1 (EAN 5901111001014).
            File.WriteAllText(Path.Combine(p.Katalog, "ZK", "zam1.xml"), "<?xml version=""1.0"" encoding=""UTF-8""?>" &
                "<Document-Order><Order-Header><OrderNumber>ZAM/CLI/1</OrderNumber><OrderDate>2026-03-02</OrderDate>" &
                "<ExpectedDeliveryDate>2026-03-05</ExpectedDeliveryDate><OrderCurrency>PLN</OrderCurrency><DocumentFunctionCode>O</DocumentFunctionCode></Order-Header>" &
                "<Order-Parties><Buyer><ILN>5901234000017</ILN></Buyer><DeliveryPoint><ILN>5901234000024</ILN></DeliveryPoint><Seller><ILN>5909999000013</ILN></Seller></Order-Parties>" &
                "<Order-Lines><Line><Line-Item><LineNumber>1</LineNumber><EAN>5901111001014</EAN><ItemDescription>Kawa</ItemDescription>" &
                "<OrderedQuantity>3</OrderedQuantity><OrderedUnitNetPrice>40.50</OrderedUnitNetPrice><UnitOfMeasure>szt</UnitOfMeasure></Line-Item></Line></Order-Lines>" &
                "<Order-Summary><TotalLines>1</TotalLines></Order-Summary></Document-Order>")
            Dim zk = Function(kolumna As String) Wartosc(p.Baza, "SELECT " & kolumna & " FROM dok__Dokument D JOIN dok_Pozycja P ON P.ob_DokId=D.dok_Id WHERE D.dok_Typ=16 AND D.dok_NrPelnyOryg='ZAM/CLI/1'")
            Dim wyjscie As String = ""
            Dim okna = NacisnijPrzycisk(p, wyjscie, "ClassZKEDI", "Wczytaj_Zamowienia_z_EDI")

            Assert.True(okna.SequenceEqual({"ECOD GT", TytulLogu}), String.Join(" | ", okna) & vbLf & wyjscie)
            Assert.Equal(1, CInt(zk("COUNT(*)")))
            Assert.Equal(1, CInt(zk("D.dok_PlatnikId")))
            Assert.Equal(1, CInt(zk("P.ob_TowId")))
            Assert.Equal(3D, CDec(zk("P.ob_Ilosc")))
            Assert.Equal(40.5D, CDec(zk("P.ob_CenaNetto")))

            ' The file stays in the folder (processed files are left as they are); pressed again,
            ' the folder holds no order not read yet: nothing is imported and the run ends as a
            ' success, with only the log to close.
            okna = NacisnijPrzycisk(p, wyjscie, "ClassZKEDI", "Wczytaj_Zamowienia_z_EDI")
            Assert.True(okna.SequenceEqual({TytulLogu}), String.Join(" | ", okna) & vbLf & wyjscie)
            Assert.Equal(1, CInt(zk("COUNT(*)")))
        End Using
    End Sub

End Class
