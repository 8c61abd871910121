' Imports customer orders from ZIP archives and EDIFACT files into the in-memory tables
' DTdokumenty and DTpozycje. DodajZK_ZIP streams each archive entry into a temporary file and
' hands it to DodajZK_XML or DodajZK_LoadEdifact according to its extension. DodajZK_LoadEdifact
' parses the file with cEdiFact and passes each document to DodajZK_EdiFact. DodajZK_EdiFact
' resolves the contractors and goods through the OSF managers, rejects duplicates, and adds one
' header row and its item rows. The shared list LSkasujPlikiXML collects paths for later deletion;
' each loader adds its input path, and DodajZK_ZIP swaps a temporary path for the archive path.
' Every contractor and goods object loaded is closed with Zamknij and released with
' Marshal.ReleaseComObject before returning.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub DodajZK_ZIP(plik As String)

        Dim tempFile As String
        Dim fos As IO.FileStream
        Dim nextEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
        Dim buffer(2048) As Byte
        Dim size As UInteger
        Dim s As ICSharpCode.SharpZipLib.Zip.ZipInputStream
        Dim fl As ICSharpCode.SharpZipLib.Zip.ZipFile

        Try
            ' Opening the archive as a ZipFile inside the Try makes an unreadable archive fail
            ' here with an error message; only the stream s is used after this.
            fl = New ICSharpCode.SharpZipLib.Zip.ZipFile(plik)
            s = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(System.IO.File.OpenRead(plik))
        Catch ex As Exception
            blad("Błąd otwarcia pliku ZIP", ex, Nothing, Nothing)
            Exit Sub
        End Try

        fl.Close()

        Try
            ' GetNextEntry positions the stream at the data of the first entry; Nothing means the
            ' archive has no entries, so the loop below is skipped and the stream is closed.
            nextEntry = s.GetNextEntry

        Catch ex As Exception
            blad("Błąd otwarcia pliku ZIP", ex, Nothing, Nothing)
            s.Close()
            Exit Sub
        End Try

        While Not (nextEntry Is Nothing)

            ' Seeding size with a non-zero value lets the inner Do While start; s.Read returns 0
            ' at the end of the current entry's data, not at the end of the archive.
            size = 1        ' Ustawiamy przykładową wartość
            Try
                tempFile = System.IO.Path.GetTempFileName
                fos = System.IO.File.Create(tempFile, 2048)
                Do While Not size = 0
                    size = s.Read(buffer, 0, 2048)
                    If Not size = 0 Then
                        fos.Write(buffer, 0, size)
                    End If
                Loop
                fos.Close()
            Catch ex As Exception
                blad("Błąd wypakowania pliku zip", ex, Nothing, Nothing)
                If fos IsNot Nothing Then fos.Close()
                Try
                    If tempFile IsNot Nothing Then System.IO.File.Delete(tempFile)
                Catch
                End Try
                ' A failed extraction stops processing of all remaining entries in the archive.
                Exit While
            End Try

            ' ToUpper makes the comparison case-insensitive, so "a.xml" and "A.XML" both go to
            ' DodajZK_XML; any other extension, or none, is treated as EDIFACT.
            If System.IO.Path.GetExtension(nextEntry.Name).ToUpper = ".XML" Then
                DodajZK_XML(tempFile, False)
            Else
                DodajZK_LoadEdifact(tempFile)
            End If
            ' The .zip, not the temporary file of its entry, is queued for deletion or archiving.
            If LSkasujPlikiXML.Remove(System.IO.Path.GetFullPath(tempFile)) AndAlso Not LSkasujPlikiXML.Contains(System.IO.Path.GetFullPath(plik)) Then LSkasujPlikiXML.Add(System.IO.Path.GetFullPath(plik))

            Try
                ' The temporary copy is removed whether or not loading succeeded, and a failed
                ' delete is ignored.
                System.IO.File.Delete(tempFile)      'usuwanie pliku tymczasowego  
            Catch ex As Exception

            End Try

            nextEntry = s.GetNextEntry

        End While
        s.Close()

    End Sub

    ''' <summary>
    ''' Parses the whole file with WczytajPlik. When parsing succeeds, the path is queued in
    ''' LSkasujPlikiXML even if no document in it was added. When parsing fails, the path is not
    ''' queued, so the Remove in DodajZK_ZIP returns False and the archive is not queued either.
    ''' </summary>
    Private Sub DodajZK_LoadEdifact(plik As String)

        Dim EdiFact As cEdiFact = New cEdiFact("")
        Dim dodano As Boolean = True

        If EdiFact.WczytajPlik(plik) Then

            ' Every document in the file is loaded, also after one returns False.
            For Each EdifDok As cEdiFact.cEdiDocument In EdiFact.EdiDocuments
                dodano = DodajZK_EdiFact(EdifDok) AndAlso dodano
            Next

            ' DodajZK_ZIP looks for this exact full path to decide whether to queue the archive in
            ' its place.
            LSkasujPlikiXML.Add(System.IO.Path.GetFullPath(plik))       'do listy które później będą skasowane
        Else
            blad("Błąd wczytania pliku w formacie EdiFact. Opis błedu: " & EdiFact.WynikBleduWczytania, Nothing, Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when a header row has been added to DTdokumenty. Each rejection returns
    ''' False after releasing any contractor objects already loaded. Items whose goods cannot be
    ''' resolved are skipped without failing the document.
    ''' </summary>
    Private Function DodajZK_EdiFact(EdifDok As cEdiFact.cEdiDocument) As Boolean

        Dim kh1 As InsERT.Kontrahent = Nothing             'obiekt kontrahenta
        Dim kh2 As InsERT.Kontrahent = Nothing             'obiekt kontrahenta
        Dim twr As InsERT.Towar = Nothing                 'obiekt towaru
        Dim i As Short

        ' Only documents with type 220 and message type "ORDERS" are accepted.
        If Not EdifDok.TypDokumentu = 220 OrElse StrComp(EdifDok.TypKomunikatu, "ORDERS") <> 0 Then
            blad("Błąd ładowania pliku EDIFact, dokument: " & EdifDok.NumerDokumentu & NewLine(1) & "Nie jest zamówieniem", Nothing, Nothing, Nothing)
            Return False
        End If

        'sprawdzenie informacji o kupcu
        If String.IsNullOrEmpty(EdifDok.KhDostawcaSU.GLN) OrElse (String.IsNullOrEmpty(EdifDok.KhBuyerBY.GLN) AndAlso String.IsNullOrEmpty(EdifDok.KhDostawaDP.GLN)) Then
            ' A supplier GLN is required, together with at least one buyer or delivery GLN.
            blad("Błąd ładowania pliku EDIFact, dokument: " & EdifDok.NumerDokumentu & NewLine(1) & "Plik nie zawiera wszystkich niezbędnych sekcji Sprzedawca/Kupujący/Dostawa", Nothing, Nothing, Nothing)
            Return False
        End If


        Dim numerdok, nag_uwagi, lodbk As String
        ' 1900-01-01 serves as the "no date" marker; if the delivery date stays at this value, it
        ' later falls back to the document date.
        Dim datadok As Date = New Date(1900, 1, 1)
        Dim termin As Date = New Date(1900, 1, 1)
        Dim dokument As DataRow
        Dim pozycja As DataRow
        Dim lpoz As Short
        Dim iddok As Integer

        numerdok = EdifDok.NumerDokumentu

        nag_uwagi = EdifDok.Uwagi
        lodbk = ""
        Dim WalutaDokumentu As String = EdifDok.Waluta


        Dim GLN_S As String = EdifDok.KhDostawcaSU.GLN       'dostawca
        Dim GLN_B As String = EdifDok.KhBuyerBY.GLN       'kupujący
        Dim GLN_siedziba As String = EdifDok.KhSiedzibaSCO.GLN       'siedziba
        Dim GLN_DP As String = EdifDok.KhDostawaDP.GLN       'dostawa
        Dim GLN_IV As String = EdifDok.KhOdbiorcaFaktIV.GLN
        Dim NIP_IV As String = EdifDok.KhOdbiorcaFaktIV.VATID

        Dim Kontrahent_ As cEdiFact.cKontrahent
        Dim KontrahentDostawa_ As cEdiFact.cKontrahent

        ' The payer is chosen by priority: the invoice recipient if its GLN is present, else the
        ' headquarters when konf2.VBool1 is set and its GLN is present, else the buyer. The
        ' delivery party is the DP party if its GLN is present, otherwise the payer.
        Kontrahent_ = EdifDok.KhBuyerBY

        If konf2.VBool1 AndAlso Not String.IsNullOrEmpty(EdifDok.KhSiedzibaSCO.GLN) Then Kontrahent_ = EdifDok.KhSiedzibaSCO
        If Not String.IsNullOrEmpty(EdifDok.KhOdbiorcaFaktIV.GLN) Then Kontrahent_ = EdifDok.KhOdbiorcaFaktIV

        KontrahentDostawa_ = Kontrahent_

        If Not String.IsNullOrEmpty(EdifDok.KhDostawaDP.GLN) Then KontrahentDostawa_ = EdifDok.KhDostawaDP

        Dim nazwa_platnika As String = Kontrahent_.Nazwa
        Dim nazwa_dostawy As String = KontrahentDostawa_.Nazwa

        ' If reading a date throws, the sentinel values remain.
        Try
            datadok = EdifDok.DataDokumentu
            termin = EdifDok.DataDostawy
        Catch ex As Exception

        End Try
        Dim zGLN As String

        ' With konf.VBool4 False, one contractor is resolved: the payer when konf.VInt2 is 0, the
        ' delivery party otherwise. With konf.VBool4 True, lodbk receives the payer's code and
        ' zGLN the delivery party's code; if either is blank, both are cleared so the check below
        ' rejects the document.
        If konf.VBool4 = False Then

            If konf.VInt2 = 0 Then
                'tylko płatnik

                zGLN = ZnajdzKhGlnNIP(Kontrahent_.GLN, Kontrahent_.Nazwa, konf.VInt4, "PŁATNIKA", Kontrahent_.Adres, Kontrahent_.KodP, Kontrahent_.Miasto, Kontrahent_.KrajGTID, Kontrahent_.VATID, False)

            Else

                zGLN = ZnajdzKhGlnNIP(KontrahentDostawa_.GLN, KontrahentDostawa_.Nazwa, konf.VInt5, "KONTRAHENTA", KontrahentDostawa_.Adres, KontrahentDostawa_.KodP, KontrahentDostawa_.Miasto, KontrahentDostawa_.KrajGTID, KontrahentDostawa_.VATID, False)

            End If
        Else


            lodbk = ZnajdzKhGlnNIP(Kontrahent_.GLN, Kontrahent_.Nazwa, konf.VInt4, "PŁATNIKA", Kontrahent_.Adres, Kontrahent_.KodP, Kontrahent_.Miasto, Kontrahent_.KrajGTID, Kontrahent_.VATID, False)
            zGLN = ZnajdzKhGlnNIP(KontrahentDostawa_.GLN, KontrahentDostawa_.Nazwa, konf.VInt5, "KONTRAHENTA", KontrahentDostawa_.Adres, KontrahentDostawa_.KodP, KontrahentDostawa_.Miasto, KontrahentDostawa_.KrajGTID, KontrahentDostawa_.VATID, False)
            If zGLN.Trim.Length = 0 Or lodbk.Trim.Length = 0 Then
                zGLN = ""
                lodbk = ""
            End If
        End If


        ' A document with no resolved contractor code or no items is dropped without a message.
        If String.IsNullOrEmpty(zGLN) Or EdifDok.LiczbaPozycjiDokumetnu = 0 Then Return False
        'zignorowanie pliku jesli bez pozycji

        If OSF.KhManager.Istnieje(zGLN) Then
            ' kh1 always belongs to zGLN and supplies do_fiid and do_finazwa of the header.
            kh1 = OSF.KhManager.Wczytaj(zGLN)
        Else
            blad("Problem ze Sferą lub kontrahent został skasowany", Nothing, Nothing, Nothing)
            Try
                If kh1 IsNot Nothing Then
                    kh1.Zamknij()
                    Marshal.ReleaseComObject(kh1)
                End If
            Catch ex As Exception

            End Try

            Return False
        End If

        ' The second contractor is loaded only in konf.VBool4 mode; if it is missing, a message
        ' box is shown and kh1 is released.
        If konf.VBool4 AndAlso lodbk.Trim.Length > 0 Then
            'odbiorca
            If OSF.KhManager.Istnieje(lodbk) Then
                kh2 = OSF.KhManager.Wczytaj(lodbk)
            Else
                MsgBox("Problem ze Sferą lub kontrahent został skasowany", MsgBoxStyle.Critical, Reg_Proj)
                Try
                    If kh1 IsNot Nothing Then
                        kh1.Zamknij()
                        Marshal.ReleaseComObject(kh1)
                    End If
                    If kh2 IsNot Nothing Then
                        kh2.Zamknij()
                        Marshal.ReleaseComObject(kh2)
                    End If
                Catch ex As Exception

                End Try
                Return False
            End If
        End If

        ' When spr_powt reports the number as already added, answering No drops the document;
        ' answering Yes continues to the second repeat check below.
        If spr_powt(numerdok) Then

            If MsgBox("Dokument o numerze: " & numerdok & " jest już dodany. Dodać ponownie ?", MsgBoxStyle.YesNo, Reg_Proj) = MsgBoxResult.No Then
                Try
                    If kh1 IsNot Nothing Then
                        kh1.Zamknij()
                        Marshal.ReleaseComObject(kh1)
                    End If

                    If kh2 IsNot Nothing Then
                        kh2.Zamknij()
                        Marshal.ReleaseComObject(kh2)
                    End If

                Catch ex As Exception

                End Try

                Return False
            End If

        End If

        Dim spr_pow As String

        ' The second repeat check uses the payer's code in konf.VBool4 mode and zGLN otherwise; if
        ' it returns True, the document is dropped without asking.
        If konf.VBool4 AndAlso lodbk.Trim.Length > 0 Then
            spr_pow = lodbk.Trim
        Else
            spr_pow = zGLN
        End If

        If spr_pow.Trim.Length > 0 Then
            If SprPowtorzenieNumeruOrgSGT(numerdok, spr_pow, 16, datadok, True) Then      'sprawdzenie sfery 16=zam od odb
                Try
                    If kh1 IsNot Nothing Then
                        kh1.Zamknij()
                        Marshal.ReleaseComObject(kh1)
                    End If

                    If kh2 IsNot Nothing Then
                        kh2.Zamknij()
                        Marshal.ReleaseComObject(kh2)
                    End If

                Catch ex As Exception

                End Try

                Return False            'wyjscie bo dokument isnieje
            End If
        End If

        ' The header row is filled now but added to DTdokumenty only after the item loop, so that
        ' do_WartNetto and do_TerminReal are already set; the item rows refer to it through iddok
        ' in ob_doid.
        dokument = DTdokumenty.NewRow()
        iddok = newiddok()
        dokument.Item("do_id") = iddok
        dokument.Item("do_fikod") = zGLN
        dokument.Item("do_fiid") = kh1.Identyfikator
        dokument.Item("do_finazwa") = kh1.Nazwa
        dokument.Item("do_DataWyst") = datadok
        dokument.Item("do_NrOryg") = numerdok
        dokument.Item("do_Uwagi") = nag_uwagi
        dokument.Item("do_lpoz") = lpoz                       'dodanie elementu pustego

        dokument.Item("do_GLNBuyer") = GLN_B
        dokument.Item("do_GLNBHQ") = GLN_siedziba
        dokument.Item("do_GLNInv") = GLN_IV
        dokument.Item("do_GLNInvNIP") = NIP_IV
        dokument.Item("do_GLNDP") = GLN_DP
        dokument.Item("do_waluta") = WalutaDokumentu                   'w.1.15

        ' -1 marks the absence of a second contractor.
        If konf.VBool4 AndAlso kh2 IsNot Nothing Then
            dokument.Item("do_fiidodb") = kh2.Identyfikator
        Else
            dokument.Item("do_fiidodb") = -1
        End If

        Dim WartoscNetto As Decimal = 0

        ' Each item is matched to goods using kh2 when it is loaded, else kh1. Items with no code
        ' or with goods that no longer exist are skipped and excluded from the total. Example:
        ' items 10 × 2.50 and 4 × 1.25 give WartoscNetto = 25 + 5 = 30.
        For i = 0 To EdifDok.DokPoz.Count - 1
            Dim twrkod As String
            Dim EANtw, IndeksTw, IndeksOdb, NazwaTw, JMtw As String
            Dim cena, ilosc, LpDok As Decimal

            EANtw = EdifDok.DokPoz.Item(i).EAN
            IndeksTw = EdifDok.DokPoz.Item(i).SymbolBuy
            IndeksOdb = EdifDok.DokPoz.Item(i).SymbolSup
            NazwaTw = EdifDok.DokPoz.Item(i).Nazwa
            JMtw = EdifDok.DokPoz.Item(i).JMiary
            LpDok = EdifDok.DokPoz.Item(i).Lp
            ilosc = EdifDok.DokPoz.Item(i).IloscZK
            cena = EdifDok.DokPoz.Item(i).CenaNetto

            If konf.VBool4 AndAlso kh2 IsNot Nothing Then
                twrkod = znajdz_tw(EANtw, IndeksTw, IndeksOdb, NazwaTw, kh2, False, -1, "", "", cena, False, False)
            Else
                twrkod = znajdz_tw(EANtw, IndeksTw, IndeksOdb, NazwaTw, kh1, False, -1, "", "", cena, False, False)
            End If

            If Not String.IsNullOrEmpty(twrkod) Then
                If OSF.TwManager.Istnieje(twrkod) Then
                    ' The previous goods object is released before the next is loaded, so at most
                    ' one is held at a time; the last one is released after the loop.
                    If twr IsNot Nothing Then twr.Zamknij() : Marshal.ReleaseComObject(twr)
                    twr = OSF.TwManager.Wczytaj(twrkod)
                    pozycja = DTpozycje.NewRow
                    pozycja.Item("ob_doid") = iddok
                    pozycja.Item("ob_twkod") = twrkod
                    pozycja.Item("ob_twnazwa") = NazwaTw
                    pozycja.Item("ob_twid") = twr.Identyfikator
                    pozycja.Item("ob_twjm") = JMtw
                    pozycja.Item("ob_il") = ilosc
                    pozycja.Item("ob_CNetto") = cena
                    ' ob_Lp is set to -1, while the line number from the order is kept in ob_LpZK.
                    pozycja.Item("ob_Lp") = -1
                    pozycja.Item("ob_LpZK") = LpDok
                    pozycja.Item("ob_twJMzk") = JMtw
                    DTpozycje.Rows.Add(pozycja)
                    WartoscNetto = WartoscNetto + ilosc * cena
                Else
                    MsgBox("Problem ze Sferą lub towar został skasowany: " & twrkod, MsgBoxStyle.Critical, Reg_Proj)
                End If
            End If

        Next

        ' Without a delivery date, the document date is used; if both are missing, both stay at
        ' 1900-01-01.
        If termin = New Date(1900, 1, 1) Then termin = datadok          'jak brak terminu to na datę dokumentu

        dokument.Item("do_TerminReal") = termin
        dokument.Item("do_WartNetto") = WartoscNetto

        DTdokumenty.Rows.Add(dokument)
        ' Shows the label and hides and resets the progress bar after a document has been added.
        lb_GenEPP.Visible = True
        PGbar.Value = 0
        PGbar.Visible = False
        ' Releases the objects still held, with any error during release ignored, so that a
        ' successful add still returns True.
        Try
            If twr IsNot Nothing Then
                twr.Zamknij()
                Marshal.ReleaseComObject(twr)
            End If
            If kh1 IsNot Nothing Then
                kh1.Zamknij()
                Marshal.ReleaseComObject(kh1)
            End If
            If kh2 IsNot Nothing Then
                kh2.Zamknij()
                Marshal.ReleaseComObject(kh2)
            End If
        Catch ex As Exception

        End Try

        Return True

    End Function


End Class
