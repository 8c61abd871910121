Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' What the tests share: a fresh database on the SQL Server stand-in (check.sh starts it on
''' 127.0.0.1, port STANDIN_SQL_PORT or 14330), and answers to the modal windows that a tested path
''' opens, as a user would give them.
''' </summary>
Public Module TestPomoc

    Public ReadOnly Serwer As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("STANDIN_SQL_PORT"), "14330")

    ''' <summary>A database name not used before: the stand-in creates it from its schema.</summary>
    Public Function NowaBaza(Optional przedrostek As String = "T") As String
        Return przedrostek & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    Public Function Polaczenie(baza As String) As SqlConnection
        Dim c As New SqlConnection("Data Source=" & Serwer & ";Initial Catalog=" & baza & ";User ID=sa;Password=demo;")
        c.Open()
        Return c
    End Function

    Public Function Wartosc(baza As String, sql As String) As Object
        Using c = Polaczenie(baza), cmd As New SqlCommand(sql, c)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The text a window shows: its caption, the message of a message box, its controls' texts.</summary>
    Public Function TekstOkna(f As Form) As String
        Dim t As String = f.Text
        Dim pole As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If pole IsNot Nothing Then t &= vbLf & CStr(pole.GetValue(f))
        Dim stos As New Stack(Of Control)(f.Controls.Cast(Of Control))
        Do While stos.Count > 0
            Dim c = stos.Pop()
            t &= vbLf & c.Text
            For Each d As Control In c.Controls
                stos.Push(d)
            Next
        Loop
        Return t
    End Function

    ''' <summary>
    ''' Answers the windows that open while it lives: every 100 ms each visible window that is not
    ''' one of those open when it started is handed to the answer, which returns True once it has
    ''' answered it (e.g. set DialogResult, or filled fields and clicked a button). The texts of
    ''' all windows seen are kept in Okna. It runs on the thread that makes it, inside the modal
    ''' loops of that thread.
    ''' </summary>
    Public Class Odpowiadacz
        Implements IDisposable

        Private WithEvents Zegar As New Timer With {.Interval = 100}
        Private ReadOnly Odpowiedz As Func(Of Form, Boolean)
        Private ReadOnly Pominiete As New HashSet(Of Form)
        Public ReadOnly Okna As New List(Of String)

        Public Sub New(odpowiedz As Func(Of Form, Boolean))
            Me.Odpowiedz = odpowiedz
            For Each f As Form In Application.OpenForms
                Pominiete.Add(f)
            Next
            Zegar.Start()
        End Sub

        Private Sub Tik(sender As Object, e As EventArgs) Handles Zegar.Tick
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If f.Visible AndAlso Not Pominiete.Contains(f) Then
                    Dim t = TekstOkna(f)
                    If Odpowiedz(f) Then
                        Pominiete.Add(f)
                        Okna.Add(t)
                    End If
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Zegar.Stop()
            Zegar.Dispose()
        End Sub
    End Class

    ''' <summary>Every control of type T inside c, at any depth.</summary>
    Public Function Wszystkie(Of T As Control)(c As Control) As List(Of T)
        Dim wynik As New List(Of T)
        For Each d As Control In c.Controls
            If TypeOf d Is T Then wynik.Add(CType(d, T))
            wynik.AddRange(Wszystkie(Of T)(d))
        Next
        Return wynik
    End Function

    ''' <summary>The button of f that reads tekst (its access key aside), or Nothing.</summary>
    Public Function Przycisk(f As Form, tekst As String) As Button
        Return Wszystkie(Of Button)(f).FirstOrDefault(Function(b) b.Text.Replace("&", "") = tekst)
    End Function

    ''' <summary>
    ''' Answers the windows of the export jobs as the user does: in the document list (GT_ListaWyboru)
    ''' chooses any date and ticks the documents numbered numery, then OK; a question gets Yes, a
    ''' message OK.
    ''' </summary>
    Public Function OdpowiedzNaLiscie(f As Form, numery() As String) As Boolean
        If Not ProgramStart.Gotowe(f) Then Return False
        If f.GetType().Name = "GT_ListaWyboru" Then
            Wszystkie(Of ComboBox)(f).Single().SelectedIndex = 0     ' "Nieokreślony": any date
            Dim dgv = Wszystkie(Of DataGridView)(f).Single()
            Dim klik = GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            For i As Integer = 0 To dgv.Rows.Count - 1
                If numery.Contains(CStr(CType(dgv.Rows(i).DataBoundItem, DataRowView)("dok_NrPelny"))) Then klik.Invoke(dgv, {New DataGridViewCellEventArgs(0, i)})
            Next
            ProgramStart.Kliknij(Wszystkie(Of Button)(f).Single(Function(b) b.Text = "&OK"))
            Return True
        End If
        Dim odpowiedz = If(Przycisk(f, "Yes"), Przycisk(f, "OK"))
        If odpowiedz Is Nothing Then Return False
        ProgramStart.Kliknij(odpowiedz)
        Return True
    End Function

    ''' <summary>Sets the Polish culture on the test's thread (the program's and its windows' thread).</summary>
    Public Class KulturaPolska
        Implements IDisposable
        Private ReadOnly Poprzednia As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Public Sub New()
            Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("pl-PL")
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Threading.Thread.CurrentThread.CurrentCulture = Poprzednia
        End Sub
    End Class

    ''' <summary>
    ''' Answers the windows of the import jobs as the user does: in the open-file dialog types Plik
    ''' and presses Open; a question whose text holds one of Nie gets No (Nie), any other Yes (Tak);
    ''' a message OK; a picker not expected Anuluj. Windows of a type in Wybory are handed to it.
    ''' Okna: the texts of the windows answered; Bledy: what failed (the window is then closed).
    ''' </summary>
    Public Class UzytkownikImportu
        Public Plik As String = ""
        Public Nie As New List(Of String)
        Public Wybory As New Dictionary(Of String, Func(Of Form, Boolean))
        Public Okna As New List(Of String)
        Public Bledy As New List(Of Exception)

        Public Function Odpowiedz(f As Form) As Boolean
            If Not ProgramStart.Gotowe(f) Then Return False
            Dim tekst = TekstOkna(f)
            Try
                If Wybory.ContainsKey(f.GetType().Name) Then
                    If Not Wybory(f.GetType().Name)(f) Then Return False
                ElseIf f.GetType().Name = "DialogForm" Then
                    Wszystkie(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = Plik
                    ProgramStart.Kliknij(Przycisk(f, "Open"))
                Else
                    Dim odpowiedzi = If(Nie.Any(Function(t) tekst.Contains(t)), {"No", "Nie"}, {"Yes", "Tak"})
                    Dim b = odpowiedzi.Concat({"Anuluj", "OK"}).Select(Function(t) Przycisk(f, t)).FirstOrDefault(Function(x) x IsNot Nothing)
                    If b IsNot Nothing Then ProgramStart.Kliknij(b) Else f.BeginInvoke(New Action(AddressOf f.Close))
                End If
            Catch ex As Exception
                Bledy.Add(ex)
                f.BeginInvoke(New Action(AddressOf f.Close))    ' the test fails, not hangs
            End Try
            Okna.Add(tekst)
            Return True
        End Function
    End Class
End Module
