' Turns the order headers in DTdokumenty and their lines in DTpozycje into ZK documents through
' the InsERT document manager held in OSF, then removes each saved order from both tables. For
' each header row it picks the buyer, may switch OSF to the order's own warehouse, fills the
' header, adds the matching lines, recalculates, saves and writes log entries through LogZKFS
' before the next row is read. OSF's warehouse, PGbar, the two tables and the list of saved ids
' are shared across iterations. The warehouse is put back to the one found at the start after
' every document and on every early return. CzyPoziomCenWalutowy decides whether a price level is
' quoted in a foreign currency, which controls whether a price exchange rate is fetched.
Imports InsERT
Imports System.Data.SqlClient

Imports System.Security.Cryptography

Imports JR.Utils.GUI.Forms

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------
    '----------------------------------------------------------------------------
    ' ----------------------------------------------------
    ' ----------------------------------------------------
    '-----------------------------------------------------
    '-----------------------------------------------------
    '-----------------------------------------------------
    ' -------------------------------------------------------
    Private Function GenZKGT_Sfera(fmL As LogResult) As Boolean
        Dim row As DataRow, row_poz As DataRow
        Dim idx As Integer, idx_subiekt As Integer, idx_LogID As Integer
        Dim DocZK As InsERT.SuDokument = Nothing, pozZK As InsERT.SuPozycja
        ' counter numbers header rows from 1 and is raised after each one, driving both the demo
        ' limit and the progress bar; counter_poz counts the lines added to the current document.
        Dim counter As Integer = 1, counter_poz As Integer
        ' Read once and passed to PodajJM for every line.
        Dim PoziomCeny As Integer = konf.VInt10
        Dim log_str_XML As String, nr_oryg As String, firma As String
        ' Set only when saving a document fails; header and line errors return False at once, so
        ' this flag alone decides the final result and the XML file question.
        Dim FlagaBledy As Boolean = False
        Dim KwotaGotowka, KwotaRaty, KwotaKarta, KwotaPrzelew, KwotaKredyt As Decimal
        Dim TerminKredytu As DateTime
        Dim KredytLp, KartaLp, RatyLp As Integer
        Dim fm As cDaneMagazynu, fmsf As cDaneMagazynu
        ' MagazynDocelowy is the per-order target warehouse, with -1 meaning none; IdMagSF keeps
        ' the warehouse current at the start so it can be restored.
        Dim MagazynDocelowy As Integer, IdMagSF As Integer
        ' Despite its name, this holds the do_id of each document saved in this run, used to drop
        ' those rows from both tables.
        Dim ListaIDkontrahent As New List(Of Integer)
        '--------------------------------------------------------
        PGbar.Value = 0
        ' Refresh and DoEvents let the bar repaint before the long loop runs on the UI thread.
        PGbar.Visible = True
        Refresh()
        '--------------------
        Application.DoEvents()
        '--------------------
        Dim PoziomCenyZam As Integer
        ' -1 means no forced price level; only a positive value is copied to the document.
        PoziomCenyZam = -1
        '--------------------
        If Demo Then
            ' The limits named here are enforced by the counter checks on documents and lines
            ' below.
            blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & vbCrLf &
                 "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)
        End If
        '----------------------------------------
        IdMagSF = OSF.MagazynId
        '------------------------------------------
        For Each row In DTdokumenty.Rows
            ' --------------------------------------------------
            If row("do_DataWyst") > DemoData Then
                ' Demo can switch on partway through when a document's issue date is later than
                ' DemoData; because counter already counts processed rows, switching on at the
                ' third row stops the loop at once.
                Demo = True
                lb_werDemo.Visible = True
            End If
            ' --------------------------------------------------
            MagazynDocelowy = -1
            ' counter starts at 1 and rises after each document, so counter > 2 exits before the
            ' third one.
            If Demo And counter > 2 Then Exit For
            ' Cleared so that an error message for this row never shows the previous row's number.
            nr_oryg = ""
            ' --------------------------------------------------------
            Try
                ' ------------------------------------------------------------------
                idx_subiekt = -1
                ' With konf.VBool4 on and a positive recipient id, the recipient is the buyer;
                ' otherwise the payer is. Example: do_fiidodb = 0 and do_fiid = 57 gives 57. If
                ' neither is positive, the id stays -1 and the existence check fails.
                If konf.VBool4 AndAlso (Not IsDBNull(row("do_fiidodb"))) AndAlso row("do_fiidodb") > 0 Then  ' Odbiorca jako nabywca
                    idx_subiekt = CType(row("do_fiidodb"), Integer)
                ElseIf (Not IsDBNull(row("do_fiid"))) AndAlso row("do_fiid") > 0 Then ' Platnik jako nabywca
                    idx_subiekt = CType(row("do_fiid"), Integer)
                End If
                ' --------------------------------------------------
                If idx_subiekt > 0 AndAlso OSF.KhManager.Istnieje(idx_subiekt) Then
                    ' Reads the customer's price level from kh__kontrahent, with NULL mapped to
                    ' -1; if the read reports failure, the level is reset so none is forced.
                    If Not sql_Select_Value(Myconn.SqlConn, True, PoziomCenyZam, "Select ISNULL (kh_Cena,-1) As kh_Cena FROM dbo.kh__kontrahent WHERE kh_id=" & idx_subiekt.ToString, "kh_Cena", "Bład sprawdzania poziomu ceny kontrahenta", Nothing, 1500) Then
                        PoziomCenyZam = -1
                    End If
                Else
                    ' Returning here skips the file handling at the end of the function. The
                    ' documents saved so far leave the list first.
                    blad("Zniknął kontrahent Zamawiający dla tego zamówienia !!!", Nothing, Nothing, Nothing)
                    ' Header rows of saved documents are only marked Deleted, while their line
                    ' rows are removed outright.
                    For Each i As Integer In ListaIDkontrahent : DTdokumenty.Select("do_id = " & i)(0).Delete() : For Each r As DataRow In DTpozycje.Select("ob_doid = " & i) : DTpozycje.Rows.Remove(r) : Next : Next
                    Return False
                End If
                ' --------------------------------------------------------
                If (Not IsDBNull(row("do_NrOryg"))) AndAlso (Not String.IsNullOrEmpty(row("do_NrOryg"))) Then
                    ' Kept for messages, the header notes and line descriptions.
                    nr_oryg = CType(row("do_NrOryg"), String)
                Else
                    nr_oryg = ""
                End If
                ' --------------------------------------------------
                If (Not IsDBNull(row("do_fiNazwa"))) Then
                    ' Used only in the warehouse question below.
                    firma = CType(row("do_fiNazwa"), String)
                Else
                    firma = ""
                End If
                ' --------------------------------------------------------
                If konf3.VInt4 >= 0 AndAlso (Not IsDBNull(row("do_MagId"))) Then
                    ' The order's warehouse is read only when konf3.VInt4 is not negative;
                    ' otherwise the document goes to the current warehouse.
                    MagazynDocelowy = row("do_MagId")
                End If
                ' ---------------------------------------------------------------
                If MagazynDocelowy > 0 AndAlso MagazynDocelowy <> IdMagSF Then
                    ' Loaded only to show the symbol and name of both warehouses in the question.
                    fm = New cDaneMagazynu(MagazynDocelowy)
                    fmsf = New cDaneMagazynu(IdMagSF)
                    If Not fm Is Nothing AndAlso Not fmsf Is Nothing Then
                        ' When fmL is given, OrElse short-circuits, so no question is shown and
                        ' the switch happens automatically; otherwise it happens only on Yes,
                        ' which is the default button.
                        If Not fmL Is Nothing OrElse FlexibleMessageBox.Show("<c><b>UWAGA !!!!</b><cr>" & "Wczytywany dokument ZK: " & nr_oryg & " z firmy: " & firma &
                                             "<cr>" & "Powinien trafić wg miejsca wysyłki na magazyn: " & fm.MagSymbol & " - " & fm.MagNazwa &
                                             "<cr>" & "a jest wybrany magazyn: " & fmsf.MagSymbol & " - " & fmsf.MagNazwa & "<cr><cr><cr>" &
                                             "Czy wczytać dokument na magazyn z miejsca wysyłki ?",
                                             "Pytanie o magazyn do wczytania ZK", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

                            ' This changes OSF's shared warehouse; the end of the iteration and
                            ' every error path compare it with IdMagSF and switch back.
                            OSF.UstawMagazyn(MagazynDocelowy)
                        End If
                    End If
                End If

                ' ----------------------------------------------------------------------
                DocZK = OSF.DokManager.DodajZK()

                ' Set only when present; otherwise the document keeps the issue date it was
                ' created with.
                If (Not IsDBNull(row("do_DataWyst"))) Then DocZK.DataWystawienia = row("do_DataWyst")   ' Data dokumentu Wystawienia
                ' Here the recipient is used whenever it is positive, regardless of konf.VBool4,
                ' and both customer and recipient get the same id until the party swap before
                ' saving.
                If Not IsDBNull(row("do_fiidodb")) AndAlso row("do_fiidodb") > 0 Then
                    DocZK.KontrahentId = row("do_fiidodb")                                              ' Kontrahent - w tym przypadku wyłącznie poprzez zmienne liczbowe
                    DocZK.OdbiorcaId = row("do_fiidodb")
                Else
                    DocZK.KontrahentId = row("do_fiid")
                    DocZK.OdbiorcaId = row("do_fiid")
                End If
                Try
                    ' Customer defaults are loaded only when OSF.AbonamentLiczbaDni is positive;
                    ' any exception is swallowed, leaving the new document's own defaults.
                    If OSF.AbonamentLiczbaDni > 0 Then DocZK.PobierzParametryKontrahenta()               ' Pobranie parametrow kontahenta z karty kontrahnta zmienne: adres, terminy, rabaty i forma platnosci, termin
                Catch ex As Exception
                End Try
                ' The currency is set only when the order gives a non-empty symbol.
                If (Not IsDBNull(row("do_waluta"))) AndAlso Not String.IsNullOrEmpty(row("do_waluta")) Then DocZK.WalutaSymbol = row("do_waluta")
                If (Not IsDBNull(row("do_TerminReal"))) Then DocZK.TerminRealizacji = row("do_TerminReal")  ' Termin realizacji
                ' --------------------------------------------------------
                If Not String.IsNullOrEmpty(nr_oryg) Then
                    nr_oryg = CType(row("do_NrOryg"), String)
                    ' Cut to 30 characters, so a 42-character number keeps only its first 30.
                    DocZK.NumerOryginalny = Microsoft.VisualBasic.Left(nr_oryg, 30)
                End If
                ' --------------------------------------------------------
                If DocZK.WalutaSymbol <> "PLN" Then
                    Try
                        ' A failed exchange-rate fetch is reported, but the document still goes
                        ' ahead.
                        DocZK.PobierzKursWalutyWgParametrow()
                        DocZK.KursCenyDataKursu = DocZK.WalutaDataKursu
                    Catch ex As Exception
                        blad("Nie udało się pobrać kursu waluty dla zamówienia: " & nr_oryg, Nothing, Nothing, Nothing)
                    End Try
                    Try
                        ' PoziomCenyId here still comes from the customer defaults, because the
                        ' customer's price level is applied only at the end of the header. The
                        ' price rate is fetched only for a foreign-currency level, and errors are
                        ' ignored.
                        If DocZK.PoziomCenyId > 0 AndAlso CzyPoziomCenWalutowy(CInt(DocZK.PoziomCenyId)) Then DocZK.PobierzKursCenyWgParametrow()
                    Catch ex As Exception
                    End Try
                End If
                ' -------------------------------------
                If Not konf.VBool1 Then DocZK.RabatProcent = 0      ' !!!!!!!!!!!!!!!   OKOLICE EPP
                ' -------------------------------------
                DocZK.Rezerwacja = False
                ' Recalculation stays off while lines are added and is switched back on just
                ' before Przelicz.
                DocZK.AutoPrzeliczanie = False
                ' -------------------------------------
                If (Not IsDBNull(row("do_Uwagi"))) AndAlso (Not String.IsNullOrEmpty(row("do_Uwagi"))) Then
                    ' Notes are trimmed and cut to 500 characters.
                    DocZK.Uwagi = Microsoft.VisualBasic.Left(row("do_Uwagi").ToString.Trim, 500)       ' uwagi do naglowka dokumentu
                End If
                ' --------------------------------------------------------
                If konf2.VBool6 Then
                    ' The order number is put in front of the notes: "ZK/1" with notes "abc" gives
                    ' "ZK/1 abc", and empty notes give just "ZK/1". The result is trimmed and cut
                    ' to 500 characters.
                    DocZK.Uwagi = Microsoft.VisualBasic.Left(Trim(nr_oryg & If(IsDBNull(DocZK.Uwagi) OrElse String.IsNullOrEmpty(DocZK.Uwagi), "", " " & DocZK.Uwagi.ToString.Trim)), 500)       ' uwagi do naglowka dokumentu
                End If
                ' --------------------------------------------------------
                idx = CType(row("do_id"), Integer)
                ' A positive level read from the customer record overrides the level loaded with
                ' the customer defaults.
                If PoziomCenyZam > 0 Then DocZK.PoziomCenyId = PoziomCenyZam
                ' -----------------------------------
            Catch ex As Exception
                blad("Błąd przenoszenia danych nagłówka do Subiekt GT. Dokument " & nr_oryg, ex, Nothing, Nothing)
                ' In a single-line If, every colon-separated statement depends on the condition,
                ' so neither Zamknij nor ReleaseComObject runs on Nothing.
                If Not DocZK Is Nothing Then DocZK.Zamknij() : Marshal.ReleaseComObject(DocZK)
                If IdMagSF <> OSF.MagazynId Then OSF.UstawMagazyn(IdMagSF)
                For Each i As Integer In ListaIDkontrahent : DTdokumenty.Select("do_id = " & i)(0).Delete() : For Each r As DataRow In DTpozycje.Select("ob_doid = " & i) : DTpozycje.Rows.Remove(r) : Next : Next
                Return False
            End Try
            ' --------------------------------------------------------
            ' Pozycje Dokumentu oraz nastawy na oryginalnej sferze GT, ze szczegolna uwaga na konfiguracje Ecoda !!!!!!!
            ' --------------------------------------------------------
            counter_poz = 1
            ' Every line row is scanned for each header and only those whose ob_doid matches are
            ' used; in demo mode the scan stops after the first matching line.
            For Each row_poz In DTpozycje.Rows
                ' -----------------------------------
                If Demo And counter_poz > 1 Then Exit For
                ' -----------------------------------
                If row_poz("ob_doid") = idx Then
                    Try ' ----------------------------------------------- JEDYNE MOMENTY DODAWANIA POZYCJI ---------------------------------------------
                        ' A Nothing result does not raise an error; the line is only marked with
                        ' ob_twid -1 below.
                        pozZK = DodajTowarDokBEZPowiazany(DocZK, CType(row_poz("ob_twid"), Integer))
                        ' ------------------------------------------------------------------------------
                        If Not pozZK Is Nothing Then
                            ' One-off goods take their description from the line's name; other
                            ' lines get the order number only when konf2.VBool5 is on.
                            If CzyTowarJednorazowy(CInt(row_poz("ob_twid"))) Then   ' towar jednorazowy
                                pozZK.Opis = row_poz("ob_twnazwa").ToString.Trim
                            ElseIf konf2.VBool5 Then
                                pozZK.Opis = nr_oryg
                            End If
                            ' A non-empty unit from PodajJM overrides the line's unit; otherwise
                            ' the unit the document chose is written back, so ob_twjm always holds
                            ' the unit actually used, which is logged later.
                            log_str_XML = PodajJM(CType(row_poz("ob_twid"), Integer), CType(row_poz("ob_twjm"), String), PoziomCeny)
                            If log_str_XML.Length > 0 Then
                                pozZK.Jm = log_str_XML
                                row_poz("ob_twjm") = log_str_XML
                            Else
                                row_poz("ob_twjm") = pozZK.Jm
                            End If
                            ' -----------------------------------------------------------------
                            pozZK.IloscJm = row_poz("ob_il")
                            ' -----------------------------------------------------------------
                            If Not konf.VBool1 Then
                                ' Without konf.VBool1, the net price before discount comes from
                                ' the order, with the discount cleared both before and after the
                                ' price is set.
                                pozZK.RabatProcent = 0           ' !!        EPP    OKOLICE
                                pozZK.CenaNettoPrzedRabatem = row_poz("ob_CNetto")
                                pozZK.RabatProcent = 0           ' !!        EPP    OKOLICE
                            End If
                            ' The line number assigned by the document is stored for the log,
                            ' where it is read back as ob_Lp.
                            row_poz("ob_LP") = pozZK.Lp
                        Else
                            ' Marks the line as not added; it is still logged after saving.
                            row_poz("ob_twid") = -1
                        End If
                    Catch ex As Exception
                        ' A line error returns at once. DocZK is closed unsaved, the warehouse
                        ' restored and the documents saved so far leave the list; the file
                        ' handling at the end of the function is skipped.
                        blad("Błąd przenoszenia danych pozycji do Subiekt GT. Dokument " + row("do_NrOryg"), ex, Nothing, Nothing)
                        If Not DocZK Is Nothing Then DocZK.Zamknij() : Marshal.ReleaseComObject(DocZK)
                        If IdMagSF <> OSF.MagazynId Then OSF.UstawMagazyn(IdMagSF)
                        For Each i As Integer In ListaIDkontrahent : DTdokumenty.Select("do_id = " & i)(0).Delete() : For Each r As DataRow In DTpozycje.Select("ob_doid = " & i) : DTpozycje.Rows.Remove(r) : Next : Next
                        Return False
                    End Try
                    ' ------------------------------------------------------------
                    counter_poz += 1
                End If
            Next

            ' ----------------------------------------------------------------
            Try

                ' Recalculation must be on before Przelicz so the added lines count toward the
                ' totals and payments.
                DocZK.AutoPrzeliczanie = True

                ' --------------------------------------------------------------------------------------

                If Not IsDBNull(row("do_fiidodb")) AndAlso row("do_fiidodb") > 0 _
                    AndAlso row("do_fiid") <> row("do_fiidodb") Then
                    ' When the recipient differs from the payer, the document is recalculated for
                    ' the recipient and its payment split is captured. The recipient is then set
                    ' to the payer and the document recalculated again, and the captured split is
                    ' written back so it survives the second recalculation.
                    DocZK.KontrahentId = row("do_fiidodb")
                    DocZK.Przelicz()
                    '-----------------
                    If Not IsDBNull(DocZK.PlatnoscGotowkaKwota) Then KwotaGotowka = DocZK.PlatnoscGotowkaKwota Else KwotaGotowka = 0
                    If Not IsDBNull(DocZK.PlatnoscRatyKwota) Then KwotaRaty = DocZK.PlatnoscRatyKwota Else KwotaRaty = 0
                    If Not IsDBNull(DocZK.PlatnoscKartaKwota) Then KwotaKarta = DocZK.PlatnoscKartaKwota Else KwotaKarta = 0
                    If Not IsDBNull(DocZK.PlatnoscPrzelewKwota) Then KwotaPrzelew = DocZK.PlatnoscPrzelewKwota Else KwotaPrzelew = 0
                    If Not IsDBNull(DocZK.PlatnoscKredytKwota) Then KwotaKredyt = DocZK.PlatnoscKredytKwota Else KwotaKredyt = 0
                    ' DBNull amounts become 0, and a missing credit term falls back to the issue
                    ' date.
                    If Not IsDBNull(DocZK.PlatnoscKredytTermin) Then TerminKredytu = DocZK.PlatnoscKredytTermin Else TerminKredytu = DocZK.DataWystawienia
                    '----------------- Id rozrachunków finansowych
                    If Not IsDBNull(DocZK.PlatnoscKredytId) Then KredytLp = DocZK.PlatnoscKredytId Else KredytLp = -1
                    If Not IsDBNull(DocZK.PlatnoscKartaId) Then KartaLp = DocZK.PlatnoscKartaId Else KartaLp = -1
                    If Not IsDBNull(DocZK.PlatnoscRatyId) Then RatyLp = DocZK.PlatnoscRatyId Else RatyLp = -1

                    DocZK.OdbiorcaId = row("do_fiid")
                    DocZK.Przelicz()
                    '-----------------
                    DocZK.PlatnoscGotowkaKwota = KwotaGotowka
                    DocZK.PlatnoscKartaKwota = KwotaKarta
                    '--------
                    If KartaLp > 0 Then DocZK.PlatnoscKartaId = KartaLp
                    '-------------------------------------
                    DocZK.PlatnoscRatyKwota = KwotaRaty
                    '--------
                    If RatyLp > 0 Then DocZK.PlatnoscRatyId = RatyLp
                    '-------------------------------------
                    '--------------------------------
                    DocZK.PlatnoscPrzelewKwota = KwotaPrzelew
                    DocZK.PlatnoscKredytKwota = KwotaKredyt
                    ' -----------------------------------------
                    If KredytLp > 0 Then DocZK.PlatnoscKredytId = KredytLp
                    ' -----------------------------------------
                    If TerminKredytu >= DocZK.DataWystawienia Then DocZK.PlatnoscKredytTermin = TerminKredytu
                Else
                    ' When recipient and payer are the same, one recalculation is enough.
                    DocZK.Przelicz()
                End If

                ' --------------------------------------------------------------------------------------
                DocZK.Zapisz()
                ' --------------------------------------------------------
                If Not DocZK Is Nothing AndAlso Not IsDBNull(DocZK.Identyfikator) AndAlso Not DocZK.Identyfikator Is Nothing Then

                    ' GLN values default to empty strings when the row holds DBNull.
                    Dim SpakowanyString As String = ""
                    Dim GLNBuyer As String = ""
                    Dim GLNBHQ As String = ""
                    Dim GLNDP As String = ""
                    Dim GLNInv As String = ""
                    Dim GLNInvNIP As String = ""

                    ' idx_subiekt is reused here and now holds the saved document's id, not the
                    ' customer's.
                    idx_subiekt = CType(DocZK.Identyfikator, Integer)
                    ' ----------------------------------------------------------------------
                    If Not IsDBNull(row("do_GLNBuyer")) Then GLNBuyer = CType(row("do_GLNBuyer"), String)
                    If Not IsDBNull(row("do_GLNBHQ")) Then GLNBHQ = CType(row("do_GLNBHQ"), String)
                    If Not IsDBNull(row("do_GLNInv")) Then GLNInv = CType(row("do_GLNInv"), String)
                    If Not IsDBNull(row("do_GLNInvNIP")) Then GLNInvNIP = CType(row("do_GLNInvNIP"), String)
                    '------------------------------------------------------------------------------------------------
                    If Not IsDBNull(row("do_GLNDP")) Then GLNDP = CType(row("do_GLNDP"), String)
                    ' ----------------------------------------------------------------------
                    SpakowanyString = SpakujILN(GLNBuyer, GLNBHQ, GLNDP, GLNInv, GLNInvNIP)

                    ' The header log entry links the saved document id, the packed GLN string (DP
                    ' passed third although read last) and the original number. Its returned id,
                    ' when positive, is the parent of the line entries.
                    idx_LogID = LogZKFS.DodajZapisLog(EWykonaneOperacje.OperacjaOryginalRMKInsERTzapisaleZK, idx_subiekt, 0, 0, SpakowanyString, -1, -1, -1,
                                                      CType(row("do_NrOryg"), String), "", "", #1/1/1950#, Nothing)
                    ' ----------------------------------------------------------------------
                    If idx_LogID > 0 Then ' Mam założoną wiodącą - nagłówka Noteki  -- z tym id teraz w Pozycjach również  rozpytujemy tabele pozycji matki
                        ' ----------------------------------------------------------------------
                        For i As Integer = 0 To DTpozycje.Rows.Count - 1
                            ' row_poz is reused to walk the lines again by index.
                            row_poz = DTpozycje.Rows.Item(i)
                            ' Each line of this document is logged under the header entry with
                            ' DBNull mapped to -1 or "". The quantity is passed twice, scaled by
                            ' 10000, so 2.5 becomes 25000. A negative result reports the error and
                            ' stops logging the remaining lines, but the document still counts as
                            ' saved.
                            If row_poz("ob_doid") = idx Then
                                ' ----------------------------------------------------------------------
                                If LogZKFS.DodajZapisLog(EWykonaneOperacje.OperacjaOryginalRMKelPozINSERTPrzesylanychObrotów, idx_LogID, If(IsDBNull(row_poz("ob_il")) = True, -1, row_poz("ob_il") * 10000),
                                                          If(IsDBNull(row_poz("ob_LpZK")) = True, -1, row_poz("ob_LpZK")), If(IsDBNull(row_poz("ob_twnazwa")) = True, "", row_poz("ob_twnazwa")),
                                                          If(IsDBNull(row_poz("ob_twid")) = True, -1, row_poz("ob_twid")), If(IsDBNull(row_poz("ob_il")) = True, -1, row_poz("ob_il") * 10000),
                                                          If(IsDBNull(row_poz("ob_Lp")) = True, -1, row_poz("ob_Lp")),
                                                          If(IsDBNull(row_poz("ob_twJMzk")) = True, "", row_poz("ob_twJMzk")), If(IsDBNull(row_poz("ob_twjm")) = True, "", row_poz("ob_twjm")), "",
                                                          CType(row("do_DataWyst"), Date), Nothing) < 0 Then
                                    blad("Błąd zapisu pozycji oryginalnego dokumentu ZK, do późniejszego wykorzystania " &
                                         "do Avizo Dostawy/Faktury", Nothing, Nothing, Nothing)

                                    ' ----------------------------------------------------------------------
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        ' Only reported: FlagaBledy is not set, so the document counts as saved
                        ' and is removed from the tables.
                        blad("Błąd zapisu pozycji oryginalnego dokumentu ZK, do późniejszego wykorzystania " &
                             "do Avizo Dostawy/Faktury", Nothing, Nothing, Nothing)
                    End If
                End If
                ' ------------------------------------------
                If Not DocZK Is Nothing Then
                    ' Closed and released even if logging failed.
                    DocZK.Zamknij()
                    Marshal.ReleaseComObject(DocZK)
                    ' Set to Nothing so that, if the next header fails before a new document is
                    ' created, its error path does not touch the released object.
                    DocZK = Nothing
                End If
                ' Reached only after saving and closing succeed; a save exception skips it, so
                ' that order stays in the tables.
                ListaIDkontrahent.Add(CInt(row("do_id")))
            Catch ex As Exception
                ' A save failure does not stop the loop: the flag is set and the next order is
                ' processed.
                blad("Błąd zapisania dokumentu w Subiekt GT. Dokument " + row("do_NrOryg"), ex, Nothing, Nothing)
                ' -------------------------------------------------------------------------
                If Not fmL Is Nothing Then fmL.ab(row("do_NrOryg") + ": Błąd zapisania dokumentu w Subiekt GT, " & ex.Message.ToString & Wspolne_RALSAZA.NewLine(1))
                ' Later drives the XML question and the False result.
                FlagaBledy = True
            End Try
            ' Int truncates the percentage: with 3 orders, the first gives Int(33.33) = 33 and the
            ' third gives 100.
            PGbar.Value = CInt(Int(counter / DTdokumenty.Rows.Count * 100))
            counter += 1
            '-----------------------------' ---------
            If IdMagSF <> OSF.MagazynId Then OSF.UstawMagazyn(IdMagSF)
            ' ----------------------------------------------------
        Next
        ' Also reached after a demo Exit For, so the bar always ends full.
        PGbar.Value = 100
        ' The success message is written only when no save failed and fmL is given.
        If Not FlagaBledy AndAlso Not fmL Is Nothing Then fmL.ab("Przesłano poprawnie dokumenty zamówień do Subiekta" & Wspolne_RALSAZA.NewLine(1))
        '-----------------------
        lb_GenEPP.Visible = False
        ' ------------------------------------------
        If FlagaBledy AndAlso konf3.VInt1 > 0 AndAlso MsgBox("Wystąpił błąd w przesyłaniu dokumentów do Subiekta GT. " &
                      If(konf3.VInt1 = 1, "Skasować", "Zarchiwizować") & " pliki XML wczytane do ECOD GT ?",
                     MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.Yes _
            OrElse (Not FlagaBledy AndAlso konf3.VInt1 > 0) Then
            ' konf3.VInt1 of 0 never touches the files. With errors, the user is asked, defaulting
            ' to No, and 1 is worded as delete while other values are worded as archive; without
            ' errors the files are handled without asking.
            SkasujArchiwizujPlikiXML()
        End If
        ' ------------------------------------------
        For Each i As Integer In ListaIDkontrahent
            ' Exit For stops at the first header with that id, since Delete only marks the row.
            For Each row In DTdokumenty.Rows
                If row("do_id") = i Then
                    row.Delete()
                    Exit For
                End If
            Next
            ' Select returns an array, so removing rows while looping over it does not disturb the
            ' enumeration.
            For Each r As DataRow In DTpozycje.Select("ob_doid = " & i) : DTpozycje.Rows.Remove(r) : Next
        Next
        ' Cleared after the file step so the next run starts with an empty list.
        LSkasujPlikiXML.Clear()
        tipshow(bt_generuj, "Zakończone.....")
        '--------------------------
        PGbar.Visible = False
        ' True only when no save failed; header and line errors have already returned False.
        Return Not FlagaBledy
        ' ----------------------------------------------------------------------
    End Function
    '----------------------------------------------------------------------------

    Private Function CzyPoziomCenWalutowy(ByVal IdCeny As Integer) As Boolean
        ' Starting from "PLN" makes a failed read count as not foreign.
        Dim wal As String = "PLN"
        CzyPoziomCenWalutowy = False
        '-----------------------------------------
        If sql_Select_Value(Myconn.SqlConn, True, wal, "SELECT WALUTA FROM dbo.vwPoziomyCenWaluty WHERE IDENT=" & IdCeny.ToString, "WALUTA", "Błąd odczytu waluty dla poziomu cenowego", Nothing, 1500) Then
            ' ToUpper makes the test ignore case, so "eur" gives True and "pln" gives False.
            If wal.ToUpper <> "PLN" Then CzyPoziomCenWalutowy = True
        End If
    End Function
End Class
