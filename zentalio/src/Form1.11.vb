' Builds rows of the DTdokumenty table from Sfera documents of two kinds: correction documents
' (type 6) and type 16 documents. Each document comes either from the GT_DokList picker or from a
' supplied list of ids. Each id is loaded through OSF.DokManager, checked against rows already
' added via spr_powt_fs, mapped into a new DataRow, and then closed and released as a COM object.
' For corrections, linked documents in vwDokPowiazane lead to the related order. Settings in konf
' and konf2, together with buyer and receiver NIP matching in NIPZawarty, decide the return
' reason, order number, WZ number and return-document fields. Both loaders clear dt2picker while
' they work and refresh the grid colours and progress UI afterwards.
Imports ADODB.Command
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports DokDaneCOMobjects
Imports System.Drawing.Color
Imports Microsoft.Win32
Imports System.Threading.Thread
Imports System.Security.Cryptography
Imports ICSharpCode.SharpZipLib.Zip


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When lDokListNavi is given, the picker is skipped and only DokId is filled in each
    ''' StrDokResult; the other result fields keep their defaults and are not read below.
    ''' </summary>
    Private Sub DodajKFS_DT(Optional ByVal lDokListNavi As List(Of Integer) = Nothing) 'Odczyt korekt faktur sprzedazy i dodanie ich do DT
        Dim lDokWyb As List(Of GT_DokList.StrDokResult)
        Dim dokID As Integer
        Dim SuDok As InsERT.SuDokument
        Dim kons As InsERT.Kontrahent
        Dim RekDT As DataRow
        Dim idZam As Integer
        Dim StatusOK As Boolean
        Dim NrOryg As String
        Dim DataWystZam As DateTime
        Dim iddok As Integer = 0
        Dim NrZamNowy As String
        Dim WSTLPL As Boolean = False
        Dim ZWSerwis As Boolean = False
        Dim Odbiorca As Boolean
        Dim NIP As String = ""
        Dim NIPOdb As String = ""
        Dim DataWST As Date
        Dim DataZKPow As Date
        Dim wersjaECOD As Integer
        Dim NrWZ As String
        Dim dt As DataTable = New DataTable
        Dim DowodZwrotuTxt As String
        Dim DowodZwrotuTxtSQL As String
        Dim DowodZwrotuDataSQL As String = ""
        Dim DowodZwrotu As Date = New Date(1900, 1, 1)
        Dim dt2 As DataTable = New DataTable
        ' Template for linked-document lookups: XXXX becomes the pow_Id of the document whose
        ' links are searched, and YYYY becomes the wanted dok_typ. Both are replaced by plain
        ' text, so the template itself is never changed between uses.
        Dim strSQL As String = "SELECT DokPow.dok_Id,DokPow.dok_DataWyst,DokPow.dok_Typ,DokPow.dok_Podtyp,DokPow.dok_NrPelny,DokPow.dok_NrPelnyOryg,DokPow.dok_KwWartosc FROM dbo.vwDokPowiazane AS DokPow WHERE pow_Id=XXXX AND dok_typ=YYYY"
        Dim FVPZKiDok As Integer
        dt2picker = False

        Try
            ' The picker is limited to main type 6 with its subtypes and to the current store from
            ' OSF.MagazynId().
            If lDokListNavi Is Nothing Then
                lDokWyb = GT_DokList.GTDokListInit(Me, Myconn.SqlConn,
                                                   New Integer() {6},
                                                   GT_DokList.RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy,
                                                   True, OSF.MagazynId(), True,
                                                   "DokWybrKFS",
                                                   True, True,
                                                   True, True, False, "", 0, True)
            Else
                lDokWyb = New List(Of GT_DokList.StrDokResult)
                For Each lPoz In lDokListNavi
                    Dim lNow As New GT_DokList.StrDokResult
                    lNow.DokId = lPoz
                    lDokWyb.Add(lNow)
                Next
            End If

        Catch ex As Exception
            ' A picker failure aborts before any row is touched.
            Wspolne_RALSAZA.blad("Błąd wyboru dokumentu", ex, Nothing, Nothing)
            Exit Sub
        End Try

        For Each StrDok In lDokWyb
            ' Everything that is assigned only conditionally is reset here so values from the
            ' previous document cannot leak into this row. 1900-01-01 is the "no date" marker and
            ' is tested against later.
            Dim DaneZK As cDokumentDaneKhZK = Nothing
            Dim NrZKListPow As String = ""
            Dim CodeByBuyer As String = ""
            dokID = StrDok.DokId
            SuDok = Nothing
            kons = Nothing
            NrZamNowy = ""
            NrWZ = ""
            idZam = -1
            StatusOK = True
            DataWystZam = New Date(1900, 1, 1)
            NrOryg = ""
            DataWST = New Date(1900, 1, 1)
            WSTLPL = False
            ZWSerwis = False
            NIPOdb = ""
            DowodZwrotu = New Date(1900, 1, 1)
            Try
                SuDok = OSF.DokManager.WczytajDokument(dokID)
            Catch ex As Exception
                ' A load failure ends the whole method. Rows already added stay in DTdokumenty,
                ' but the closing steps after the loop (zrob_kolory, dt2picker reset, focus) do
                ' not run.
                Wspolne_RALSAZA.blad("Błąd wczytania dokumentu o ID: " & dokID.ToString, ex, Nothing, Nothing)
                Exit Sub
            End Try
            If SuDok.Identyfikator Is Nothing Then
                Wspolne_RALSAZA.blad("Błąd dodawania dokumentów. Błąd Sfera", Nothing, Nothing, Nothing)
                Exit Sub
            End If
            ' For a document already in the table the user is asked. Answering No skips row
            ' building, but the COM objects are still closed below.
            If spr_powt_fs(SuDok.Identyfikator) Then
                If MsgBox("Dokument o numerze: " + SuDok.NumerPelny + " jest już dodany. Dodać ponownie ?", vbYesNo, Reg_Proj) = vbNo Then
                    StatusOK = False
                End If
            End If

            If StatusOK Then
                Try
                    ' NrOryg and DataWST describe the corrected document. When they are absent,
                    ' DataWST keeps the 1900 marker and is later written as DBNull.
                    If Not SuDok.DoDokumentuNumerPelny Is Nothing And Not IsDBNull(SuDok.DoDokumentuNumerPelny) Then
                        NrOryg = SuDok.DoDokumentuNumerPelny 'Numer pelny korygowanego dokumentu
                    End If
                    If Not SuDok.DoDokumentuDataWystawienia Is Nothing And Not IsDBNull(SuDok.DoDokumentuDataWystawienia) Then
                        DataWST = SuDok.DoDokumentuDataWystawienia
                    End If
                    ' The order is found in two steps. First, exactly one type 16 row linked
                    ' directly to the corrected document. Failing that, exactly one type 11 row,
                    ' then exactly one type 16 row linked to it. Zero or several matches leave
                    ' idZam at -1, so no order data is used.
                    If Not SuDok.DoDokumentuId Is Nothing AndAlso Not IsDBNull(SuDok.DoDokumentuId) Then 'jezeli korekta - szukam dokumentu powiazanego
                        Dim SuDokObj As InsERT.SuDokument
                        SuDokObj = OSF.DokManager.WczytajDokument(SuDok.DoDokumentuId)
                        If sql_select(True, dt2, strSQL.Replace("XXXX", SuDokObj.Identyfikator.ToString()).Replace("YYYY", "16"),
                                      "Błąd odczytu dokumentu powiązanego zamówienia") _
                            AndAlso dt2.Rows.Count = 1 Then 'ZK bezposrednio
                            ' The original number is preferred. A DBNull or empty dok_NrPelnyOryg
                            ' turns into "" through ToString, so dok_NrPelny is used instead.
                            NrZamNowy = IIf(String.IsNullOrEmpty(dt2.Rows(0).Item("dok_NrPelnyOryg").ToString),
                                                    dt2.Rows(0).Item("dok_NrPelny").ToString,
                                                    dt2.Rows(0).Item("dok_NrPelnyOryg").ToString)
                            If Not IsDBNull(dt2.Rows(0).Item("dok_DataWyst")) Then DataWystZam = dt2.Rows(0).Item("dok_DataWyst")
                            If Not IsDBNull(dt2.Rows(0).Item("dok_id")) Then idZam = dt2.Rows(0).Item("dok_id")
                        ElseIf sql_select(True, dt2, strSQL.Replace("XXXX", SuDokObj.Identyfikator.ToString()).Replace("YYYY", "11"),
                                          "Błąd odczytu dokumentu powiązanego WZ") _
                            AndAlso dt2.Rows.Count = 1 Then 'ZK przez WZ
                            ' The type 11 row's id becomes the pow_Id of the next lookup, moving
                            ' one link further along the chain.
                            FVPZKiDok = dt2.Rows(0).Item("dok_id")
                            If sql_select(True, dt2, strSQL.Replace("XXXX", FVPZKiDok.ToString()).Replace("YYYY", "16"),
                                      "Błąd odczytu dokumentu powiązanego ZK do WZ") _
                                    AndAlso dt2.Rows.Count = 1 Then 'ZK przez WZ
                                NrZamNowy = IIf(String.IsNullOrEmpty(dt2.Rows(0).Item("dok_NrPelnyOryg").ToString),
                                                dt2.Rows(0).Item("dok_NrPelny").ToString,
                                                dt2.Rows(0).Item("dok_NrPelnyOryg").ToString)
                                If Not IsDBNull(dt2.Rows(0).Item("dok_DataWyst")) Then DataWystZam = dt2.Rows(0).Item("dok_DataWyst")
                                If Not IsDBNull(dt2.Rows(0).Item("dok_id")) Then idZam = dt2.Rows(0).Item("dok_id")
                            End If
                        End If

                        If idZam > 0 Then
                            ' Order details are gathered only when an order id was found. DaneZK
                            ' is used afterwards only for CodeByBuyer.
                            DaneZK = PodajDaneDokumentuzZK(SuDok, idZam, 1, NrZamNowy, DataWystZam, False)
                        End If
                        ' The loaded corrected document is released inside this branch, since it
                        ' is only needed for the link lookups.
                        If SuDokObj IsNot Nothing Then
                            SuDokObj.Zamknij()
                            Marshal.ReleaseComObject(SuDokObj)
                        End If
                    End If


                    If Not IsDBNull(SuDok.KontrahentId) Then
                        kons = OSF.KhManager.WczytajKontrahenta(SuDok.KontrahentId)
                    End If
                    RekDT = DTdokumenty.NewRow()
                    iddok = newiddok()
                    RekDT.Item("do_id") = iddok
                    RekDT.Item("do_id_org") = SuDok.Identyfikator
                    ' Second attempt at loading the buyer when the DBNull test above did not load
                    ' it, so the kons fields below can be read.
                    If kons Is Nothing Then kons = OSF.KhManager.WczytajKontrahenta(SuDok.KontrahentId)
                    If DaneZK IsNot Nothing Then
                        CodeByBuyer = DaneZK.CodeByBuyer
                    End If
                    RekDT.Item("do_finazwa") = kons.Nazwa
                    ' NIP is normalised by removing dashes, spaces and "PL"; for example "PL
                    ' 123-456-78-90" becomes "1234567890". The same normalisation is used for NIP,
                    ' NIPOdb and in NIPZawarty so comparisons line up.
                    RekDT.Item("do_fiNIP") = kons.NIP.ToString.Replace("-", "").Replace(" ", "").Replace("PL", "")
                    RekDT.Item("do_fiid") = kons.Identyfikator
                    RekDT.Item("do_fiidodb") = SuDok.OdbiorcaId  ' 2017-04-13
                    RekDT.Item("do_DataWyst") = SuDok.DataWystawienia
                    Dim DataWSTl As DateTime
                    ' Delivery date comes from DokDataZakonczeniaDostawy. When that returns the
                    ' 1900 marker, the issue date is used; an advice date may still replace it
                    ' further down.
                    DataWSTl = DokDataZakonczeniaDostawy(SuDok.Identyfikator)
                    If DataWSTl = New Date(1900, 1, 1) Then
                        DataWSTl = SuDok.DataWystawienia
                    End If
                    RekDT.Item("do_NrOryg") = SuDok.NumerPelny
                    RekDT.Item("do_Duplikat") = False
                    RekDT.Item("do_NrKoryg") = NrOryg
                    RekDT.Item("do_CodeByBuyer") = CodeByBuyer
                    ' The EDI version of the buyer drives the return reason choice below, where
                    ' versions 3 and 4 get fixed treatment.
                    wersjaECOD = PodajWersjaEDI(kons.Identyfikator)
                    RekDT.Item("do_WersjaECOD") = wersjaECOD
                    If DataWST = New Date(1900, 1, 1) Then
                        RekDT.Item("do_DataWystKoryg") = DBNull.Value
                    Else
                        RekDT.Item("do_DataWystKoryg") = DataWST
                    End If
                    RekDT.Item("do_WartBrutto") = SuDok.WartoscBrutto
                    NrWZ = SuDok.NumerPelny.ToString.Trim
                    ' NrWZ starts as the correction's own number. It is replaced by PodajNumeryWZ
                    ' only when konf.VInt9 is positive or exactly -1.
                    If konf.VInt9 > 0 OrElse konf.VInt9 = -1 Then
                        NrWZ = PodajNumeryWZ(SuDok)
                    End If
                    NIP = kons.NIP.ToString.Replace("-", "").Replace(" ", "").Replace("PL", "")
                    If Not IsDBNull(SuDok.OdbiorcaId) AndAlso SuDok.OdbiorcaId IsNot Nothing Then
                        ' Receiver NIP is read from the address of type 1 for the receiver id. If
                        ' the lookup reports failure, NIPOdb is cleared so a stale or partial
                        ' value is not compared.
                        Odbiorca = Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, NIPOdb,
                                                "SELECT adr_NIP FROM dbo.adr__Ewid WHERE adr_TypAdresu=1 AND adr_IdObiektu=" +
                                                SuDok.OdbiorcaId.ToString, "adr_NIP", Nothing, Nothing, 1500)
                        If Odbiorca = False Then
                            NIPOdb = ""
                        End If
                        NIPOdb = NIPOdb.Replace("-", "").Replace(" ", "").Replace("PL", "")
                    End If

                    ' Versions 3 and 4 always use a common reason with code CRMECOR. Otherwise
                    ' konf.VBool5 sets the common reason flag and konf.VMoney4 picks the mode: 0
                    ' leaves do_PowodZwrotu unset, 1 copies the document subtitle (or ""), and 2
                    ' switches to the Subiekt reason with empty text and no common reason.
                    If wersjaECOD = 3 Or wersjaECOD = 4 Then
                        RekDT.Item("do_KFSWspolnyPowod") = True
                        RekDT.Item("do_KFSPowodKorektySubiekt") = False
                        RekDT.Item("do_PowodZwrotu") = "CRMECOR"
                    Else
                        RekDT.Item("do_KFSWspolnyPowod") = konf.VBool5
                        Select Case konf.VMoney4
                            Case 0 'zaznaczone CRMECOR
                                RekDT.Item("do_KFSPowodKorektySubiekt") = False
                            Case 1
                                RekDT.Item("do_KFSPowodKorektySubiekt") = False
                                RekDT.Item("do_PowodZwrotu") = If(Not IsDBNull(SuDok.Podtytul) AndAlso Not String.IsNullOrEmpty(SuDok.Podtytul), SuDok.Podtytul, "")
                            Case 2
                                RekDT.Item("do_KFSPowodKorektySubiekt") = True
                                RekDT.Item("do_KFSWspolnyPowod") = False
                                RekDT.Item("do_PowodZwrotu") = ""
                            Case Else
                                RekDT.Item("do_KFSPowodKorektySubiekt") = False
                        End Select
                    End If

                    ' A match on either the buyer or the receiver NIP sets the flag; these flags
                    ' later override the return reason and return-document fields.
                    If String.Compare(NIP, "5261037737") = 0 OrElse
                        String.Compare(NIPOdb, "5261037737") = 0 Then
                        WSTLPL = True
                    End If

                    If String.Compare(NIP, "5261009959") = 0 OrElse
                        String.Compare(NIPOdb, "5261009959") = 0 Then
                        ZWSerwis = True
                    End If

                    ' Advice number and date are only looked up when an order was found. The
                    ' advice date replaces the delivery date only when it is after 2010-01-01,
                    ' which keeps empty or marker dates out.
                    If idZam > 0 Then NrZKListPow = PodajNumerAwizo(idZam)
                    If idZam > 0 Then
                        DataZKPow = PodajDateAwizo(idZam)
                        If DataZKPow > #1/1/2010# Then DataWSTl = DataZKPow
                    End If
                    ' An advice number takes precedence over any WZ number. Otherwise the WZ
                    ' number may have its type prefixes stripped for configured NIPs.
                    If Not String.IsNullOrEmpty(NrZKListPow) Then
                        NrWZ = NrZKListPow
                    Else
                        NrWZ = NumerPelnyObciety(NrWZ, NIP, NIPOdb)
                    End If
                    ' This overrides the reason chosen above; the ZWSerwis branch further down can
                    ' still blank it.
                    If WSTLPL = True Then RekDT.Item("do_PowodZwrotu") = "0"
                    ' When the NIP is listed in konf.VStrL9, or no order was found and
                    ' konf2.VBool5 is set, the order number is dropped and marked not required,
                    ' and the issue date stands in as the order date. Otherwise konf.VMoney5 picks
                    ' the mode: 0 required, 1 required with "brak" as placeholder, 2 not required.
                    ' Modes 1 and 2 also fall back to the issue date. Example: mode 1, no order
                    ' found gives NrZamNowy "brak" and DataWystZam equal to the issue date.
                    If (NIPZawarty(konf.VStrL9, NIP, NIPOdb)) OrElse
                       (String.IsNullOrEmpty(NrZamNowy) AndAlso konf2.VBool5) Then
                        NrZamNowy = ""
                        RekDT.Item("do_NrZamWym") = False
                        DataWystZam = SuDok.DataWystawienia
                    Else
                        Select Case konf.VMoney5
                            Case 0 'zaznaczone True
                                RekDT.Item("do_NrZamWym") = True
                            Case 1
                                If DataWystZam < #1/1/2010# Then DataWystZam = SuDok.DataWystawienia
                                If String.IsNullOrEmpty(NrZamNowy.Trim) Then
                                    NrZamNowy = "brak"
                                End If
                                RekDT.Item("do_NrZamWym") = True
                            Case 2
                                If DataWystZam < #1/1/2010# Then DataWystZam = SuDok.DataWystawienia
                                RekDT.Item("do_NrZamWym") = False
                            Case Else
                                RekDT.Item("do_NrZamWym") = True
                        End Select
                    End If
                    RekDT.Item("do_DataDostawy") = DataWSTl
                    RekDT.Item("do_DataWZ") = DataWSTl
                    RekDT.Item("do_NrZam") = NrZamNowy
                    RekDT.Item("do_NrZamDokId") = idZam
                    ' Any order date before 2010, including the 1900 marker, is stored as DBNull.
                    If DataWystZam < #1/1/2010# Then
                        RekDT.Item("do_DataWystZm") = DBNull.Value
                    Else
                        RekDT.Item("do_DataWystZm") = DataWystZam
                    End If
                    DowodZwrotuTxt = ""
                    DowodZwrotuTxtSQL = ""
                    ' The return-document number comes from a custom field. konf.VMoney2 selects a
                    ' pwp_id in DtPolaRozszerzoneKFS, and its pwp_Pole column name is inserted
                    ' into the query wrapped in ISNULL so a missing value reads as "". Custom data
                    ' is joined for object types -26 and -37, and only the first matching
                    ' definition is used.
                    If konf.VMoney2 > 0 Then
                        For Each dtrxx As DataRow In DtPolaRozszerzoneKFS.Rows
                            If dtrxx("pwp_id") = konf.VMoney2 Then
                                DowodZwrotuTxtSQL = dtrxx("pwp_Pole")
                                If DowodZwrotuTxtSQL.Trim.Length > 0 Then
                                    If sql_select(True, dt, "SELECT dok_ID, ISNULL (" + DowodZwrotuTxtSQL + ",'') as DowodZwrotu " +
                                                  "FROM dbo.dok__Dokument D LEFT JOIN pw_Dane P ON P.pwd_IdObiektu=D.dok_id AND pwd_TypObiektu IN (-26,-37) " +
                                                  "WHERE dok_Id=" + SuDok.Identyfikator.ToString(),
                                                  "Błąd sprawdzania pola własnego KFS") AndAlso dt.Rows.Count > 0 Then
                                        DowodZwrotuTxt = dt.Rows(0)("DowodZwrotu").ToString.Trim
                                    End If
                                End If
                                Exit For
                            End If
                        Next

                    End If

                    ' The return date comes from a custom field the same way through konf.VMoney3
                    ' and DtPolaRozszerzoneKFSData. It is kept only when it is not null and later
                    ' than 2000-01-01, so DowodZwrotu otherwise keeps the 1900 marker.
                    If konf.VMoney3 > 0 Then
                        For Each dtrxx As DataRow In DtPolaRozszerzoneKFSData.Rows
                            If dtrxx("pwp_id") = konf.VMoney3 Then
                                DowodZwrotuDataSQL = dtrxx("pwp_Pole")
                                If DowodZwrotuDataSQL.Trim.Length > 0 Then
                                    If sql_select(True, dt, "SELECT dok_ID, " + DowodZwrotuDataSQL + " as DataZwrotu " +
                                                   "FROM dbo.dok__Dokument D LEFT JOIN pw_Dane P ON P.pwd_IdObiektu=D.dok_id AND pwd_TypObiektu IN (-26,-37) " +
                                                   "WHERE dok_Id=" + SuDok.Identyfikator.ToString,
                                                  "Błąd sprawdzania pola własnego daty KFS") AndAlso dt.Rows.Count > 0 AndAlso
                                                  Not IsDBNull(dt.Rows(0).Item("DataZwrotu")) AndAlso
                                                  dt.Rows(0).Item("DataZwrotu") > #1/1/2000# Then
                                        DowodZwrotu = dt.Rows(0).Item("DataZwrotu") 'wydobycie daty zwrotu
                                    End If
                                End If
                                Exit For
                            End If
                        Next

                    End If

                    '------
                    If DowodZwrotuTxt.Trim.Length > 0 And DowodZwrotu > #1/1/2000# Then
                        ' Return data is written only when both the number and the date are
                        ' present; ZWSerwis then also clears the reason and sets the order number
                        ' to "0". Without both values, ZWSerwis alone fills the return date with
                        ' the issue date and the number with "0", keeping CRMECOR for EDI versions
                        ' 3 and 4.
                        RekDT.Item("do_DokZwrotData") = DowodZwrotu
                        RekDT.Item("do_DokZwrotNr") = DowodZwrotuTxt.Trim
                        If ZWSerwis = True Then
                            RekDT.Item("do_PowodZwrotu") = ""
                            RekDT.Item("do_NrZam") = "0"
                        End If
                    ElseIf ZWSerwis Then
                        If Not (wersjaECOD = 3 Or wersjaECOD = 4) Then
                            RekDT.Item("do_PowodZwrotu") = ""
                        End If
                        RekDT.Item("do_DokZwrotData") = RekDT.Item("do_DataWyst")
                        RekDT.Item("do_DokZwrotNr") = "0"
                    End If
                    ' The WZ number field is cut to 35 characters by obetnij.
                    RekDT.Item("do_NumerWZ") = obetnij(NrWZ, 35)
                    DTdokumenty.Rows.Add(RekDT)


                Catch ex As Exception
                    ' An error while building this row is shown, and the row is not added. The
                    ' loop goes on to the next document, and the objects are released below.
                    MsgBox("Błąd Sfera GT wczytania dokumentu o ID: " + dokID.ToString + " Opis błędu: " + ex.Message, vbCritical, Reg_Proj)
                End Try
            End If
            ' Both COM objects are closed and released on every pass, including skipped duplicates
            ' and failed rows.
            If SuDok IsNot Nothing Then
                SuDok.Zamknij()
                Marshal.ReleaseComObject(SuDok)
            End If

            If kons IsNot Nothing Then
                kons.Zamknij()
                Marshal.ReleaseComObject(kons)
            End If
        Next

        ' Runs only when the loop finishes without an early exit; it restores the grid state
        ' cleared at the start.
        zrob_kolory()
        dt2picker = True
        PGbar.Value = 0
        PGbar.Visible = False
        lb_GenEPP.Visible = True
        ' iddok holds the id of the last row added in this call, and NIP and NIPOdb belong to the
        ' last document processed. When that NIP is listed in konf.VStr3, the grid jumps to that
        ' row's order number and opens the extra-fields editor.
        If (iddok > 0 AndAlso NIPZawarty(konf.VStr3, NIP, NIPOdb)) Then ' Proba - pola dodatkowe zam )
            For i = 0 To DGVdane.Rows.Count - 1
                If DGVdane.Rows(i).Cells("do_id").Value = iddok Then ' Przejscie do pola "Nr zamowienia)
                    DGVdane.CurrentCell = DGVdane.Rows(i).Cells("do_NrZam")
                    ' DoEvents lets the grid apply the new current cell before the editor opens
                    ' and takes focus.
                    Application.DoEvents()
                    bt_DodatkoweEdytuj_Click(Nothing, Nothing)
                    Application.DoEvents()
                    tx_DodZamNR.Focus()
                    Exit For
                End If
            Next
        Else
            DGVdane.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Strips document-type prefixes only for buyers or receivers listed in konf.VStr5; for example
    ''' "FS 12/2020" becomes "12/2020". "KFS " is removed before "FS " because "FS " is part of it,
    ''' and the reverse order would leave a stray "K". Replace works anywhere in the text, not just
    ''' at the start.
    ''' </summary>
    Private Function NumerPelnyObciety(ByVal Numer As String, Optional ByVal NIP As String = "", Optional ByVal NIP2 As String = "") As String
        Dim NrWZ As String
        NrWZ = Numer
        If NIPZawarty(konf.VStr5, NIP, NIP2) Then
            NrWZ = Numer.Replace("KFS ", "").Replace("FS ", "").Replace("WZ ", "").Replace("ZK ", "").Replace("ZD ", "").Replace("PZ ", "")
        End If
        Return NrWZ
    End Function

    ''' <summary>
    ''' Returns True for any NIP when the setting contains "*". Otherwise it returns True when
    ''' either normalised NIP occurs as a substring of the normalised setting. Empty NIPs never
    ''' match, and an empty setting matches nothing. Example: setting "123-456-78-90" and NIP
    ''' "PL1234567890" both normalise to "1234567890", so the result is True.
    ''' </summary>
    Private Function NIPZawarty(ByVal NIPKonfiguracja As String, Optional ByVal NIP As String = "", Optional ByVal NIP2 As String = "") As Boolean
        Dim rezultat As Boolean
        rezultat = False

        If NIPKonfiguracja.Contains("*") Then
            rezultat = True
            Return rezultat
        End If

        ' Spaces are removed from the whole setting, so listed NIPs run together. Containment
        ' still finds each one, so entries need no particular separator.
        NIPKonfiguracja = NIPKonfiguracja.Replace("-", "").Replace(" ", "").Replace("PL", "")
        NIP = NIP.Replace("-", "").Replace(" ", "").Replace("PL", "")
        NIP2 = NIP2.Replace("-", "").Replace(" ", "").Replace("PL", "")

        If Not String.IsNullOrEmpty(NIPKonfiguracja.Trim) Then
            If (Not String.IsNullOrEmpty(NIP.Trim) AndAlso NIPKonfiguracja.Contains(NIP)) OrElse
                        (Not String.IsNullOrEmpty(NIP2.Trim) AndAlso NIPKonfiguracja.Contains(NIP2)) Then
                rezultat = True
                Return rezultat
            End If
        End If

        Return rezultat
    End Function

    ''' <summary>
    ''' Adds type 16 documents the same way as the correction loader: picker or supplied ids, a
    ''' duplicate prompt, then one row each. Here the row holds only order data, and do_Duplikat is
    ''' True.
    ''' </summary>
    Private Sub DodajZKPotwZam_DT(Optional ByVal lDokListNavi As List(Of Integer) = Nothing) 'Odczyt ZK i dodanie ich do DT
        Dim SuDok As InsERT.SuDokument = Nothing
        Dim kons As InsERT.Kontrahent = Nothing
        Dim RekDT As DataRow
        Dim NrZam As String
        Dim DataWystZam As DateTime
        Dim DataWstZam As DateTime
        Dim StatusOK As Boolean
        dt2picker = False

        Dim lDokWyb As List(Of GT_DokList.StrDokResult)
        Try

            If lDokListNavi Is Nothing Then
                lDokWyb = GT_DokList.GTDokListInit(Me, Myconn.SqlConn,
                                                New Integer() {16},
                                                GT_DokList.RodzajWyboruDokumentowEnum.GlownyTypDokumentuZaladujPodtypy,
                                                True, OSF.MagazynId(), True,
                                                "DokWybrZK",
                                                True, True,
                                                True, True, True, "", 0, True)
            Else
                lDokWyb = New List(Of GT_DokList.StrDokResult)
                For Each lPoz In lDokListNavi
                    Dim lNow As New GT_DokList.StrDokResult
                    lNow.DokId = lPoz
                    lDokWyb.Add(lNow)
                Next
            End If
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd wyboru dokumentu", ex, Nothing, Nothing)
            Exit Sub
        End Try
        Dim dokID As Integer

        For Each StrDok In lDokWyb

            dokID = StrDok.DokId
            StatusOK = True
            NrZam = ""
            DataWystZam = New Date(1900, 1, 1)

            Try
                SuDok = OSF.DokManager.WczytajDokument(dokID)
            Catch ex As Exception
                Wspolne_RALSAZA.blad("Błąd wczytania dokumentu o ID: " & dokID.ToString, ex, Nothing, Nothing)
                Exit Sub
            End Try

            ' Without an identifier the Sfera document is unusable, so the whole load stops here,
            ' before any row for it is added.
            If SuDok.Identyfikator Is Nothing Then
                Wspolne_RALSAZA.blad("Błąd dodawania dokumentów. Błąd Sfera", Nothing, Nothing, Nothing)
                Exit Sub
            End If

            If spr_powt_fs(SuDok.Identyfikator) Then
                If MsgBox("Dokument o numerze: " + SuDok.NumerPelny + " jest już dodany. Dodać ponownie ?", vbYesNo, Reg_Proj) = vbNo Then
                    StatusOK = False
                End If
            End If

            If StatusOK Then
                Try

                    ' NumerOryginalny serves as the order number and TerminRealizacji goes into
                    ' do_DataDuplikat; no NIP, EDI or custom-field logic is applied here.
                    NrZam = SuDok.NumerOryginalny
                    DataWystZam = SuDok.DataWystawienia
                    DataWstZam = SuDok.TerminRealizacji

                    RekDT = DTdokumenty.NewRow
                    RekDT.Item("do_id") = newiddok()
                    RekDT.Item("do_id_org") = SuDok.Identyfikator
                    kons = OSF.KhManager.WczytajKontrahenta(SuDok.KontrahentId)
                    RekDT.Item("do_finazwa") = kons.Nazwa
                    RekDT.Item("do_fiid") = kons.Identyfikator
                    RekDT.Item("do_fiidodb") = SuDok.OdbiorcaId
                    RekDT.Item("do_DataWyst") = SuDok.DataWystawienia
                    RekDT.Item("do_NrOryg") = SuDok.NumerPelny
                    ' True here, while the correction loader writes False.
                    RekDT.Item("do_Duplikat") = True
                    RekDT.Item("do_NrZam") = NrZam
                    RekDT.Item("do_DataWystZm") = DataWystZam
                    RekDT.Item("do_DataDuplikat") = DataWstZam
                    RekDT.Item("do_WartBrutto") = SuDok.WartoscBrutto
                    DTdokumenty.Rows.Add(RekDT)

                Catch ex As Exception
                    ' An error is reported through blad, that document's row is skipped, and the
                    ' loop continues.
                    Wspolne_RALSAZA.blad("Błąd wczytania dokumentu o ID: " & dokID.ToString, ex, Nothing, Nothing)
                End Try
            End If
            ' These variables are declared outside the loop, so resetting them to Nothing matters.
            ' Without it, a skipped duplicate, which loads no buyer, would close and release the
            ' previous document's buyer again.
            If SuDok IsNot Nothing Then
                SuDok.Zamknij()
                Marshal.ReleaseComObject(SuDok)
                SuDok = Nothing
            End If
            If kons IsNot Nothing Then
                kons.Zamknij()
                Marshal.ReleaseComObject(kons)
                kons = Nothing
            End If
        Next

        zrob_kolory()
        dt2picker = True
        PGbar.Value = 0
        PGbar.Visible = False
        lb_GenEPP.Visible = True
        DGVdane.Focus()

    End Sub

    ''' <summary>
    ''' Returns True when the product has the feature whose id is konf.VMoney1. A setting of zero or
    ''' below disables the check and returns False. Int drops any fraction of the setting, so 12.0
    ''' is queried as 12.
    ''' </summary>
    Private Function CzyTowarJednorazowy(ByVal twid As Integer) As Boolean
        CzyTowarJednorazowy = False
        Dim dtx As New DataTable
        If konf.VMoney1 > 0 Then
            ' Any matching row counts; a failed query leaves the result False.
            If sql_select(True, dtx, "SELECT cht_IdTowar FROM dbo.tw_CechaTw" +
                    " WHERE cht_IdTowar=" + twid.ToString + " AND cht_idCecha=" + Int(konf.VMoney1).ToString, "Błąd sprawdzania czy towar jednorazowy") _
                AndAlso dtx.Rows.Count > 0 Then
                CzyTowarJednorazowy = True
            End If
        End If
    End Function

End Class
