Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports fenrerex

Namespace GT_BAZY_DANYCH
    ''' <summary>
    ''' Choice of the ERP database: server, database, SQL login or Windows authentication. The
    ''' choice is kept in the program's XML configuration file
    ''' (CommonApplicationData\RALSAZA\&lt;Reg_Proj_XML&gt;\&lt;reg_proj_xml&gt;.xml, nodes
    ''' &lt;Reg_Proj_XML&gt;/Konfiguracja/SQL_Server, SQL_Baza, SQL_WinAuth, SQL_Login, SQL_Password),
    ''' so the next start uses it without asking (SQLWybranaBaza not empty, fmResult True).
    ''' When the program is started by the plug-in, its first command-line argument carries the
    ''' connection and operator data (com_dll True, com_GT*): the fields written by the plug-in's
    ''' StartEDI, each ended by Chr(254), hex-coded two digits per character, then "TzG3".
    ''' Use: Init, ShowDialog when needed, fmResult, UstawSQLDaneBaza.
    ''' </summary>
    Public Class fm_konfiguracja_bazy
        Inherits Form

        Public Enum RodzajUzyciaEnum As Integer
            ProgramGT = 0
        End Enum

        Public Enum RodzajBazLoginEnum As Integer
            BazaGT = 0
        End Enum

        ''' <summary>True when the database was chosen (stored, passed by the plug-in or confirmed in the window).</summary>
        Public fmResult As Boolean = False
        ''' <summary>True when the connection data came from the plug-in's command-line argument.</summary>
        Public com_dll As Boolean = False
        Public com_GTUserID As Integer = -1
        Public com_GTUserNazwiskoImie As String = ""
        Public com_GTUserPasswd As String = ""
        Public com_GTMagId As Integer = -1

        Private SqlSrv As String = ""
        Private SqlBaza As String = ""
        Private SqlLogin As String = ""
        Private SqlHaslo As String = ""
        Private WinAuth As Boolean = False
        Private Reg_Proj As String = ""
        Private Reg_Proj_XML As String = ""

        ''' <summary>Suffix that ends the plug-in's hex-coded argument.</summary>
        Private Const ArgKoniec As String = "TzG3"

        Private lb_Serwer As New Label
        Private tx_Serwer As New TextBox
        Private lb_Baza As New Label
        Private tx_Baza As New TextBox
        Private rb_SQL As New RadioButton
        Private rb_Windows As New RadioButton
        Private lb_Login As New Label
        Private tx_Login As New TextBox
        Private lb_Haslo As New Label
        Private tx_Haslo As New TextBox
        Private WithEvents bt_OK As New Button
        Private WithEvents bt_Anuluj As New Button

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.SuspendLayout()

            UstawPole(lb_Serwer, "Serwer SQL:", tx_Serwer, "tx_Serwer", 12, 0)
            UstawPole(lb_Baza, "Baza danych:", tx_Baza, "tx_Baza", 40, 1)

            rb_SQL.Name = "rb_SQL"
            rb_SQL.Text = "Logowanie SQL"
            rb_SQL.Location = New Point(130, 68)
            rb_SQL.Size = New Size(115, 20)
            rb_SQL.TabIndex = 2
            rb_SQL.Checked = True
            rb_Windows.Name = "rb_Windows"
            rb_Windows.Text = "Logowanie Windows"
            rb_Windows.Location = New Point(245, 68)
            rb_Windows.Size = New Size(135, 20)
            rb_Windows.TabIndex = 3
            AddHandler rb_SQL.CheckedChanged, AddressOf rb_CheckedChanged

            UstawPole(lb_Login, "Użytkownik SQL:", tx_Login, "tx_Login", 96, 4)
            UstawPole(lb_Haslo, "Hasło SQL:", tx_Haslo, "tx_Haslo", 124, 5)
            tx_Haslo.UseSystemPasswordChar = True

            bt_OK.Name = "bt_OK"
            bt_OK.Text = "&OK"
            bt_OK.Location = New Point(204, 160)
            bt_OK.Size = New Size(75, 25)
            bt_OK.TabIndex = 6
            bt_Anuluj.Name = "bt_Anuluj"
            bt_Anuluj.Text = "&Anuluj"
            bt_Anuluj.Location = New Point(285, 160)
            bt_Anuluj.Size = New Size(75, 25)
            bt_Anuluj.TabIndex = 7

            Me.Controls.AddRange(New Control() {lb_Serwer, tx_Serwer, lb_Baza, tx_Baza, rb_SQL, rb_Windows, lb_Login, tx_Login, lb_Haslo, tx_Haslo, bt_OK, bt_Anuluj})
            Me.AcceptButton = bt_OK
            Me.CancelButton = bt_Anuluj
            Me.ClientSize = New Size(380, 197)
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.Name = "fm_konfiguracja_bazy"
            Me.Text = "Wybór bazy danych"
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

        ''' <summary>A row of the window: the label on the left, the text box at height Y.</summary>
        Private Shared Sub UstawPole(ByVal lb As Label, ByVal Tekst As String, ByVal tx As TextBox, ByVal Nazwa As String, ByVal Y As Integer, ByVal Tab As Integer)
            lb.Text = Tekst
            lb.Location = New Point(12, Y + 3)
            lb.Size = New Size(110, 20)
            tx.Name = Nazwa
            tx.Location = New Point(130, Y)
            tx.Size = New Size(230, 20)
            tx.TabIndex = Tab
        End Sub

        ''' <summary>
        ''' Reads the connection data: from the plug-in's argument when the program was started by
        ''' it, else from the XML configuration file (nothing stored leaves SQLWybranaBaza empty).
        ''' Returns False when the configuration file can't be read.
        ''' </summary>
        Public Function Init(ByVal Okno As Form, ByVal RodzajUzycia As RodzajUzyciaEnum, ByVal Reg_Proj As String, ByVal Reg_Proj_XML As String, ByVal RodzajBazLogin As RodzajBazLoginEnum) As Boolean
            Me.Reg_Proj = Reg_Proj
            Me.Reg_Proj_XML = Reg_Proj_XML
            If Not String.IsNullOrEmpty(Reg_Proj) Then Me.Text = Reg_Proj & " - wybór bazy danych"
            fmResult = False
            com_dll = False

            Dim Argumenty() As String = Environment.GetCommandLineArgs
            If Argumenty.Length > 1 AndAlso CzytajArgumentDll(Argumenty(1)) Then
                com_dll = True
                fmResult = True
                PokazDane()
                Return True
            End If

            If Not CzytajKonfiguracje() Then Return False
            If Not String.IsNullOrEmpty(SqlBaza) Then fmResult = True
            PokazDane()
            Return True
        End Function

        ''' <summary>The database stored in the configuration file (or passed by the plug-in); empty when none.</summary>
        Public ReadOnly Property SQLWybranaBaza As String
            Get
                Return SqlBaza
            End Get
        End Property

        ''' <summary>
        ''' Copies the chosen server, database and login into Myconn (before UstawSQL opens it).
        ''' </summary>
        Public Sub UstawSQLDaneBaza(ByRef Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM)
            Myconn.SqlSrv = SqlSrv
            Myconn.SqlBaza = SqlBaza
            Myconn.WinAuth = WinAuth
            Myconn.SqlLogin = If(WinAuth, "", SqlLogin)
            Myconn.SqlHaslo = If(WinAuth, "", SqlHaslo)
        End Sub

        ''' <summary>
        ''' The plug-in's argument: hex digits (two per character, the character's ANSI code) ending
        ''' with "TzG3". Decoded, it holds 9 fields each ended by Chr(254): warehouse id, operator
        ''' id, "Surname Name", operator's password, Windows authentication "1"/"0", database,
        ''' server, SQL login, SQL password (coded as the plug-in's PassCode does).
        ''' </summary>
        Private Function CzytajArgumentDll(ByVal Arg As String) As Boolean
            If String.IsNullOrEmpty(Arg) OrElse Not Arg.EndsWith(ArgKoniec, StringComparison.Ordinal) Then Return False
            Dim HexTekst As String = Arg.Substring(0, Arg.Length - ArgKoniec.Length)
            If HexTekst.Length = 0 OrElse HexTekst.Length Mod 2 <> 0 Then Return False

            Dim Tekst As New System.Text.StringBuilder
            Try
                For i As Integer = 0 To HexTekst.Length - 1 Step 2
                    Tekst.Append(Chr(Convert.ToInt32(HexTekst.Substring(i, 2), 16)))
                Next
            Catch ex As Exception
                Return False
            End Try

            Dim Pola() As String = Tekst.ToString.Split(Chr(254))
            If Pola.Length < 9 Then Return False

            com_GTMagId = CInt(Val(Pola(0)))
            com_GTUserID = CInt(Val(Pola(1)))
            com_GTUserNazwiskoImie = Pola(2)
            com_GTUserPasswd = Pola(3)
            WinAuth = (Pola(4) = "1")
            SqlBaza = Pola(5)
            SqlSrv = Pola(6)
            SqlLogin = Pola(7)
            SqlHaslo = HasloOdkoduj(Pola(8))
            Return True
        End Function

        Private Function CzytajKonfiguracje() As Boolean
            Dim Plik As String = Wspolne_RALSAZA.PlikKonfiguracjiXml(Reg_Proj_XML)
            If Not File.Exists(Plik) Then Return True
            Try
                Dim xmlDoc As New XmlDocument
                xmlDoc.Load(Plik)
                Dim Konf As XmlNode = xmlDoc.SelectSingleNode("/" & Reg_Proj_XML & "/Konfiguracja")
                If Konf Is Nothing Then Return True
                SqlSrv = WartoscXml(Konf, "SQL_Server")
                SqlBaza = WartoscXml(Konf, "SQL_Baza")
                SqlLogin = WartoscXml(Konf, "SQL_Login")
                SqlHaslo = HasloOdkoduj(WartoscXml(Konf, "SQL_Password"))
                WinAuth = (WartoscXml(Konf, "SQL_WinAuth") = "1")
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd odczytu pliku konfiguracyjnego: " & Plik, ex)
                Return False
            End Try
            Return True
        End Function

        Private Shared Function WartoscXml(ByVal Wezel As XmlNode, ByVal Nazwa As String) As String
            Dim n As XmlNode = Wezel.SelectSingleNode(Nazwa)
            If n Is Nothing Then Return ""
            Return n.InnerText.Trim
        End Function

        ''' <summary>
        ''' Writes the chosen connection into the configuration file, keeping every other node in it.
        ''' </summary>
        Private Function ZapiszKonfiguracje() As Boolean
            Dim Plik As String = Wspolne_RALSAZA.PlikKonfiguracjiXml(Reg_Proj_XML)
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(Plik))
                Dim xmlDoc As New XmlDocument
                If File.Exists(Plik) Then xmlDoc.Load(Plik)
                Dim Korzen As XmlNode = xmlDoc.SelectSingleNode("/" & Reg_Proj_XML)
                If Korzen Is Nothing Then
                    If xmlDoc.DocumentElement IsNot Nothing Then xmlDoc.RemoveChild(xmlDoc.DocumentElement)
                    Korzen = xmlDoc.AppendChild(xmlDoc.CreateElement(Reg_Proj_XML))
                End If
                Dim Konf As XmlNode = Korzen.SelectSingleNode("Konfiguracja")
                If Konf Is Nothing Then Konf = Korzen.AppendChild(xmlDoc.CreateElement("Konfiguracja"))
                UstawWezel(xmlDoc, Konf, "SQL_Server", SqlSrv)
                UstawWezel(xmlDoc, Konf, "SQL_Baza", SqlBaza)
                UstawWezel(xmlDoc, Konf, "SQL_WinAuth", If(WinAuth, "1", "0"))
                UstawWezel(xmlDoc, Konf, "SQL_Login", SqlLogin)
                UstawWezel(xmlDoc, Konf, "SQL_Password", HasloZakoduj(SqlHaslo))
                xmlDoc.Save(Plik)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd zapisu pliku konfiguracyjnego: " & Plik, ex)
                Return False
            End Try
            Return True
        End Function

        Private Shared Sub UstawWezel(ByVal xmlDoc As XmlDocument, ByVal Konf As XmlNode, ByVal Nazwa As String, ByVal Wartosc As String)
            Dim n As XmlNode = Konf.SelectSingleNode(Nazwa)
            If n Is Nothing Then n = Konf.AppendChild(xmlDoc.CreateElement(Nazwa))
            n.RemoveAll()
            n.AppendChild(xmlDoc.CreateCDataSection(Wartosc))
        End Sub

        ''' <summary>
        ''' Reverses the password coding the plug-in uses for SQL passwords (its PassCode): the
        ''' first two characters give the length (difference of their codes); then each character
        ''' comes from a pair (c1, c2) as c1 - 32 + (c2 - 32).
        ''' </summary>
        Private Shared Function HasloOdkoduj(ByVal Zakodowane As String) As String
            Dim Wynik As String = ""
            If Zakodowane Is Nothing OrElse Zakodowane.Length < 3 Then Return ""
            Dim Dlugosc As Integer = Asc(Zakodowane.Chars(1)) - Asc(Zakodowane.Chars(0))
            If Dlugosc < 0 OrElse Zakodowane.Length < Dlugosc * 2 + 2 Then Return ""
            Dim Poz As Integer = 2
            Try
                Do While Wynik.Length < Dlugosc
                    Dim Znak As Integer = Asc(Zakodowane.Chars(Poz))
                    Dim Przesuniecie As Integer = Asc(Zakodowane.Chars(Poz + 1)) - 32
                    Wynik &= Chr(Znak - 32 + Przesuniecie)
                    Poz += 2
                Loop
            Catch ex As Exception
                Wynik = ""
            End Try
            Return Wynik
        End Function

        ''' <summary>
        ''' The same coding as the plug-in's PassCode, so the plug-in reads the stored SQL password
        ''' back: two characters giving the length, then per character (padded to 20 with random
        ''' letters) the pair (32 + c - k, 32 + k) with a random k.
        ''' </summary>
        Private Shared Function HasloZakoduj(ByVal Haslo As String) As String
            Dim Los As New Random
            Dim Tekst As String = If(Haslo, "")
            If Tekst.Length > 250 Then Tekst = Tekst.Substring(0, 250)
            Dim Start As Integer = Los.Next(65, 70)
            Dim Wynik As String = Chr(Start) & Chr(Start + Tekst.Length)
            Do While Tekst.Length < 20
                Tekst &= Chr(Los.Next(65, 90))
            Loop
            For Each c As Char In Tekst
                Dim Kod As Integer = Asc(c)
                Dim k As Integer = 0
                If Kod >= Asc(" ") AndAlso Kod < Asc("A") Then k = Los.Next(0, 30)
                If Kod >= Asc("A") AndAlso Kod < Asc("Z") Then k = Los.Next(33, 57)
                If Kod >= Asc("Z") Then k = Los.Next(65, 90)
                Wynik &= Chr(32 + Kod - k) & Chr(32 + k)
            Next
            Return Wynik
        End Function

        Private Sub PokazDane()
            tx_Serwer.Text = SqlSrv
            tx_Baza.Text = SqlBaza
            tx_Login.Text = SqlLogin
            tx_Haslo.Text = SqlHaslo
            rb_Windows.Checked = WinAuth
            rb_SQL.Checked = Not WinAuth
        End Sub

        Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            tx_Login.Enabled = rb_SQL.Checked
            tx_Haslo.Enabled = rb_SQL.Checked
        End Sub

        ''' <summary>
        ''' The chosen database is opened once before it is stored, so a wrong choice is not kept
        ''' for the next start; on failure the window stays open.
        ''' </summary>
        Private Sub bt_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bt_OK.Click
            If tx_Serwer.Text.Trim.Length = 0 OrElse tx_Baza.Text.Trim.Length = 0 Then
                Wspolne_RALSAZA.blad("Proszę podać serwer i bazę danych.")
                Exit Sub
            End If
            Dim Proba As New Wspolne_RALSAZA.StructBazaSQL_NonCOM
            Proba.SqlSrv = tx_Serwer.Text.Trim
            Proba.SqlBaza = tx_Baza.Text.Trim
            Proba.WinAuth = rb_Windows.Checked
            Proba.SqlLogin = If(Proba.WinAuth, "", tx_Login.Text.Trim)
            Proba.SqlHaslo = If(Proba.WinAuth, "", tx_Haslo.Text)
            Dim Otwarta As Boolean = UstawSQL(Proba, Reg_Proj, Me)
            ZamknijSQL(Proba.SqlConn)
            If Not Otwarta Then Exit Sub

            SqlSrv = Proba.SqlSrv
            SqlBaza = Proba.SqlBaza
            WinAuth = Proba.WinAuth
            SqlLogin = Proba.SqlLogin
            SqlHaslo = Proba.SqlHaslo
            If Not ZapiszKonfiguracje() Then Exit Sub
            fmResult = True
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

        Private Sub bt_Anuluj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bt_Anuluj.Click
            fmResult = False
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End Sub

    End Class
End Namespace
