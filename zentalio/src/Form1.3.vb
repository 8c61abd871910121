' Loads reference data from the SQL database into form-level tables, lists and arrays, and
' provides lookup helpers for the rest of the form. Nearly every query goes through sql_select,
' which clears a DataTable, fills it and passes along a running success flag, so one failed query
' turns the result False while later queries still run. load_initial_data uses a selector byte to
' choose which groups to load, then validates the company row and the seller GLN/ILN setting, and
' ends the process when the company data is not exactly one row. Other helpers return a product's
' classification code and weight, map correction reasons between name and id (adding missing
' names), and check that the configured contractor custom fields carry names.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports GT_KOLEKTOR
Imports GT_OTWARTE_DOKUMENTY
Imports GT_TOWARY
Imports GT_KONTRAHENCI
Imports GT_KOREKTA_VAT
Imports GT_BAZY_DANYCH
Imports GT_FINANSE
Imports GT_KFS
Imports GT_EDI

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns at once on first start when konf.VBool3 is already set. While VBool3 is unset, the
    ''' user is asked whether to add the standard fields, and a No answer sets VBool3 and saves the
    ''' config so the question is not asked again. Every other path opens fm_ZalozPolaWlasne
    ''' modally, passing PierwszyStart as Startowe.
    ''' </summary>
    Friend Sub ZalozPolaWlasne(PierwszyStart As Boolean)
        If PierwszyStart And konf.VBool3 Then Return
        If Not konf.VBool3 Then
            If MsgBox("Czy dodać standardowe pola własne wymagane przez program (Automatyczne dodanie pól własnych jest zalecanym działaniem) ?" & Environment.NewLine & Environment.NewLine & "W przypadku rezygnacji, pola mogą zostać utworzone ręcznie, a następnie ręcznie wybrane w konfiguracji programu ECOD lub też utworzone auomatycznie poprzez wybranie MENU Konfiguracja->Utwórz pola automatyczne.", vbYesNo, "Pytanie o pola własne programu") = vbNo Then
                konf.VBool3 = True
                konf.WriteConfig(Nothing, Nothing)
                Return
            End If
        End If

        Dim fm As New fm_ZalozPolaWlasne
        fm.Startowe = PierwszyStart
        fm.ShowDialog()
        fm.Close()
    End Sub

    ''' <summary>
    ''' Returns the product weight plus one classification code and its label, chosen by
    ''' konf2.VMoney3: 0 gives PKWiU, 1 gives CN, and 2 picks by tw_Rodzaj. A negative TwId skips
    ''' the query and counts as kind 2, so mode 2 returns PKWiU with an empty code and zero weight.
    ''' A failed query or a missing row counts as kind 1 with empty codes.
    ''' </summary>
    Friend Function PodajPWKiUCnWaga(TwId As Integer) As cPKWiUCN
        Dim wyn_PWKiUCN As New cPKWiUCN
        Dim TwDt As New DataTable
        Dim wyn_PKWiU As String = ""
        Dim wyn_CN As String = ""
        Dim tw_Rodzaj As Integer
        Dim Masa As Decimal
        If TwId < 0 Then
            tw_Rodzaj = 2       'W przypadków usług wszystko jest ok
        Else
            Dim wynik As Boolean = sql_select(True, TwDt, "SELECT tw_id,tw_Rodzaj,tw_PKWiU,tw_KodTowaru,tw_Masa FROM dbo.tw__Towar WHERE tw_id=" & TwId.ToString, "Błąd odczytu danych towaru (kod CN/PKWiU)")
            If wynik AndAlso TwDt.Rows.Count > 0 Then
                tw_Rodzaj = TwDt.Rows(0)("tw_Rodzaj")
                wyn_PKWiU = If(IsDBNull(TwDt.Rows(0)("tw_PKWiU")), "", TwDt.Rows(0)("tw_PKWiU"))
                ' Spaces and hyphens are stripped from the CN code, e.g. "8471 30-00" becomes
                ' "84713000".
                wyn_CN = If(IsDBNull(TwDt.Rows(0)("tw_KodTowaru")), "", TwDt.Rows(0)("tw_KodTowaru").ToString.Replace(" ", "").Replace("-", ""))
                Masa = If(IsDBNull(TwDt.Rows(0)("tw_Masa")), 0, TwDt.Rows(0)("tw_Masa"))
            Else
                tw_Rodzaj = 1
            End If
        End If
        wyn_PWKiUCN.WagaKg = Masa
        ' No code or label is assigned here for VMoney3 values other than 0–2, or, in mode 2, for
        ' kinds other than 1, 2, 4 and 8.
        Select Case konf2.VMoney3
            Case 0
                wyn_PWKiUCN.KodPKWiUCN = wyn_PKWiU
                wyn_PWKiUCN.OpisPola = "PKWiU"
            Case 1
                wyn_PWKiUCN.KodPKWiUCN = wyn_CN
                wyn_PWKiUCN.OpisPola = "CN"
            Case 2
                Select Case tw_Rodzaj
                    Case 1, 4, 8
                        wyn_PWKiUCN.KodPKWiUCN = wyn_CN
                        wyn_PWKiUCN.OpisPola = "CN"
                        Exit Select
                    Case 2
                        wyn_PWKiUCN.KodPKWiUCN = wyn_PKWiU
                        wyn_PWKiUCN.OpisPola = "PKWiU"
                End Select
        End Select

        Return wyn_PWKiUCN
    End Function


    <MethodImpl(MethodImplOptions.NoOptimization)>
    Private Sub check_program_version()

        ' Below the version threshold this reports an error, closes the session through
        ' OSF.ZamknijSfera, lets pending window messages run with DoEvents, and then End stops the
        ' process at once.
        If Myconn.GTWersja < 5700 Then
            Wspolne_RALSAZA.blad("Zbyt stara wersja Subiekta GT. Minimalna wymagana wersja to 1.57", Nothing, Nothing, Nothing)
            OSF.ZamknijSfera(True)
            Application.DoEvents()
            End
        End If

    End Sub

    <MethodImpl(MethodImplOptions.NoOptimization)>
    Friend Function load_initial_data(co As Byte) As Boolean
        Dim wynik As Boolean = True
        Dim dtt As New DataTable

        Dim wynikKFZ As Boolean = Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, bPodmiotKFZWymagaPrzyczyny, "SELECT su_WymagajPrzyczynyKorekty FROM su_Parametr WHERE su_Id=1", "su_WymagajPrzyczynyKorekty", "Błąd odczytu informacji o wymagalności przyczyny korekty", Nothing, 1500)
        ' On a failed read the flag is forced to False, so callers see a defined value. This read
        ' does not affect the returned result.
        If Not wynikKFZ Then bPodmiotKFZWymagaPrzyczyny = False

        If co = 0 Or co = 1 Then
            Dim indx As Integer
            ' The list is cleared first so that a repeated call does not duplicate the entries
            ' rebuilt below.
            LTwPolaStdRozsz.Clear()
            wynik = sql_select(wynik, DtRachBankowy, "SELECT rb_Id, rb_Nazwa, rb_Bank, rb_Numer, rb_Podstawowy FROM dbo.rb__RachBankowy WHERE rb_typObiektu=0 ORDER BY rb_Id", "Błąd odczytu ustawień danych rachunków bankowych.")

            Dim num_konta_caly As String = ""
            numer_konta = ""
            If wynik Then
                For Each dr As DataRow In DtRachBankowy.Rows
                    If CBool(dr.Item("rb_Podstawowy")) Then
                        ' For rows marked primary, the number is reduced to its digits. For
                        ' example, "PL 12-3456 7890" loses its spaces, hyphens and "PL", and the
                        ' loop below keeps only the characters with codes 48–57 ('0'–'9'), giving
                        ' "1234567890".
                        num_konta_caly = dr.Item("rb_Numer").ToString().Trim().Replace(" ", "").Replace("-", "").Replace("PL", "")
                        For j As Integer = 0 To num_konta_caly.Length - 1
                            If Asc(num_konta_caly.Substring(j, 1)) > 47 And Asc(num_konta_caly.Substring(j, 1)) < 58 Then
                                numer_konta = numer_konta + num_konta_caly.Substring(j, 1)
                            End If
                        Next
                    End If
                Next
            End If
            wynik = sql_select(wynik, DTWersjeEDI, "SELECT ecg_Id, ecg_Wersja FROM dbo.ralsaza_ECODVer ORDER BY ecg_Id", "Błąd odczytu wersji EDI")

            ' A synthetic row with id -1 is added by UNION, and the CASE ordering puts it first
            ' with the real features after it by name. The same pattern is used by the field lists
            ' below.
            wynik = sql_select(wynik, towary_ch, "SELECT ctw_Id, ctw_Nazwa FROM (SELECT -1 as ctw_Id, 'Brak Cechy' as ctw_Nazwa UNION SELECT ctw_Id, ctw_Nazwa FROM dbo.sl_CechaTw) as A ORDER BY CASE WHEN ctw_Id<0 THEN 1 ELSE 2 END, ctw_Nazwa", "Błąd odczytu cech towarów.")

            'określamy pola wlasne towarow
            wynik = sql_select(wynik, dtt, "SELECT twp_Nazwa1, twp_Nazwa2, twp_Nazwa3, twp_Nazwa4, twp_Nazwa5, twp_Nazwa6, twp_Nazwa7, twp_Nazwa8 from tw_parametr", "Błąd odczytu ustawień danych pól własnych towarów.")
            TwPolaWlasne = WzTwPolaWlasne
            ' Entry 0 ("Nie używane") is a placeholder at the head of LTwPolaStdRozsz. The eight
            ' standard fields follow with TypPola 100, and extended fields get TypPola 3.
            Dim PWl As New Wspolne_RALSAZA.PolaWlasne(-19999999, "", "", 0, "", True)
            PWl.IDPola = 0
            PWl.NazwaPola = "Nie używane"
            PWl.TypPola = 100
            LTwPolaStdRozsz.Add(PWl)
            ' If tw_parametr has no row, an error is shown and the result fails, but the jump to
            ' pp still loads the extended product fields.
            If dtt.Rows.Count = 0 Then
                Wspolne_RALSAZA.blad("Błąd odczytu ustawień danych pól własnych towarów.", Nothing, Nothing, Nothing)
                wynik = False
                GoTo pp
            End If
            For indx = 1 To 8
                ' Builds the label from the configured name, e.g. index 3 with twp_Nazwa3 =
                ' "Kolor" gives "Pole Własne 3: Kolor". A null or blank name gives just "Pole
                ' Własne 3".
                TwPolaWlasne(indx - 1) = "Pole Własne " & indx.ToString & IIf(IsDBNull(dtt.Rows(0).Item("twp_Nazwa" & indx.ToString)), "", IIf(dtt.Rows(0).Item("twp_Nazwa" & indx.ToString).ToString.Trim.Length > 0, ": " & dtt.Rows(0).Item("twp_Nazwa" & indx.ToString), ""))
                PWl = New Wspolne_RALSAZA.PolaWlasne(-19999999, "", "", 0, "", True)
                PWl.IDPola = indx
                PWl.NazwaPola = TwPolaWlasne(indx - 1)
                ' PoleSQL holds the product column name, tw_Pole1 to tw_Pole8, matching IDPola
                ' 1–8.
                PWl.PoleSQL = "tw_Pole" & indx.ToString
                PWl.TypPola = 100
                LTwPolaStdRozsz.Add(PWl)
            Next
