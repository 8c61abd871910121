' Moves documents between the accounting system and XML exchange files, in both directions.
' WczytajXMLFile scans a folder of invoice or order XML files and checks each one against
' contractor records and SprPowtorzenieNumeruOrgSGT. It hands the files for which that check
' returns False to the import routines and counts the ones imported with success.
' GenFS_INVOICE_File and GenFSWZ_DESADV_File walk the rows of DGVdane twice: a first pass checks
' that every row has the required order, party and duplicate data, and only if all rows pass does
' a second pass load each document and write its XML. Documents written with success are collected
' by id and then removed from DTdokumenty and DTpozycje through SkasujDokumentyWyslanePoprawnie,
' so the tables keep only the documents not yet generated.
Imports System.IO
Imports System.Xml
Imports ADODB
Imports InsERT

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cuts the text to its first ile characters (35 unless given) before passing it to strEF;
    ''' Strings.Left returns the whole text when it is shorter.
    ''' </summary>
    Private Function obetnijEF(strTXT As String, Optional ByVal ile As Short = 35) As String
        Return strEF(Strings.Left(strTXT, ile))
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing or empty input. The length test uses the trimmed text
    ''' but the cut is taken from the untrimmed text, so leading spaces count toward ile. For
    ''' "abcdef" with ile 4 the result is "abcd", and text whose trimmed length is ile or less comes
    ''' back unchanged.
    ''' </summary>
    Private Function obetnij(txt As String, ile As Short) As String
        Dim wynik As String = ""
        If Not IsDBNull(txt) And Not String.IsNullOrEmpty(txt) Then
            If txt.Trim.Length > ile Then
                wynik = Strings.Left(txt, ile)
            Else
                wynik = txt
            End If
        End If
        Return wynik
    End Function

    ''' <summary>
    ''' Returns -1 for any DokTyp other than 1, 5 or 16, before the folder is touched. Otherwise it
    ''' returns how many files were imported with success, and 0 when the folder does not exist.
    ''' </summary>
    Private Function WczytajXMLFile(XMLPath As String, DokTyp As Integer, fmL As LogResult) As Integer
        Dim WczytanoPOPRAWNIE As Integer = 0
        Dim LISTAplikow As New List(Of String)
        Dim eleROOT As XmlElement
        Dim xmlDOC As New XmlDocument
        Dim eleLIST As XmlNodeList
        Dim nodeTMP As XmlNode
        Dim DTaplk As New DataTable
        Dim xpath__Header As String
        Dim xpath_Seller As String
        Dim xpath_SellerHeadquarters As String
        Dim xml_ZK_Numer As String
        Dim xml_ZK_Code As String
        Dim xml_ZK_Data As String
        ' Function codes from DocumentFunctionCode that this run accepts; a file whose code is not
        ' in the list is skipped without a log line.
        Dim TypyObslugiwane As New List(Of String)
        Dim buyerID As String
        Dim czy As Boolean
        Dim bylBlad As Boolean
        ' DokTyp picks the XPaths and element names. Types 1 and 5 share the invoice layout and
        ' differ only in the accepted codes (O and D versus C and R). Type 16 reads the order
        ' layout and puts its Buyer party into the seller variables, so the same contractor lookup
        ' below works for every type.
        Select Case DokTyp
            Case 1, 5
                xpath__Header = "/Document-Invoice/Invoice-Header"
                xpath_Seller = "/Document-Invoice/Invoice-Parties/Seller"
                xpath_SellerHeadquarters = "/Document-Invoice/Invoice-Parties/SellerHeadquarters"
                xml_ZK_Numer = "InvoiceNumber"
                xml_ZK_Code = "DocumentFunctionCode"
                xml_ZK_Data = "InvoiceDate"
                If DokTyp = 1 Then
                    TypyObslugiwane.AddRange(New String() {"O", "D"})
                Else
                    TypyObslugiwane.AddRange(New String() {"C", "R"})
                End If
            Case 16
                xpath__Header = "/Document-Order/Order-Header"
                xpath_Seller = "/Document-Order/Order-Parties/Buyer"
                xpath_SellerHeadquarters = "/Document-Order/Order-Parties/BuyerHeadquarters"
                xml_ZK_Numer = "OrderNumber"
                xml_ZK_Code = "DocumentFunctionCode"
                xml_ZK_Data = "OrderDate"
                TypyObslugiwane.AddRange(New String() {"O"})
            Case Else
                Return -1
        End Select
        If Directory.Exists(XMLPath) Then
            If TypyObslugiwane.Count > 0 Then
                ' Only *.xml files directly in the folder are read, not subfolders. One xmlDOC is
                ' reused, and each Load replaces its content.
                For Each plik In Directory.GetFiles(XMLPath, "*.xml")
                    If File.Exists(plik) Then
                        ' The Try covers one file, so a file that fails to load or parse is
                        ' reported through blad and the loop goes on to the next one.
                        Try
                            xmlDOC.Load(plik)
                            Dim zkNumer = ""
                            Dim zkTyp = ""
                            Dim zkData = ""
                            Dim dataZk As Date
                            Dim sellerILN = ""
                            Dim sellerNIP = ""
                            Dim sellerHQNr = ""
                            ' bylBlad is set only when an import was attempted for this file; it
                            ' decides whether an OK or an error line is logged.
                            bylBlad = False
                            eleLIST = xmlDOC.DocumentElement.SelectNodes(xpath__Header)
                            If eleLIST IsNot Nothing Then
                                ' If several header nodes match, each one overwrites the values,
                                ' so the last node's values are kept.
                                For Each nodeTMP In eleLIST
                                    eleROOT = nodeTMP.Item(xml_ZK_Numer)
                                    If eleROOT IsNot Nothing Then zkNumer = eleROOT.InnerText
                                    eleROOT = nodeTMP.Item(xml_ZK_Code)
                                    If eleROOT IsNot Nothing Then zkTyp = eleROOT.InnerText
                                    eleROOT = nodeTMP.Item(xml_ZK_Data)
                                    If eleROOT IsNot Nothing Then zkData = eleROOT.InnerText
                                Next
                                eleLIST = xmlDOC.DocumentElement.SelectNodes(xpath_Seller)
                                If eleLIST IsNot Nothing Then
                                    For Each nodeTMP In eleLIST
                                        eleROOT = nodeTMP.Item("ILN")
                                        If eleROOT IsNot Nothing Then sellerILN = eleROOT.InnerText
                                        eleROOT = nodeTMP.Item("TaxID")
                                        If eleROOT IsNot Nothing Then sellerNIP = eleROOT.InnerText
                                    Next
                                    ' The headquarters ILN is read only when the seller query
                                    ' returned a list, and it is used below only when konf2.VBool1
                                    ' is set.
                                    eleLIST = xmlDOC.DocumentElement.SelectNodes(xpath_SellerHeadquarters)
                                    If eleLIST IsNot Nothing Then
                                        For Each nodeTMP In eleLIST
                                            eleROOT = nodeTMP.Item("ILN")
                                            If eleROOT IsNot Nothing Then sellerHQNr = eleROOT.InnerText
                                        Next
                                    End If
                                End If
                            End If

                            ' With konf2.VBool1 on, a non-empty headquarters ILN replaces the
                            ' seller ILN for the contractor lookup; the tax id stays as read.
                            If konf2.VBool1 Then
                                If Not String.IsNullOrEmpty(sellerHQNr) Then
                                    sellerILN = sellerHQNr
                                End If
                            End If


                            ' A file is skipped with no log line when the number, function code or
                            ' date is missing, when the ILN and tax id are both empty, when the
                            ' code is not accepted, or when the date does not parse under the
                            ' current culture.
                            If Not String.IsNullOrEmpty(zkNumer) And Not String.IsNullOrEmpty(zkTyp) And Not String.IsNullOrEmpty(zkData) Then
                                If Not String.IsNullOrEmpty(sellerILN) Or Not String.IsNullOrEmpty(sellerNIP) Then
                                    If TypyObslugiwane.Contains(zkTyp) Then
                                        If Date.TryParse(zkData, dataZk) Then
                                            ' ZnajdzKhGlnNIP is given both the ILN and the tax id;
                                            ' its result is the contractor id used for the number
                                            ' check.
                                            buyerID = ZnajdzKhGlnNIP(sellerILN, "", konf.VInt4, "firmy", "", "", "", -1, sellerNIP, True)
                                            czy = False
                                            Select Case DokTyp
                                                Case 1, 5
                                                    ' When no contractor is found the number check is
                                                    ' skipped and czy stays False, so the file still
                                                    ' goes to import.
                                                    If Not String.IsNullOrEmpty(buyerID) Then
                                                        czy = SprPowtorzenieNumeruOrgSGT(zkNumer, buyerID, DokTyp, dataZk, False)
                                                    Else
                                                        czy = False
                                                    End If

                                                    If DokTyp = 1 Then
                                                        ' nie ma
                                                        If Not czy Then
                                                            fmL.ab("  FZ: " & plik)
                                                            bylBlad = True
                                                            ' From here czy holds the import result, not the
                                                            ' check result. DokTyp 1 calls DodajFZ_XML with
                                                            ' False and DokTyp 5 calls it with True.
                                                            czy = DodajFZ_XML(plik, False)
                                                        End If
                                                    Else
                                                        If Not czy Then
                                                            fmL.ab("  KFZ: " & plik)
                                                            bylBlad = True
                                                            czy = DodajFZ_XML(plik, True)
                                                        End If
                                                    End If
                                                Case 16
                                                    If Not String.IsNullOrEmpty(buyerID) Then
                                                        czy = SprPowtorzenieNumeruOrgSGT(zkNumer, buyerID, DokTyp, dataZk, False)
                                                    Else
                                                        czy = False
                                                    End If
                                                    If Not czy Then
                                                        fmL.ab("  ZK: " & plik)
                                                        bylBlad = True
                                                        ' Orders always go to DodajZK_XML with True.
                                                        czy = DodajZK_XML(plik, True)
                                                    End If
                                            End Select
                                            ' Files for which the check returned True log nothing
                                            ' and are not counted.
                                            If bylBlad Then
                                                If czy Then
                                                    fmL.ab("...OK" & NewLine(1))
                                                    WczytanoPOPRAWNIE += 1
                                                Else
                                                    fmL.ab("...Błąd" & NewLine(1))
                                                End If
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            blad("Błąd wczytania pliku XML", ex, Nothing, Nothing)
                        End Try
                    End If
                Next
            End If
        End If
        Return WczytanoPOPRAWNIE
    End Function


    ''' <summary>
    ''' Returns True only when every processed row got its XML. It returns False at the first row
    ''' with missing data when run interactively, after logging every such row when fmL is given, or
    ''' when a document fails to load.
    ''' </summary>
    Private Function GenFS_INVOICE_File(fmL As LogResult) As Boolean
        Dim ok As Boolean = True
        Dim blad As Boolean = False
        Dim k As Integer
        Dim gen As InsERT.SuDokument
        Dim NrDlaTip As DataGridViewCell = Nothing
        Dim DokIdList As New List(Of Integer)
        ' In Demo mode the message is shown first, and both loops stop after rows 0 and 1.
        If Demo Then Wspolne_RALSAZA.blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & Wspolne_RALSAZA.NewLine(1) & "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)

        PGbar.Value = 0
        PGbar.Visible = True
        ' Refresh and DoEvents let the progress bar appear before the long loop runs on the UI
        ' thread.
        Me.Refresh()
        Application.DoEvents()

        ' The first pass only validates; nothing is generated yet. The checks run in order and
        ' each failing one overwrites NrDlaTip, so the tooltip lands on the last failing cell of
        ' the row. For example, a row missing both the order date and a party ILN gets the tip on
        ' do_fiNazwa.
        For k = 0 To DGVdane.Rows.Count - 1
            If Demo And k > 1 Then Exit For
            blad = False

            ' A DBNull do_NrZamWym counts as True, so the order date is required unless that flag
            ' is explicitly False; the date must be set and not earlier than the year 2000.
            If (IsDBNull(DGVdane.Rows(k).Cells("do_NrZamWym").Value) OrElse DGVdane.Rows(k).Cells("do_NrZamWym").Value) AndAlso (IsDBNull(DGVdane.Rows(k).Cells("do_DataWystZM").Value) OrElse DGVdane.Rows(k).Cells("do_DataWystZM").Value < New Date(2000, 1, 1)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_DataWystZM")
                NrDlaTip = DGVdane.Rows(k).Cells("do_DataWystZM")
                blad = True
            End If

            ' Both parties need an ILN: podaj_iln is called with 0 for do_fiid and with 1 for
            ' do_fiidodb.
            If String.IsNullOrEmpty(podaj_iln(0, DGVdane.Rows(k).Cells("do_fiid").Value)) Or String.IsNullOrEmpty(podaj_iln(1, DGVdane.Rows(k).Cells("do_fiidodb").Value)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_fiNazwa")
                NrDlaTip = DGVdane.Rows(k).Cells("do_fiNazwa")
                blad = True
            End If

            If (IsDBNull(DGVdane.Rows(k).Cells("do_NrZamWym").Value) OrElse DGVdane.Rows(k).Cells("do_NrZamWym").Value) AndAlso (IsDBNull(DGVdane.Rows(k).Cells("do_NrZam").Value) OrElse String.IsNullOrEmpty(DGVdane.Rows(k).Cells("do_NrZam").Value.ToString.Trim)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_NrZam")
                NrDlaTip = DGVdane.Rows(k).Cells("do_NrZam")
                blad = True
            End If

            ' A row marked as a duplicate needs its own date, with the same year-2000 floor as the
            ' order date.
            If DGVdane.Rows(k).Cells("do_duplikat").Value AndAlso (IsDBNull(DGVdane.Rows(k).Cells("do_DataDuplikat").Value) OrElse DGVdane.Rows(k).Cells("do_DataDuplikat").Value < New Date(2000, 1, 1)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_DataDuplikat")
                NrDlaTip = DGVdane.Rows(k).Cells("do_DataDuplikat")
                blad = True
            End If

            If blad Then
                ' Without a log the method is interactive: it stops at the first bad row and shows
                ' a tooltip. With a log it records each bad row and goes on, so every problem is
                ' listed before False is returned.
                If fmL Is Nothing Then
                    DGVdane.Focus()
                    TipShowUniGridCell(DGVdane, ToolTip1, "Brak danych !!!", NrDlaTip, True)
                    DGVdane.Focus()
                    Return False
                Else
                    fmL.ab("Dla dokumentu: " & DGVdane.Rows(k).Cells("do_NrOryg").Value & " ===> BŁAD: BRAK WSZYSTKICH WYMAGANYCH DANYCH" & Wspolne_RALSAZA.NewLine(1))
                    ok = False
                End If
            End If
        Next

        ' Any missing data stops the run before a single document is loaded, so no XML is written
        ' for any row.
        If Not ok Then Return False

        ' A document that fails to load aborts the whole run. Rows already generated earlier in
        ' this run leave the list first.
        For k = 0 To DGVdane.Rows.Count - 1
            If Demo And k > 1 Then Exit For
            Try
                gen = OSF.DokManager.WczytajDokument(DGVdane.Rows(k).Cells("do_id_org").Value)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd wczytania dokumentu Sferta GT. " + DGVdane.Rows(k).Cells("do_NrOryg").Value + " ID Dokumentu=" + DGVdane.Rows(k).Cells("do_id_org").Value.ToString, ex, Nothing, Nothing)
                SkasujDokumentyWyslanePoprawnie(DokIdList)
                Return False
            End Try
            If fmL IsNot Nothing Then
                fmL.ab(DGVdane.Rows(k).Cells("do_NrOryg").Value + "   ")
                fmL.LogToFront()
            End If
            ' fs_xml returns True on success, whatever the variable's name suggests. A DBNull
            ' order date is passed as the fixed 1900 date, and do_DataDuplikat is passed only when
            ' do_duplikat is set. The empty string and a second fixed date fill the remaining
            ' parameters.
            blad = fs_xml(gen, DGVdane.Rows(k).Cells("do_NrZam").Value, If(IsDBNull(DGVdane.Rows(k).Cells("do_DataWystZM").Value), New Date(1900, 1, 1), DGVdane.Rows(k).Cells("do_DataWystZM").Value), DGVdane.Rows(k).Cells("do_NrZamDokId").Value, DGVdane.Rows(k).Cells("do_duplikat").Value, If(DGVdane.Rows(k).Cells("do_duplikat").Value, DGVdane.Rows(k).Cells("do_DataDuplikat").Value, New Date(1900, 1, 1)), "", New Date(1900, 1, 1), DGVdane.Rows(k))

            If fmL IsNot Nothing Then
                fmL.ab(If(blad, "OK. Wygenerowano pliki XML poprawnie", "Błąd generowania plików XML") & Wspolne_RALSAZA.NewLine(1))
                ' The percent is truncated, so with 3 rows the steps are 33, 66 and 100.
                fmL.LogProcent(CInt(Int(((k + 1) / DGVdane.Rows.Count) * 100)))
            End If
            ' A failed row does not stop the loop. It makes the result False and keeps the row out
            ' of DokIdList, so the row stays in the tables.
            If Not blad Then
                ok = False
            Else
                DokIdList.Add(DGVdane.Rows(k).Cells("do_id_org").Value)
            End If


            ' The form's own bar gets the same truncated percent, whether or not a log is used.
            PGbar.Value = CInt(Int(((k + 1) / DGVdane.Rows.Count) * 100))

            ' Each loaded document is closed and its COM reference released before the next one is
            ' loaded. Exceptions here are caught and ignored, so cleanup does not end the loop.
            Try
                gen.Zamknij()
                Marshal.ReleaseComObject(gen)
                gen = Nothing
            Catch ex As Exception
            End Try

        Next
        ' Set to 100 even when Demo mode stopped the loop early.
        PGbar.Value = 100
        Me.Refresh()
        Application.DoEvents()
        PGbar.Visible = False
        ' Removal waits until after the loop so that the indexes k keep pointing at the same grid
        ' rows while documents are processed.
        SkasujDokumentyWyslanePoprawnie(DokIdList)
        If fmL Is Nothing Then
            tipshow(bt_generuj, "Zakończone.....")
            lb_GenEPP.Visible = False
        End If
        Return ok
    End Function


    ''' <summary>
    ''' For each id, removes the matching document row from DTdokumenty and every row of DTpozycje
    ''' whose ob_doid equals that id. Ids with no matching row are passed over.
    ''' </summary>
    Private Sub SkasujDokumentyWyslanePoprawnie(ByVal DokIdList As List(Of Integer))
        Dim idDOK As Integer
        For Each idDOK In DokIdList
            For Each row As DataRow In DTdokumenty.Rows
                If row.Item("do_id_org") = idDOK Then
                    row.Delete()
                    ' Exit For ends the enumeration right after Delete, so the loop does not go on
                    ' over a collection it has just changed. Only the first matching document row
                    ' is removed.
                    Exit For
                End If
            Next
            ' Each Delete breaks off the For Each, so the scan restarts from the first row after
            ' every deletion and ends only when a full pass finds no match. A document with n item
            ' rows takes n+1 passes.
            Dim PowtorzPetla As Boolean = True
            While PowtorzPetla
                PowtorzPetla = False
                For Each row As DataRow In DTpozycje.Rows
                    If row.Item("ob_doid") = idDOK Then
                        row.Delete()
                        PowtorzPetla = True
                        Exit For
                    End If
                Next
            End While
        Next
        ' Under Mono the grid keeps a row for a deleted one; the refresh rebuilds its rows.
        CType(BindingContext(DTdokumenty), CurrencyManager).Refresh()
    End Sub

    ''' <summary>
    ''' Follows the same two-pass flow as GenFS_INVOICE_File, with one more validation rule and
    ''' AwizoWysylkiXML as the generator. It returns True only when every processed row succeeded.
    ''' </summary>
    Private Function GenFSWZ_DESADV_File(fmL As LogResult) As Boolean
        Dim blad As Boolean = False
        Dim k As Integer
        Dim gen As InsERT.SuDokument
        Dim DokIdList As New List(Of Integer)
        Dim NrDlaTip As DataGridViewCell = Nothing
        Dim ok As Boolean = True

        If Demo Then Wspolne_RALSAZA.blad("Wersja Demo programu. Zapisana będzie tylko 1 pozycja towarowa." & Wspolne_RALSAZA.NewLine(1) & "Przetworzone będą maksymalnie 2 dokumenty.", Nothing, Nothing, Nothing)

        PGbar.Value = 0
        PGbar.Visible = True
        Me.Refresh()
        Application.DoEvents()

        For k = 0 To DGVdane.Rows.Count - 1
            If Demo And k > 1 Then Exit For
            blad = False

            If (IsDBNull(DGVdane.Rows(k).Cells("do_NrZamWym").Value) OrElse DGVdane.Rows(k).Cells("do_NrZamWym").Value) AndAlso (IsDBNull(DGVdane.Rows(k).Cells("do_DataWystZM").Value) OrElse DGVdane.Rows(k).Cells("do_DataWystZM").Value < New Date(2000, 1, 1)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_DataWystZM")
                NrDlaTip = DGVdane.Rows(k).Cells("do_DataWystZM")
                blad = True
            End If

            If String.IsNullOrEmpty(podaj_iln(0, DGVdane.Rows(k).Cells("do_fiid").Value)) Or String.IsNullOrEmpty(podaj_iln(1, DGVdane.Rows(k).Cells("do_fiidodb").Value)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_fiNazwa")
                NrDlaTip = DGVdane.Rows(k).Cells("do_fiNazwa")
                blad = True
            End If

            If (IsDBNull(DGVdane.Rows(k).Cells("do_NrZamWym").Value) OrElse DGVdane.Rows(k).Cells("do_NrZamWym").Value) AndAlso (IsDBNull(DGVdane.Rows(k).Cells("do_NrZam").Value) OrElse String.IsNullOrEmpty(DGVdane.Rows(k).Cells("do_NrZam").Value.ToString.Trim)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_NrZam")
                NrDlaTip = DGVdane.Rows(k).Cells("do_NrZam")
                blad = True
            End If

            If DGVdane.Rows(k).Cells("do_duplikat").Value AndAlso (IsDBNull(DGVdane.Rows(k).Cells("do_DataDuplikat").Value) OrElse DGVdane.Rows(k).Cells("do_DataDuplikat").Value < New Date(2000, 1, 1)) Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_DataDuplikat")
                NrDlaTip = DGVdane.Rows(k).Cells("do_DataDuplikat")
                blad = True
            End If

            ' Extra rule: when do_WersjaECOD is 3 or 4, the row must be marked as a duplicate, and
            ' the tip then points at do_duplikat. Or is used here, so both comparisons are
            ' evaluated.
            If (DGVdane.Rows(k).Cells("do_WersjaECOD").Value = 3 Or DGVdane.Rows(k).Cells("do_WersjaECOD").Value = 4) AndAlso Not DGVdane.Rows(k).Cells("do_duplikat").Value Then
                DGVdane.CurrentCell = DGVdane.Rows(k).Cells("do_duplikat")
                NrDlaTip = DGVdane.Rows(k).Cells("do_duplikat")
                blad = True
            End If


            If blad Then
                If fmL Is Nothing Then
                    DGVdane.Focus()
                    TipShowUniGridCell(DGVdane, ToolTip1, "Brak danych !!!", NrDlaTip, True)
                    DGVdane.Focus()
                    Return False
                Else
                    fmL.ab("Dla dokumentu: " & DGVdane.Rows(k).Cells("do_NrOryg").Value & " ===> BŁAD: BRAK WSZYSTKICH WYMAGANYCH DANYCH" & Wspolne_RALSAZA.NewLine(1))
                    ok = False
                End If
            End If
        Next

        If Not ok Then Return False
        For k = 0 To DGVdane.Rows.Count - 1
            If Demo And k > 1 Then Exit For
            Try
                gen = OSF.DokManager.WczytajDokument(DGVdane.Rows(k).Cells("do_id_org").Value)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd wczytania dokumentu Sferta GT. " + DGVdane.Rows(k).Cells("do_NrOryg").Value + " ID Dokumentu=" + DGVdane.Rows(k).Cells("do_id_org").Value.ToString, ex, Nothing, Nothing)
                SkasujDokumentyWyslanePoprawnie(DokIdList)
                Return False
            End Try
            If fmL IsNot Nothing Then
                fmL.ab(DGVdane.Rows(k).Cells("do_NrOryg").Value + "   ")
                fmL.LogToFront()
            End If

            ' Besides the order data, this call also passes do_DataWyst and do_NumerWZ. IIf
            ' evaluates both branches, so do_DataDuplikat is read even when the row is not a
            ' duplicate.
            blad = AwizoWysylkiXML(gen, DGVdane.Rows(k).Cells("do_NrZam").Value, DGVdane.Rows(k).Cells("do_DataWyst").Value,
                                   If(IsDBNull(DGVdane.Rows(k).Cells("do_DataWystZM").Value), New Date(1900, 1, 1), DGVdane.Rows(k).Cells("do_DataWystZM").Value),
                                   DGVdane.Rows(k).Cells("do_NrZamDokId").Value,
                                   DGVdane.Rows(k).Cells("do_duplikat").Value,
                                   IIf(DGVdane.Rows(k).Cells("do_duplikat").Value, DGVdane.Rows(k).Cells("do_DataDuplikat").Value, New Date(1900, 1, 1)), DGVdane.Rows(k), DGVdane.Rows(k).Cells("do_NumerWZ").Value)

            If fmL IsNot Nothing Then
                fmL.ab(If(blad, "OK. Wygenerowano pliki XML poprawnie", "Błąd generowania plików XML") & Wspolne_RALSAZA.NewLine(1))
                fmL.LogProcent(CInt(Int(((k + 1) / DGVdane.Rows.Count) * 100)))
            End If
            ' True means success here as well. The branches are in the reverse order from the
            ' invoice method, with the same effect.
            If blad Then
                DokIdList.Add(DGVdane.Rows(k).Cells("do_id_org").Value)
            Else
                ok = False
            End If

            PGbar.Value = CInt(Int(((k + 1) / DGVdane.Rows.Count) * 100))

            Try
                gen.Zamknij()
                Marshal.ReleaseComObject(gen)
                gen = Nothing
            Catch ex As Exception
            End Try

        Next
        PGbar.Value = 100
        Me.Refresh()
        Application.DoEvents()
        PGbar.Visible = False
        ' As in the invoice method, only rows that got their XML are removed from DTdokumenty and
        ' DTpozycje.
        SkasujDokumentyWyslanePoprawnie(DokIdList)
        If fmL Is Nothing Then
            tipshow(bt_generuj, "Zakończone.....")
            lb_GenEPP.Visible = False
        End If
        Return ok
    End Function

End Class
