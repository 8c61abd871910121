' Exports one sales document as a semicolon-separated text file in the KC-Firma layout, one line
' per document position. The function reads the document identifier and both contractors, rejects
' corrections, builds every line in memory, then writes them to a file named after the issue date
' and full number, optionally in a per-contractor subfolder. Contractor and goods COM objects are
' closed and released as soon as they are no longer needed. After a successful write it sets the
' export flag and, for type 2 documents, adds a log entry with packed ILN data.
Imports fenrerex.Wspolne_RALSAZA
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the file was written; a failure in the final logging step is reported
    ''' but does not change the result.
    ''' </summary>
    Private Function fs_xml_KCfirma(oDoc As InsERT.SuDokument, doc_ZamNr As String, doc_ZamDt As DateTime, doc_ZamDokId As Integer, ByRef doc_Duplikat As Boolean, ByRef doc_Duplikat_dt As DateTime, doc_KorygowanyNr As String, doc_KorygowanyDt As DateTime, DocInf As DataGridViewRow, DocInfZK As cDokumentDaneKhZK) As Boolean
        Dim poz As Integer = 1 : Dim il As Decimal 'il = ilość
        Dim symb_firmy As String
        Dim firmakontrahent, odbiorcakontrahent As InsERT.Kontrahent
        Dim tw_pozycja As InsERT.SuPozycja
        Dim tw As InsERT.Towar = Nothing
        Dim moja_nazwa_tw, PKWiU As String
        Dim kod_do_pliku As String
        Dim nagl_NumerPelny As String
        Dim write_ok As Boolean = True
        Dim ind_typ_doc As Integer
        Dim NazwaPliku As String
        Dim strumienp As IO.StreamWriter
        Dim ListaWierszy As List(Of String) = New List(Of String)
        Dim zawartosc_linii As String
        Dim WplJestKli As Boolean

        Dim export_xml_FSX As String = export_xml_FS
        Dim ws As New DataTable

        'KC-Firma
        Try
            ' The identifier is read first because both the export flag and the log entry need it,
            ' and nothing has been loaded yet if this fails.
            ind_typ_doc = oDoc.Identyfikator
        Catch ex As Exception
            blad("Błąd odczytania typu dokumentu", Nothing, Nothing, Nothing)
            Return False
        End Try

        Try
            ' Both contractors are needed only for the symbol and the two NIPs, so they are
            ' released right after the header number is built.
            firmakontrahent = OSF.KhManager.WczytajKontrahenta(oDoc.KontrahentId)
            odbiorcakontrahent = OSF.KhManager.WczytajKontrahenta(oDoc.OdbiorcaId)
            symb_firmy = firmakontrahent.Symbol
        Catch ex As Exception
            blad("Błąd wczytania kontrahenta", ex, Nothing, Nothing)
            Return False
        End Try

        WplJestKli = False

        ' Corrections (type 6) are rejected before any position is processed.
        If oDoc.Typ = 6 Then
            blad("Korekta nie jest obsługiwana w tym formacie", Nothing, Nothing, Nothing)
            Return False
        End If
        ' Once Demo is set, the position loop stops after the first line.
        If oDoc.DataWystawienia > DemoData Then Demo = True : lb_werDemo.Visible = True

        ' WplJestKli only changes how PKWiU codes are formatted further down.
        If NIPZawarty(konf.VStrL8, odbiorcakontrahent.NIP.ToString(), firmakontrahent.NIP.ToString()) = True Then
            WplJestKli = True
        End If

        nagl_NumerPelny = NumerPelnyObciety(oDoc.NumerPelny, odbiorcakontrahent.NIP.ToString(), firmakontrahent.NIP.ToString())

        Try
            ' Errors while closing or releasing the contractors are ignored so the export can
            ' continue.
            firmakontrahent.Zamknij() : odbiorcakontrahent.Zamknij()
            Marshal.ReleaseComObject(firmakontrahent) : Marshal.ReleaseComObject(odbiorcakontrahent)
        Catch ex As Exception
        End Try

        Try

            For Each tw_pozycja In oDoc.Pozycje
                kod_do_pliku = ""
                moja_nazwa_tw = ""

                ' poz starts at 1, so in demo mode only the first position is written.
                If Demo = True And poz > 1 Then Exit For

                ' The previous position's goods object is released before the next is loaded, so
                ' at most one is held at a time.
                If tw IsNot Nothing Then tw.Zamknij() : Marshal.ReleaseComObject(tw) : tw = Nothing
                ' Positions without goods (one-time services or a DBNull goods id) take the
                ' service name and leave the code field empty.
                If (tw_pozycja.UslugaJednorazowa = False) AndAlso (IsDBNull(tw_pozycja.TowarId) = False) Then
                    tw = OSF.TwManager.WczytajTowar(tw_pozycja.TowarId)
                    ' The basic barcode is cut to 13 characters.
                    kod_do_pliku = Microsoft.VisualBasic.Left(tw.KodyKreskowe.Podstawowy.ToString().Trim(), 13)

                    If CzyTowarJednorazowy(tw_pozycja.TowarId) Then
                        moja_nazwa_tw = Microsoft.VisualBasic.Left(tw_pozycja.Opis.trim(), 100)
                    Else
                        moja_nazwa_tw = Microsoft.VisualBasic.Left(tw.Nazwa.ToString().Trim(), 100)
                    End If

                Else
                    moja_nazwa_tw = Microsoft.VisualBasic.Left(tw_pozycja.UslJednNazwa.ToString().Trim(), 100)

                End If
                ' Field order is code; quantity; net price after discount; name; VAT rate; PKWiU;
                ' unit; document number.
                zawartosc_linii = kod_do_pliku & ";"

                ' The quantity is rounded to 3 decimals and any dot becomes a comma, e.g. 12.34567
                ' gives "12,346".
                il = Math.Round(tw_pozycja.IloscJm, 3)
                zawartosc_linii = zawartosc_linii & il.ToString.Replace(".", ",") & ";"

                il = tw_pozycja.CenaNettoPoRabacie
                ' The price always has two decimals, e.g. 9.5 gives "9,50".
                zawartosc_linii = zawartosc_linii & il.ToString("0.00").Replace(".", ",") & ";"
                ' Semicolons inside the name become spaces so they cannot split the field.
                zawartosc_linii = zawartosc_linii & Microsoft.VisualBasic.Left(moja_nazwa_tw.Trim().Replace(";", " "), 100) & ";"

                il = tw_pozycja.VatProcent
                zawartosc_linii = zawartosc_linii & il.ToString.Replace(".", ",") & ";"

                PKWiU = ""
                If tw_pozycja.UslugaJednorazowa = True Then
                    If String.IsNullOrEmpty(tw_pozycja.UslJednPKWiU) = False Then
                        PKWiU = If(WplJestKli = True, tw_pozycja.UslJednPKWiU.ToString().Replace(".", "-").Replace(" ", "-"), tw_pozycja.UslJednPKWiU)
                    End If
                Else
                    ' For the matching contractor, dots and spaces turn into hyphens, e.g. "12.34
                    ' 5" gives "12-34-5"; otherwise the code is only trimmed.
                    If String.IsNullOrEmpty(PodajPWKiUCnWaga(tw_pozycja.TowarId).KodPKWiUCN) = False Then
                        PKWiU = If(WplJestKli = True, PodajPWKiUCnWaga(tw_pozycja.TowarId).KodPKWiUCN.Replace(".", "-").Replace(" ", "-"), PodajPWKiUCnWaga(tw_pozycja.TowarId).KodPKWiUCN.Trim())
                    End If
                End If
                zawartosc_linii = zawartosc_linii & Microsoft.VisualBasic.Left(PKWiU.Trim().Replace(";", " "), 30) & ";"

                ' A DBNull unit leaves the field empty, but its separator is still written.
                If IsDBNull(tw_pozycja.Jm) = False Then
                    zawartosc_linii = zawartosc_linii & tw_pozycja.Jm.ToString().Trim()
                End If
                zawartosc_linii = zawartosc_linii & ";" & nagl_NumerPelny

                ListaWierszy.Add(zawartosc_linii)

                poz = poz + 1
            Next
            ' Releases the goods object left over from the last position.
            If tw IsNot Nothing Then
                tw.Zamknij() : Marshal.ReleaseComObject(tw)
            End If

        Catch ex As Exception
            blad("Błąd tworzenia zawartości pozycji KC-Firma", ex, Nothing, Nothing)
            Return False
        End Try

        Try
            ' A subfolder named after the contractor symbol is used only when VBool7 is set and
            ' the symbol is not empty.
            If (konf.VBool7 = True) And (String.IsNullOrEmpty(symb_firmy) = False) Then
                export_xml_FSX = Path.Combine(export_xml_FS, symb_firmy)
                If Directory.Exists(export_xml_FSX) = False Then
                    Directory.CreateDirectory(export_xml_FSX)
                End If
            End If
        Catch ex As Exception
            ' On failure the main export folder is used instead.
            blad("~Błąd tworzenia podkatalogu dla firmy o symbolu: " + symb_firmy + Wspolne_RALSAZA.NewLine(1) + "Zapis zostanie dokonany w katalogu głównym", ex, Nothing, Nothing)
            export_xml_FSX = export_xml_FS
        End Try

        Try
            ' Characters that are not allowed in file names, plus spaces, become underscores, e.g.
            ' number "12/A" gives "12_A".
            NazwaPliku = Path.Combine(export_xml_FSX, "FS " + DateConv(oDoc.DataWystawienia) + "_" + oDoc.NumerPelny.ToString().Replace("\", "_").Replace("/", "_").Replace("?", "_").Replace(" ", "_").Replace(":", "_"))

            ' Existing files are never overwritten; "_nowy" is appended until the name is free.
            Do While System.IO.File.Exists(NazwaPliku + ".txt") = True
                NazwaPliku = NazwaPliku + "_nowy"
            Loop

            ' The file is written in the IBM852 code page.
            strumienp = New System.IO.StreamWriter(NazwaPliku + ".txt", False, System.Text.Encoding.GetEncoding("ibm852"))
            For Each WylNapis As String In ListaWierszy
                strumienp.WriteLine(WylNapis)
            Next
            strumienp.Flush()
            strumienp.Close()
            strumienp.Dispose()
            ' The export flag is inside the same Try block, so it is set only after the file was
            ' closed without error.
            UstawFlageKategorieEksport(Myconn.SqlConn, ind_typ_doc, -1, 1, DateTime.MinValue, Nothing)
        Catch ex As Exception
            blad("Błąd zapisu pliku KC-Firma", ex, Nothing, Nothing)
            write_ok = False
        End Try

        Try
            ' Logging runs only after a successful write.
            If write_ok = True Then
                If oDoc IsNot Nothing Then
                    If IsDBNull(oDoc.Identyfikator) = False Then
                        If oDoc.Identyfikator IsNot Nothing Then
                            If oDoc.Typ = 2 OrElse oDoc.Typ = 6 Then
                                Dim spakowane_ILN As String
                                Dim Identyfikator_KC_lng As Integer
                                Identyfikator_KC_lng = oDoc.Identyfikator
                                ' The buyer, headquarters, delivery point and invoicee ILNs and
                                ' the invoicee NIP are packed into one string for the log.
                                spakowane_ILN = SpakujILN(DocInfZK.ILNBuyer, DocInfZK.ILNBuyerHQ, DocInfZK.ILNDeliveryPoint, DocInfZK.ILNInvoicee, DocInfZK.ILNInvoiceeNIP)
                                LogZKFS.DodajZapisLog(oDoc.Typ + 100, Identyfikator_KC_lng, 0, 0, spakowane_ILN, DocInfZK.IdZamLog, -1, -1, doc_ZamNr, "", "", New DateTime(1950, 1, 1), Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            blad("Błąd zapisu dokumentu/pozycji faktury do późniejszego wykorzystania", ex, Nothing, Nothing)
        End Try

        Return write_ok

    End Function


End Class
