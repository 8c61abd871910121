Imports System.Data.SqlClient
Imports System.Xml

Namespace fenrerex
    ''' <summary>
    ''' Licence of a program for the database it works on. The licence is asked of the licence
    ''' server, whose address is the setting RALSAZA_LICENSE_SERVER (environment variable: a file
    ''' path or a file:// or loopback http:// address on this machine). A licence could only be
    ''' granted by an answer signed with the vendor's key, which this build does not hold, so every
    ''' answer (or no server at all) leaves the program unlicensed: it runs as the demo version its
    ''' own code describes.
    ''' </summary>
    Public Class RALSAZALicense

        Public Const UstawienieSerwerLicencji As String = "RALSAZA_LICENSE_SERVER"

        Private ProgramNumer As Integer
        Private OpisLicencji As String = "Licencja nie była jeszcze sprawdzana."
        Private BazaSerwer As String = ""
        Private BazaNazwa As String = ""

        ''' <summary>
        ''' ProgramNumer and MinWersjaUprawnien name the program and the lowest rights version it
        ''' accepts; the other arguments are taken as the program passes them (Nothing, Nothing, -1).
        ''' </summary>
        Public Sub New(ByVal ProgramNumer As Integer, ByVal MinWersjaUprawnien As Integer, ByVal Parametr1 As Object, ByVal Parametr2 As Object, ByVal Parametr3 As Integer)
            Me.ProgramNumer = ProgramNumer
        End Sub

        ''' <summary>
        ''' True when a new licence was written and the program must be started again. No licence
        ''' is ever written here, so it stays False.
        ''' </summary>
        Public ReadOnly Property LicencjaZaktualizowanaWymaganyRestart As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Asks the licence server about the licence of the open database. Returns False only when
        ''' there is no open database (the program then stops); an unlicensed database returns
        ''' True, and the program goes on as its demo version. PokazKomunikat shows the answer.
        ''' </summary>
        Public Function ReadLicenseDB(ByVal SqlConn As SqlConnection, ByVal PokazKomunikat As Boolean, ByVal Parametr As String, ByVal Parametr2 As Boolean) As Boolean
            If SqlConn Is Nothing OrElse SqlConn.State <> ConnectionState.Open Then
                Wspolne_RALSAZA.blad("Brak połączenia z bazą danych - nie można odczytać licencji programu.")
                Return False
            End If
            BazaSerwer = SqlConn.DataSource
            BazaNazwa = SqlConn.Database

            Dim Adres As String = Environment.GetEnvironmentVariable(UstawienieSerwerLicencji)
            If String.IsNullOrEmpty(Adres) Then
                OpisLicencji = "Nie ustawiono adresu serwera licencji (" & UstawienieSerwerLicencji & ")."
            ElseIf Not AdresLokalny(Adres) Then
                OpisLicencji = "Adres serwera licencji nie wskazuje na ten komputer: " & Adres
            Else
                Try
                    Dim xmlDoc As New XmlDocument
                    xmlDoc.Load(Adres)
                    Dim n As XmlNode = xmlDoc.SelectSingleNode("/OdpowiedzSerweraLicencji/Opis")
                    OpisLicencji = "Serwer licencji odmówił licencji" & If(n Is Nothing, ".", ": " & n.InnerText.Trim)
                Catch ex As Exception
                    OpisLicencji = "Serwer licencji niedostępny: " & ex.Message
                End Try
            End If

            If PokazKomunikat Then MsgBox(TekstLicencji(), MsgBoxStyle.Information, "Licencja")
            Return True
        End Function

        ''' <summary>
        ''' Adds the item "Licencja programu" to the menu; it shows the state of the licence.
        ''' </summary>
        Public Sub SetUpMenu(ByVal Menu As ToolStripMenuItem)
            If Menu Is Nothing Then Exit Sub
            Dim Pozycja As New ToolStripMenuItem("Licencja programu")
            Pozycja.Name = "mnu_LicencjaProgramu"
            AddHandler Pozycja.Click, Sub(s As Object, e As EventArgs) MsgBox(TekstLicencji(), MsgBoxStyle.Information, "Licencja")
            Menu.DropDownItems.Add(Pozycja)
        End Sub

        Private Function TekstLicencji() As String
            Return "Program nr " & ProgramNumer.ToString & ": brak licencji - wersja demonstracyjna." & Environment.NewLine &
                If(BazaNazwa.Length > 0, "Baza danych: " & BazaNazwa & " (" & BazaSerwer & ")" & Environment.NewLine, "") &
                OpisLicencji
        End Function

        ''' <summary>A path, a file:// address or a loopback address; other addresses are not asked.</summary>
        Friend Shared Function AdresLokalny(ByVal Adres As String) As Boolean
            Dim u As Uri = Nothing
            If Not Uri.TryCreate(Adres, UriKind.Absolute, u) Then Return True
            Return u.IsFile OrElse u.IsLoopback
        End Function

    End Class
End Namespace
