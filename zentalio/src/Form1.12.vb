' Lets the user pick data files for ZK and FZ imports and sends each chosen file, by its
' extension, to a ZIP, XML or EDIFACT loader. A contractor is looked up first by a GLN kept in a
' numbered kh_Pole column, otherwise by a normalised NIP. When that lookup fails or is ambiguous,
' the wybor_kh selection dialog is shown, and the GLN can then be written back. Other helpers
' choose which item column is exported as its symbol, decide from configuration whether to ask
' before updating, write contractor and item custom fields to kh_Pole columns or to pw_Dane rows
' created on demand, and check a barcode against the tw_Parametr settings. Database access goes
' through sql_select, sql_Select_Value and sql_Exec, and ids for new pw_Dane rows come from
' tbl_insIdent_max_id.
Imports System.Data.SqlClient
Imports System.IO
Imports JR.Utils.GUI.Forms
Imports fenrerex.Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens a multi-select file dialog and imports every chosen file in turn. Paths that no longer
    ''' exist are skipped silently, and the "Gotowe" tooltip appears once after the whole batch.
    ''' </summary>
    Private Sub DodajZK()
        Dim Dialog As New OpenFileDialog
        Dim s As String
        ' The dialog starts in export_xml_ZK only if that folder exists. Any exception while
        ' reading it, such as a Nothing value, falls back to C:\ instead of stopping the import.
        Try
            If Not String.IsNullOrEmpty(export_xml_ZK.ToString.Trim()) Then
                If System.IO.Directory.Exists(export_xml_ZK.ToString.Trim()) Then
                    Dialog.InitialDirectory = export_xml_ZK.ToString.Trim()
                End If
            End If
        Catch ex As Exception
            Dialog.InitialDirectory = "C:\"
        End Try

        Dialog.Multiselect = True
        Dialog.Filter = "Pliki danych (*.xml, *.zip, *.txt, *.edi)|*.xml;*.zip;*.txt;*.edi|Wszystkie pliki (*.*)|*.*"
        Dialog.FilterIndex = 1
        Dialog.RestoreDirectory = True
        Dialog.Title = "Wskaż pliki do importu danych"
        If Dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The extension is compared in upper case, so ".Zip" and ".ZIP" route the same way.
            For Each s In Dialog.FileNames
                If IO.File.Exists(s) Then
                    ' Routing goes by extension in any case. ".zip" goes to the ZIP import, ".xml"
                    ' goes to the XML import, and everything else, .txt and .edi included, goes to
                    ' the EDIFACT loader.
                    If Path.GetExtension(s).ToUpper() = ".ZIP" Then
                        DodajZK_ZIP(s)
                    Else
                        If Path.GetExtension(s).ToUpper() = ".XML" Then
                            DodajZK_XML(s, False)
                        Else
                            DodajZK_LoadEdifact(s)
                        End If
                    End If
                End If
            Next
            TipShowUni(bt_dodaj, ToolTip1, "Gotowe", True, 1.5D)
        End If

    End Sub

    ''' <summary>
    ''' Works like DodajZK but passes CzyKorekta to every loader and shows no closing tooltip. The
    ''' filter lists only .xml and .zip, yet the "all files" choice lets other extensions through,
    ''' and those reach the EDIFACT branch.
    ''' </summary>
    Private Sub DodajFZ(ByVal CzyKorekta As Boolean)
        Dim Dialog As New OpenFileDialog
        Dim s As String
        Try
            If Not String.IsNullOrEmpty(export_xml_FZ.ToString.Trim()) Then
                If System.IO.Directory.Exists(export_xml_FZ.ToString.Trim()) Then
                    Dialog.InitialDirectory = export_xml_FZ.ToString.Trim()
                End If
            End If
        Catch ex As Exception
            Dialog.InitialDirectory = "C:\"
        End Try

        Dialog.Multiselect = True
        Dialog.Filter = "Pliki danych (*.xml, *.zip)|*.xml;*.zip|Wszystkie pliki (*.*)|*.*"
        Dialog.FilterIndex = 1
        Dialog.RestoreDirectory = True
        Dialog.Title = "Wskaż pliki do importu danych"
        If Dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            For Each s In Dialog.FileNames
                If IO.File.Exists(s) Then
                    If Path.GetExtension(s).ToUpper() = ".ZIP" Then
                        DodajFZ_ZIP(s, CzyKorekta)
                    Else
                        If Path.GetExtension(s).ToUpper() = ".XML" Then
                            DodajFZ_XML(s, CzyKorekta)
                        Else
                            DodajFZ_EDIFACT(s, CzyKorekta)
                        End If
                    End If
                End If
            Next
        End If

    End Sub

#Region "Kontrahet"

    'Pierwsza Funkcja. to inaczej FindKh_GLN_NIP bo przy blędzie lub braku weryfikacji GLNFirmy to powstaje szukanie po NIP
    Private Function ZnajdzKhGlnNIP(ByVal GLNFirmy As String, ByVal NazwaFirmy As String, ByVal PoleWlasneNumer As Integer,
                        Optional ByVal KogoSzukamy As String = "firmy", Optional ByVal Adres As String = "",
                        Optional ByVal KodP As String = "", Optional ByVal Miasto As String = "", Optional ByVal PanstwoId As Integer = -1,
                            Optional ByVal sNIP As String = "", Optional bezOknaWyboru As Boolean = False) As String
        ' Returns the contractor's kh_symbol, or an empty string when nothing is resolved or the
        ' user picks no contractor. PoleWlasneNumer is zero-based: a value of 2 reads kh_Pole3.
        Dim Kod As String = ""
        Dim dt As New DataTable
        Dim s As Boolean = False

        ' GLN takes priority, and NIP is used only when no GLN is given. When both are empty no
        ' query runs, dt stays empty, and the selection dialog follows.
        If Not String.IsNullOrEmpty(GLNFirmy) Then
            s = sql_select(True, dt,
                       "SELECT kh_id, kh_symbol FROM kh__kontrahent WHERE kh_Pole" & (PoleWlasneNumer + 1).ToString & "=" & str2sqlQuot(GLNFirmy, False),
                       "Bład ładowania wyszukania kontrahenta po GLN")
        ElseIf Not String.IsNullOrEmpty(sNIP) Then
            ' Both sides drop spaces, dashes and every "PL". For example, "PL 123-456-78-90" and
            ' "1234567890" match. Only address rows with adr_TypAdresu=1 are searched, with
            ' adr_IdObiektu aliased as kh_id.
            s = sql_select(True, dt,
                       "SELECT adr_IdObiektu as kh_id, adr_Symbol as kh_Symbol, adr_Nazwa, adr_NazwaPelna, adr_NIP FROM dbo.adr__Ewid WHERE adr_TypAdresu=1 AND REPLACE (REPLACE (REPLACE (UPPER (adr_NIP),' ',''),'-',''),'PL','')=" & str2sqlQuot(sNIP.ToUpper.Replace(" ", "").Replace("-", "").Replace("PL", ""), False),
                       "Bład ładowania wyszukania kontrahenta po NIP")
        End If
        ' Only exactly one row from a successful query is accepted straight away. No match,
        ' several matches or a failed query all lead to a manual choice.
        If dt.Rows.Count = 0 OrElse dt.Rows.Count > 1 OrElse s = False Then
            ' In silent mode, an ambiguous or missing result gives an empty string without showing
            ' any dialog.
            If bezOknaWyboru = True Then Return ""
            Dim wy As New wybor_kh
            If dt.Rows.Count > 1 Then
                FlexibleMessageBox.Show("<c>W danych Subiekta znaleziono wielu kontrahentów posiadających<cr>Numer GLN/ILN: " & GLNFirmy & "<cr>NIP: " & sNIP & "<cr><cr>Proszę wybrać właściwego kontrahenta", Reg_Proj, MessageBoxButtons.OK,
                                        Windows.Forms.MessageBoxIcon.Information)
            End If
            If Not String.IsNullOrEmpty(KogoSzukamy) Then
                wy.Text = wy.Text + " (" & KogoSzukamy & ")"
                wy.lb_Naglowek.Text = wy.lb_Naglowek.Text.Replace("firmy", KogoSzukamy)
            End If
            wy.SzukanyKhNazwa = NazwaFirmy.Trim()
            wy.SzukanyKhILN = GLNFirmy.Trim()
            wy.SzukanyKhSymbol = GLNFirmy.Trim()
            wy.SzukanyKhAdres = Adres
            wy.SzukanyKhKodP = KodP
            wy.SzukanyKhMiasto = Miasto
            wy.SzukanyKhNIP = sNIP ' bez prefiksu UE PL Nip do Subiekta typu "PL1232423"
            wy.SzukanyKhPanstwoId = PanstwoId
            wy.ShowDialog(Me)

            ' A ZnalezionyKhId of zero or less means the dialog was closed without a choice, so
            ' Kod stays empty. Otherwise the chosen row is read again together with its GLN
            ' column.
            If Not wy.ZnalezionyKhId <= 0 Then
                If sql_select(True, dt, "SELECT kh_id, kh_symbol, kh_pole" & (PoleWlasneNumer + 1).ToString & " as GLN FROM kh__kontrahent WHERE kh_id=" & wy.ZnalezionyKhId.ToString,
                       "Bład ładowania danych znalezionego kontrahenta po systemowym ID") Then
                    If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("kh_symbol")) AndAlso
                               Not String.IsNullOrEmpty(dt.Rows(0)("kh_symbol")) Then
                        Kod = dt.Rows(0)("kh_symbol")
                        ' A write-back is offered only when a GLN was searched for. An existing
                        ' different GLN needs a second confirmation, which defaults to No.
                        If Not String.IsNullOrEmpty(GLNFirmy) AndAlso _
                            MsgBox("Czy zaktulizować kod GLN/ILN w danych Subiekta GT ?", vbYesNo, Reg_Proj) = vbYes Then
                            If Not IsDBNull(dt.Rows(0)("GLN")) AndAlso Not String.IsNullOrEmpty(dt.Rows(0)("GLN").ToString.Trim) Then
                                If FlexibleMessageBox.Show(String.Concat("W danych Subiekta ten kontrahent posiada kod GLN/ILN: ",
                                                                         " ", dt.Rows(0)("GLN").ToString.Trim,
                                                                         "<cr><c><b>Czy zaktualizować mimo to ?</b>"),
                              Reg_Proj, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                    ' Clearing GLNFirmy is what stops the UPDATE below when the
                                    ' user declines to overwrite.
                                    GLNFirmy = ""
                                End If
                            End If
                            If Not String.IsNullOrEmpty(GLNFirmy) Then
                                sql_Exec(Myconn.SqlConn, True, "UPDATE dbo.kh__kontrahent SET kh_pole" & (PoleWlasneNumer + 1).ToString & "=" &
                                     str2sqlQuot(GLNFirmy, False) & " WHERE kh_id=" & wy.ZnalezionyKhId.ToString,
                                     "Błąd wykonania skryptu SQL.", Nothing, Nothing, 1500)
                            End If
                        End If
                    End If
                End If
            End If
            wy.Close()
            wy.Dispose()
        Else
            ' Rows found by NIP carry the alias kh_Symbol. DataTable column lookup ignores case,
            ' so the same name reads both result shapes.
            Kod = dt.Rows(0)("kh_symbol")
        End If
        Return Kod
    End Function

    ''' <summary>
    ''' Returns the value that represents item IdTowaru in an export, using the column chosen by
    ''' konf.VInt1. It returns an empty string when the read fails.
    ''' </summary>
    Public Function PodajSymbolSubiektaTowaruDoECOD(ByVal IdTowaru As Integer, ByVal oKh As InsERT.Kontrahent, ByVal oKh2 As InsERT.Kontrahent) As String
        Dim Symbol As String = ""
        Dim gdzie As String = ""
        Dim tmpNIP As String = ""
        Dim tmpNIP1 As String = ""
        If oKh IsNot Nothing AndAlso Not IsDBNull(oKh.NIP) Then tmpNIP = oKh.NIP
        If oKh2 IsNot Nothing AndAlso Not IsDBNull(oKh2.NIP) Then tmpNIP1 = oKh2.NIP

        ' Mapping: 0 is tw_Symbol, 1 is the main barcode, 2–9 are tw_Pole1–tw_Pole8 (for example,
        ' 4 gives tw_Pole3), and 10 is tw_DostSymbol.
        Select Case konf.VInt1
            Case 0
                gdzie = "tw_Symbol"
            Case 1
                gdzie = "tw_PodstKodKresk"
            Case 2 To 9
                gdzie = "tw_Pole" & (konf.VInt1 - 1).ToString
            Case 10
                gdzie = "tw_DostSymbol"
        End Select

        If Not sql_Select_Value(Myconn.SqlConn, True, Symbol,
                            "SELECT " & gdzie & " as sym FROM dbo.tw__towar WHERE tw_id=" & IdTowaru.ToString,
                            "Sym", "Błąd sprawdzania symbolu towaru do eksportu", Nothing, 1500) Then
            Symbol = ""
        End If

        ' Padding applies only to tw_Symbol, and only when the SprawdzNip check on
        ' KlientNIPdoSkracaniaSymbolu passes and NIPZawarty matches konf2.VStr2 against either
        ' contractor NIP. For example, "ABC123" becomes "000000ABC123". Symbols of 12 or more
        ' characters are left unchanged.
        If konf.VInt1 = 0 AndAlso Not String.IsNullOrEmpty(Symbol) AndAlso
            SprawdzNip(Myconn.SqlConn, KlientNIPdoSkracaniaSymbolu, False, Nothing) = True AndAlso NIPZawarty(konf2.VStr2, tmpNIP, tmpNIP1) Then
            'Dla NIP z konfiguracji symbol uzupełniamy zerami z przodu do 12 znaków
            Do While Len(Symbol) < 12
                Symbol = "0" & Symbol
            Loop
        End If
        Return Symbol
    End Function

    ''' <summary>
    ''' konf2.VInt3 decides whether an update goes ahead. 0 asks the user, 1 always agrees, 2 always
    ''' refuses, and any other value asks as well. The dialog's default button is Yes.
    ''' </summary>
    Public Function PytanieOakutalizacje(ByVal txt As String) As Boolean
        'Czy aktualizować
        Select Case konf2.VInt3
            Case 0
                'Pytanie
                If FlexibleMessageBox.Show(txt, "ECOD GT Pytanie", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) =
                    Windows.Forms.DialogResult.Yes Then Return True Else Return False
            Case 1
                Return True 'Zawsze
            Case 2
                Return False 'Nie
            Case Else
                If FlexibleMessageBox.Show(txt, "ECOD GT Pytanie", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) =
                    Windows.Forms.DialogResult.Yes Then Return True Else Return False
        End Select

    End Function

    ''' <summary>
    ''' Writes one contractor custom field and returns whether the SQL ran. Any exception is turned
    ''' into False.
    ''' </summary>
    Friend Shared Function UpdateKhPoleWlasne(ByVal oKhId As Integer, ByVal IdPola As Integer, _
                                             ByVal Wartosc As String, Optional ByVal PoleRozszerzone As String = "", _
                                         Optional ByVal WartoscNULL As Boolean = False) As Boolean
        Dim zwrot As Boolean = True
        Dim ssql As String = "UPDATE dbo.kh__Kontrahent SET kh_Pole"
        Dim IdPwd As Integer = -1
        Try
            Dim val1 As String
            ' With WartoscNULL set, Wartosc is ignored and SQL NULL is stored instead of a quoted
            ' value.
            If WartoscNULL = True Then
                val1 = "NULL"
            Else
                val1 = str2sqlQuot(Wartosc, False)
            End If
            Select Case IdPola
                ' Indices 0–7 address the built-in columns kh_Pole1–kh_Pole8, so IdPola 0 writes
                ' kh_Pole1.
                Case 0 To 7
                    IdPola += 1
                    ssql = ssql & IdPola.ToString & "=" & val1 & " WHERE kh_id=" & oKhId.ToString
                Case Is > 7
                    ssql = ""
                    If Not String.IsNullOrEmpty(PoleRozszerzone) Then
                        ' Indices above 7 need the name of a pw_Dane column in PoleRozszerzone,
                        ' and without it the call returns False. If IdPwd is still -1 after the
                        ' lookup, the contractor has no pw_Dane row yet.
                        If sql_Select_Value(Myconn.SqlConn, True, IdPwd,
                                "SELECT pwd_Id FROM dbo.pw_Dane WHERE pwd_TypObiektu=-12 AND pwd_IdObiektu=" & oKhId.ToString,
                                   "pwd_Id", "Bład sprawdzania obecności pola własnego KH", Nothing, 1500) Then
                            'nie znaleziono pola wlasnego
                            If IdPwd = -1 Then
                                ' A new row id is allocated. If no positive id comes back, the
                                ' result is False and the batch below is not executed.
                                IdPwd = tbl_insIdent_max_id(Myconn.SqlConn, "pw_Dane", 1, Nothing)
                                If IdPwd > 0 Then
                                    ' The INSERT and the following UPDATE go into one command,
                                    ' separated by NewLine(1), so the new row exists before the
                                    ' column is set.
                                    ssql = "INSERT INTO dbo.pw_Dane (pwd_Id,pwd_TypObiektu,pwd_IdObiektu) VALUES (" & _
                                            IdPwd.ToString & ",-12," & oKhId.ToString & ") " & NewLine(1)
                                Else
                                    zwrot = False
                                End If
                            End If
                            ssql = ssql & "UPDATE dbo.pw_Dane Set " & PoleRozszerzone & "=" & val1 & " WHERE pwd_TypObiektu=-12 And pwd_IdObiektu=" & oKhId.ToString
                        End If
                    Else
                        zwrot = False
                    End If
                ' A negative index writes nothing and returns False.
                Case Is < 0
                    zwrot = False
            End Select
            If zwrot = True Then
                zwrot = sql_Exec(Myconn.SqlConn, zwrot, ssql, "Bład aktualizacji kontrahentów pole własne", Nothing, Nothing, 1500)
            End If
        Catch ex As Exception
            zwrot = False
        End Try
        Return zwrot
    End Function

#End Region 'Kontrahent
#Region "Towar"
    'aktularizowanie pola własnego tekstowego rozszerzonego
    Private Function UpdateTWPoleWlasneRozszerzone(ByVal PoleWlasne As String, ByVal Wartosc As String, ByVal TwId As Integer,
                                                   ByRef rwTw As DataRow) As Boolean

        Dim zwrot As Boolean = True

        ' A null pwd_Id in the item row means no pw_Dane row exists for this item yet. In that
        ' case the result depends on the id allocation and the INSERT succeeding.
        If IsDBNull(rwTw("pwd_Id")) Then
            zwrot = False
            Dim IdPwd As Integer = tbl_insIdent_max_id(Myconn.SqlConn, "pw_Dane", 1, Nothing)
            If IdPwd > 0 Then
                zwrot = sql_Exec(Myconn.SqlConn, True,
                    "INSERT INTO dbo.pw_Dane (pwd_Id,pwd_TypObiektu,pwd_IdObiektu) VALUES (" & _
                        IdPwd.ToString & ",-14," & TwId.ToString & ")",
                    "Błąd wykonania skryptu SQL.", Nothing, Nothing, 1500)
                '-14 oDocumentKind.ePRKArtykul()
            End If


        End If
        ' zwrot is passed as the first argument, so the outcome of a preceding insert is carried
        ' into the UPDATE call. The value returned is that of the UPDATE.
        zwrot = sql_Exec(Myconn.SqlConn, zwrot, "UPDATE dbo.pw_Dane Set " & PoleWlasne & "=" & str2sqlQuot(Wartosc, False) & " WHERE pwd_TypObiektu=-14 And pwd_IdObiektu=" & TwId.ToString,
                             "Bład aktualizacji towarów pole własne", Nothing, Nothing, 1500)
        Return zwrot
    End Function

    'wykonuje update rekordu w dbo.tw__towar
    Private Function UpdateTowar(ByVal Ssql As String, ByVal TwId As Integer) As Boolean
        sql_Exec(Myconn.SqlConn, True,
            "UPDATE dbo.tw__Towar Set " & Ssql & " WHERE tw_id=" & TwId.ToString, "Bład aktualizacji towarów", Nothing, Nothing, 1500)
    End Function

    ''' <summary>
    ''' Returns 0 when the barcode is acceptable, -1 when it holds a disallowed character, and -2
    ''' when it is already used by an item.
    ''' </summary>
    Private Function CzyEANOK(ByVal EAN As String) As Integer '0-OK  -1 niepoprawny  -2 powtórzony
        Dim Wynik As Integer = 0
        Dim ssql As String
        Dim s, KodNumeryczny As Boolean
        Dim dtTw As New DataTable
        s = True
        KodNumeryczny = True
        'sprawdzany czy kod kreskowy może być unikalny(jeśli tak to nie może być powtórzony)
        ssql = "SELECT twp_KodUnikalny, twp_KodNumeryczny FROM dbo.tw_Parametr"
        ' If the parameters cannot be read or are null, both checks stay on: the code must be
        ' numeric and must be unique.
        If sql_select(True, dtTw, ssql, "Błąd odczytu parametrów towarów") Then
            If dtTw.Rows.Count > 0 Then
                If Not IsDBNull(dtTw.Rows(0)("twp_KodNumeryczny")) Then
                    KodNumeryczny = CBool(dtTw.Rows(0)("twp_KodNumeryczny"))
                End If
                If Not IsDBNull(dtTw.Rows(0)("twp_KodUnikalny")) Then
                    s = CBool(dtTw.Rows(0)("twp_KodUnikalny"))
                End If
            End If
        End If

        If KodNumeryczny Then
            Dim rChar As Integer
            ' Character codes 48–57 are the digits 0–9. The first non-digit stops the scan, so
            ' "59A1" gives -1. An empty string passes this check.
            For i = 0 To EAN.Length - 1
                rChar = Asc(EAN.Substring(i, 1))
                If rChar < 48 Or rChar > 57 Then
                    Wynik = -1 'EAN niepoprawny, niedozwolone znaki
                    Exit For
                End If
            Next
        End If

        If Wynik = 0 Then
            If s Then
                'sprawdzam powtórzony
                ssql = _
                "SELECT tw_Id FROM dbo.tw__Towar WHERE tw_PodstKodKresk = " & str2sqlQuot(EAN, False) & _
                " UNION " & _
                "SELECT kk_idtowar as tw_id FROM dbo.tw_kodkreskowy WHERE kk_kod = " & str2sqlQuot(EAN, False)
                ' The main barcode column and the extra barcode table are both searched, and any
                ' single hit from either makes the code a duplicate. The uniqueness check runs
                ' only when the character check passed and uniqueness is required.
                If sql_select(True, dtTw, ssql, "Bład sprawdzania powielonego kodu kreskowego") Then
                    If dtTw.Rows.Count > 0 Then
                        Wynik = -2 'EAN powtórzony
                    End If
                End If
            End If
        End If
        Return Wynik
    End Function

#End Region 'Towar

End Class