pp:
            ' The query negates the ids, e.g. pwp_id 5 becomes -5, which keeps extended-field ids
            ' apart from the standard ids 0–8 when pwp_id is positive.
            wynik = sql_select(wynik, DtPolaRozszerzoneTw, "SELECT pwp_id*-1 as pwp_Id, pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=-14 AND pwp_Typ=3 ORDER BY pwp_Pole", "Błąd odczytu ustawień danych pól własnych rozszerzonych towarów.")
            If DtPolaRozszerzoneTw.Rows.Count > 0 Then
                For index As Integer = 0 To DtPolaRozszerzoneTw.Rows.Count - 1
                    ' The array grows by one slot per row, and extended labels start at index 8,
                    ' after the eight standard labels.
                    Array.Resize(TwPolaWlasne, 8 + index + 1)
                    TwPolaWlasne(8 + index) = "Pole Rozszerzone: " & DtPolaRozszerzoneTw.Rows(index).Item("pwp_Nazwa")
                    PWl = New Wspolne_RALSAZA.PolaWlasne(-19999999, "", "", 0, "", True)
                    PWl.IDPola = DtPolaRozszerzoneTw.Rows(index).Item("pwp_id")
                    PWl.NazwaPola = TwPolaWlasne(8 + index)
                    PWl.PoleSQL = DtPolaRozszerzoneTw.Rows(index).Item("pwp_Pole")
                    PWl.TypPola = 3
                    LTwPolaStdRozsz.Add(PWl)
                Next
            End If

            wynik = sql_select(wynik, DtPolaRozszerzoneTwKwota, "SELECT pwp_id, pwp_Nazwa, pwp_Pole FROM (SELECT -1 as pwp_id, 'Nie używane' as pwp_Nazwa, '' as pwp_Pole UNION SELECT pwp_id, 'Pole Rozszerzone: '+pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=-14 AND pwp_Typ=4) as A ORDER BY CASE WHEN pwp_Id<0 THEN 1 ELSE 2 END, pwp_Nazwa", "Błąd odczytu ustawień danych pól własnych rozszerzonych towarów.")

            ' Besides the -1 placeholder, a synthetic id 0 maps to the mag_Opis column. The CASE
            ' only tests for negative ids, so id 0 is sorted by name together with the real
            ' fields.
            wynik = sql_select(wynik, DtPolaRozszerzoneMag, "SELECT pwp_id, pwp_Nazwa, pwp_Pole FROM (SELECT -1 as pwp_id, 'Nie używane' as pwp_Nazwa, '' as pwp_Pole UNION SELECT 0 as pwp_id, 'Pole: Opis magazynu (z danych magazynu) zawiera numer GLN/ILN' as pwp_Nazwa, 'mag_Opis' as pwp_Pole UNION SELECT pwp_id, 'Pole Rozszerzone: '+pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=-150 AND pwp_Typ=3) as A ORDER BY CASE WHEN pwp_Id<0 THEN 1 ELSE 2 END, pwp_Nazwa", "Błąd odczytu ustawień danych pól własnych rozszerzonych magazynów.")
            wynik = sql_select(wynik, DtPolaRozszerzoneKhSl, "SELECT pwp_id, pwp_Nazwa, pwp_Pole FROM (SELECT -1 as pwp_id, 'Nie używane' as pwp_Nazwa, '' as pwp_Pole UNION SELECT pwp_id, 'Pole Rozszerzone: '+pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=-12 AND pwp_Typ=6) as A ORDER BY CASE WHEN pwp_Id<0 THEN 1 ELSE 2 END, pwp_Nazwa", "Błąd odczytu ustawień danych pól własnych rozszerzonych kontrahenta.")
            wynik = sql_select(wynik, DtPolaRozszerzoneKFS, "SELECT pwp_id, pwp_Nazwa, pwp_Pole FROM (SELECT -1 as pwp_id, 'Nie używane' as pwp_Nazwa, '' as pwp_Pole UNION SELECT pwp_id, 'Pole własne KFS: '+pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=-26 AND pwp_Typ=3) as A ORDER BY CASE WHEN pwp_Id<0 THEN 1 ELSE 2 END, pwp_Nazwa", "Błąd odczytu ustawień danych pól własnych rozszerzonych KFS.")
            wynik = sql_select(wynik, DtPolaRozszerzoneKFSData, "SELECT pwp_id, pwp_Nazwa, pwp_Pole FROM (SELECT -1 as pwp_id, 'Nie używane' as pwp_Nazwa, '' as pwp_Pole UNION SELECT pwp_id, 'Pole własne KFS: '+pwp_Nazwa, pwp_Pole FROM dbo.pw_Pole WHERE pwp_TypObiektu=-26 AND pwp_Typ=1) as A ORDER BY CASE WHEN pwp_Id<0 THEN 1 ELSE 2 END, pwp_Nazwa", "Błąd odczytu ustawień danych pól własnych rozszerzonych KFS.")


            'pola dostepne kontrahentow
            wynik = sql_select(wynik, dtt, "SELECT khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8 from kh_parametrG", "Błąd ustawienia odczytu danych pól własnych kontrahentów.")


            wynik = sql_select(wynik, DTFlagiFS, "SELECT flg_Id, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text", "Błąd odczytu danych z bazy SQL.")
            wynik = sql_select(wynik, DtKat, "SELECT kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa", "Błąd odczytu danych z bazy SQL.")
            KhPolaWlasne = WzKhPolaWlasne
            ' dtt now holds the kh_parametrG result from the query above. With no row, the labels
            ' are skipped and the jump to p still runs the GLN field check.
            If dtt.Rows.Count = 0 Then
                Wspolne_RALSAZA.blad("Błąd ustawienia odczytu danych pól własnych kontrahentów.", Nothing, Nothing, Nothing)
                wynik = False
                GoTo p
            End If
            For indx = 1 To 8
                KhPolaWlasne(indx - 1) = "Pole Własne " & indx.ToString & IIf(IsDBNull(dtt.Rows(0).Item("khp_Nazwa" & indx.ToString)), "", IIf(dtt.Rows(0).Item("khp_Nazwa" & indx.ToString).ToString.Trim.Length > 0, ": " & dtt.Rows(0).Item("khp_Nazwa" & indx.ToString), ""))
            Next
