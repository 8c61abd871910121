' Turns purchase invoices held in three in-memory tables into documents in the accounting system
' reached through OSF. Header rows in DTdokumenty, item rows in DTpozycje and VAT summary rows in
' DTsVat are linked by do_id, ob_doid and vt_doid. GenFZGT_Sfera walks the headers in order and,
' for each one, creates a document, adds its items, overrides the VAT totals if they differ from
' the file, sets the payment and saves it. The warehouse that is active at the start is shared
' state: a per-document switch must be undone after each document and on every exit. PodajVATid
' maps a VAT rate to a rate id by SQL, and the rest of the file holds string and date formatting
' helpers, menu handlers and a table sort helper.
Imports InsERT
Imports System.Data.SqlClient

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Deklaracja zmiennych"

#End Region

#Region "Generowanie dokumentów do Subiekta GT wg ustalonej konfiguracji"


    ''' <summary>
    ''' Returns False at once when a header or item fails. A failed save only sets a flag and the
    ''' loop moves on, so the final result is True only when no save failed. A non-null fmL means
    ''' unattended work: the warehouse question is answered Yes without a dialog, and messages also
    ''' go to that log.
    ''' </summary>
    Private Function GenFZGT_Sfera(fmL As LogResult) As Boolean
        ' Counts processed headers from 1. It drives both the demo limit and the progress bar.
        Dim idok As Integer = 1
        Dim KhId As Integer
        Dim IdMag As Integer
        Dim GtDok As SuDokument = Nothing
        Dim GtPoz As SuPozycja
        Dim GtVat As SuVat
        Dim ile_d As Integer
        Dim im As Integer
        Dim ob_jm As String

        Dim CzyRozneWartoscVAT As Boolean = False

        ' Passed to PodajJM for every item when the unit of measure is chosen.
        Dim WysylajSerialNumberDoCechyTowaru As Integer = konf.VInt10

        Dim CzySaDokumentyNieprzeslane As Boolean = False
        ' Collects do_id of saved documents. On an early exit these rows are deleted from
        ' DTdokumenty straight away, so a retry does not send them twice.
        Dim ListaDokDoVremove As New List(Of Integer)

        PGbar.Value = 0
        PGbar.Visible = True
        Me.Refresh()
        ' DoEvents lets the progress bar paint before the long loop starts.
        System.Windows.Forms.Application.DoEvents()

        ' Receives the contractor's kh_Cena through SQL_Select_Value, and is reset to -1 when the
        ' query fails.
        Dim SubWa As Integer = -1

        If Demo = True Then
            blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & vbCrLf & _
                 "Przetworzone będą maksymalnie 2 dokumenty.")
        End If

        ' The warehouse chosen at the start. It is restored after each document and on each abort
        ' path.
        IdMag = OSF.MagazynId()

        For Each DR As DataRow In DTdokumenty.Rows
            ' Any header dated after DemoData switches demo mode on for the rest of the run, so
            ' the limit below applies from that row onward.
            If DR("do_DataWyst") > DemoData Then
                Demo = True
                lb_werDemo.Visible = True
            End If
            ' With idok starting at 1, demo mode processes the first two headers and exits on the
            ' third.
            If Demo = True And idok > 2 Then Exit For
            Try
                Dim dFkh As String
                If IsDBNull(DR("do_fiNazwa")) = False Then
                    dFkh = DR("do_fiNazwa")
                Else
                    dFkh = ""
                End If
                Dim dFnr As String
                ' AndAlso keeps IsNullOrEmpty from being called on a DBNull value.
                If IsDBNull(DR("do_NrOryg")) = False AndAlso String.IsNullOrEmpty(DR("do_NrOryg")) = False Then
                    dFnr = DR("do_NrOryg")
                Else
                    ' The fallback text is used both in messages and as the document's original
                    ' number.
                    dFnr = "Brak Nr faktury"
                End If
                '*** Obsługa kilku magazynów ***
                Dim IdMagObsl As Integer = -1
                ' Per-document warehouses apply only when konf3.VInt4 is not negative. Otherwise
                ' IdMagObsl stays -1 and the block below is skipped.
                If konf3.VInt4 >= 0 AndAlso IsDBNull(DR("do_MagId")) = False Then IdMagObsl = DR("do_MagId")
                If IdMagObsl > 0 AndAlso IdMagObsl <> IdMag Then
                    Dim DMN As cDaneMagazynu = New cDaneMagazynu(IdMagObsl)
                    Dim DMB As cDaneMagazynu = New cDaneMagazynu(IdMag)
                    If DMN IsNot Nothing AndAlso DMB IsNot Nothing Then
                        ' When fmL is given, no dialog is shown and the document always goes to
                        ' the delivery warehouse.
                        Dim rest = If(fmL IsNot Nothing, DialogResult.Yes, _
                                      JR.Utils.GUI.Forms.FlexibleMessageBox.Show(String.Concat("<c><b>UWAGA !!!!</b><cr>Wczytywany dokument " & "FZ: " & dFnr & " z firmy: " & dFkh & "<cr>" & _
                            "Powinien trafić wg miejsca dostawy na magazyn: " & DMN.MagSymbol & " - " & DMN.MagNazwa + "<cr>" & _
                            "a jest wybrany magazyn: " & DMB.MagSymbol & " - " & DMB.MagNazwa + "<cr><cr><cr>Czy wczytać dokument na magazyn z miejsca dostawy ?"), _
                             "Pytanie o magazyn do wczytania FZ", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1))
                        If rest = DialogResult.Yes Then
                            ' This switch lasts for the current document only; the warehouse is
                            ' set back to IdMag after the save step or on abort.
                            OSF.UstawMagazyn(IdMagObsl)
                        End If
                    End If
                End If
                '*** koniec obsługi kilku magazynów ***

                KhId = DR("do_fiid")

                ' A missing contractor aborts the whole run, not just this document. Before
                ' leaving, the warehouse is restored and the rows of documents already saved are
                ' removed.
                If KhId > 0 AndAlso OSF.KhManager.Istnieje(KhId) Then
                    If Not SQL_Select_Value(Myconn.SqlConn, True, SubWa, "SELECT ISNULL (kh_Cena,-1) as kh_Cena FROM dbo.kh__kontrahent WHERE kh_id=" & KhId.ToString, _
                                                "kh_Cena", "Bład sprawdzania poziomu ceny kontrahenta") Then SubWa = -1
                Else
                    blad("Zniknął kontrahent sprzedający dla tej faktury !!!")
                    If IdMag <> OSF.MagazynId() Then OSF.UstawMagazyn(IdMag)
                    ' Select returns the matching rows, and Delete on the first one marks it
                    ' deleted in the table.
                    For Each idDoUsuwu As Integer In ListaDokDoVremove : DTdokumenty.Select("do_id = " & idDoUsuwu)(0).Delete() : Next
                    GenFZGT_Sfera = False
                    Exit Function
                End If

                GtDok = OSF.DokManager.DodajFZ
                GtDok.KontrahentId = DR("do_fiid")

                'Wstawienie pozostałych parametrów z karty kontrahenta
                Try
                    ' Contractor defaults are pulled only while AbonamentLiczbaDni is positive. A
                    ' failure is ignored, so the header keeps the values set below.
                    If OSF.AbonamentLiczbaDni() > 0 Then GtDok.PobierzParametryKontrahenta()
                Catch ex As Exception
                End Try

                If IsDBNull(DR("do_waluta")) = False AndAlso String.IsNullOrEmpty(DR("do_waluta")) = False Then
                    GtDok.WalutaSymbol = DR("do_waluta")
                End If
                GtDok.DataWystawienia = DR("do_DataWyst")
                GtDok.DataOtrzymania = DR("do_DataWyst")
                GtDok.DataZakonczeniaDostawy = DR("do_DataDostawy")
                ' Strings.Left keeps at most the first 30 characters, so a 35-character number
                ' loses its last 5.
                GtDok.NumerOryginalny = Strings.Left(dFnr, 30)
                ' Recalculation stays off while items are added and is switched back on before
                ' Przelicz.
                GtDok.AutoPrzeliczanie = False
                GtDok.Uwagi = Strings.Left(DR("do_Uwagi"), 500)

                ' ile_d is the key used to pick this header's item rows and VAT rows.
                ile_d = DR("do_id")

                '*** Obsługa wielu walut udostępniona od 6.01.2016 ***
                If GtDok.WalutaSymbol <> "PLN" Then
                    ' A failed exchange-rate fetch is only reported, and the document is still
                    ' built.
                    Try
                        GtDok.PobierzKursWalutyWgParametrow()
                        GtDok.KursCenyDataKursu = GtDok.WalutaDataKursu

                    Catch ex As Exception
                        blad("Nie udało się pobrać kursu waluty dla faktury zakupu: " & dFnr)
                    End Try

                    Try
                        ' The price exchange rate is fetched only when the document's price level
                        ' is a currency level; any error here is ignored.
                        If GtDok.PoziomCenyId > 0 AndAlso CzyPoziomCenWalutowy(GtDok.PoziomCenyId) = True Then
                            GtDok.PobierzKursCenyWgParametrow()
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
                blad("Błąd przenoszenia danych nagłówka do Subiekt GT. Dokument " + DR("do_NrOryg"), ex)
                ' On a header failure the partly built document is closed and its COM reference
                ' released before the run aborts.
                If GtDok IsNot Nothing Then GtDok.Zamknij() : Marshal.ReleaseComObject(GtDok)
                If IdMag <> OSF.MagazynId() Then OSF.UstawMagazyn(IdMag)
                For Each idDoUsuwu As Integer In ListaDokDoVremove : DTdokumenty.Select("do_id = " & idDoUsuwu)(0).Delete() : Next

                GenFZGT_Sfera = False
                Exit Function
            End Try

            ' Uwaga na MPP
            Try
                ' Split payment is set only for system version 5900 or later with do_mpp true.
                ' Errors, for example from DBNull in do_mpp, are ignored.
                If (Myconn.GTWersja >= 5900 AndAlso DR("do_mpp")) = True Then
                    GtDok.PodzielonaPlatnosc = True
                End If
            Catch ex As Exception
            End Try


            ' *** Przenoszene pozycji *** '
            'ob__dokpoz
            im = 1
            ' The whole item table is scanned once per header, and rows are matched on ob_doid =
            ' ile_d.
            For Each DRp As DataRow In DTpozycje.Rows
                ' im counts the items added to this document, so in demo mode only the first item
                ' is written.
                If Demo = True And im > 1 Then Exit For
                If DRp("ob_doid") = ile_d Then

                    Try
                        GtPoz = DodajTowarDokBEZPowiazany(GtDok, DRp("ob_twid"))

                        ' One-off products take their item name from the source row as the
                        ' position description.
                        If CzyTowarJednorazowy(DRp("ob_twid")) = True Then GtPoz.Opis = DRp("ob_twnazwa").ToString.Trim

                        ob_jm = PodajJM(DRp("ob_twid"), DRp("ob_twjm"), WysylajSerialNumberDoCechyTowaru)
                        ' An empty unit leaves the position's default unit in place.
                        If ob_jm.Length > 0 Then
                            GtPoz.Jm = ob_jm
                        End If
                        GtPoz.IloscJm = DRp("ob_il")

                        ' The discount is set to zero both before and after the price, so the net
                        ' price is taken as is: CNetto 10.00 with quantity 3 gives a 30.00 net
                        ' line.
                        GtPoz.RabatProcent = 0 ' Zawsze swa cena jest ceną netto zakupu bez rabatu

                        GtPoz.CenaNettoPrzedRabatem = DRp("ob_CNetto")
                        GtPoz.RabatProcent = 0

                        ' *** Pobieranie ID stawki VAT ***
                        Dim VatId As Integer = PodajVATid(DRp("ob_stvat"))
                        ' A rate that is not found (id -1) leaves the position's default VAT rate.
                        If VatId > 0 Then
                            GtPoz.VatId = VatId
                        End If

                        'Określenie co ma być robione z numerami seryjnymi
                        If IsDBNull(DRp("ob_serial")) = False AndAlso String.IsNullOrEmpty(DRp("ob_serial").ToString.Trim) = False Then
                            ' konf2.VMoney2 decides where the serial number goes: 1 to the
                            ' delivery code (40 characters), 2 to the position description, 3 to
                            ' the product card description, 4 to the product card remarks. Any
                            ' other value drops the serial number. Each case reports its own error
                            ' without stopping the document.
                            Dim WysylajSerialNumberDoCechyTowaru2 As Decimal = konf2.VMoney2
                            Select Case WysylajSerialNumberDoCechyTowaru2
                                Case 1
                                    Try
                                        ' Przy wersji GT Demo i tak się nie prześle
                                        GtPoz.KodDostawy = Strings.Left(DRp("ob_serial"), 40)
                                    Catch ex As Exception
                                        blad("Błąd dodawania kodu dostawy - numer seryjny", ex)
                                    End Try
                                Case 2 ' Uwaga ! Wymagane jest przeniesienie numeru seryjnego z pozycji pomocniczej do nazwy towaru na dokumencie sprzedaży
                                    Try
                                        If CzyTowarJednorazowy(DRp("ob_twid")) = False Then GtPoz.Opis = Strings.Left(DRp("ob_serial"), 254)
                                    Catch ex As Exception
                                        blad("Błąd aktualizacji opisu pozycji - numer seryjny", ex)
                                    End Try
                                Case 3
                                    Try
                                        If CzyTowarJednorazowy(DRp("ob_twid")) = False Then
                                            ' Cases 3 and 4 save the product card itself, so the
                                            ' serial number stays on the product after this
                                            ' document, and the last item processed wins.
                                            Dim GTow As Towar = OSF.TwManager.WczytajTowar(DRp("ob_twid"))
                                            GTow.Opis = Strings.Left(DRp("ob_serial"), 254)
                                            GTow.Zapisz()
                                            GTow.Zamknij()
                                            Marshal.ReleaseComObject(GTow)
                                        End If
                                    Catch ex As Exception
                                        blad("Błąd aktualizacji opisu towaru - numer seryjny", ex)
                                    End Try
                                Case 4
                                    Try
                                        If CzyTowarJednorazowy(DRp("ob_twid")) = False Then
                                            Dim GTow As Towar = OSF.TwManager.WczytajTowar(DRp("ob_twid"))
                                            GTow.Uwagi = Strings.Left(DRp("ob_serial"), 254)

                                            GTow.Zapisz()
                                            GTow.Zamknij()
                                            Marshal.ReleaseComObject(GTow)
                                        End If
                                    Catch ex As Exception
                                        blad("Błąd aktualizacji uwag towaru - numer seryjny", ex)
                                    End Try
                            End Select

                        End If
                    Catch ex As Exception
                        ' An item failure aborts the whole run in the same way as a header
                        ' failure.
                        blad("Błąd przenoszenia danych pozycji do Subiekt GT. Dokument " + DR("do_NrOryg"), ex)
                        If GtDok IsNot Nothing Then GtDok.Zamknij() : Marshal.ReleaseComObject(GtDok)
                        If IdMag <> OSF.MagazynId() Then OSF.UstawMagazyn(IdMag)
                        For Each idDoUsuwu As Integer In ListaDokDoVremove : DTdokumenty.Select("do_id = " & idDoUsuwu)(0).Delete() : Next
                        GenFZGT_Sfera = False
                        Exit Function
                    End Try
                    im = im + 1
                End If
            Next ' faktury_poz

            Try
                ' Turning recalculation back on and calling Przelicz builds the per-rate VAT table
                ' from the items.
                GtDok.AutoPrzeliczanie = True
                GtDok.Przelicz()

                ' *** Dodanie pozycji VAT wg podanych w ECOD GT wartości ***
                Dim nEGTVat As Decimal

                CzyRozneWartoscVAT = False
                ' The first pass only detects a mismatch. Any VAT row of this document whose
                ' gross, net or VAT differs from the computed entry with the same rate id sets the
                ' flag.
                For Each DR_sVAT As DataRow In DTsVat.Rows
                    If DR_sVAT("vt_doid") = ile_d Then
                        Dim SuVatID As Integer
                        SuVatID = PodajVATid(DR_sVAT("vt_stvat"))

                        For Each GtVat In GtDok.PozycjeVat
                            If CInt(GtVat.VatId) = SuVatID AndAlso (CDec(GtVat.WartoscBrutto) <> DR_sVAT("vt_Brutto") Or CDec(GtVat.WartoscNetto) <> DR_sVAT("vt_Netto") Or CDec(GtVat.WartoscVat) <> DR_sVAT("vt_VAT")) Then
                                CzyRozneWartoscVAT = True
                            End If
                        Next ' GtVat
                        nEGTVat += DR_sVAT("vt_Brutto")
                    End If

                Next ' sVAT
                ' *** (Koniec dodawania vat)***

                If CzyRozneWartoscVAT = True Then
                    ' Manual VAT mode keeps the overwritten totals from being recalculated. If the
                    ' computed VAT for a rate is 23.01 and the file says 23.00, the document keeps
                    ' 23.00.
                    GtDok.VatLiczonyAutomatycznie = False
                    For Each DR_sVAT As DataRow In DTsVat.Rows
                        If DR_sVAT("vt_doid") = ile_d Then
                            Dim SuVatID As Integer

                            SuVatID = PodajVATid(DR_sVAT("vt_stvat"))

                            For Each GtVat In GtDok.PozycjeVat
                                If CInt(GtVat.VatId) = SuVatID AndAlso (CDec(GtVat.WartoscBrutto) <> DR_sVAT("vt_Brutto") Or CDec(GtVat.WartoscNetto) <> DR_sVAT("vt_Netto") Or CDec(GtVat.WartoscVat) <> DR_sVAT("vt_VAT")) Then
                                    GtVat.WartoscNetto = DR_sVAT("vt_Netto")
                                    GtVat.WartoscVat = DR_sVAT("vt_VAT")
                                    GtVat.WartoscBrutto = DR_sVAT("vt_Brutto")
                                End If
                            Next ' GtVat
                            nEGTVat += DR_sVAT("vt_Brutto")
                        End If

                    Next ' sVAT
                End If

                ' *** Wstawianie rodzaju płatności ***

                If DR("do_FormaPl") = "42" Then ' Na Kredyt
                    ' The credit term is copied only when it is not earlier than the issue date.
                    If IsDBNull(DR("do_TerminPl")) = False AndAlso DR("do_TerminPl") >= GtDok.DataWystawienia Then
                        GtDok.PlatnoscKredytTermin = DR("do_TerminPl")
                    End If
                    GtDok.PlatnoscGotowkaKwota = 0
                    GtDok.PlatnoscKartaKwota = 0
                    GtDok.PlatnoscKredytKwota = 0
                    GtDok.PlatnoscPrzelewKwota = 0

                    ' The other payment amounts are zeroed first, so the whole gross value ends up
                    ' on credit.
                    GtDok.PlatnoscKredytKwota = GtDok.WartoscBrutto
                End If
                If DR("do_FormaPl") = "10" Then ' Gotówka
                    GtDok.PlatnoscGotowkaKwota = GtDok.WartoscBrutto
                    GtDok.PlatnoscKartaKwota = 0
                    GtDok.PlatnoscKredytKwota = 0
                    GtDok.PlatnoscPrzelewKwota = 0
                    GtDok.PlatnoscKredytKwota = 0
                End If

                ' do_id is added to ListaDokDoVremove only after the save succeeds, so unsaved
                ' documents stay in DTdokumenty.
                GtDok.Zapisz()
                If GtDok IsNot Nothing Then
                    GtDok.Zamknij()
                    Marshal.ReleaseComObject(GtDok)
                    GtDok = Nothing
                End If
                ListaDokDoVremove.Add(DR("do_id"))

            Catch ex As Exception
                ' A save failure is logged and flagged, and the loop continues with the next
                ' header.
                blad("Błąd zapisania dokumentu w Subiekt GT. Dokument " + DR("do_NrOryg"), ex)
                If fmL IsNot Nothing Then fmL.ab(DR("do_NrOryg") + ": Błąd zapisania dokumentu w Subiekt GT, " & ex.Message.ToString & NewLine(1))
                CzySaDokumentyNieprzeslane = True
            End Try

            ' Int truncates the percentage: after 1 of 3 documents the bar shows 33.
            PGbar.Value = Int((idok / DTdokumenty.Rows.Count) * 100)
            idok = idok + 1

            ' Restores the starting warehouse after every document, whether it was saved or not.
            If IdMag <> OSF.MagazynId() Then
                OSF.UstawMagazyn(IdMag)
            End If
        Next

        PGbar.Value = 100
        lb_GenEPP.Visible = False
        If CzySaDokumentyNieprzeslane = False AndAlso fmL IsNot Nothing Then
            fmL.ab("Przesłano poprawnie dokumenty zamówień do Subiekta" + NewLine(1))
        End If
        ' Cleanup runs only when konf3.VInt1 is greater than 0, and the message treats 1 as delete
        ' and any other value as archive. After an error the user is asked, with No as the
        ' default; with no error the cleanup runs without asking.
        If CzySaDokumentyNieprzeslane = True AndAlso konf3.VInt1 > 0 AndAlso _
            (MsgBox("Wystąpił błąd w przesyłaniu dokumentów do Subiekta GT. " & If(konf3.VInt1 = 1, "Skasować", "Zarchiwizować") & " pliki XML wczytane do ECOD GT ?", _
                    MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.Yes) _
            OrElse (CzySaDokumentyNieprzeslane = False AndAlso konf3.VInt1 > 0) Then
            Call SkasujArchiwizujPlikiXML()
        End If
        ' Removes the rows of saved documents, so only the unsent ones stay in DTdokumenty.
        For Each idDoUsuwu As Integer In ListaDokDoVremove
            For Each da As DataRow In DTdokumenty.Rows
                If da("do_id") = idDoUsuwu Then
                    da.Delete()
                    Exit For
                End If
            Next
        Next
        tipshow(bt_generuj, "Zakończone.....")
        LSkasujPlikiXML.Clear()
        PGbar.Visible = False
        ' True when no document failed to save.
        Return Not CzySaDokumentyNieprzeslane
    End Function

    ''' <summary>
    ''' A rate of -1 stands for exempt and is looked up as a zero rate with symbol 'zw'. Otherwise
    ''' the decimal comma is replaced by a dot so the SQL literal parses: 23,00 becomes 23.00. Only
    ''' visible rates match, and -1 is returned when nothing is found or the query fails.
    ''' </summary>
    Function PodajVATid(StawkaVAT As Decimal) As Integer
        Dim wyn_s As String
        Dim vID As Integer = -1
        If StawkaVAT = -1 Then
            wyn_s = "SELECT vat_id FROM dbo.sl_StawkaVAT WHERE vat_Stawka=0 And vat_symbol='zw' " & _
                                       "AND vat_CzyWidoczna=1"
        Else ' Normalna sprawa
            wyn_s = "SELECT vat_id FROM dbo.sl_StawkaVAT WHERE vat_Stawka=" & _
                    StawkaVAT.ToString.Replace(",", ".") & " AND vat_CzyWidoczna=1"
        End If

        If Not SQL_Select_Value(Myconn.SqlConn, True, vID, wyn_s, "vat_id", "Błąd sprawdzania stawki VAT") Then vID = -1
        Return vID
    End Function

#End Region

#Region "Konwersje funkcje na stringach"

    ''' <summary>
    ''' Trims the text and doubles each double quote, so a"b becomes a""b.
    ''' </summary>
    Public Function nzconv(ByVal nw As String) As String
        Return nw.Trim().Replace("""", """""")
    End Function

    ''' <summary>
    ''' Trims the text and doubles each single quote for SQL literals, so x'y becomes x''y.
    ''' </summary>
    Public Function sqlconv(ByVal nw As String) As String
        Return nw.Trim().Replace("'", "''")
    End Function
    'Konwersja daty z ampm na format w którym mogą być występować inne daty np. z Soneta 5.0
    Private Function DateConv(p_in As Date) As String
        Return p_in.Year.ToString("0000").Trim & "-" & _
        p_in.Month.ToString("00").Trim & "-" & _
        p_in.Day.ToString("00").Trim
    End Function

    ''' <summary>
    ''' The same date parts with no separators, in yyyyMMdd order.
    ''' </summary>
    Private Function DateConvEdiF(p_in As Date) As String
        Return (p_in.ToString("yyyyMMdd"))
    End Function

    ''' <summary>
    ''' Formats with the given pattern and then turns every comma into a dot, so a decimal comma
    ''' from the culture becomes a dot.
    ''' </summary>
    Private Function NFormat(ByVal licz As Object, ByVal ass As String) As String
        Return Format(licz, ass).Replace(",", ".")
    End Function

#End Region

#Region "Funkcje MenuStrip"

    'MenuStrip stat ------------------------------------------------------------------------------------------
    Private Sub mnu_oprg_Click(sender As Object, e As EventArgs) Handles mnu_oprg.Click
        ' The about form is shown through init and disposed once init returns.
        Dim newfm As fm_about
        newfm = New fm_about
        newfm.SplashScreen = False
        newfm.init(False, True)

        newfm.Dispose()
    End Sub

    ''' <summary>
    ''' Closes through OSF when it exists, otherwise closes the SQL connection directly. End then
    ''' terminates the process.
    ''' </summary>
    Private Sub mnu_exit_Click(sender As Object, e As EventArgs) Handles mnu_exit.Click
        If OSF IsNot Nothing Then
            OSF.ZamknijSfera(True)
        Else ' Jest to pomost, na obecny czas, aby móc zamknac program bez podłączenia do Subiekta GT.
            ZamknijSQL(Myconn.SqlConn)
        End If

        Application.DoEvents()
        End
    End Sub

    ''' <summary>
    ''' Reopens the configuration form until load_initial_data(0) succeeds. If loading fails after
    ''' the user cancelled on the second or a later pass, the program ends; a failure on the first
    ''' pass just reopens the form.
    ''' </summary>
    Private Sub mnu_konfiguracja_Click(sender As Object, e As EventArgs) Handles mnu_konfiguracja.Click
        Dim zmienna As Boolean
        Dim wyn As Boolean
        zmienna = True
        Dim zlicz As Integer = 1
        While zmienna = True
            Dim newfm As fm_konfiguracja = New fm_konfiguracja
            newfm.ShowDialog(Me)
            wyn = newfm.AnulowanyZapis
            newfm.Close()
            newfm.Dispose()
            Dim test_l As Boolean = load_initial_data(0)
            If test_l = True Then
                zmienna = False
            ElseIf test_l = False Then  ' jeżeli wyłącza
                If wyn = True AndAlso zlicz > 1 Then
                    End
                End If
            End If
            zlicz = zlicz + 1
        End While
        ' Runs only after configuration has loaded successfully.
        SprawdzCzyILNOK()
    End Sub

#End Region

    ''' <summary>
    ''' Select with an empty filter returns every row in the given sort order. Each row is imported
    ''' in that order into a new table, and the source table is left unchanged.
    ''' </summary>
    Public Function SortTable(ByVal dt As DataTable, ByVal sort As String) As DataTable
        Dim dr() As DataRow = dt.Select("", sort)
        Dim row As DataRow
        Dim dts As New DataTable
        For Each row In dr
            dts.ImportRow(row)
        Next row
        Return dts
    End Function
End Class
