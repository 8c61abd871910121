' Reads an order XML file into the form's in-memory document tables, colours grid cells that need
' input, and reads a delivery-completion date for a stored document. DodajZK_XML loads the file
' and locates its header, lines, summary and parties sections. It then resolves the contractors
' through ZnajdzKhGlnNIP according to the configuration flags and runs two duplicate checks. After
' that it adds one DTdokumenty row plus one DTpozycje row per matched line, and it closes and
' releases every COM object it opened on each exit after loading one. The cell-painting handlers
' use KolorujKomorkiDane to mark missing values, and DokDataZakonczeniaDostawy picks its date
' column by the database version.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml

Imports InsERT

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Returns True only when a document row was added to DTdokumenty. Every early exit returns
    ''' False after reporting through blad or a message box, or silently when no contractor code is
    ''' found or the line total is zero. TrybAuto is passed on, inverted, to the order-number repeat
    ''' check.
    ''' </summary>
    Private Function DodajZK_XML(plik As String, TrybAuto As Boolean) As Boolean
        Dim XDok As New Xml.XmlDocument
        Dim XSEK, XSEK2 As XmlNodeList
        Dim x, [iS] As Short
        Dim DTRow As DataRow
        Dim IdDok As Integer
        Dim Kh As InsERT.Kontrahent = Nothing
        Dim KhDost As InsERT.Kontrahent = Nothing
        Dim tw As InsERT.Towar = Nothing
        Dim Kod As String
        Dim DTWys As Date
        Dim TR As Date
        Dim opis, numer, symbol As String
        Dim liczba_poz As Short
        Dim wart_net As Decimal
        Dim il As String
        Dim TOB As XmlNode
        Dim VAT As String
        Dim NabS As XmlNode
        Dim NabB As XmlNode
        Dim NabO As XmlNode
        Dim NabP As XmlNode
        Dim NabI As XmlNode
        Dim NabSF As XmlNode
        Dim CzGLNBuyer, CzGLNSeller, CzGLNDP, CzGLNInv, CzGLNBHQ, InvTax, NazwaOdb, NazwaOdb2, NIPInv, GLNSF As String
        Dim ild, lpozID As Decimal
        Dim ean, kovbz, kow, naz, jm, lpor, KhNazwa As String
        Dim krow As DataRow
        Dim IdM As Integer
        Try
            XDok.Load(plik)
        Catch ex As Exception
            blad("Błąd ładowania pliku xml: " & plik, ex, Nothing, Nothing)
            Return False
        End Try

        ' Only files whose root content contains Document-Order elements are accepted; an
        ' unrelated XML file stops here.
        XSEK = XDok.GetElementsByTagName("Document-Order")
        If XSEK.Count < 1 Then
            blad("Podany plik nie jest plikiem zamówienia: " & plik, Nothing, Nothing, Nothing)
            Return False
        End If

        Dim NagH As XmlNode = Nothing
        Dim NagL As XmlNode = Nothing
        Dim NagS As XmlNode = Nothing
        Dim NagP As XmlNode = Nothing
        ' Scans the direct children of every Document-Order element by case-insensitive name. If a
        ' section appears more than once, the last occurrence wins.
        For x = 0 To XSEK.Count - 1
            XSEK2 = XSEK.Item(x).ChildNodes
            If XSEK2.Count < 1 Then Continue For
            For [iS] = 0 To XSEK2.Count - 1
                Select Case XSEK2.Item([iS]).Name.ToUpper
                    Case "Order-Header".ToUpper
                        NagH = XSEK2.Item([iS])
                    Case "Order-Lines".ToUpper
                        NagL = XSEK2.Item([iS])
                    Case "Order-Summary".ToUpper
                        NagS = XSEK2.Item([iS])
                    Case "Order-Parties".ToUpper
                        NagP = XSEK2.Item([iS])
                End Select
            Next
        Next

        ' Header, lines and summary are mandatory, and the firmy object must already exist. The
        ' parties section is not part of this check.
        If NagH Is Nothing Or NagL Is Nothing Or NagS Is Nothing Or firmy Is Nothing Then
            blad("Błąd ładowania pliku xml: " & plik & NewLine(1) & "Plik nie zawiera wszystkich niezbędnych sekcji", Nothing, Nothing, Nothing)
            Return False
        End If

        NabS = fm_konfiguracja.find_data_sub_xml(NagP, "Buyer")
        NabB = fm_konfiguracja.find_data_sub_xml(NagP, "BuyerHeadquarters")
        NabO = fm_konfiguracja.find_data_sub_xml(NagP, "DeliveryPoint")
        NabP = fm_konfiguracja.find_data_sub_xml(NagP, "Seller")
        NabI = fm_konfiguracja.find_data_sub_xml(NagP, "Invoicee")
        NabSF = fm_konfiguracja.find_data_sub_xml(NagP, "ShipFrom")

        ' A seller is required together with at least one of Buyer or DeliveryPoint, since the
        ' contractor lookups below need a GLN from one of them.
        If NabP Is Nothing Or (NabS Is Nothing And NabO Is Nothing) Then
            blad("Błąd ładowania pliku xml: " & plik & NewLine(1) & "Plik nie zawiera wszystkich niezbędnych sekcji Sprzedawca/Kupujący", Nothing, Nothing, Nothing)
            Return False
        End If

        ' 1900-01-01 serves as the "no date" marker throughout this function and is tested again
        ' when lines are read and at the end.
        DTWys = #1/1/1900#
        TR = #1/1/1900#

        opis = fm_konfiguracja.find_data_xml(NagH, "Remarks")
        numer = fm_konfiguracja.find_data_xml(NagH, "OrderNumber")
        symbol = fm_konfiguracja.find_data_xml(NagH, "OrderDate")
        il = fm_konfiguracja.find_data_xml(NagH, "ExpectedDeliveryDate")
        VAT = fm_konfiguracja.find_data_xml(NagH, "OrderCurrency")
        CzGLNSeller = fm_konfiguracja.find_data_xml(NabP, "ILN")
        CzGLNBuyer = fm_konfiguracja.find_data_xml(NabS, "ILN")
        CzGLNBHQ = fm_konfiguracja.find_data_xml(NabB, "ILN")
        CzGLNDP = fm_konfiguracja.find_data_xml(NabO, "ILN")
        CzGLNInv = fm_konfiguracja.find_data_xml(NabI, "ILN")
        GLNSF = fm_konfiguracja.find_data_xml(NabSF, "ILN")

        InvTax = fm_konfiguracja.find_data_xml(NabI, "TaxID")

        NazwaOdb = fm_konfiguracja.find_data_xml(NabS, "Name")
        NIPInv = fm_konfiguracja.find_data_xml(NabS, "TaxID")

        ' Falls back to PartyName when the Name element is empty, for both the buyer and the
        ' delivery point.
        If String.IsNullOrEmpty(NazwaOdb) Then NazwaOdb = fm_konfiguracja.find_data_xml(NabS, "PartyName")
        NazwaOdb2 = fm_konfiguracja.find_data_xml(NabO, "Name")
        If String.IsNullOrEmpty(NazwaOdb2) Then NazwaOdb2 = fm_konfiguracja.find_data_xml(NabO, "PartyName")

        Try

            ' A date is kept only if IsDate accepts it and Date.TryParse also succeeds; otherwise
            ' the marker date is restored.
            If String.IsNullOrEmpty(symbol) OrElse Not IsDate(symbol) OrElse Not Date.TryParse(symbol, DTWys) Then DTWys = #1/1/1900#
            If String.IsNullOrEmpty(il) OrElse Not IsDate(il) OrElse Not Date.TryParse(il, TR) Then TR = #1/1/1900#
        Catch ex As Exception

        End Try

        'sprawdzanie i ustalanie kontrahenta
        Dim KHKOd As String
        Dim KHKodDost As String = ""
        ' With konf.VBool4 off, one contractor is looked up. If konf.VInt2 is 0 it is the payer,
        ' found by buyer GLN (or by headquarters GLN when konf2.VBool1 is set and that GLN is
        ' non-empty) plus the buyer's tax ID. Otherwise it is the client, found by delivery point
        ' GLN.
        If konf.VBool4 = False Then
            If konf.VInt2 = 0 Then
                If konf2.VBool1 AndAlso Not String.IsNullOrEmpty(CzGLNBHQ.Trim()) Then
                    KHKOd = ZnajdzKhGlnNIP(CzGLNBHQ, NazwaOdb, konf.VInt4, "PŁATNIKA", "", "", "", -1, NIPInv, False)
                Else
                    KHKOd = ZnajdzKhGlnNIP(CzGLNBuyer, NazwaOdb, konf.VInt4, "PŁATNIKA", "", "", "", -1, NIPInv, False)
                End If
            Else
                KHKOd = ZnajdzKhGlnNIP(CzGLNDP, NazwaOdb2, konf.VInt5, "KLIENTA", "", "", "", -1, "", False)
            End If
        Else
            ' With konf.VBool4 on, the payer goes to KHKodDost and the delivery-point client to
            ' KHKOd. Both are needed, so if either is blank both are cleared and the function
            ' returns False below.
            If konf2.VBool1 AndAlso Not String.IsNullOrEmpty(CzGLNBHQ.Trim()) Then
                KHKodDost = ZnajdzKhGlnNIP(CzGLNBHQ, NazwaOdb, konf.VInt4, "PŁATNIKA", "", "", "", -1, NIPInv, False)
            Else
                KHKodDost = ZnajdzKhGlnNIP(CzGLNBuyer, NazwaOdb, konf.VInt4, "PŁATNIKA", "", "", "", -1, NIPInv, False)
            End If
            KHKOd = ZnajdzKhGlnNIP(CzGLNDP, NazwaOdb2, konf.VInt5, "KLIENTA", "", "", "", -1, "", False)
            If KHKOd.Trim.Length = 0 Or KHKodDost.Trim.Length = 0 Then
                KHKOd = ""
                KHKodDost = ""
            End If
        End If

        Try
            ' Val turns non-numeric text into 0; e.g. "12" gives 12, "abc" gives 0. A zero line
            ' count aborts the import just like a missing contractor.
            liczba_poz = Val(fm_konfiguracja.find_data_xml(NagS, "TotalLines"))
        Catch ex As Exception
            liczba_poz = 0
        End Try

        If String.IsNullOrEmpty(KHKOd) Or liczba_poz = 0 Then
            Return False
        Else
            ' The contractor code is checked for existence before loading, so a code that no
            ' longer exists in the system ends the import with a message.
            If OSF.KhManager.Istnieje(KHKOd) Then
                Kh = OSF.KhManager.Wczytaj(KHKOd)
            Else
                MsgBox("Problem ze Sferą lub kontrahent został skasowany", MsgBoxStyle.Critical, Reg_Proj)
                Try
                    If Not Kh Is Nothing Then
                        Kh.Zamknij()
                        Marshal.ReleaseComObject(Kh)
                    End If
                Catch
                End Try
                Return False
            End If
            ' The payer contractor is loaded only in the two-contractor mode. On failure, any
            ' contractor already loaded is closed and released before returning.
            If konf.VBool4 AndAlso KHKodDost.Trim.Length > 0 Then
                If OSF.KhManager.Istnieje(KHKodDost) Then
                    KhDost = OSF.KhManager.Wczytaj(KHKodDost)
                Else
                    MsgBox("Problem ze Sferą lub kontrahent został skasowany", MsgBoxStyle.Critical, Reg_Proj)
                    Try
                        If Not Kh Is Nothing Then
                            Kh.Zamknij()
                            Marshal.ReleaseComObject(Kh)
                        End If
                        If Not KhDost Is Nothing Then
                            KhDost.Zamknij()
                            Marshal.ReleaseComObject(KhDost)
                        End If
                    Catch
                    End Try
                    Return False
                End If
            End If

            ' spr_powt flags an order number that was already imported. The user can still choose
            ' to add it again; answering No releases the contractors and stops.
            If spr_powt(numer) Then
                If MsgBox("Dokument o numerze: " & numer & " jest już dodany. Dodać ponownie ?", MsgBoxStyle.YesNo, Reg_Proj) = MsgBoxResult.No Then
                    Try
                        If Not Kh Is Nothing Then
                            Kh.Zamknij()
                            Marshal.ReleaseComObject(Kh)
                        End If
                        If Not KhDost Is Nothing Then
                            KhDost.Zamknij()
                            Marshal.ReleaseComObject(KhDost)
                        End If
                    Catch
                    End Try
                    Return False
                End If
            End If
            IdM = -1

            ' The warehouse stays -1 unless konf3.VInt4 is non-zero and a ShipFrom GLN exists, in
            ' which case MagIdFromGLN maps the GLN to a warehouse id.
            If konf3.VInt4 <> 0 AndAlso Not String.IsNullOrEmpty(GLNSF) Then
                IdM = MagIdFromGLN(GLNSF)
            End If

            ' The second duplicate check uses the payer code in two-contractor mode and the main
            ' contractor code otherwise. The value is a contractor code, not a display name.
            If konf.VBool4 AndAlso KHKodDost.Trim.Length > 0 Then
                KhNazwa = KHKodDost.Trim
            Else
                KhNazwa = KHKOd
            End If
            If KhNazwa.Trim.Length > 0 AndAlso SprPowtorzenieNumeruOrgSGT(numer, KhNazwa, 16, DTWys, TrybAuto = False) Then
                Try
                    If Not Kh Is Nothing Then
                        Kh.Zamknij()
                        Marshal.ReleaseComObject(Kh)
                    End If
                    If Not KhDost Is Nothing Then
                        KhDost.Zamknij()
                        Marshal.ReleaseComObject(KhDost)
                    End If
                Catch
                End Try
                Return False
            End If
            DTRow = DTdokumenty.NewRow
            ' The new document id links this header row to every position row added in the loop
            ' below through ob_doid.
            IdDok = newiddok()
            DTRow("do_id") = IdDok
            DTRow("do_fikod") = KHKOd
            DTRow("do_fiid") = Kh.Identyfikator
            DTRow("do_finazwa") = Kh.Nazwa
            DTRow("do_DataWyst") = DTWys
            DTRow("do_NrOryg") = numer
            DTRow("do_Uwagi") = opis
            DTRow("do_Waluta") = VAT
            DTRow("do_lpoz") = liczba_poz
            DTRow("do_GLNBuyer") = CzGLNBuyer
            DTRow("do_GLNBHQ") = CzGLNBHQ
            DTRow("do_GLNInv") = CzGLNInv
            DTRow("do_GLNInvNIP") = InvTax
            DTRow("do_GLNDP") = CzGLNDP
            DTRow("do_MagId") = IdM
            ' do_fiidodb holds the payer's identifier in two-contractor mode and -1 otherwise.
            If konf.VBool4 AndAlso Not KhDost Is Nothing Then DTRow("do_fiidodb") = KhDost.Identyfikator Else DTRow("do_fiidodb") = -1
            ild = 0
            lpozID = 0
            wart_net = 0
            Dim cn_p As Decimal = 0
            ' Only child nodes named Line (any case) are processed; other nodes under Order-Lines
            ' are skipped.
            For x = 0 To NagL.ChildNodes.Count - 1
                If NagL.ChildNodes.Item(x).Name.ToUpper() = "Line".ToUpper Then
                    TOB = fm_konfiguracja.find_data_sub_xml(NagL.ChildNodes.Item(x), "Line-Item")
                    ean = fm_konfiguracja.find_data_xml(TOB, "EAN")
                    kovbz = fm_konfiguracja.find_data_xml(TOB, "BuyerItemCode")
                    kow = fm_konfiguracja.find_data_xml(TOB, "SupplierItemCode")
                    naz = fm_konfiguracja.find_data_xml(TOB, "ItemDescription")
                    jm = fm_konfiguracja.find_data_xml(TOB, "UnitOfMeasure")
                    lpor = fm_konfiguracja.find_data_xml(TOB, "LineNumber")
                    ' The variables symbol, il and numer are reused for line quantity, price and
                    ' delivery date. This only works because the header values were already parsed
                    ' or stored in DTRow above. Dots become commas before decimal parsing; e.g.
                    ' "2.5" is parsed as "2,5".
                    symbol = fm_konfiguracja.find_data_xml(TOB, "OrderedQuantity").Replace(".", ",")
                    il = fm_konfiguracja.find_data_xml(TOB, "OrderedUnitNetPrice").Replace(".", ",")
                    numer = fm_konfiguracja.find_data_xml(TOB, "ExpectedDeliveryDate")
                    Try
                        If String.IsNullOrEmpty(symbol) OrElse Not IsNumeric(symbol) OrElse Not Decimal.TryParse(symbol, ild) Then
                            ild = 0
                        End If
                    Catch ex As Exception
                        ild = 0
                    End Try
                    Try
                        ' The line number from the file is kept as ob_LpZK; a missing or
                        ' non-integer value is stored as 0.
                        If Not String.IsNullOrEmpty(lpor) AndAlso IsNumeric(lpor) AndAlso Integer.TryParse(lpor, lpozID) Then
                        Else
                            lpozID = 0
                        End If
                    Catch ex As Exception
                        ild = 0
                    End Try

                    Try
                        If String.IsNullOrEmpty(il) OrElse Not IsNumeric(il) OrElse Not Decimal.TryParse(il, cn_p) Then
                            cn_p = 0
                        End If
                    Catch ex As Exception
                        cn_p = 0
                    End Try

                    Try
                        ' Only when the header had no valid delivery date, the first line with a
                        ' parseable date supplies it; later lines cannot override it once set.
                        If TR = #1/1/1900# AndAlso Not String.IsNullOrEmpty(numer) AndAlso IsDate(numer) Then
                            If Not Date.TryParse(numer, TR) Then TR = #1/1/1900#
                        End If
                    Catch ex As Exception
                    End Try

                    ' Products are matched by EAN, buyer code, supplier code and description
                    ' against the payer in two-contractor mode and against the main contractor
                    ' otherwise. A line with no match produces no position row.
                    If konf.VBool4 AndAlso Not KhDost Is Nothing Then
                        Kod = znajdz_tw(ean, kovbz, kow, naz, KhDost, False, -1, "", "", cn_p, False, False)
                    Else
                        Kod = znajdz_tw(ean, kovbz, kow, naz, Kh, False, -1, "", "", cn_p, False, False)
                    End If
                    If Not String.IsNullOrEmpty(Kod) Then
                        If OSF.TwManager.Istnieje(Kod) Then
                            ' The previously loaded product is closed and released before the next
                            ' one is loaded, so at most one product object is held; the last one
                            ' is released after the loop.
                            If Not tw Is Nothing Then
                                tw.Zamknij()
                                Marshal.ReleaseComObject(tw)
                            End If
                            tw = OSF.TwManager.Wczytaj(Kod)
                            krow = DTpozycje.NewRow
                            krow("ob_doid") = IdDok
                            krow("ob_twkod") = Kod
                            krow("ob_twnazwa") = naz
                            krow("ob_twid") = tw.Identyfikator
                            krow("ob_twjm") = jm
                            krow("ob_il") = ild
                            krow("ob_CNetto") = cn_p
                            krow("ob_Lp") = -1
                            krow("ob_LpZK") = lpozID
                            krow("ob_twJMzk") = jm
                            DTpozycje.Rows.Add(krow)
                            ' The net value accumulates quantity times unit price only for lines
                            ' that were added; e.g. 3 units at 2,50 adds 7,50.
                            wart_net += ild * cn_p
                        Else
                            MsgBox("Problem ze Sferą lub towar został skasowany: " & Kod, MsgBoxStyle.Critical, Reg_Proj)
                        End If
                    End If
                End If
            Next
            ' Without any valid header or line delivery date, the realisation date falls back to
            ' the order date, which may itself be the marker date.
            If TR = #1/1/1900# Then TR = DTWys
            DTRow("do_TerminReal") = TR
            DTRow("do_WartNetto") = wart_net
            DTdokumenty.Rows.Add(DTRow)
            ' The full path of the imported file is recorded in LSkasujPlikiXML only after the
            ' document row has been added.
            LSkasujPlikiXML.Add(Path.GetFullPath(plik))
            lb_GenEPP.Visible = True
            PGbar.Value = 0
            PGbar.Visible = False
            Try
                If Not tw Is Nothing Then
                    tw.Zamknij()
                    Marshal.ReleaseComObject(tw)
                End If
                If Not Kh Is Nothing Then
                    Kh.Zamknij()
                    Marshal.ReleaseComObject(Kh)
                End If
                If Not KhDost Is Nothing Then
                    KhDost.Zamknij()
                    Marshal.ReleaseComObject(KhDost)
                End If
            Catch

            End Try
            Return True
        End If

    End Function
    ''' <summary>
    ''' Recolours a cell whenever the grid paints it, so highlighting follows the current data
    ''' without a separate refresh.
    ''' </summary>
    Private Sub dane_cell_Paint(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DGVdane.CellPainting
        KolorujKomorkiDane(e.ColumnIndex, e.RowIndex)
    End Sub
    ''' <summary>
    ''' Recolours the changed cell, then calls dane_Enter with the same sender and event arguments.
    ''' </summary>
    Private Sub dane_cell_change(sender As Object, e As DataGridViewCellEventArgs) Handles DGVdane.CellValueChanged
        KolorujKomorkiDane(e.ColumnIndex, e.RowIndex)

        dane_Enter(sender, e)
    End Sub
    ''' <summary>
    ''' Negative row or column indexes (header cells) are ignored. All checks run only while
    ''' dt2picker is set and target cells by name after testing the column index. Order date and
    ''' order number turn pink when do_NrZamWym is null or true and the value is empty or earlier
    ''' than 2000.
    ''' </summary>
    Private Sub KolorujKomorkiDane(Col As Integer, Row As Integer)
        Dim kom As DataGridViewRow
        If Row >= 0 And Col >= 0 Then
            kom = DGVdane.Rows.Item(Row)
            If Col = 12 And dt2picker Then
                If (IsDBNull(kom.Cells("do_NrZamWym").Value) OrElse kom.Cells("do_NrZamWym").Value) AndAlso (IsDBNull(kom.Cells("do_DataWystZM").Value) OrElse kom.Cells("do_DataWystZM").Value < #1/1/2000#) Then
                    kom.Cells("do_DataWystZM").Style.BackColor = Color.LightPink
                Else
                    kom.Cells("do_DataWystZM").Style.BackColor = Color.White
                End If

            End If
            If Col = 16 And dt2picker Then
                If (IsDBNull(kom.Cells("do_NrZamWym").Value) OrElse kom.Cells("do_NrZamWym").Value) AndAlso (IsDBNull(kom.Cells("do_NrZam").Value) OrElse String.IsNullOrEmpty(kom.Cells("do_NrZam").Value.ToString.Trim)) Then
                    kom.Cells("do_NrZam").Style.BackColor = Color.LightPink
                Else
                    kom.Cells("do_NrZam").Style.BackColor = Color.White
                End If

            End If


            ' The correction date and correction number columns are checked only while RB_KFS_OUT
            ' is checked; a null date or one before 2000, or a blank number, is marked pink.
            If RB_KFS_OUT.Checked Then
                If Col = 13 And dt2picker Then
                    If IsDBNull(kom.Cells("do_DataWystKoryg").Value) OrElse kom.Cells("do_DataWystKoryg").Value < #1/1/2000# Then
                        kom.Cells("do_DataWystKoryg").Style.BackColor = Color.LightPink
                    Else
                        kom.Cells("do_DataWystKoryg").Style.BackColor = Color.White
                    End If

                End If

                If Col = 18 And dt2picker Then
                    If IsDBNull(kom.Cells("do_NrKoryg").Value) OrElse String.IsNullOrEmpty(kom.Cells("do_NrKoryg").Value.ToString.Trim) Then
                        kom.Cells("do_NrKoryg").Style.BackColor = Color.LightPink
                    Else
                        kom.Cells("do_NrKoryg").Style.BackColor = Color.White
                    End If

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns 1900-01-01 when the query fails or finds no document with the given id.
    ''' </summary>
    Private Function DokDataZakonczeniaDostawy(DokId As Integer) As Date
        Dim DAT As Date = #1/1/1900#
        Dim SQL As String
        Dim T As New DataTable

        ' Database versions below 1310 read dok_DataMag; newer ones read dok_DataZakonczenia. Both
        ' are aliased DTZ, so the reading code below is shared.
        If Myconn.GTWersja < 1310 Then
            SQL = "SELECT dok_DataMag as DTZ FROM dbo.dok__Dokument WHERE dok_Id="
        Else
            SQL = "SELECT dok_DataZakonczenia as DTZ FROM dbo.dok__Dokument WHERE dok_Id="
        End If
        SQL = SQL & DokId.ToString
        If sql_select(True, T, SQL, "Błąd sprawdzania daty zakończenia dostawy") Then
            If T.Rows.Count > 0 Then
                ' Only the first returned row is read; dok_Id is expected to match at most one
                ' document.
                DAT = T.Rows(0).Item("DTZ")
            End If
        End If
        Return DAT
    End Function

End Class
