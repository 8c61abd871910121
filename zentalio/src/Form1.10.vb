' Loads documents picked in the Sfera GT document picker, or given as a list of ids, into the
' DTdokumenty table as new rows, then refreshes the grid. DodajFSWZ_DT handles the subtype sets
' chosen by DokumentWZ and looks up the linked order. DodajZD_DT handles documents of main type 15
' and copies their fields directly. Both methods get the id list, load each document through
' OSF.DokManager and ask the user about duplicates via spr_powt_fs. They then fill a row, close
' and release the COM objects, and finish with zrob_kolory. The form field dt2picker is set False
' while rows are being added and back to True at the end of a full run.
Imports System.Security.Cryptography
Imports fenrerex.Wspolne_RALSAZA
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "Zmienne"
    'Zmienne globalne w klasie
#End Region
#Region "Dodawanie nowych pozycji i modyfikacja zindywidualizowana"
#Region "Wczytania dokumentow"
    ''' <summary>
    ''' DokumentWZ picks both the subtype set offered in the picker and the chain of linked-document
    ''' lookups. CzyAwizo picks how the do_NumerWZ advice number is built. Rows are appended to
    ''' DTdokumenty one per loaded document, and nothing is returned.
    ''' </summary>
    Private Sub DodajFSWZ_DT(DokumentWZ As Boolean, CzyAwizo As Boolean, Optional lDokListNavi As List(Of Integer) = Nothing)
        Dim DTTEMP, dt2 As New DataTable
        Dim dodTyp() As Integer
        If DokumentWZ Then
            ' Subtype codes passed to the picker together with
            ' RodzajWyboruDokumentowEnum.PodtypyDokumentow, so only these subtypes can be chosen.
            dodTyp = {720896, 720897, 720898}
        Else
            dodTyp = {131072, 131073, 131074}
        End If
        Dim qs, Nrawizo, Dokex As String
        Dim WierszDT As DataRow
        Dim Dok As InsERT.SuDokument
        Dim kontr As InsERT.Kontrahent
        Dim wersjakategorii, i, idzam, idWZ, ZAMCOidz, ZamOdbDokID As Integer
        Dim DaneZK As cDokumentDaneKhZK
        Dim CodeByBuyer, numerMagazynu, NrAwDoRodzEd, NIPODB As String
        Dim DataZam, DataAcceptacjiProduk As Date
        Dim m_GTDokListParam As List(Of GT_DokList.StrDokResult)
        ' Template shared by all linked-document lookups: XXXX is replaced with a document id and
        ' YYYY with a document type, and every lookup refills the same DTTEMP.
        qs = "SELECT DokPow.dok_Id,DokPow.dok_DataWyst,DokPow.dok_Typ,DokPow.dok_Podtyp,DokPow.dok_NrPelny,DokPow.dok_NrPelnyOryg,DokPow.dok_KwWartosc " & "FROM dbo.vwDokPowiazane AS DokPow " & "WHERE pow_Id=XXXX AND dok_typ=YYYY"
        dt2picker = False
        Try
            ' When the caller supplies ids, the picker is skipped and only DokId is set in each
            ' result; the other fields keep their defaults.
            If lDokListNavi Is Nothing Then
                m_GTDokListParam = GT_DokList.GTDokListInit(Me,
                    Myconn.SqlConn,
                    dodTyp,
                    GT_DokList.RodzajWyboruDokumentowEnum.PodtypyDokumentow,
                    True,
                    OSF.MagazynId(), True,
                    "DokWybrFS",
                    True,
                    True,
                    True,
                    True,
                    False, "", 0, True)
            Else
                m_GTDokListParam = New List(Of GT_DokList.StrDokResult)
                For Each navi In lDokListNavi
                    Dim gtdokparam = New GT_DokList.StrDokResult
                    gtdokparam.DokId = navi
                    m_GTDokListParam.Add(gtdokparam)
                Next
            End If
        Catch exp As Exception
            ' A picker failure ends the method before any row is added.
            blad("Błąd wyboru dokumentu", exp, Nothing, Nothing)
            Exit Sub
        End Try
        numerMagazynu = ""
        NIPODB = ""
        For Each Element In m_GTDokListParam
            ' All per-document values are reset here so that an order number, NIP or date found
            ' for one document cannot carry over into the next row.
            NrAwDoRodzEd = ""
            ZAMCOidz = -1
            DaneZK = Nothing
            Nrawizo = ""
            numerMagazynu = ""
            CodeByBuyer = ""
            NIPODB = ""
            i = Element.DokId
            kontr = Nothing
            Dok = Nothing
            Dim InsertDokument As Boolean = True
            Dokex = ""
            idzam = -1
            ' 1900-01-01 marks "no date found"; later checks compare against it or against earlier
            ' thresholds to decide on fallbacks and DBNull.
            DataZam = New Date(1900, 1, 1)
            DataAcceptacjiProduk = New Date(1900, 1, 1)
            Try
                Dok = OSF.DokManager.WczytajDokument(i)
            Catch exp As Exception
                blad("Błąd wczytania dokumentu o ID: " & i.ToString, exp, Nothing, Nothing)
                ' A load failure leaves the method entirely: rows already added stay in
                ' DTdokumenty, the remaining documents are not processed and the closing UI steps
                ' after the loop do not run.
                Exit Sub
            End Try
            If Dok.Identyfikator Is Nothing Then
                blad("Błąd dodawania dokumentów. Błąd Sfera", Nothing, Nothing, Nothing)
                Exit Sub
            End If
            ' Answering No only clears InsertDokument; the document still passes the contractor
            ' check and is closed and released below.
            If spr_powt_fs(CInt(Dok.Identyfikator)) Then
                If MsgBox("Dokument o numerze: " & Dok.NumerPelny & " jest już dodany. Dodać ponownie ?", vbYesNo, Reg_Proj) = vbNo Then
                    InsertDokument = False
                End If
            End If
            ' A document without a recipient or a contractor stops the whole method, even when the
            ' user has just declined to re-add it.
            If Dok.OdbiorcaId Is Nothing OrElse IsDBNull(Dok.OdbiorcaId) OrElse Dok.KontrahentId Is Nothing OrElse IsDBNull(Dok.KontrahentId) Then
                blad("Błąd dodawania dokumentów. Wybrano dokument bez kontrahenta.", Nothing, Nothing, Nothing)
                Exit Sub
            End If
            ' The EDI version of the contractor is stored in do_WersjaECOD and, when it is 3 or 4,
            ' switches CzyAwizo to the AUTO advice-number format.
            wersjakategorii = PodajWersjaEDI(Dok.KontrahentId)
            If InsertDokument Then
                Try
                    ' Order lookup chain for WZ mode: first a directly linked type 16 document
                    ' (called ZK in the error texts). Failing that, a linked type 2 document and
                    ' then its own linked type 16. A lookup counts only when exactly one row comes
                    ' back; zero or several rows fall through, leaving idzam at -1.
                    If DokumentWZ Then
                        If sql_select(True, DTTEMP, qs.Replace("XXXX", CInt(Dok.Identyfikator).ToString).Replace("YYYY", 16), "Błąd odczytu dokumentu powiązanego ZK do WZ") Then
                            If DTTEMP.Rows.Count = 1 Then 'Jeżeli mamy ZK powiązane
                                ' The order number prefers the trimmed dok_NrPelnyOryg and falls
                                ' back to dok_NrPelny when the original number is DBNull or blank.
                                Dokex = IIf(IsDBNull(DTTEMP.Rows(0).Item("dok_NrPelnyOryg")) OrElse String.IsNullOrEmpty(DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim),
                                    DTTEMP.Rows(0).Item("dok_NrPelny").ToString.Trim, DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim)
                                DataZam = CDate(DTTEMP.Rows(0).Item("dok_DataWyst"))
                                idzam = DTTEMP.Rows(0).Item("dok_Id")
                                ' Jumps past the remaining lookups once an order is found, so the
                                ' first successful step of the chain wins.
                                GoTo uzupelnijdane
                            End If
                        End If
                        If sql_select(True, DTTEMP, qs.Replace("XXXX", CInt(Dok.Identyfikator).ToString).Replace("YYYY", 2), "Błąd odczytu dokumentu powiązanego WZ") Then
                            If DTTEMP.Rows.Count = 1 Then 'Jeżeli mamy WZ powiązane
                                idWZ = DTTEMP.Rows(0).Item("dok_id")
                                If sql_select(True, DTTEMP, qs.Replace("XXXX", idWZ.ToString).Replace("YYYY", 16), "Błąd odczytu dokumentu powiązanego ZK do FS") Then
                                    If DTTEMP.Rows.Count = 1 Then
                                        Dokex = IIf(IsDBNull(DTTEMP.Rows(0).Item("dok_NrPelnyOryg")) OrElse String.IsNullOrEmpty(DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim),
                                            DTTEMP.Rows(0).Item("dok_NrPelny").ToString.Trim, DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim)
                                        DataZam = CDate(DTTEMP.Rows(0).Item("dok_DataWyst"))
                                        idzam = CInt(DTTEMP.Rows(0).Item("dok_Id"))
                                        GoTo uzupelnijdane
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Same chain for the other mode, except that the intermediate document is
                        ' looked up as type 11 instead of type 2.
                        If sql_select(True, DTTEMP, qs.Replace("XXXX", CInt(Dok.Identyfikator).ToString).Replace("YYYY", 16), "Błąd odczytu dokumentu powiązanego zamówienia") Then
                            If DTTEMP.Rows.Count = 1 Then 'Jeżeli mamy ZK powiązane
                                Dokex = IIf(IsDBNull(DTTEMP.Rows(0).Item("dok_NrPelnyOryg")) OrElse String.IsNullOrEmpty(DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString),
                                    DTTEMP.Rows(0).Item("dok_NrPelny").ToString.Trim, DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim)
                                DataZam = CDate(DTTEMP.Rows(0).Item("dok_DataWyst"))
                                idzam = CInt(DTTEMP.Rows(0).Item("dok_Id"))
                                GoTo uzupelnijdane
                            End If
                        End If
                        If sql_select(True, DTTEMP, qs.Replace("XXXX", CInt(Dok.Identyfikator).ToString).Replace("YYYY", 11), "Błąd odczytu dokumentu powiązanego WZ") Then
                            If DTTEMP.Rows.Count = 1 Then 'Jeżeli mamy WZ powiązane
                                idWZ = DTTEMP.Rows(0).Item("dok_id")
                                If sql_select(True, DTTEMP, qs.Replace("XXXX", idWZ.ToString).Replace("YYYY", 16), "Błąd odczytu dokumentu powiązanego ZK do WZ") Then
                                    If DTTEMP.Rows.Count = 1 Then
                                        Dokex = IIf(IsDBNull(DTTEMP.Rows(0).Item("dok_NrPelnyOryg")) OrElse String.IsNullOrEmpty(DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim),
                                            DTTEMP.Rows(0).Item("dok_NrPelny").ToString.Trim, DTTEMP.Rows(0).Item("dok_NrPelnyOryg").ToString.Trim)
                                        DataZam = CDate(DTTEMP.Rows(0).Item("dok_DataWyst"))
                                        idzam = CInt(DTTEMP.Rows(0).Item("dok_Id"))
                                        GoTo uzupelnijdane
                                    End If
                                End If
                            End If
                        End If
                    End If
' Reached both by GoTo after a found order and by falling through after every lookup failed, in
' which case idzam is still -1 and Dokex is empty.
uzupelnijdane:
                    ' DaneZK stays Nothing without an order, so CodeByBuyer remains empty and the
                    ' AUTO advice number below becomes an empty string.
                    If idzam > 0 Then
                        DaneZK = PodajDaneDokumentuzZK(Dok, idzam, 1, Dokex, DataZam, False)
                    End If
                    WierszDT = DTdokumenty.NewRow()
                    ' ZamOdbDokID keeps the id of the most recently created row after the loop
                    ' ends and is used there to find that row in the grid.
                    ZamOdbDokID = newiddok()
                    WierszDT("do_id") = ZamOdbDokID
                    WierszDT("do_id_org") = Dok.Identyfikator
                    kontr = OSF.KhManager.WczytajKontrahenta(Dok.KontrahentId)
                    WierszDT("do_finazwa") = kontr.Nazwa
                    WierszDT("do_fiid") = kontr.Identyfikator
                    WierszDT("do_WersjaECOD") = wersjakategorii
                    ' For type 2 subtype 2 the recipient is taken from the single type 11 document
                    ' whose dok_DoDokId points at this one, if it has a recipient; otherwise the
                    ' document's own recipient is used.
                    If Dok.Typ = 2 AndAlso Dok.Podtyp = 2 Then
                        If sql_select(True, dt2, "SELECT dok_id, dok_NrPelny, dok_DoDokId, dok_OdbiorcaId, dok_DoDokNrPelny FROM dbo.dok__dokument WHERE dok_Typ=11 and dok_DoDokId=" & CInt(Dok.Identyfikator).ToString, "Bład sprawdzania WZ do FS zbiorczej") AndAlso dt2.Rows.Count = 1 AndAlso Not (IsDBNull(dt2.Rows(0).Item("dok_OdbiorcaId"))) Then
                            WierszDT("do_fiidodb") = dt2.Rows(0).Item("dok_OdbiorcaId")
                        Else
                            WierszDT("do_fiidodb") = Dok.OdbiorcaId
                        End If
                    Else
                        WierszDT("do_fiidodb") = Dok.OdbiorcaId
                    End If

                    WierszDT("do_DataWyst") = Dok.DataWystawienia
                    ' WZ mode takes the issue date as the delivery date; otherwise
                    ' DokDataZakonczeniaDostawy is asked, and a 1900 sentinel result falls back to
                    ' the issue date.
                    If DokumentWZ Then
                        DataAcceptacjiProduk = Dok.DataWystawienia
                    Else
                        DataAcceptacjiProduk = DokDataZakonczeniaDostawy(Dok.Identyfikator)
                    End If
                    If DataAcceptacjiProduk = New Date(1900, 1, 1) Then
                        DataAcceptacjiProduk = Dok.DataWystawienia
                    End If
                    WierszDT("do_NrOryg") = Dok.NumerPelny
                    WierszDT("do_Duplikat") = False
                    WierszDT("do_WartBrutto") = Dok.WartoscBrutto
                    If Not (DaneZK Is Nothing) Then
                        CodeByBuyer = DaneZK.CodeByBuyer
                    End If
                    ' AUTO format: CodeByBuyer, then the delivery date as six yyMMdd digits, then
                    ' AUTO; for example a code ABC gives ABC, six date digits and AUTO.
                    If CzyAwizo AndAlso (wersjakategorii = 3 Or wersjakategorii = 4) Then
                        If Not (DaneZK Is Nothing) Then
                            Nrawizo = CodeByBuyer & DataAcceptacjiProduk.ToString("yyMMdd") & "AUTO"
                        Else
                            Nrawizo = ""
                        End If
                    Else
                        ' Otherwise the document number is the default. In the non-WZ mode without
                        ' CzyAwizo, an order found above supplies its own advice number and, if
                        ' later than the threshold, its advice date.
                        Nrawizo = Dok.NumerPelny.ToString.Trim
                        If Not DokumentWZ Then
                            If CzyAwizo = False AndAlso idzam > 0 Then
                                NrAwDoRodzEd = PodajNumerAwizo(idzam)
                            End If
                            If CzyAwizo = False AndAlso idzam > 0 Then
                                Dim DataAwizo As Date = PodajDateAwizo(idzam)
                                If DataAwizo > New Date(2010, 1, 1) Then
                                    DataAcceptacjiProduk = DataAwizo
                                End If
                            End If
                            If Not String.IsNullOrEmpty(NrAwDoRodzEd) Then
                                Nrawizo = NrAwDoRodzEd
                            ElseIf konf.VInt9 > 0 OrElse konf.VInt9 = -1 Then
                                Nrawizo = PodajNumeryWZ(Dok)
                            End If
                        End If
                    End If
                    WierszDT("do_DataDostawy") = DataAcceptacjiProduk
                    WierszDT("do_DataWZ") = DataAcceptacjiProduk
                    'Modyfikacja numeru dokumentu dostawcy (Zmiana nazwy faktury lub usunięcie oryginału z numeru)
                    numerMagazynu = kontr.NIP.ToString.Replace("-", "").Replace(" ", "").Replace("PL", "")
                    If Not (IsDBNull(Dok.OdbiorcaId)) AndAlso Not (Dok.OdbiorcaId Is Nothing) Then
                        ' Reads the recipient NIP from the address record with adr_TypAdresu=1. A
                        ' failed query resets it to an empty string before the same stripping is
                        ' applied.
                        If Not (Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, NIPODB, "SELECT adr_NIP FROM dbo.adr__Ewid WHERE adr_TypAdresu=1 AND adr_IdObiektu=" & CInt(Dok.OdbiorcaId).ToString, "adr_NIP", Nothing, Nothing, 1500)) Then
                            NIPODB = ""
                        End If
                        NIPODB = NIPODB.Replace("-", "").Replace(" ", "").Replace("PL", "")
                    End If
                    ' NumerPelnyObciety gets both NIPs to adjust the advice number, which obetnij
                    ' then limits to 35 characters for do_NumerWZ.
                    Nrawizo = NumerPelnyObciety(Nrawizo, numerMagazynu, NIPODB)
                    WierszDT("do_NumerWZ") = obetnij(Nrawizo, 35)
                    ' The order reference is dropped when either NIP is in the konf.VStrL9 list,
                    ' or when no order number was found and konf2.VBool5 is set. Resetting DataZam
                    ' to the sentinel makes do_DataWystZm DBNull below.
                    If NIPZawarty(konf.VStrL9, numerMagazynu, NIPODB) OrElse (String.IsNullOrEmpty(Dokex) AndAlso konf2.VBool5) Then
                        'Jeżeli jest zawarty jakikolwiek NIP z wyłuczeń
                        Dokex = ""
                        WierszDT("do_NrZamWym") = False
                        DataZam = New Date(1900, 1, 1)
                    Else
                        'Jeżeli nie ma żadnego z NIPów z wyłączeń to sprawdzamy zablokowanie zamówień od dostawcy
                        Select Case konf.VMoney5
                            Case 0
                                WierszDT("do_NrZamWym") = True
                            Case 1
                                If DataZam < New Date(2010, 1, 1) Then
                                    DataZam = Dok.DataWystawienia
                                End If
                                If String.IsNullOrEmpty(Dokex.Trim) Then Dokex = "brak"
                                WierszDT("do_NrZamWym") = True
                            Case 2
                                WierszDT("do_NrZamWym") = False
                            Case Else
                                WierszDT("do_NrZamWym") = True
                        End Select
                    End If
                    WierszDT("do_DokTyp") = Dok.Typ
                    ' ZAMCOidz is never changed after its reset, so do_NumerAWDnia is always -1
                    ' here.
                    WierszDT("do_NumerAWDnia") = ZAMCOidz
                    WierszDT("do_DokPodTyp") = Dok.Podtyp
                    WierszDT("do_NrZamDokId") = idzam
                    WierszDT("do_CodeByBuyer") = CodeByBuyer
                    WierszDT("do_NrZam") = obetnij(Dokex, 35)
                    ' Any order date before 2000, including the 1900 sentinel, is stored as DBNull
                    ' rather than as a date.
                    If DataZam < New Date(2000, 1, 1) Then
                        WierszDT("do_DataWystZm") = DBNull.Value
                    Else
                        WierszDT("do_DataWystZm") = DataZam
                    End If
                    ' The row is added only after every column is set, so an exception in the
                    ' block above leaves no partial row in the table.
                    DTdokumenty.Rows.Add(WierszDT)
                Catch exp As Exception
                    ' A failure while filling the row only shows a message; the loop goes on with
                    ' the next document.
                    MsgBox("Błąd Sfera GT wczytania dokumentu o ID: " & i.ToString & " Opis błędu: " & exp.Message, vbCritical, Reg_Proj)
                End Try
            End If
            ' kontr and Dok are closed and released on every pass, including documents skipped as
            ' duplicates, so no COM reference outlives its iteration.
            If Not (kontr Is Nothing) Then
                kontr.Zamknij()
                Marshal.ReleaseComObject(kontr)
            End If
            If Not (Dok Is Nothing) Then
                Dok.Zamknij()
                Marshal.ReleaseComObject(Dok)
            End If
        Next
        ' The Sfera window state is reset only when the picker was actually shown.
        If lDokListNavi Is Nothing Then OSF.SetActiveWindowsSfera(False, Me)
        zrob_kolory()
        dt2picker = True
        PGbar.Value = 0 : PGbar.Visible = False : lb_GenEPP.Visible = True
        ' Only the last added row is examined. If the NIPs of the last processed document are in
        ' konf.VStr2, that row's order-number cell is selected and the extra edit panel is opened
        ' for it. DoEvents lets the grid and the panel process the selection before the focus
        ' moves to tx_DodZamNR.
        If (ZamOdbDokID > 0 AndAlso NIPZawarty(konf.VStr2, numerMagazynu, NIPODB)) Then
            For idx As Integer = 0 To DGVdane.Rows.Count - 1
                If DGVdane.Rows(idx).Cells("do_id").Value = ZamOdbDokID Then
                    DGVdane.CurrentCell = DGVdane.Rows(idx).Cells("do_NrZam")
                    Application.DoEvents()
                    bt_DodatkoweEdytuj_Click(Nothing, Nothing)
                    Application.DoEvents()
                    tx_DodZamNR.Focus()
                    Exit Sub
                End If
            Next
        Else
            DGVdane.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Simpler counterpart for documents of main type 15: there are no linked-order lookups, NIP
    ''' handling or advice numbers. The row gets the direct header fields, including net value,
    ''' remarks and the completion deadline.
    ''' </summary>
    Private Sub DodajZD_DT(Optional lDokListNavi As List(Of Integer) = Nothing)
        Dim WierszDT As DataRow
        Dim Dok As InsERT.SuDokument = Nothing
        Dim kontr As InsERT.Kontrahent = Nothing
        Dim m_GTDokListParam As List(Of GT_DokList.StrDokResult)
        dt2picker = False
        Try
            If lDokListNavi Is Nothing Then
                ' The picker is opened on main type 15 with its subtypes loaded, under a separate
                ' saved picker name from the other method.
                m_GTDokListParam = GT_DokList.GTDokListInit(Me,
                    Myconn.SqlConn,
                    {15},
                    GT_DokList.RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy,
                    True,
                    OSF.MagazynId(),
                    True,
                    "DokWybrZD",
                    True,
                    True,
                    True,
                    True,
                    True, "", 1, True)
            Else
                m_GTDokListParam = New List(Of GT_DokList.StrDokResult)
                For Each navi In lDokListNavi
                    Dim gtdokparam = New GT_DokList.StrDokResult
                    gtdokparam.DokId = navi
                    m_GTDokListParam.Add(gtdokparam)
                Next
            End If
        Catch exp As Exception
            blad("Błąd wyboru dokumentu", exp, Nothing, Nothing)
            Exit Sub
        End Try
        Dim i As Integer
        For Each Element In m_GTDokListParam
            i = Element.DokId
            Dim InsertDokument As Boolean = True
            Try
                Dok = OSF.DokManager.WczytajDokument(i)
            Catch exp As Exception
                blad("Błąd wczytania dokumentu o ID: " & i.ToString, exp, Nothing, Nothing)
                Exit Sub
            End Try
            If Dok.Identyfikator Is Nothing Then
                blad("Błąd dodawania dokumentów. Błąd Sfera", Nothing, Nothing, Nothing)
                Exit Sub
            End If
            If spr_powt_fs(CInt(Dok.Identyfikator)) Then
                If MsgBox("Dokument o numerze: " + Dok.NumerPelny + " jest już dodany. Dodać ponownie ?", vbYesNo, Reg_Proj) = vbNo Then
                    InsertDokument = False
                End If
            End If
            ' Unlike the missing-contractor check in DodajFSWZ_DT, a wrong type only skips this
            ' document, and the loop continues with the next one.
            If Dok.Typ <> 15 Then
                blad("Wybrany dokument: " + Dok.NumerPelny + vbCrLf + "Nie jest zamówieniem do dostawcy !!!", Nothing, Nothing, Nothing)
                InsertDokument = False
            End If
            If InsertDokument Then
                Try
                    WierszDT = DTdokumenty.NewRow()
                    WierszDT("do_id") = newiddok()
                    WierszDT("do_id_org") = Dok.Identyfikator
                    kontr = OSF.KhManager.WczytajKontrahenta(Dok.KontrahentId)
                    WierszDT("do_finazwa") = kontr.Nazwa
                    WierszDT("do_fiid") = kontr.Identyfikator
                    WierszDT("do_fiidodb") = Dok.OdbiorcaId
                    WierszDT("do_DataWyst") = Dok.DataWystawienia
                    ' The completion deadline is copied only when it is not DBNull; otherwise the
                    ' column keeps its default.
                    If Not (IsDBNull(Dok.TerminRealizacji)) Then WierszDT("do_TerminReal") = Dok.TerminRealizacji
                    WierszDT("do_NrOryg") = Dok.NumerPelny
                    WierszDT("do_Duplikat") = False
                    WierszDT("do_WartNetto") = Dok.WartoscNetto
                    WierszDT("do_WartBrutto") = Dok.WartoscBrutto
                    WierszDT("do_uwagi") = Dok.Uwagi.ToString
                    WierszDT("do_fiidodb") = Dok.OdbiorcaId
                    DTdokumenty.Rows.Add(WierszDT)
                Catch exp As Exception
                    MsgBox("Błąd Sfera GT wczytania dokumentu o ID: " & i.ToString & " Opis błędu: " & exp.Message, vbCritical, Reg_Proj)
                End Try
            End If
            ' Dok and kontr are declared outside the loop, so they are set back to Nothing after
            ' release. Otherwise a failure on the next pass before reassignment would close an
            ' already released object.
            If Not (Dok Is Nothing) Then
                Dok.Zamknij()
                Marshal.ReleaseComObject(Dok)
                Dok = Nothing
            End If
            If Not (kontr Is Nothing) Then
                kontr.Zamknij()
                Marshal.ReleaseComObject(kontr)
                kontr = Nothing
            End If
        Next
        ' Unlike DodajFSWZ_DT, this method never restores the Sfera window state and always
        ' returns focus to the grid.
        zrob_kolory()
        dt2picker = True
        PGbar.Value = 0 : PGbar.Visible = False : lb_GenEPP.Visible = True
        DGVdane.Focus()
    End Sub
#End Region


#End Region


End Class
