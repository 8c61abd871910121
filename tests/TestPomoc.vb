Imports System.Data.SqlClient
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
End Module
