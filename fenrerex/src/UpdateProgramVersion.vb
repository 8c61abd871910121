Imports System.IO
Imports System.Net
Imports System.Xml

Namespace fenrerex
    ''' <summary>
    ''' Checks for a new version of the program in the versions manifest and copies its files.
    ''' The manifest's address is the setting RALSAZA_UPDATE_MANIFEST (environment variable: a
    ''' file path, or a file:// or loopback http:// address on this machine); when it is not set
    ''' nothing is checked. The address the program passes to Init is not used.
    ''' Manifest:
    ''' <code>
    ''' &lt;AktualneWersje&gt;
    '''   &lt;Program Nazwa="ZENTALIO"&gt;
    '''     &lt;Wersja&gt;339&lt;/Wersja&gt;                 (the program's version number, 3.39 = 339)
    '''     &lt;Pliki&gt;&lt;Plik&gt;zentalio.exe&lt;/Plik&gt;&lt;/Pliki&gt;   (files, relative to the manifest's folder)
    '''   &lt;/Program&gt;
    ''' &lt;/AktualneWersje&gt;
    ''' </code>
    ''' </summary>
    Public Class UpdateProgramVersion

        Public Const UstawienieManifest As String = "RALSAZA_UPDATE_MANIFEST"

        Private NazwaProgramu As String = ""
        Private WersjaProgramu As Integer = 0
        Private WithEvents pic As PictureBox
        Private PGbar As ToolStripProgressBar
        Private AdresManifestu As Uri = Nothing
        Private Pliki As New List(Of String)
        Private KatalogPobranych As String = ""
        Private _UpdateInfoVersion As Boolean = False
        Private _NewProgramVersion As Integer = 0
        Private Tip As New ToolTip

        ''' <summary>The arguments are taken as the program passes them ("", "", -1).</summary>
        Public Sub New(ByVal Parametr1 As String, ByVal Parametr2 As String, ByVal Parametr3 As Integer)
        End Sub

        ''' <summary>
        ''' Remembers the program (name, version number e.g. 338) and its controls, and with
        ''' SprawdzTeraz reads the manifest. Url (the vendor's address) is not used: the manifest
        ''' comes only from the setting RALSAZA_UPDATE_MANIFEST.
        ''' </summary>
        Public Sub Init(ByVal Url As String, ByVal NazwaProgramu As String, ByVal Parametr As Integer, ByVal SprawdzTeraz As Boolean,
                        ByVal Menu As ToolStripMenuItem, ByVal PGbar As ToolStripProgressBar, ByVal pic As PictureBox, ByVal lb_status As ToolStripStatusLabel,
                        ByVal WersjaUprawnien As Integer, ByVal WersjaProgramu As Integer, ByVal NazwaERP As String, ByVal LicInfo As RALSAZALicense)
            Me.NazwaProgramu = NazwaProgramu
            Me.WersjaProgramu = WersjaProgramu
            Me.PGbar = PGbar
            Me.pic = pic
            If SprawdzTeraz Then CzytajManifest()
        End Sub

        ''' <summary>True when the manifest was read and names this program.</summary>
        Public ReadOnly Property UpdateInfoVersion As Boolean
            Get
                Return _UpdateInfoVersion
            End Get
        End Property

        ''' <summary>The version number in the manifest (0 when none was read).</summary>
        Public ReadOnly Property NewProgramVersion As Integer
            Get
                Return _NewProgramVersion
            End Get
        End Property

        Private Sub CzytajManifest()
            _UpdateInfoVersion = False
            _NewProgramVersion = 0
            Pliki.Clear()
            Dim Adres As String = Environment.GetEnvironmentVariable(UstawienieManifest)
            If String.IsNullOrEmpty(Adres) OrElse Not RALSAZALicense.AdresLokalny(Adres) Then Exit Sub
            Try
                If Not Uri.TryCreate(Adres, UriKind.Absolute, AdresManifestu) Then AdresManifestu = New Uri(Path.GetFullPath(Adres))
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(AdresManifestu.AbsoluteUri)
                For Each n As XmlNode In xmlDoc.SelectNodes("/AktualneWersje/Program")
                    If n.Attributes("Nazwa") IsNot Nothing AndAlso String.Equals(n.Attributes("Nazwa").Value.Trim, NazwaProgramu, StringComparison.OrdinalIgnoreCase) Then
                        _NewProgramVersion = CInt(n.SelectSingleNode("Wersja").InnerText.Trim)
                        For Each p As XmlNode In n.SelectNodes("Pliki/Plik")
                            If p.InnerText.Trim.Length > 0 Then Pliki.Add(p.InnerText.Trim)
                        Next
                        _UpdateInfoVersion = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
                _UpdateInfoVersion = False
                _NewProgramVersion = 0
                Pliki.Clear()
            End Try
        End Sub

        ''' <summary>
        ''' Shows the picture (Obraz, or a drawn arrow when Nothing) when the manifest has a newer
        ''' version than the program's; a click on it offers the update.
        ''' </summary>
        Public Sub SetUpPictureNewVersion(ByVal Obraz As Image)
            If pic Is Nothing Then Exit Sub
            If _UpdateInfoVersion AndAlso _NewProgramVersion > WersjaProgramu Then
                pic.Image = If(Obraz, RysujStrzalke(pic.Width, pic.Height))
                Tip.SetToolTip(pic, "Dostępna jest nowa wersja programu: " & TekstWersji(_NewProgramVersion))
                pic.Visible = True
            Else
                pic.Visible = False
            End If
        End Sub

        Private Shared Function TekstWersji(ByVal Wersja As Integer) As String
            Return (Wersja \ 100).ToString & "." & (Wersja Mod 100).ToString("00")
        End Function

        Private Shared Function RysujStrzalke(ByVal Szer As Integer, ByVal Wys As Integer) As Image
            Dim bmp As New Bitmap(Math.Max(Szer, 16), Math.Max(Wys, 16))
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Transparent)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim w As Single = bmp.Width, h As Single = bmp.Height
                Dim Ksztalt() As PointF = {New PointF(w * 0.35F, h * 0.1F), New PointF(w * 0.65F, h * 0.1F), New PointF(w * 0.65F, h * 0.5F),
                                           New PointF(w * 0.9F, h * 0.5F), New PointF(w * 0.5F, h * 0.9F), New PointF(w * 0.1F, h * 0.5F),
                                           New PointF(w * 0.35F, h * 0.5F)}
                g.FillPolygon(Brushes.ForestGreen, Ksztalt)
            End Using
            Return bmp
        End Function

        Private Sub pic_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pic.Click
            If MsgBox("Dostępna jest nowa wersja programu: " & TekstWersji(_NewProgramVersion) & "." & Environment.NewLine & "Czy pobrać i zainstalować nową wersję ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Aktualizacja programu") <> MsgBoxResult.Yes Then Exit Sub
            If DownloadUpdateFiles("", "", PGbar) AndAlso UpdateMainProgram("") Then
                MsgBox("Program został zaktualizowany. Nowa wersja zadziała po ponownym uruchomieniu programu.", MsgBoxStyle.Information, "Aktualizacja programu")
            Else
                Wspolne_RALSAZA.blad("Błąd aktualizacji programu")
            End If
        End Sub

        ''' <summary>
        ''' Copies the files named in the manifest from the manifest's folder (or KatalogZrodlowy)
        ''' into KatalogDocelowy (empty: a folder under the temporary folder). Returns False when
        ''' the manifest was not read or a file could not be copied.
        ''' </summary>
        Public Function DownloadUpdateFiles(ByVal KatalogZrodlowy As String, ByVal KatalogDocelowy As String, ByVal PGbar As ToolStripProgressBar) As Boolean
            If Not _UpdateInfoVersion Then Return False
            KatalogPobranych = If(String.IsNullOrEmpty(KatalogDocelowy), Path.Combine(Path.Combine(Path.GetTempPath, "RALSAZA_Aktualizacja"), NazwaProgramu), KatalogDocelowy)
            Dim Zrodlo As Uri = If(String.IsNullOrEmpty(KatalogZrodlowy), AdresManifestu, New Uri(Path.GetFullPath(KatalogZrodlowy) & Path.DirectorySeparatorChar))
            Try
                Directory.CreateDirectory(KatalogPobranych)
                If PGbar IsNot Nothing Then
                    PGbar.Value = 0
                    PGbar.Visible = True
                End If
                Using wc As New WebClient
                    For i As Integer = 0 To Pliki.Count - 1
                        wc.DownloadFile(New Uri(Zrodlo, Pliki(i)), Path.Combine(KatalogPobranych, Path.GetFileName(Pliki(i))))
                        If PGbar IsNot Nothing Then PGbar.Value = CInt((i + 1) * 100 / Pliki.Count)
                    Next
                End Using
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd pobrania plików nowej wersji programu", ex)
                Return False
            Finally
                If PGbar IsNot Nothing Then PGbar.Visible = False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Puts the downloaded files into the program's folder (KatalogProgramu, empty: the folder
        ''' of the running program); a file already there is kept with the extension .old.
        ''' </summary>
        Public Function UpdateMainProgram(ByVal KatalogProgramu As String) As Boolean
            If String.IsNullOrEmpty(KatalogPobranych) OrElse Not Directory.Exists(KatalogPobranych) Then Return False
            Dim Cel As String = If(String.IsNullOrEmpty(KatalogProgramu), AppDomain.CurrentDomain.BaseDirectory, KatalogProgramu)
            Try
                For Each Plik As String In Pliki
                    Dim Nazwa As String = Path.GetFileName(Plik)
                    Dim Docelowy As String = Path.Combine(Cel, Nazwa)
                    If File.Exists(Docelowy) Then
                        If File.Exists(Docelowy & ".old") Then File.Delete(Docelowy & ".old")
                        File.Move(Docelowy, Docelowy & ".old")
                    End If
                    File.Copy(Path.Combine(KatalogPobranych, Nazwa), Docelowy)
                Next
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd instalacji nowej wersji programu", ex)
                Return False
            End Try
            Return True
        End Function

    End Class
End Namespace
