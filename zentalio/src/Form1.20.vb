Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports ADODB
Imports System.Data.SqlClient
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Function sgt2ecod_jm(ByVal jme As String, ByVal WersjaECOD As Integer) As String
        Dim zwrot As String
        Dim epp As String
        jme = jme.ToUpper.Trim()
        ' Versions 3 and 4 always get "EA", whatever the local unit is.
        If WersjaECOD = 3 Or WersjaECOD = 4 Then
            'W GT OP, PR, SZT, ZEST sa tylko jako jednostki pomocnicze, więc pozostałe nieistotne
            epp = "EA"
        Else
            epp = "PCE"
            'SZT
            If jme = "SZT." Or jme = "SZT" Then epp = "PCE"
            'JM metr
            If jme = "M" Or jme = "M." Or jme = "MB" Or jme = "MB." Or jme = "MTR" Or jme = "METR" Then epp = "MTR"
            'm2
            If jme = "M2" Or jme = "MTK" Then epp = "MTK"
            'km
            If jme = "KM" Or jme = "KMT" Or jme = "KM." Then
                ' For versions other than 0, kilometres stay "PCE".
                If WersjaECOD = 0 Then epp = "KMT"
            End If
            'kg 
            If jme = "KG" Or jme = "KGM" Or jme = "KG." Then epp = "KGM"
            'tona
            If jme = "T" Or jme = "TNE" Or jme = "T." Then epp = "TNE"
            'litr
            If jme = "L" Or jme = "LITR" Or jme = "LTR" Or jme = "L." Then epp = "LTR"
            'opakowanie
            If jme = "OP" Or jme = "OPK" Or jme = "OP." Or jme = "OPK." Or jme = "PA" Then
                ' For versions other than 0, packages stay "PCE".
                If WersjaECOD = 0 Then epp = "PA"
            End If
        End If
        zwrot = epp.ToUpper().Trim()
        Return zwrot
    End Function

    ''' <summary>
    ''' Na podstawie produktu ID, jego JM, typu EDI oraz klienta ID podaje JM RALSAZA odpowiadającą tej jednostce dla tego produktu i tego klienta
    ''' Jeżeli nie ma jm EDI -> puste
    ''' Jeżeli jm EDI ma kilka odpowiedników w RALSAZA spośród jednostek produktu (produkt musi być przypisany do klienta, żeby go wyeksportować) to zwraca pustą JM
    ''' </summary>
    ''' <param name="twid">Id towaru</param>
    ''' <param name="EcodJM">Jednostka miary zgodna z wersje EDI</param>
    ''' <param name="WersjaECOD">Numer wersji EDI (0 = v.2.11)</param>
    Private Function PodajJM(ByVal twid As Integer, ByVal EcodJM As String, ByVal WersjaECOD As Integer) As String
        Dim strSQL As String
        Dim jmGT As String = ""
        Dim tmpdt As New DataTable
        Dim ItemCount As Integer = 0
        ' UNION merges the product's extra units with its main unit and drops duplicates, so each
        ' unit is counted once below.
        strSQL = "SELECT jm_IdJednMiary as jmGT, '' as jmEDI  FROM dbo.tw_JednMiary WHERE jm_IdTowar=" & twid.ToString & " UNION SELECT tw_JednMiary as jmGT, '' as jmEDI FROM dbo.tw__towar WHERE tw_id=" & twid.ToString
        If sql_select(True, tmpdt, strSQL, "Bład sprawdzania jednostek miary") Then
            For Each row As DataRow In tmpdt.Rows
                row.Item("jmEDI") = sgt2ecod_jm(row.Item("jmGT"), WersjaECOD)
                ' The comparison is binary, so it is case-sensitive. The mapped code is always
                ' upper case, so EcodJM must be upper case to match.
                If StrComp(row.Item("jmEDI"), EcodJM, CompareMethod.Binary) = 0 Then
                    ItemCount += 1
                    jmGT = row.Item("jmGT").ToString() 'ta sama jednostka powinna być unikalna w jednostkach przypisanych do produktu
                End If
            Next
        End If
        ' Two or more of the product's units mapping to the same EDI code make the match
        ' ambiguous, so the result is emptied instead of guessing one.
        If ItemCount > 1 Then
            jmGT = ""
        End If
        Return jmGT
    End Function


    ''' <summary>
    ''' Funkcja sprawdza czy towar posiada symbol BIC
    ''' </summary>
    Private Function get_bic_towar(ByVal oTwTmp As InsERT.Towar, ByVal oKhTmp As InsERT.Kontrahent) As String

        Dim ZwracanaWartosc As String = ""
        'pobieram pola kontrahenta
        Dim iln(9) As String

        'indeks pola dla tego klienta
        Dim indeks As String
        Dim nazwap As String
        Dim klientnip As String

        Dim IndeksFromString As Integer
        If oKhTmp IsNot Nothing Then

            Try
                iln(1) = oKhTmp.Pole1
                iln(2) = oKhTmp.Pole2
                iln(3) = oKhTmp.Pole3
                iln(4) = oKhTmp.Pole4
                iln(5) = oKhTmp.Pole5
                iln(6) = oKhTmp.Pole6
                iln(7) = oKhTmp.Pole7
                iln(8) = oKhTmp.Pole8

            Catch ex As Exception
                ' If the contractor's fields cannot be read, an empty code is returned.
                Return ZwracanaWartosc
            End Try

        End If

        If oKhTmp IsNot Nothing AndAlso Not IsDBNull(oKhTmp.NIP) Then klientnip = CType(oKhTmp.NIP, String) Else klientnip = ""
        nazwap = ""

        If konf.VInt8 < 8 Then

            ' The iln array is filled from index 1, so VInt8 = 0 reads Pole1. That is why one is
            ' added.
            indeks = iln(konf.VInt8 + 1) 'trzeba zwiększyć o jedną pozycję datatable

            '------- domyślna wartość 8 dla konfiguracji 5 i bez okrojonego symbolu
            If String.IsNullOrEmpty(indeks) OrElse Not IsNumeric(indeks) OrElse Not Integer.TryParse(indeks, IndeksFromString) Then indeks = "8"

            If (Not String.IsNullOrEmpty(indeks) AndAlso IsNumeric(indeks) AndAlso Integer.TryParse(indeks, IndeksFromString)) Then

                ' Indexes 0..7 select the fixed product fields tw_Pole1..tw_Pole8.
                If IndeksFromString >= 0 AndAlso IndeksFromString < 8 Then 'pół warunkowych jest 8 zahardcodowanych
                    nazwap = "tw_Pole" & (IndeksFromString + 1).ToString()
                ElseIf IndeksFromString < 0 Then 'indeks pola użytkownika 

                    For Each row As DataRow In DtPolaRozszerzoneTw.Rows
                        ' A negative index is a user-defined field id. If no row matches, nazwap
                        ' stays empty and an empty string is returned.
                        If row.Item("pwp_Id") = IndeksFromString Then
                            nazwap = row.Item("pwp_Pole")
                            Exit For
                        End If
                    Next

                ElseIf IndeksFromString = 8 Then 'ZAWSZE dla BIC jest podstawiana wartość dla EDI w wersji 3 i 3.2 - GLN. 
                    'ELSE), na ILNach jest to pierwsze ilny z typu 4 (jak na dostawie)
                    Dim typi As String
                    typi = podaj_iln_kh(4, oKhTmp) '= 4 zamawiajacy.

                    ' Any value other than "5" or "6" leaves nazwap empty. The same happens for
                    ' indexes above 8, and no value is read.
                    If typi = "5" Then
                        nazwap = "tw_symbol"
                    ElseIf typi = "6" Then
                        nazwap = "tw_DostSymbol"
                    End If

                End If

            End If



            'Koniec sprawdzania użrytkownika - mam nazwę pola dla tego klienta w zmiennej nazwap
            'G: pwd_Wartosc
            If Not String.IsNullOrEmpty(nazwap) Then
                If Not Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, ZwracanaWartosc, "SELECT * FROM dbo.tw__Towar T LEFT JOIN dbo.pw_Dane P ON (T.tw_Id=P.pwd_IdObiektu And P.pwd_TypObiektu=-14) WHERE T.tw_id=" + oTwTmp.Identyfikator.ToString(), nazwap, "Błąd odczytu pola BuyerItemCode w Towarach", Nothing, 1500) Then
                    ZwracanaWartosc = ""
                End If

            End If

            ' Left-pads with zeros to 12 characters, e.g. "12345" becomes "000000012345". This
            ' happens only when the value came from tw_symbol and both NIP checks pass. Longer
            ' values are left as they are.
            If Not String.IsNullOrEmpty(ZwracanaWartosc) AndAlso Wspolne_RALSAZA.SprawdzNip(Myconn.SqlConn, KlientNIPdoSkracaniaSymbolu, False, Nothing) AndAlso NIPZawarty(konf2.VStr2, klientnip, "") AndAlso nazwap = "tw_symbol" Then
                While (Len(ZwracanaWartosc) < 12)
                    ZwracanaWartosc = "0" & ZwracanaWartosc
                End While
            End If

        End If

        Return ZwracanaWartosc

    End Function

    Friend Shared Function PodajDanePanstwaWgISO(ByVal KodPanstwa As String) As cPanstwo
        Dim zwrot As New cPanstwo
        ' A blank code returns a new cPanstwo with default fields. The non-zero length converts to
        ' True.
        If KodPanstwa.Trim.Length Then
            For Each dr As DataRow In DtPanstwa.Rows
                If String.Compare(dr.Item("Kod").ToString().ToUpper().Trim(), KodPanstwa.Trim.ToUpper) = 0 Then
                    zwrot.Id = dr.Item("Id")
                    zwrot.Nazwa = dr.Item("Nazwa").ToString.ToUpper
                    ' The code is stored as it was passed, not trimmed or upper-cased.
                    zwrot.Kod = KodPanstwa
                    Exit For
                End If
            Next
        End If
        Return zwrot
    End Function

    'Ver. 1.9.4.0
    Friend Shared Function PodajDaneWojewodztwa(ByVal NazwaWojewodztwa As String) As cPanstwo
        Dim zwrot As New cPanstwo
        If NazwaWojewodztwa.Trim.Length Then
            For Each dr As DataRow In DtWojewodztwo.Rows
                If String.Compare(dr.Item("Nazwa").ToString().ToUpper().Trim(), NazwaWojewodztwa.Trim.ToUpper) = 0 Then
                    zwrot.Id = dr.Item("Id")
                    zwrot.Nazwa = dr.Item("Nazwa").ToString.ToUpper
                    ' Regions carry no code, so Kod is always empty.
                    zwrot.Kod = ""
                    Exit For
                End If
            Next
        End If
        Return zwrot
    End Function

    Public Shared Function PodajKodPanstwaISO3166(ByVal IdPanstwa As Integer) As String
        Dim zwrot As String = ""
        ' Ids of zero or less, and ids with no matching row, return an empty string.
        If IdPanstwa > 0 Then
            For Each dr As DataRow In DtPanstwa.Rows
                If dr.Item("id") = IdPanstwa Then
                    zwrot = dr.Item("Kod").ToString.ToUpper
                    Exit For
                End If
            Next
        End If
        Return zwrot
    End Function


    Private Function PodajWersjaEDI(ByVal KhId As Integer) As Integer
        Dim zwrot As Integer = konf.VInt10 '-- parametr wejsciowy z GUI'a
        Dim wartoscuzytkownika As Integer = -1 'pusta wartość
        Dim nazwapola As String
        Dim WersjaEDI As Integer
        Dim tmpDt As New DataTable()

        ' The per-contractor override is used only when VInt5 is positive, the contractor id is
        ' valid and PoleWlasneEDI returns a field name. Otherwise the GUI value is kept.
        If konf2.VInt5 > 0 AndAlso KhId > 0 Then
            nazwapola = PoleWlasneEDI()

            If Not String.IsNullOrEmpty(nazwapola) Then
                If Not Wspolne_RALSAZA.sql_Select_Value(Form1.Myconn.SqlConn, True, wartoscuzytkownika, _
                                        "SELECT " + nazwapola + " as EDIVer FROM dbo.pw_Dane WHERE pwd_TypObiektu=-12 AND pwd_IdObiektu=" + KhId.ToString, _
                                        "EDIVer", "Błąd sprawdzania wersji EDI dla kontrahenta", Nothing, 1500) Then

                ElseIf wartoscuzytkownika >= 0 Then
                    WersjaEDI = wartoscuzytkownika

                    zwrot = WersjaEDI

                End If
            End If

        End If


        Return zwrot
    End Function


End Class
