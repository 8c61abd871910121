' Stands in for the ERP host program (Navireo) that loads plug-ins: it does the host's part for
' one component of norvoRo.dll. It creates the component class named on its command line, reads
' its KomponentInfo, calls Inicjuj with the object the component attaches to (a Modul with the
' given documents selected, or for a document component a SuDokument loaded from the database),
' Operacje, then the named method on the returned object (a button, or for a document component
' an event such as PoZapisieObiektu), and ZwolnijZasoby. Like the ERP it stays open while a program
' started by the plug-in runs (zentalio.exe, started from norvoRo.dll's folder).
'   Host.exe <class> <method> [document id ...] [--db GTDEMO] [--operator 1] [--magazyn 1]
'            [--serwer 127.0.0.1,14330] [--dll path\norvoRo.dll] [--odpowiedz tak|nie]
Module Host

    Private Const Uzycie As String = "Host.exe <klasa> <metoda> [id dokumentu ...] [--db GTDEMO] [--operator 1] [--magazyn 1] [--serwer 127.0.0.1,14330] [--dll norvoRo.dll] [--odpowiedz tak|nie]"

    Function Main(ByVal args() As String) As Integer
        Dim Opcje As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"--db", "GTDEMO"}, {"--operator", "1"}, {"--magazyn", "1"}, {"--serwer", "127.0.0.1,14330"},
            {"--dll", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "norvoRo.dll")}, {"--odpowiedz", ""}}
        Dim Slowa As New List(Of String)
        Dim i As Integer = 0
        Do While i < args.Length
            If Opcje.ContainsKey(args(i)) AndAlso i + 1 < args.Length Then
                Opcje(args(i)) = args(i + 1)
                i += 2
            ElseIf args(i).StartsWith("--") Then
                Console.WriteLine("Nieznana opcja: " & args(i) & Environment.NewLine & Uzycie)
                Return 2
            Else
                Slowa.Add(args(i))
                i += 1
            End If
        Loop
        If Slowa.Count < 2 Then
            Console.WriteLine(Uzycie)
            Return 2
        End If
        Dim Klasa As String = Slowa(0), Metoda As String = Slowa(1)

        Try
            Dim Dokumenty() As Integer = Slowa.Skip(2).Select(Function(s) CInt(s)).ToArray()
            ' LoadFile keeps the DLL's own location (the plug-in starts zentalio.exe from that folder).
            Dim Dodatek As Assembly = Assembly.LoadFile(Path.GetFullPath(Opcje("--dll")))
            Dim Typ As Type = Dodatek.GetType("norvoRo." & Klasa, True, True)
            Dim Info As InsERT.KomponentInfo = CType(Activator.CreateInstance(Typ), InsERT.KomponentInfo)
            Console.WriteLine("Komponent: " & Typ.FullName & " z " & Dodatek.Location)
            Console.WriteLine("  Nazwa:    " & Info.Nazwa)
            Console.WriteLine("  Opis:     " & Info.Opis)
            Console.WriteLine("  Wersja:   " & Info.Wersja)
            Console.WriteLine("  Obiekt:   " & Info.Obiekt.ToString)
            Console.WriteLine("  Licencja: """ & Info.Licencja.TekstLicencji & """")

            Dim Polaczenie As String = "Data Source=" & Opcje("--serwer") & ";Initial Catalog=" & Opcje("--db") & ";User ID=sa;Password=demo;Persist Security Info=True;"
            Dim oNav As New InsERT.Navireo(Polaczenie, CInt(Opcje("--operator")), CInt(Opcje("--magazyn")))

            If Info.Obiekt = InsERT.NavireoObiektEnum.gtaNavireoObiektSuDokument Then
                ' Each document gets its own component, as in the ERP each opened document does.
                For Each DokId As Integer In Dokumenty
                    Console.WriteLine("Dokument " & DokId.ToString & ":")
                    Obsluz(Activator.CreateInstance(Typ), oNav.SuDokumentyManager.WczytajDokument(DokId), Metoda, Opcje("--odpowiedz"))
                Next
            Else
                Console.WriteLine("Moduł z zaznaczonymi dokumentami: " & String.Join(", ", Dokumenty))
                Obsluz(Info, New InsERT.Modul(oNav, Dokumenty), Metoda, Opcje("--odpowiedz"))
            End If

            CzekajNaProgramy()
        Catch ex As Exception
            Console.WriteLine("Błąd: " & If(ex.InnerException, ex).ToString)
            Return 1
        End Try
        Return 0
    End Function

    ''' <summary>Inicjuj, Operacje, the named method on the object Operacje returns, ZwolnijZasoby.</summary>
    Private Sub Obsluz(ByVal Komponent As Object, ByVal Obiekt As Object, ByVal Metoda As String, ByVal Odpowiedz As String)
        Dim Zd As InsERT.Zdarzenia = CType(Komponent, InsERT.Zdarzenia)
        Console.WriteLine("  Inicjuj: " & Zd.Inicjuj(Obiekt).ToString)
        Dim Operacje As Object = Zd.Operacje()
        ' The ERP offers the methods of the component's interfaces (buttons show their Description).
        Dim Met As MethodInfo = Nothing
        For Each Intf As Type In Operacje.GetType().GetInterfaces()
            For Each m As MethodInfo In Intf.GetMethods()
                Dim Opis = m.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)
                If Opis.Length > 0 Then Console.WriteLine("  Przycisk: " & m.Name & " """ & CType(Opis(0), System.ComponentModel.DescriptionAttribute).Description & """")
                If Met Is Nothing AndAlso String.Equals(m.Name, Metoda, StringComparison.OrdinalIgnoreCase) Then Met = m
            Next
        Next
        If Met Is Nothing Then Throw New Exception("Komponent nie ma metody " & Metoda)
        Dim Wynik As Object = Met.Invoke(Operacje, Nothing)
        Console.WriteLine("  " & Met.Name & If(Wynik Is Nothing, "", ": " & Wynik.ToString))

        ' The user's answer to a question the plug-in asks (an unanswered question waits for a click).
        Dim Zegar As Timer = Nothing
        If Odpowiedz <> "" Then
            Zegar = New Timer With {.Interval = 200}
            AddHandler Zegar.Tick, Sub() Odpowiedz_Na_Pytanie(Zegar, Odpowiedz)
            Zegar.Start()
        End If
        Zd.ZwolnijZasoby()
        Console.WriteLine("  ZwolnijZasoby")
        If Zegar IsNot Nothing Then Zegar.Dispose()
    End Sub

    Private Sub Odpowiedz_Na_Pytanie(ByVal Zegar As Timer, ByVal Odpowiedz As String)
        Dim Wynik As DialogResult = If(Odpowiedz.ToLower.StartsWith("t"), DialogResult.Yes, DialogResult.No)
        For Each f As Form In Application.OpenForms
            Dim Przyciski As New List(Of Button), Teksty As New List(Of String)
            Dim Zbierz As Action(Of Control) = Sub(c)
                                                  If TypeOf c Is Button Then Przyciski.Add(CType(c, Button)) Else If c.Text <> "" Then Teksty.Add(c.Text)
                                                  For Each d As Control In c.Controls : Zbierz(d) : Next
                                              End Sub
            For Each c As Control In f.Controls : Zbierz(c) : Next
            Dim b As Button = Przyciski.FirstOrDefault(Function(p) p.DialogResult = Wynik)
            If b IsNot Nothing Then
                Zegar.Stop()
                Console.WriteLine("  Pytanie """ & f.Text & """: " & String.Join(" ", Teksty).Replace(vbLf, " ") & " -> " & b.Text.Replace("&", ""))
                b.PerformClick()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Waits until the processes this host started (through the plug-in) end, as the ERP stays open
    ''' meanwhile. Children are found by their parent id in /proc (Linux); elsewhere it does not wait.
    ''' </summary>
    Private Sub CzekajNaProgramy()
        If Not Directory.Exists("/proc/self") Then Return
        Dim Ja As String = Process.GetCurrentProcess().Id.ToString
        Dim Napisano As Boolean = False
        Do
            Dim Dzieci As New List(Of String)
            For Each d As String In Directory.GetDirectories("/proc")
                Try
                    Dim Stat As String = File.ReadAllText(d & "/stat")
                    Dim Pola() As String = Stat.Substring(Stat.LastIndexOf(")"c) + 2).Split(" "c)
                    If Pola(1) = Ja AndAlso Pola(0) <> "Z" Then Dzieci.Add(Path.GetFileName(d))
                Catch ex As Exception
                End Try
            Next
            If Dzieci.Count = 0 Then Exit Do
            If Not Napisano Then Console.WriteLine("Czekam na zakończenie programu uruchomionego przez dodatek (pid " & String.Join(", ", Dzieci) & ").")
            Napisano = True
            Threading.Thread.Sleep(500)
        Loop
    End Sub

End Module
