Imports System.Reflection
Imports System.Xml

''' <summary>
''' Starts the program in the test's own process as a user starts it (Form1_Load, WyborBazy), on a
''' fresh stand-in database: the database dialog gets the stand-in's server, the database, sa/demo;
''' the login operator 1 "Szef", password "szef"; the first-start questions are answered as the
''' program recommends (custom fields created, the configuration saved). The export folders are
''' subfolders of a fresh temp folder, written into zentalio_DIR.xml where the program reads them.
''' The files in CommonApplicationData\RALSAZA\ZENTALIO are put back by Dispose.
''' Use:  Using p = ProgramStart.Uruchom() : p.Kliknij("RB_FS_OUT") : p.Wywolaj("bt_generuj_Click", Nothing, Nothing) ... : End Using
''' </summary>
Public Class ProgramStart
    Implements IDisposable

    Private Shared ReadOnly KatalogUstawien As String = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RALSAZA"), "ZENTALIO")
    Private Shared ReadOnly PlikiUstawien As String() = {"zentalio.xml", "zentalio_DIR.xml"}
    ''' <summary>The export folders: subfolder name = the end of the program's field export_xml_&lt;name&gt;.</summary>
    Public Shared ReadOnly Rodzaje As String() = {"ZK", "ZKPotw", "FS", "FZ", "AW", "ZD"}

    Private ReadOnly Kopie As New Dictionary(Of String, Byte())
    ''' <summary>The stand-in database the program works on.</summary>
    Public ReadOnly Baza As String
    ''' <summary>The temp folder holding the export folders ZK, ZKPotw, FS, FZ, AW, ZD.</summary>
    Public ReadOnly Katalog As String
    ''' <summary>The running main window: the program's default instance My.Forms.Form1.</summary>
    Public Form1 As Form
    ''' <summary>Texts of the windows answered during the last start (dialogs, message boxes).</summary>
    Public Okna As New List(Of String)

    Private Sub New(baza As String)
        Me.Baza = baza
        Katalog = Path.Combine(Path.GetTempPath(), "zentalio_" & Guid.NewGuid().ToString("N"))
    End Sub

    ''' <summary>First start on a fresh database (or the one given), with no database stored yet.</summary>
    Public Shared Function Uruchom(Optional baza As String = Nothing) As ProgramStart
        Zablokuj()
        Dim p As New ProgramStart(If(baza, NowaBaza("Z")))
        Directory.CreateDirectory(KatalogUstawien)
        For Each plik In PlikiUstawien
            Dim sciezka = Path.Combine(KatalogUstawien, plik)
            If File.Exists(sciezka) Then p.Kopie(plik) = File.ReadAllBytes(sciezka) : File.Delete(sciezka)
        Next
        Dim x As New XmlDocument
        Dim konf = x.AppendChild(x.CreateElement("ZENTALIO")).AppendChild(x.CreateElement("Konfiguracja"))
        For Each r In Rodzaje
            Directory.CreateDirectory(Path.Combine(p.Katalog, r))
            Dim klucz = If(r = "ZK", "DIR_Eksport_XML", If(r = "ZKPotw", "DIR_Eksport_XML_POTW_ZAM", "DIR_Eksport_XML_" & r))
            konf.AppendChild(x.CreateElement(klucz)).AppendChild(x.CreateCDataSection(Path.Combine(p.Katalog, r)))
        Next
        x.Save(Path.Combine(KatalogUstawien, "zentalio_DIR.xml"))
        Dim stuby = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
        Environment.SetEnvironmentVariable("RALSAZA_LICENSE_SERVER", Path.Combine(stuby, "license", "license_server.xml"))
        Environment.SetEnvironmentVariable("RALSAZA_UPDATE_MANIFEST", Path.Combine(stuby, "update", "ZENTALIO.xml"))
        Try
            p.Start()
        Catch
            p.Dispose()
            Throw
        End Try
        Return p
    End Function

    ''' <summary>
    ''' The settings files are one per machine: a lock file (holding the process id) keeps two test
    ''' runs on this machine from starting the program at the same time; a dead holder's lock is taken over.
    ''' </summary>
    Private Shared ReadOnly PlikBlokady As String = Path.Combine(Path.GetTempPath(), "zentalio_ProgramStart.lock")

    Private Shared Sub Zablokuj()
        Dim moj = Process.GetCurrentProcess().Id.ToString(), koniec = Date.Now.AddMinutes(10)
        Do
            Try
                Using f As New FileStream(PlikBlokady, FileMode.CreateNew)   ' fails while another holds it
                    Dim b = Text.Encoding.ASCII.GetBytes(moj)
                    f.Write(b, 0, b.Length)
                End Using
                Return
            Catch ex As IOException
                Dim pid As Integer
                Try
                    If Integer.TryParse(File.ReadAllText(PlikBlokady), pid) AndAlso (pid.ToString() = moj OrElse Not Process.GetProcesses().Any(Function(x) x.Id = pid)) Then File.Delete(PlikBlokady)
                Catch ex2 As IOException
                End Try
            End Try
            Threading.Thread.Sleep(200)
        Loop While Date.Now < koniec
        Throw New TimeoutException("Another test run holds " & PlikBlokady)
    End Sub

    ''' <summary>Closes the main window and starts the program again (the database stays stored).</summary>
    Public Sub Ponownie()
        Zamknij()
        Start()
    End Sub

    Private Sub Start()
        Okna = New List(Of String)
        ' As in a new process: no demo flag, licence level 0, no sort left on the Shared tables
        ' (their columns are made anew at each start, and a sort on the old ones breaks row changes).
        GetType(Global.zentalio.Form1).GetField("Demo").SetValue(Nothing, False)
        Global.zentalio.Form1.WersjaUprawenien = 0
        For Each t In {Global.zentalio.Form1.DTdokumenty, Global.zentalio.Form1.DTpozycje, Global.zentalio.Form1.DTsVat}
            t.DefaultView.Sort = ""
        Next
        Dim bledy As New List(Of Exception)
        Dim obsluga As Threading.ThreadExceptionEventHandler = Sub(s, e) bledy.Add(e.Exception)
        AddHandler Application.ThreadException, obsluga
        Try
            Using o As New Odpowiadacz(AddressOf Odpowiedz)
                Form1 = CType(MyForms.GetType().GetProperty("Form1").GetValue(MyForms), Form)
                Form1.Show()    ' Form1_Load: the whole start-up
                Okna.AddRange(o.Okna)
            End Using
        Finally
            RemoveHandler Application.ThreadException, obsluga
        End Try
        If bledy.Count > 0 Then Throw New Exception("The start failed; windows: " & String.Join(" | ", Okna), bledy(0))
        Dim koniec = Date.Now.AddSeconds(5)
        Do While Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType().Name = "fm_about") AndAlso Date.Now < koniec
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Shared ReadOnly Property MyForms As Object
        Get
            Dim my = GetType(Global.zentalio.Form1).Assembly.GetType("zentalio.My.MyProject")
            Return my.GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Nothing)
        End Get
    End Property

    ''' <summary>The answers a user gives during the start.</summary>
    Private Function Odpowiedz(f As Form) As Boolean
        If Not Gotowe(f) Then Return False
        Select Case f.GetType().Name
            Case "fm_about", "Form1"
                Return False    ' the splash closes by itself; the main window is the one starting
            Case "fm_konfiguracja_bazy"
                Wpisz(f, "tx_Serwer", Serwer) : Wpisz(f, "tx_Baza", Baza) : Wpisz(f, "tx_Login", "sa") : Wpisz(f, "tx_Haslo", "demo")
                Kliknij(f, "bt_OK")
            Case "GT_Login"
                CType(f.Controls.Find("cmb_Uzytkownik", True)(0), ComboBox).SelectedValue = 1
                Wpisz(f, "tx_Haslo", "szef")
                Kliknij(f, "bt_OK")
            Case "fm_ZalozPolaWlasne"
                Kliknij(f, "bt_utworz")
            Case "fm_konfiguracja"
                Kliknij(f, "Zapisz_konfig")
            Case Else
                Dim b = Przyciski(f).FirstOrDefault(Function(c) c.Text.Replace("&", "") = "Yes")
                If b Is Nothing Then b = Przyciski(f).FirstOrDefault(Function(c) c.Text.Replace("&", "") = "OK")
                If b IsNot Nothing Then Kliknij(b) Else f.BeginInvoke(New Action(AddressOf f.Close))
        End Select
        Return True
    End Function

    ''' <summary>
    ''' True once the window's Load has ended (Shown raised): a Load that calls DoEvents lets the
    ''' answering timer see the window before its fields are filled.
    ''' </summary>
    Public Shared Function Gotowe(f As Form) As Boolean
        Dim pole = GetType(Form).GetField("shown_raised", BindingFlags.Instance Or BindingFlags.NonPublic)   ' Mono's Form
        Return pole Is Nothing OrElse CBool(pole.GetValue(f))
    End Function

    Private Shared Function Przyciski(f As Form) As IEnumerable(Of Button)
        Dim wynik As New List(Of Button)
        Dim stos As New Stack(Of Control)(f.Controls.Cast(Of Control))
        Do While stos.Count > 0
            Dim c = stos.Pop()
            If TypeOf c Is Button Then wynik.Add(CType(c, Button))
            For Each d As Control In c.Controls
                stos.Push(d)
            Next
        Loop
        Return wynik
    End Function

    Private Shared Sub Wpisz(f As Form, nazwa As String, tekst As String)
        f.Controls.Find(nazwa, True)(0).Text = tekst
    End Sub

    Private Shared Sub Kliknij(f As Form, nazwa As String)
        Kliknij(f.Controls.Find(nazwa, True)(0))
    End Sub

    ''' <summary>Raises the control's Click after the current message (inside an answer: a window it opens is answered by the next tick).</summary>
    Public Shared Sub Kliknij(c As Control)
        c.BeginInvoke(New Action(Sub() KliknijTeraz(c)))
    End Sub

    Private Shared Sub KliknijTeraz(c As Object)
        c.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>A user's click on a Form1 control or menu item by name ("RB_FS_OUT", "bt_dodaj", "mnu_oprg"): runs its Click handlers now.</summary>
    Public Sub Kliknij(nazwa As String)
        KliknijTeraz(Pole(nazwa))
    End Sub

    ''' <summary>A Form1 field or property (controls too, e.g. "RB_ZK_IN", "lb_status"), instance or Shared, public or not.</summary>
    Public Function Pole(nazwa As String) As Object
        Const b = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy
        Dim w = Form1.GetType().GetProperty(nazwa, b)
        If w IsNot Nothing Then Return w.GetValue(Form1)
        Return Form1.GetType().GetField(nazwa, b).GetValue(Form1)
    End Function

    ''' <summary>Calls a Form1 method (private ones too, e.g. a click handler) with these arguments.</summary>
    Public Function Wywolaj(nazwa As String, ParamArray argumenty() As Object) As Object
        Dim m = Form1.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).
            First(Function(x) x.Name = nazwa AndAlso x.GetParameters().Length = argumenty.Length)
        Return m.Invoke(Form1, argumenty)
    End Function

    Private Sub Zamknij()
        If Form1 Is Nothing Then Return
        CType(Pole("DGVdane"), DataGridView).DataSource = Nothing    ' a disposed grid left bound to the Shared table
        Form1.Close()    ' Form1_Close ends the ERP session; the program's own exits would End the process
        Form1.Dispose()
        Application.DoEvents()
        Form1 = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Zamknij()
        For Each plik In PlikiUstawien
            Dim sciezka = Path.Combine(KatalogUstawien, plik)
            If File.Exists(sciezka) Then File.Delete(sciezka)
            If Kopie.ContainsKey(plik) Then File.WriteAllBytes(sciezka, Kopie(plik))
        Next
        Try
            Directory.Delete(Katalog, True)
        Catch ex As IOException
        End Try
        File.Delete(PlikBlokady)
    End Sub
End Class
