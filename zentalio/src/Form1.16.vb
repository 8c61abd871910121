' Checks a sales invoice or its correction, then routes it to one of three export generators
' according to the format version found in the source-order data. Also holds EDIFACT text helpers:
' strEF escapes reserved characters, PodzielStringEdiFact cuts long text into colon-joined
' components and escapes each piece, and DodajDaneFirmy appends a party's NAD segment and optional
' follow-up segments to a caller-owned list.
Imports InsERT
Imports System.Xml
Imports ADODB
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False when the user declines a prompt, the document kind is refused, the source data
    ''' fails to load or the version is outside 0–6; otherwise it returns the chosen generator's
    ''' result. The ByRef duplicate arguments are handed straight to that generator.
    ''' </summary>
    Private Function fs_xml(ByVal oDoc As InsERT.SuDokument, doc_ZamNr As String, doc_ZamDt As DateTime, doc_ZamDokId As Integer, ByRef doc_Duplikat As Boolean, ByRef doc_Duplikat_dt As DateTime, doc_KorygowanyNr As String, doc_KorygowanyDt As DateTime, DocInf As DataGridViewRow) As Boolean

        ' The order check is skipped when konf2.VBool5 is True. A date before 1980 counts as
        ' missing, so an unset DateTime also prompts, and the default button is No.
        If konf2.VBool5 = False Then
            If String.IsNullOrEmpty(doc_ZamNr) OrElse doc_ZamDt < New Date(1980, 1, 1) Then
                If MsgBox("Brak istotnych danych zamówienia: data/numer" & NewLine(1) &
                    "Czy kontynuować tworzenie XML dla FS/KFS ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.No Then
                    Return False
                End If
            End If
        End If

        ' Advance invoices and their corrections are refused here, before any source data is
        ' loaded.
        If oDoc.Typ = 2 AndAlso (oDoc.Podtyp = 3 OrElse oDoc.Podtyp = 4 OrElse oDoc.Podtyp = 5) Then
            blad("Faktury zaliczkowe nie są obsługiwane przez format EDI", Nothing, Nothing, Nothing)
            Return False
        End If
        If oDoc.Typ = 6 AndAlso oDoc.Podtyp = 2 Then
            blad("Korekty faktur zaliczkowych nie są obsługiwane przez format EDI", Nothing, Nothing, Nothing)
            Return False
        End If

        ' WersjaECOD in dane picks the generator below, and dane itself is passed on to it.
        Dim dane As cDokumentDaneKhZK = PodajDaneDokumentuzZK(oDoc, doc_ZamDokId, 2, doc_ZamNr, doc_ZamDt, True)
        If dane Is Nothing Then
            blad("Błąd wczytania danych dokumentu źródłowego", Nothing, Nothing, Nothing)
            Return False
        End If

        If (dane.WersjaECOD = 3) Or (dane.WersjaECOD = 4) Then
            ' Versions 3 and 4 expect an earlier dispatch advice. A negative IdAwizoLog or a blank
            ' number counts as none, but the user may still continue.
            If (dane.IdAwizoLog < 0) OrElse (String.IsNullOrEmpty(dane.NumerAwizo.Trim)) Then
                If MsgBox("W tej wersji EDI XML wymagane jest wcześniejsze wystawienie Awiza Dostawy" & NewLine(1) & NewLine(1) &
                        "Czy kontynuować generowanie dokumentu ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.No Then
                    Return False
                End If
            End If
        End If

        Dim res As Boolean
        ' Any version outside 0–6 leaves res at False, so False is returned.
        Select Case dane.WersjaECOD
            Case 0, 1, 2, 3, 4
                res = fs_xml_edixml(oDoc, doc_ZamNr, doc_ZamDt, doc_ZamDokId, doc_Duplikat, doc_Duplikat_dt, doc_KorygowanyNr, doc_KorygowanyDt, DocInf, dane)
            Case 5
                ' Format 5 needs WersjaUprawenien of at least 320.
                If WersjaUprawenien < 320 Then
                    blad("Opcja generowania plików w formacie EDIFACT wymaga zakupu nowszej wersji programu", Nothing, Nothing, Nothing)
                    Return False
                End If
                res = fs_xml_edifact(oDoc, doc_ZamNr, doc_ZamDt, doc_ZamDokId, doc_Duplikat, doc_Duplikat_dt, doc_KorygowanyNr, doc_KorygowanyDt, DocInf, dane)
            Case 6
                ' KC-Firma output is refused for Typ 6 documents.
                If oDoc.Typ = 6 Then
                    blad("Format nie obsługuje generowania plików KC-Firma dla Korekt Faktur Sprzedaży", Nothing, Nothing, Nothing)
                    Return False
                End If
                res = fs_xml_KCfirma(oDoc, doc_ZamNr, doc_ZamDt, doc_ZamDokId, doc_Duplikat, doc_Duplikat_dt, doc_KorygowanyNr, doc_KorygowanyDt, DocInf, dane)
        End Select

        Return res
    End Function
    '-------------------------------
    Private Function strEF(inStr As String) As String
        'zgodnie ze specyfikacja wiadomosci ORDERS (kazdy segment konczony znakiem "'")
        Dim outStr As String = inStr.Replace("?", "??").Replace(":", "?:").Replace("+", "?+").Replace("'", "?'")
        ' The question mark is replaced first, so the release characters added for the other three
        ' are not doubled, e.g. "A+B?" becomes "A?+B??".
        Return outStr
    End Function
    ''' <summary>
    ''' Each optional segment is added only when its value is non-empty, always after the NAD line.
    ''' The list is extended in place.
    ''' </summary>
    Private Sub DodajDaneFirmy(ByRef LEdiF As List(Of String), typEdiFirma As String, GLN As String, Nazwa As String, Adres As String, KodP As String, Miasto As String,
                               NIP As String, PanstwoISO As String, Optional KontoBankowe As String = "", Optional NazwaBanku As String = "", Optional BDO As String = "",
                               Optional OsobaWystawiajacaFakture As String = "", Optional CodeByBuyer As String = "")
        ' The name is split into at most 5 components and the address into at most 4, each of 35
        ' characters.
        LEdiF.Add("NAD+" & typEdiFirma & "+" & GLN & "::9++" & PodzielStringEdiFact(Nazwa, 35, 5) & "+" & PodzielStringEdiFact(Adres, 35, 4) & "+" & obetnijEF(Miasto, 35) & "++" & obetnijEF(KodP, 9) & "+" & obetnijEF(PanstwoISO, 3))
        If String.IsNullOrEmpty(KontoBankowe) = False Then
            LEdiF.Add("FII+RB+" & obetnijEF(KontoBankowe, 35) & If(String.IsNullOrEmpty(NazwaBanku), "", "+::::::" & obetnijEF(NazwaBanku, 70)))
        End If
        If String.IsNullOrEmpty(NIP) = False Then
            LEdiF.Add("RFF+VA:" & obetnijEF(NIP, 35))
        End If
        If String.IsNullOrEmpty(CodeByBuyer) = False Then
            LEdiF.Add("RFF+API:" & obetnijEF(CodeByBuyer, 35))
        End If
        If String.IsNullOrEmpty(BDO) = False Then
            LEdiF.Add("RFF+XA:" & obetnijEF(BDO, 35))
        End If
        If String.IsNullOrEmpty(OsobaWystawiajacaFakture) = False Then
            LEdiF.Add("CTA+AD+:" & obetnijEF(OsobaWystawiajacaFakture, 35))
        End If
    End Sub
    Private Function PodzielStringEdiFact(strTXT As String, IloscZnakow As Integer, MaksIloscSekcji As Integer) As String

        Dim wynik As String = ""

        ' Line breaks become spaces so they never land inside a component.
        strTXT = strTXT.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")

        Dim pozspacja As Integer = -1
        Dim poz As Integer = 0
        Dim cnt As Integer = 0
        Dim pozProgram As Integer = 0
        Dim il_sekcji As Integer = 1
        Do While poz <= strTXT.Length - 1
            Dim jestdokopiowania As Boolean
            If cnt >= IloscZnakow Then
                ' Cuts after the last space, period or comma when it lies fewer than 15 characters
                ' back. The separator stays in the finished piece, trailing spaces are trimmed,
                ' and scanning resumes just after it.
                If pozspacja > 0 AndAlso poz - pozspacja < 15 Then
                    'trzeba sprawdzic czy gdzies blisko konca nie ma spacji - jesli tak, to od niej linijke.
                    wynik &= If(wynik.Length > 0, ":", "") & strEF(strTXT.Substring(pozProgram, pozspacja - pozProgram + 1).TrimEnd(Nothing))
                    pozProgram = pozspacja + 1
                    poz = pozProgram
                Else
                    ' Without a nearby separator, the cut is made at exactly IloscZnakow
                    ' characters.
                    wynik &= If(wynik.Length > 0, ":", "") & strEF(strTXT.Substring(pozProgram, poz - pozProgram)) 'odrazu
                    pozProgram = poz
                End If
                cnt = 0
                pozspacja = -1
                il_sekcji += 1
                ' The sentinel ends the loop once the section limit is passed; the unread
                ' remainder is then dropped by the check after the loop.
                If il_sekcji > MaksIloscSekcji Then
                    poz = 9999999
                End If
                jestdokopiowania = False
            Else
                jestdokopiowania = True
            End If
            ' Guards against indexing with the sentinel position.
            If poz < 9999999 Then
                If strTXT(poz) = " " OrElse strTXT(poz) = "." OrElse strTXT(poz) = "," Then
                    pozspacja = poz
                End If
            End If
            ' After a cut, poz is not advanced, so the same character is checked again as the
            ' first one of the next piece.
            If jestdokopiowania Then
                poz += 1
                cnt += 1
            End If
        Loop
        ' Example with width 12: "ABCDEFGHIJ KLMN" is cut at the space to "ABCDEFGHIJ", and this
        ' adds ":KLMN".
        If poz - pozProgram > 0 AndAlso il_sekcji <= MaksIloscSekcji Then
            wynik &= If(wynik.Length > 0, ":", "") & strEF(strTXT.Substring(pozProgram, poz - pozProgram))
        End If

        Return wynik
    End Function
End Class