p:
            ' Queries kh_parametrG again and sets ILNustawione from the three configured
            ' contractor fields.
            SprawdzCzyILNOK()
        End If

        ' The company row is joined with its address of type 8 and its country.
        ' pd_OpisDzialalnosci is aliased as ILNSeller and later fills the seller GLN.
        If co = 0 Or co = 4 Then wynik = sql_select(wynik, podmiot, "SELECT pd_licEmail, adr_Nazwa, adr_NazwaPelna, adr_Adres, adr_Kod, adr_Miejscowosc, pd_NIPUE, pd_OpisDzialalnosci as ILNSeller, adr_nip, pd_TypKsiegowosci, pa_KodPanstwaUE as adr_Panstwo from sl_Panstwo, adr__Ewid, pd__podmiot where adr_id=1 and adr_TypAdresu=8 and adr_IdPanstwo=pa_Id", "Błąd ładowania danych podmiotów.")

        If co = 6 Or co = 0 Then
            ' The country code comes from pa_KodPanstwaISO when it is not empty, otherwise from
            ' the origin-country code matched by name, otherwise ''.
            wynik = sql_select(wynik, DtPanstwa, "SELECT pa_id as id, pa_Nazwa as Nazwa, CASE WHEN LEN (ISNULL (pa_KodPanstwaISO,''))>0 THEN pa_KodPanstwaISO ELSE ISNULL (krp_Kod,'') END as Kod FROM dbo.sl_Panstwo LEFT JOIN dbo.sl_KrajPochodzenia ON pa_Nazwa=krp_Nazwa", "Błąd ładowania danych Państw.")
            For Each dr As DataRow In DtPanstwa.Rows
                ' Missing codes are filled for the listed names. The United States entry below is
                ' the one exception and always overwrites its code with "US".
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Rosja".ToUpper AndAlso String.IsNullOrEmpty(dr.Item("Kod").ToString.Trim) Then dr.Item("Kod") = "RU"
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Turcja".ToUpper AndAlso String.IsNullOrEmpty(dr.Item("Kod").ToString.Trim) Then dr.Item("Kod") = "TR"
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Ukraina".ToUpper AndAlso String.IsNullOrEmpty(dr.Item("Kod").ToString.Trim) Then dr.Item("Kod") = "UA"
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Białoruś".ToUpper AndAlso String.IsNullOrEmpty(dr.Item("Kod").ToString.Trim) Then dr.Item("Kod") = "BY"
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Chiny".ToUpper AndAlso String.IsNullOrEmpty(dr.Item("Kod").ToString.Trim) Then dr.Item("Kod") = "CN"
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Stany Zjednoczone".ToUpper Or dr.Item("Nazwa").ToString.ToUpper.Trim = "USA" Then dr.Item("Kod") = "US"
                If dr.Item("Nazwa").ToString.ToUpper.Trim = "Kanada".ToUpper AndAlso String.IsNullOrEmpty(dr.Item("Kod").ToString.Trim) Then dr.Item("Kod") = "CA"
            Next

            wynik = sql_select(wynik, DtWojewodztwo, "SELECT woj_id as ID, woj_nazwa as Nazwa FROM dbo.sl_Wojewodztwo", "Błąd ładowania danych województw.")

            wynik = sql_select(wynik, vat, "SELECT * from sl_StawkaVAT", "Błąd ładowania danych stawek VAT.")
            column3 = vat.Columns.Item("vat_id")
            pmk4(0) = column3
            ' Making vat_id the primary key allows the VAT rows to be looked up with Rows.Find.
            vat.PrimaryKey = pmk4

            cmbM_Magazyn.Init(lk_Magazyn, Myconn.SqlConn, OSF.MagazynId, False)
            ' Registers cmbM_magazyn_MagazynChanged to run whenever the warehouse selection
            ' changes.
            cmbM_Magazyn.DodajUruchomienieProceduryPoZmianieMagazynu(AddressOf cmbM_magazyn_MagazynChanged)

        End If
        ' This check runs for every co value, so with co 1 or 6 it relies on podmiot being filled
        ' by an earlier call. Any row count other than one ends the process.
        If podmiot.Rows.Count = 1 Then
            Try
                Text = "ECOD GT -  " & OSF.PodmiotNazwa
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd ustawienia nazwy podmiotu.", ex, Nothing, Nothing)
                End
            End Try
            ' The seller GLN is taken from the company data only while the configured value is
            ' empty, and it is saved immediately.
            If konf.VStr4.Trim.Length = 0 AndAlso podmiot.Rows(0).Item("ILNSeller").ToString.Trim.Length > 0 Then
                konf.VStr4 = podmiot.Rows(0).Item("ILNSeller").ToString.Trim
                konf.WriteConfig(Nothing, Nothing)
            End If
        Else
            Wspolne_RALSAZA.blad("Błąd w danych podmiotu w Subiekcie", Nothing, Nothing, Nothing)
            OSF.ZamknijSfera(True)
            Application.DoEvents()
            End
        End If

        ' A missing GLN only sets ILNustawione to False and shows a message. It does not change
        ' the returned result.
        If String.IsNullOrEmpty(konf.VStr4) Then
            MsgBox("Nie podano numeru GLN/ILN Sprzedawcy w konfiguracji programu", MsgBoxStyle.Information, Reg_Proj)
            ILNustawione = False
        End If

        ' The result is True only if every sql_select and the custom-field row checks kept the
        ' flag True.
        Return wynik
    End Function

    ''' <summary>
    ''' Returns the reason name for the given id, or "" when the read fails or finds nothing.
    ''' </summary>
    Public Function PodajPrzyczyneKorekty(ID As Integer) As String
        Dim wyn_naz As String = ""
        Dim wynik As Boolean = Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, wyn_naz, "SELECT pkr_Id, pkr_Nazwa FROM dbo.sl_PrzyczynaKorekty WHERE pkr_Id=" & ID.ToString, "pkr_Nazwa", "Błąd odczytu przyczyn korekty", Nothing, 1500)
        If Not wynik Then wyn_naz = ""
        Return wyn_naz
    End Function
    ''' <summary>
    ''' Matches the name after trimming, ignoring case on both sides, so "  zwrot " finds a stored
    ''' "ZWROT". When nothing matches, a new id is taken from tbl_insIdent_max_id and the trimmed
    ''' name is inserted. The method returns the id, or -1 if getting the id or the insert fails.
    ''' </summary>
    Public Function PodajPrzyczyneKorekty(Nazwa As String) As Integer
        Dim wyn As Integer = -1
        Dim wynik As Boolean = Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, wyn, "SELECT pkr_Id, pkr_Nazwa FROM dbo.sl_PrzyczynaKorekty WHERE LTRIM (RTRIM (UPPER (pkr_Nazwa)))=" & Wspolne_RALSAZA.str2sqlQuot(Nazwa.Trim.ToUpper, False), "pkr_id", "Błąd odczytu przyczyn korekty", Nothing, 1500)
        If Not wynik Then wyn = -1
        ' Any value below 1, whether -1 from a failed read or no match, is treated as missing and
        ' leads to an insert.
        If wyn < 1 Then
            wyn = Wspolne_RALSAZA.tbl_insIdent_max_id(Myconn.SqlConn, "sl_PrzyczynaKorekty", 1, Nothing)
            If wyn > 0 Then
                Dim sql_txt As String = "INSERT INTO dbo.sl_PrzyczynaKorekty (pkr_Id,pkr_Nazwa) VALUES (" & wyn.ToString & "," & Wspolne_RALSAZA.str2sqlQuot(Nazwa.Trim, False) & ")"
                If Not Wspolne_RALSAZA.sql_Exec(Myconn.SqlConn, True, sql_txt, "Błąd dodatnia przyczyny korekty", Nothing, Nothing, 1500) Then wyn = -1
            End If
        End If
        Return wyn
    End Function

    Public Function SprawdzCzyILNOK() As Boolean
        Dim dtt As New DataTable
        Dim wynik As Boolean = sql_select(True, dtt, "SELECT khp_Nazwa1, khp_Nazwa2, khp_Nazwa3, khp_Nazwa4, khp_Nazwa5, khp_Nazwa6, khp_Nazwa7, khp_Nazwa8 from kh_parametrG", "Błąd ustawienia odczytu danych pól własnych kontrahentów.")
        ' konf.VInt4, VInt5 and VInt6 are zero-based field indexes, so VInt5 = 2 checks
        ' khp_Nazwa3. All three fields must have non-empty names, and a failed read or a missing
        ' row also counts as not set.
        If (Not wynik) OrElse dtt.Rows.Count = 0 OrElse String.IsNullOrEmpty(dtt.Rows(0).Item("khp_Nazwa" & (konf.VInt5 + 1).ToString).ToString) OrElse String.IsNullOrEmpty(dtt.Rows(0).Item("khp_Nazwa" & (konf.VInt4 + 1).ToString).ToString) OrElse String.IsNullOrEmpty(dtt.Rows(0).Item("khp_Nazwa" & (konf.VInt6 + 1).ToString).ToString) Then
            ILNustawione = False
            Wspolne_RALSAZA.blad("Nie są prawidłowo ustawione i zainicjowane w programie pola własne GLN Kontrahentów." & Wspolne_RALSAZA.NewLine(1) & "Import/Eksport danych nie będzie możliwy", Nothing, Nothing, Nothing)
        Else
            ILNustawione = True
        End If
        Return ILNustawione
    End Function


    ''' <summary>
    ''' Clear removes earlier rows so a reused table holds only this query's rows, while columns
    ''' from earlier fills stay. The adapter opens and closes the connection itself when it is
    ''' closed.
    ''' </summary>
    Public Function sql_select(ByVal dotychczasowy_wynik As Boolean, ByRef dt As DataTable, ByVal sql As String, Optional bladstr As String = "Błąd odczytu danych z bazy SQL.") As Boolean
        dt.Clear()
        Dim sa As New SqlDataAdapter(sql, Myconn.SqlConn)
        Try
            sa.Fill(dt)
        Catch myerror As Exception
            Wspolne_RALSAZA.blad(bladstr, myerror, Nothing, Nothing)
            ' Errors are reported here, not thrown, so callers see only the flag.
            dotychczasowy_wynik = False
        End Try
        sa.Dispose()
        ' A False passed in stays False, so a chain of True, False and True results ends as False.
        Return dotychczasowy_wynik
    End Function

End Class
