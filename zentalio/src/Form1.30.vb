' Turns the correction documents loaded into DTdokumenty, with their items in DTpozycje and VAT
' summaries in DTsVat, into KFZ documents created through the Sfera object OSF. For each header
' row it may switch the warehouse, then creates the document, fills in the header, adds the items,
' lines the VAT totals up with the XML values, sets the payment, and does a trial save before the
' real save. The warehouse that was active at the start is restored after every document. The ids
' of saved documents are collected and their rows deleted from DTdokumenty only at the end, or on
' the early-abort paths. The result is False if any document failed to save or a fatal header or
' item error occurred.
Option Strict Off
Imports System.Data.SqlClient
Imports InsERT
Imports System.Runtime.InteropServices
Imports JR.Utils.GUI
Imports System.IO.Compression
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports fenrerex.Wspolne_RALSAZA.clsFV

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns True only when no document hit a save error. When fmL is given, the warehouse
    ''' question is skipped and results are written to that log.
    ''' </summary>
    Private Function GenKFZGT_Sfera(ByVal fmL As LogResult) As Boolean
        Dim rowD As DataRow
        Dim rowPOZ As DataRow

        Dim Akid As Integer
        Dim xsSuDokument As SuDokument = Nothing
        Dim xsSDKPozycji As SuPozycjaKorekty
        Dim xsSuVat As SuVat
        Dim iCount As Integer = 1
        Dim ilerazy As Integer
        Dim idkorprzyczyna As Integer
        Dim VatId As Integer
        Dim nrKorekty As String
        Dim nrDokKorygowanego As String
        Dim oldMagId As Integer
        Dim cenaKh As Integer
        Dim jm As String
        Dim Difvat As Boolean = False
        Dim wsVat As Decimal
        Dim nazwafirmy As String
        Dim iNrakceptakcji As Integer = konf.VInt10
        Dim bError As Boolean = False
        ' Holds the do_id of every document saved in this run. Rows cannot be deleted while
        ' DTdokumenty.Rows is being enumerated, so deletion waits until the loop ends or an abort
        ' path runs.
        Dim lbledVoid As New List(Of Integer)

        PGbar.Value = 0
        PGbar.Visible = True
        Me.Refresh()
        Application.DoEvents()

        ' The warehouse active at the start is kept so it can be put back after each document and
        ' on every abort path.
        oldMagId = OSF.MagazynId
        cenaKh = -1
        If Demo = True Then
            blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & vbNewLine & "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)
        End If

        ' VMoney5 chooses where the correction reason comes from: above 0 it is a fixed reason id,
        ' and -1 means it is taken from each item's ob_CReason. Zero or anything below -1 means no
        ' reason, which cannot work when the reason is mandatory, so nothing is processed.
        If bPodmiotKFZWymagaPrzyczyny Then
            If konf2.VMoney5 = 0 OrElse konf2.VMoney5 < -1 Then
                Dim st As String = "W Subiekcie jest ustawiona opcja wymogu podania przyczyny korekty, a jednocześnie w parametrach ECOD GT ustawino brak podawania przyczyny korekty." & NewLine(1) & NewLine(1) & _
                                    "W takim wypadku nie możliwe jest przesłanie korekt do Subiekta"

                blad(st, Nothing, Nothing, Nothing)
                Return False
            End If
        End If


        For Each rowD In DTdokumenty.Rows
            'wybranie odpowiedniego magazynu
            Dim Intsubmitmag As Integer
            ' Demo is shared form state, so once one document's issue date passes DemoData, the
            ' limits apply to this document and to every later one in the run.
            If rowD.Item("do_DataWyst") > Form1.DemoData Then
                Form1.Demo = True
                lb_werDemo.Visible = True

            End If
            Intsubmitmag = -1
            ' iCount starts at 1 and grows after each document, so in demo mode the loop stops
            ' before a third document (iCount = 3).
            If CBool(Form1.Demo And iCount > 2) = True Then
                Exit For
            End If
            If IsDBNull(rowD.Item("do_NrOryg")) = False AndAlso String.IsNullOrEmpty(CStr(rowD.Item("do_NrOryg"))) = False Then
                nrKorekty = CStr(rowD.Item("do_NrOryg"))
            Else
                nrKorekty = "Brak NR korekty"

            End If
            If IsDBNull(rowD.Item("do_fiNazwa")) = False Then
                nazwafirmy = CStr(rowD.Item("do_fiNazwa"))
            Else
                nazwafirmy = ""

            End If
            ' A negative konf3.VInt4 turns off the per-document warehouse, and Intsubmitmag then
            ' stays -1.
            If konf3.VInt4 >= 0 AndAlso IsDBNull(rowD.Item("do_MagId")) = False Then
                Intsubmitmag = CInt(rowD.Item("do_MagId"))
            End If
            ' The check is against oldMagId, not the current warehouse, which is valid because the
            ' original warehouse is restored at the end of every iteration.
            If Intsubmitmag > 0 AndAlso Intsubmitmag <> oldMagId Then
                Dim NewCMagasynow As New cDaneMagazynu(Intsubmitmag)
                Dim OldCMagasynow As New cDaneMagazynu(oldMagId)
                If NewCMagasynow IsNot Nothing AndAlso OldCMagasynow IsNot Nothing Then
                    ' With a log object the switch happens without asking. Otherwise the user is
                    ' asked, and Yes is the default button.
                    If fmL IsNot Nothing OrElse Forms.FlexibleMessageBox.Show("<c><b>UWAGA !!!!</b><cr>Wczytywany dokument KFZ: " & nrKorekty & " z firmy: " & nazwafirmy & "<cr>Powinien trafić wg miejsca dostawy na magazyn: " & NewCMagasynow.MagSymbol & " - " & NewCMagasynow.MagNazwa & "<cr>a jest wybrany magazyn: " & OldCMagasynow.MagSymbol & " - " & OldCMagasynow.MagNazwa & "<cr><cr><cr>" & _
                                                                      "Czy wczytać dokument na magazyn z miejsca dostawy ?", "Pytanie o magazyn do wczytania KFZ", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                        OSF.UstawMagazyn(Intsubmitmag)
                    End If
                End If
            End If
            Try
                Akid = CInt(rowD.Item("do_fiid"))
                ' kh_Cena falls back to -1 when it is NULL or when the query fails.
                If Akid > 0 AndAlso OSF.KhManager.Istnieje(Akid) Then
                    If sql_Select_Value(Myconn.SqlConn, True, cenaKh, "SELECT ISNULL (kh_Cena,-1) as kh_Cena FROM dbo.kh__kontrahent WHERE kh_id=" & Akid.ToString, "kh_Cena", "Bład sprawdzania poziomu ceny kontrahenta", Nothing, 1500) = False Then
                        cenaKh = -1
                    End If
                Else
                    blad("Zniknął kontrahent sprzedający dla tej korekty !!!", Nothing, Nothing, Nothing)
                    If oldMagId <> OSF.MagazynId Then OSF.UstawMagazyn(oldMagId)
                    ' Documents already saved in this run stay saved, but their rows are removed
                    ' from the list before returning.
                    For Each VBled As Integer In lbledVoid : DTdokumenty.Select("do_id = " & VBled)(0).Delete() : Next
                    Return False
                End If

                ' AutoPrzeliczanie is switched off until all items are in, and it is switched back
                ' on at the recalculation step after the item loop.
                xsSuDokument = OSF.DokManager.DodajKFZn
                xsSuDokument.KontrahentId = rowD.Item("do_fiid")
                Try
                    ' Contractor parameters are loaded only when OSF reports a positive number of
                    ' subscription days. Any failure here is ignored and the header keeps its
                    ' defaults.
                    If OSF.AbonamentLiczbaDni > 0 Then
                        xsSuDokument.PobierzParametryKontrahenta()
                    End If
                Catch ex As Exception
                End Try
                ' When the XML gives no currency, WalutaSymbol keeps whatever the document already
                ' had, which is what the PLN test below then checks.
                If IsDBNull(rowD.Item("do_waluta")) = False AndAlso String.IsNullOrEmpty(CStr(rowD.Item("do_waluta"))) = False Then
                    xsSuDokument.WalutaSymbol = rowD.Item("do_waluta")

                End If
                xsSuDokument.DataWystawienia = rowD.Item("do_DataWyst")
                xsSuDokument.DataOtrzymania = (rowD.Item("do_DataWyst"))
                xsSuDokument.DataZakonczeniaDostawy = (rowD.Item("do_DataDostawy"))

                ' Number fields are cut to 30 characters and remarks to 500 so the assignments fit
                ' the document fields.
                xsSuDokument.NumerOryginalny = Strings.Left(nrKorekty, 30)
                xsSuDokument.AutoPrzeliczanie = False 'aby nie przeliczało się podczas wstawiania pozycji'
                xsSuDokument.DoDokumentuDataWystawienia = rowD.Item("do_DataWystKoryg")
                If IsDBNull(rowD.Item("do_NrKoryg")) = False AndAlso String.IsNullOrEmpty(CStr(rowD.Item("do_NrKoryg"))) = False Then
                    nrDokKorygowanego = CStr(rowD.Item("do_NrKoryg"))
                Else
                    nrDokKorygowanego = "Brak NR FS"

                End If
                xsSuDokument.DoDokumentuNumerPelny = Strings.Left(nrDokKorygowanego, 30)
                xsSuDokument.Uwagi = Strings.Left(CStr(rowD.Item("do_Uwagi")), 500)
                If xsSuDokument.WalutaSymbol <> "PLN" Then
                    Try
                        ' A failure to fetch the rate is reported but does not stop the document,
                        ' which is then saved with whatever rate it holds.
                        xsSuDokument.PobierzKursWalutyWgParametrow()
                        xsSuDokument.KursCenyDataKursu = xsSuDokument.WalutaDataKursu
                    Catch ex As Exception
                        blad("Nie udało się pobrać kursu waluty dla korekty: " & nrKorekty, Nothing, Nothing, Nothing)
                    End Try
                    Try
                        ' The price-level rate is fetched only when the document's price level is
                        ' a currency one. Errors here are silently ignored.
                        If xsSuDokument.PoziomCenyId > 0 AndAlso CzyPoziomCenWalutowy(CInt(xsSuDokument.PoziomCenyId)) Then
                            xsSuDokument.PobierzKursCenyWgParametrow()
                        End If


                    Catch ex As Exception
                    End Try

                End If
                ' ilerazy keeps this header's do_id. Items (ob_doid) and VAT rows (vt_doid) are
                ' matched to the header by it.
                ilerazy = CInt(rowD.Item("do_id"))

            Catch ex As Exception
                ' Any header error ends the whole run with False, after the open document is
                ' closed, the warehouse restored and the documents saved so far leave the list.
                blad("Błąd przenoszenia danych nagłówka do Subiekt GT. Dokument " + rowD.Item("do_NrOryg"), ex, Nothing, Nothing)
                If xsSuDokument IsNot Nothing Then xsSuDokument.Zamknij() : Marshal.ReleaseComObject(xsSuDokument)
                If oldMagId <> OSF.MagazynId Then OSF.UstawMagazyn(oldMagId)
                For Each VBled As Integer In lbledVoid : DTdokumenty.Select("do_id = " & VBled)(0).Delete() : Next
                Return False
            End Try
            Try
                ' Split payment is set only when GTWersja is at least 5900 and do_mpp is true. A
                ' missing or NULL column makes CBool throw, which is swallowed, so the flag is
                ' then simply not set.
                If Myconn.GTWersja >= 5900 Then
                    If CBool(rowD.Item("do_mpp")) = True Then
                        xsSuDokument.PodzielonaPlatnosc = True

                    End If
                End If
            Catch ex As Exception
            End Try

            Dim x3 As Integer = 1
            For Each rowPOZ In DTpozycje.Rows
                ' x3 counts only the items that belong to this document, so demo mode keeps the
                ' first one.
                If Demo = True And x3 > 1 Then Exit For
                If rowPOZ.Item("ob_doid") = ilerazy Then
                    Try
                        ' A one-off product has no catalogue name of its own, so the XML name goes
                        ' into the item description. Modes 2–4 below skip such products so that
                        ' this text is not overwritten.
                        xsSDKPozycji = DodajTowarDokBEZPowiazanyKor(xsSuDokument, CInt(rowPOZ.Item("ob_twid")))
                        If CzyTowarJednorazowy(CInt(rowPOZ.Item("ob_twid"))) = True Then
                            xsSDKPozycji.Opis = rowPOZ.Item("ob_twnazwa").ToString.Trim
                        End If
                        ' An empty unit from PodajJM leaves the unit the item got when it was
                        ' added.
                        jm = PodajJM(CInt(rowPOZ.Item("ob_twid")), CStr(rowPOZ.Item("ob_twjm")), iNrakceptakcji)
                        If jm.Length > 0 Then
                            xsSDKPozycji.Jm = jm

                        End If
                        ' Each correction item carries a before and an after value: the ob_P*
                        ' columns feed the pre-correction fields, and the plain columns feed the
                        ' PoKorekcie fields.
                        xsSDKPozycji.IloscJm = rowPOZ.Item("ob_Pil")
                        xsSDKPozycji.IloscJmPoKorekcie = rowPOZ.Item("ob_il")
                        xsSDKPozycji.RabatProcent = 0

                        xsSDKPozycji.CenaNettoPrzedRabatem = rowPOZ.Item("ob_PCNetto")
                        xsSDKPozycji.CenaNettoPrzedRabatemPoKorekcie = rowPOZ.Item("ob_CNetto")
                        xsSDKPozycji.RabatProcent = 0
                        ' PodajVATid maps a rate to an id: 0 or more is used directly, and -1
                        ' means exempt and sets the "zw" symbol, which Option Strict Off allows on
                        ' this property. Any other negative leaves the item's default VAT.
                        VatId = PodajVATid(CDec(rowPOZ.Item("ob_Pstvat")))
                        If VatId >= 0 Then
                            xsSDKPozycji.VatId = VatId


                        ElseIf VatId = -1 Then
                            xsSDKPozycji.VatId = "zw"

                        End If
                        VatId = PodajVATid(CDec(rowPOZ.Item("ob_stvat")))
                        If VatId >= 0 Then
                            xsSDKPozycji.VatIdPoKorekcie = VatId


                        ElseIf VatId = -1 Then
                            xsSDKPozycji.VatIdPoKorekcie = "zw"

                        End If

                        ' With VMoney5 = -1 the reason is looked up, or added, by text. If the
                        ' result is not positive and a reason is not required, the item is saved
                        ' with no reason.
                        If konf2.VMoney5 > 0 Then
                            xsSDKPozycji.PrzyczynaKorektyId = konf2.VMoney5
                        ElseIf konf2.VMoney5 = -1 Then
                            'jeśli istnieje przyczyna korekty w subiekcie - sprawdzenie czy jest wybierana czy też dodanie jej 
                            If IsDBNull(rowPOZ.Item("ob_CReason")) = False Then
                                idkorprzyczyna = PodajPrzyczyneKorekty(rowPOZ.Item("ob_CReason").ToString.Trim)
                            Else
                                idkorprzyczyna = -1
                            End If
                            If idkorprzyczyna > 0 Then
                                xsSDKPozycji.PrzyczynaKorektyId = idkorprzyczyna
                            Else
                                ' When a reason is required and none was found or added, the
                                ' document is closed and released. The whole run then ends with
                                ' False, and documents saved earlier stay saved and leave the list.
                                If bPodmiotKFZWymagaPrzyczyny Then
                                    blad("Nie udało się wyszukać/dodać przyczyny korekty. Zapisanie dokumentu nie będzie możliwe", Nothing, Nothing, Nothing)
                                    xsSuDokument.Zamknij()
                                    Marshal.ReleaseComObject(xsSuDokument)
                                    If oldMagId <> OSF.MagazynId Then OSF.UstawMagazyn(oldMagId)
                                    For Each VBled As Integer In lbledVoid : DTdokumenty.Select("do_id = " & VBled)(0).Delete() : Next
                                    Return False
                                End If
                            End If
                        End If
                        ' konf2.VMoney2 picks where a non-blank serial number goes (values 1 to
                        ' 4). Any other value ignores it. A failure in any mode is reported, and
                        ' the item is kept.
                        If IsDBNull(rowPOZ.Item("ob_serial")) = False AndAlso String.IsNullOrEmpty(rowPOZ.Item("ob_serial").ToString.Trim) = False Then
                            Select Case Form1.konf2.VMoney2

                                Case 1 ' "Kod dostawy - NUMERY SERYJNE"
                                    Try
                                        ' The delivery code takes at most 40 characters.
                                        xsSDKPozycji.KodDostawy = Strings.Left(CStr(rowPOZ.Item("ob_serial")), 40)

                                    Catch ex As Exception
                                        blad("Błąd dodawania kodu dostawy - numer seryjny", ex, Nothing, Nothing)

                                    End Try

                                Case 2 '"Opis  pozycji - NUMER SERYJNY"
                                    Try
                                        If CzyTowarJednorazowy(CInt(rowPOZ.Item("ob_twid"))) = False Then
                                            xsSDKPozycji.Opis = Strings.Left(CStr(rowPOZ.Item("ob_serial")), 254)

                                        End If
                                    Catch ex As Exception
                                        blad("Błąd aktualizacji opisu pozycji - numer seryjny", ex, Nothing, Nothing)

                                    End Try

                                Case 3 '    "Opis towaru - NUMERY SERYJNE"

                                    Try
                                        If CzyTowarJednorazowy(CInt(rowPOZ.Item("ob_twid"))) = False Then

                                            ' Modes 3 and 4 write the serial into the product card
                                            ' itself and save it. The change stays even if this
                                            ' correction later fails to save.
                                            Dim xlTW As Towar = OSF.TwManager.WczytajTowar(rowPOZ.Item("ob_twid"))
                                            xlTW.Opis = Strings.Left(CStr(rowPOZ.Item("ob_serial")), 254)
                                            xlTW.Zapisz()
                                            xlTW.Zamknij()
                                            Marshal.ReleaseComObject(xlTW)
                                        End If

                                    Catch ex As Exception
                                        blad("Błąd aktualizacji opisu towaru - numer seryjny", ex, Nothing, Nothing)

                                    End Try

                                Case 4 ' "Uwagi towaru - NUMERY SERYJNE"


                                    Try

                                        If CzyTowarJednorazowy(CInt(rowPOZ.Item("ob_twid"))) = False Then

                                            Dim xlTW As Towar = OSF.TwManager.WczytajTowar(rowPOZ.Item("ob_twid"))
                                            xlTW.Uwagi = Strings.Left(CStr(rowPOZ.Item("ob_serial")), 254)
                                            xlTW.Zapisz()
                                            xlTW.Zamknij()
                                            Marshal.ReleaseComObject(xlTW)

                                        End If

                                    Catch ex As Exception
                                        blad("Błąd aktualizacji uwag towaru - numer seryjny", ex, Nothing, Nothing)

                                    End Try


                            End Select
                        End If


                    Catch ex As Exception

                        ' Any item error ends the whole run with False, after the same cleanup as
                        ' a header error.
                        blad("Błąd przenoszenia danych pozycji do Subiekt GT. Dokument " + rowD.Item("do_NrOryg"), ex, Nothing, Nothing)
                        If xsSuDokument IsNot Nothing Then xsSuDokument.Zamknij() : Marshal.ReleaseComObject(xsSuDokument)
                        If oldMagId <> OSF.MagazynId Then OSF.UstawMagazyn(oldMagId)
                        For Each VBled As Integer In lbledVoid : DTdokumenty.Select("do_id = " & VBled)(0).Delete() : Next

                        Return False
                    End Try
                    ' Counted only after the item was filled without an exception, and only for
                    ' items that belong to this document.
                    x3 += 1
                End If
            Next
            Try
                ' Recalculation comes after all items are in, so the VAT rows compared below
                ' reflect the whole document.
                xsSuDokument.AutoPrzeliczanie = True
                xsSuDokument.Przelicz()
                wsVat = 0
                Difvat = False
                xsSuDokument.VatLiczonyAutomatycznie = False
                ' VAT rows belong to this document when vt_doid equals do_id. A rate is matched by
                ' the id PodajVATid returns, so XML rates with no Subiekt id are never compared.
                ' The rows come per rate as before, correction, after; the correction one is compared.
                For Each rvat As DataRow In DTsVat.Rows
                    If rvat.Item("vt_doid") = ilerazy Then
                        VatId = PodajVATid(CDec(rvat.Item("vt_stvat")))
                        ' For example, with Liczba = 6 (two rates), iv takes the values 2 and 5,
                        ' which are the middle row of each group of three.
                        For iv As Integer = 2 To xsSuDokument.PozycjeVat.Liczba Step 3 : xsSuVat = xsSuDokument.PozycjeVat.Item(iv)
                            If xsSuVat.VatId = VatId Then
                                If xsSuVat.WartoscBrutto <> rvat.Item("vt_CBrutto") OrElse xsSuVat.WartoscNetto <> rvat.Item("vt_CNetto") OrElse xsSuVat.WartoscVat <> rvat.Item("vt_CVAT") Then
                                    Difvat = True
                                End If
                            End If
                        Next
                        wsVat += rvat.Item("vt_CBrutto")

                    End If
                Next
                ' If any rate differed, a second pass overwrites net, VAT and gross on the
                ' differing rows with the XML values, and manual VAT stays on. With no difference,
                ' automatic VAT calculation is switched back on.
                If Difvat = True Then
                    wsVat = 0
                    xsSuDokument.VatLiczonyAutomatycznie = False
                    For Each rvat As DataRow In DTsVat.Rows
                        If rvat.Item("vt_doid") = ilerazy Then
                            VatId = PodajVATid(CDec(rvat.Item("vt_stvat")))
                            For iv As Integer = 2 To xsSuDokument.PozycjeVat.Liczba Step 3 : xsSuVat = xsSuDokument.PozycjeVat.Item(iv)
                                If xsSuVat.VatId = VatId Then
                                    If xsSuVat.WartoscBrutto <> rvat.Item("vt_CBrutto") OrElse xsSuVat.WartoscNetto <> rvat.Item("vt_CNetto") OrElse xsSuVat.WartoscVat <> rvat.Item("vt_CVAT") Then
                                        xsSuVat.WartoscNetto = rvat.Item("vt_CNetto")
                                        xsSuVat.WartoscVat = rvat.Item("vt_CVAT")
                                        xsSuVat.WartoscBrutto = rvat.Item("vt_CBrutto")
                                    End If
                                End If
                            Next
                            wsVat += rvat.Item("vt_CBrutto")

                        End If
                    Next

                Else
                    xsSuDokument.VatLiczonyAutomatycznie = True
                End If
                ' For a form of "42", any earlier amounts are cleared and the whole gross goes to
                ' credit. The due date is copied only when it is present and not before the issue
                ' date. For "10", the gross goes to cash. Any other code leaves the payment split
                ' the recalculation produced.
                If rowD.Item("do_FormaPl") = "42" Then 'kredyt
                    If IsDBNull(rowD.Item("do_TerminPl")) = False AndAlso rowD.Item("do_TerminPl") >= xsSuDokument.DataWystawienia Then
                        xsSuDokument.PlatnoscKredytTermin = (rowD.Item("do_TerminPl"))
                    End If
                    xsSuDokument.PlatnoscGotowkaKwota = 0
                    xsSuDokument.PlatnoscKartaKwota = 0
                    xsSuDokument.PlatnoscKredytKwota = 0
                    xsSuDokument.PlatnoscPrzelewKwota = 0
                    xsSuDokument.PlatnoscKredytKwota = xsSuDokument.WartoscBrutto

                End If
                If rowD.Item("do_FormaPl") = "10" Then 'gotowka

                    xsSuDokument.PlatnoscGotowkaKwota = xsSuDokument.WartoscBrutto
                    xsSuDokument.PlatnoscKartaKwota = 0
                    xsSuDokument.PlatnoscKredytKwota = 0
                    xsSuDokument.PlatnoscPrzelewKwota = 0
                    xsSuDokument.PlatnoscKredytKwota = 0

                End If

                Dim CzyWartoscijest As Integer = 0
                Try

                    ' The trial save runs with the stock effect executed and the reservation check
                    ' skipped, so that problems show up before anything is written.
                    xsSuDokument.StatusDokumentu = SubiektDokumentStatusEnum.gtaSubiektDokumentStatusWywolany
                    xsSuDokument.PozycjeBrakujace.PomijanieRezerwacji = KontrolaRezerwacjiTowaruEnum.gtaKontrolaRezerwacjiPomin

                    xsSuDokument.ZapiszSymulacja()

                Catch ex As Exception
                    ' This one error code is taken to be the missing-stock case reported below.
                    ' The document is then saved with status 3 or 0, chosen by konf2.VBool4, in
                    ' place of the executed status. Any other trial error blocks the save.
                    If ex.Message.Contains("0x80040F60") Then
                        CzyWartoscijest = 1
                        xsSuDokument.StatusDokumentu = CType(If(konf2.VBool4 = True, 3, 0), SubiektDokumentStatusEnum)
                    Else
                        blad("Bład próbnego zapisu dokumentu z wywołanym skutkiem magazynowym", ex, Nothing, Nothing)
                        CzyWartoscijest = 2
                    End If
                End Try


                ' CzyWartoscijest values: 0 means the trial passed, 1 means the fallback status is
                ' used, and 2 means no save. Only 0 and 1 reach Zapisz.
                If CzyWartoscijest = 1 Or CzyWartoscijest = 0 Then
                    xsSuDokument.Zapisz()
                End If

                ' The COM document is closed and released whether or not it was saved, so it is
                ' not carried over into the next header row.
                If Not xsSuDokument Is Nothing Then
                    xsSuDokument.Zamknij()
                    Marshal.ReleaseComObject(xsSuDokument)
                    xsSuDokument = Nothing
                End If

                If CzyWartoscijest = 1 Then
                    blad("Z powodu braku towarów na stanie, korekta: " & nrKorekty & " została zapisana z " & If(konf2.VBool4 = True, "odłożonym", "wycofanym") & " skutkiem magazynowym", Nothing, Nothing, Nothing)

                    If fmL IsNot Nothing Then
                        fmL.ab(nrKorekty & ": Z powodu braku towarów na stanie, korekta: " & nrKorekty & " została zapisana z " & If(konf2.VBool4 = True, "odłożonym", "wycofanym") & " skutkiem magazynowym" & NewLine(1))

                    End If

                End If

                ' Only saved documents (0 or 1) are queued for removal from the list. A blocked
                ' one stays in the list and marks the run as failed.
                If CzyWartoscijest = 2 Then bError = True Else lbledVoid.Add(CInt(rowD.Item("do_id")))

            Catch ex As Exception
                blad("Błąd zapisania dokumentu w Subiekt GT. Dokument " & nrKorekty, ex, Nothing, Nothing)

                If fmL IsNot Nothing Then
                    fmL.ab(nrKorekty & ": Błąd zapisania dokumentu w Subiekt GT, " & ex.Message.ToString & NewLine(1))

                End If
                ' An exception from Zapisz or from the VAT and payment steps marks the run as
                ' failed. The loop still goes on to the next document.
                bError = True

            End Try

            ' The original warehouse is put back before the next document, which the oldMagId
            ' comparison above depends on.
            If oldMagId <> OSF.MagazynId Then
                OSF.UstawMagazyn(oldMagId)

            End If

            ' For example, with 4 documents the bar shows 25, 50, 75 and 100 as iCount goes from 1
            ' to 4.
            PGbar.Value = Int((iCount / DTdokumenty.Rows.Count) * 100)
            iCount += 1

        Next
        PGbar.Value = 100
        lb_GenEPP.Visible = False

        If bError = False AndAlso fmL IsNot Nothing Then
            fmL.ab("Przesłano poprawnie dokumenty zamówień do Subiekta" & NewLine(1))

        End If
        ' konf3.VInt1 chooses the XML file action: 1 deletes and any higher value archives, going
        ' by the prompt. On failure the user is asked, with No as the default. On success it
        ' happens without asking. At 0 or below nothing is done.
        If bError = True AndAlso konf3.VInt1 > 0 Then
            If MsgBox("Wystąpił błąd w przesyłaniu dokumentów do Subiekta GT. " & If(konf3.VInt1 = 1, "Skasować", "Zarchiwizować") & " pliki XML wczytane do ECOD GT ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Pytanie") = MsgBoxResult.Yes Then
                SkasujArchiwizujPlikiXML()

            End If

        ElseIf bError = False AndAlso konf3.VInt1 > 0 Then
            SkasujArchiwizujPlikiXML()

        End If
        ' Saved documents leave DTdokumenty only now, after enumeration of its rows has finished.
        For Each VBled As Integer In lbledVoid
            For Each rowD In DTdokumenty.Rows
                If rowD.Item("do_id") = VBled Then
                    rowD.Delete()
                    ' Exit For stops enumerating right after Delete, because a row that was only
                    ' added is removed from the collection at once and the enumeration cannot
                    ' safely go on.
                    Exit For
                End If
            Next
        Next

        tipshow(bt_generuj, "Zakończone.....")
        ' The list of XML files to delete or archive is emptied whether or not the files were
        ' handled.
        LSkasujPlikiXML.Clear()
        PGbar.Visible = False
        Return Not bError
    End Function

End Class
