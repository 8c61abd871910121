' Builds the data object used to generate an EDI document from an InsERT Subiekt sales document.
' It gathers the payer and recipient GLN data, the linked order and advice records from the
' LogZKFS log table, and the product mappings. It then matches each document line to an
' order/advice line to carry over its order position. The DokId overload loads the document and
' calls the SuDokument overload. That overload reads the document header, then the log rows, then
' builds one mapping row per line, scores the matches and, when they are uncertain, can open the
' fm_DokLpZam dialog. The three small helpers read an advice number, an advice date and the next
' advice number for a day from the same log table.
Imports System.Data.SqlClient
Imports InsERT

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Returns a filled cDokumentDaneKhZK, or Nothing when the document header, payer or recipient
    ''' cannot be found, an exception occurs, or the user cancels the mapping dialog. IdZK selects
    ''' the order log row, CoGenerowane selects which mapping table is the match source (1 to 3),
    ''' and PokazMapowanieJakTrzeba allows the dialog when the matches are not all certain.
    ''' </summary>
    Private Function PodajDaneDokumentuzZK(ByVal oDoc As SuDokument, ByVal IdZK As Integer, ByVal CoGenerowane As Integer, ByVal ZamNr As String, ByVal doc_ZamDt As Date, ByVal PokazMapowanieJakTrzeba As Boolean) As cDokumentDaneKhZK
        Dim dt As New DataTable, dt_zk_aw As New DataTable, dt_zk_doc As New DataTable
        Dim dtMapowanieFS As New DataTable
        Dim dtSuma As New DataTable
        Dim oLpZam As fm_DokLpZam

        Dim cAwiz As cDokumentDaneKhZK
        Try
            Dim DokID As Integer = oDoc.Identyfikator
            Dim ik As Integer
            Dim GTKhIdP As Integer = -1, GTKhIdO As Integer = -1, DokTyp As Integer
            Dim iDokIDEDYFS As Integer = -1
            ' The log id used as the key for the order/advice mappings (kinds 216/217). It stays
            ' -1 when no order or advice record is found.
            Dim iDokIDEDYAw As Integer = -1
            Dim DokTowZK As DataTable
            Dim Dok_ZK_Rec As DataRow = Nothing
            ' The payer and recipient NIPs are wrapped in ISNULL, so they come back as '' rather
            ' than DBNull and can be assigned to strings directly. dok_DoDokId defaults to -1 in
            ' the same way.
            Dim sqlstr3 As String = "SELECT dok_id, ISNULL (dok_DoDokId,-1) as dok_DoDokid, dok_Typ, dok_PodTyp, dok_NrPelny, dok_DataWyst, dok_PlatnikId, dok_OdbiorcaId, AP.adrh_Nazwa as PNazwa, ISNULL (AP.adrh_NIP,'') as PNIP, AO.adrh_Nazwa as ONazwa, ISNULL (AO.adrh_NIP,'') as ONIP "
            sqlstr3 += "FROM dbo.dok__Dokument D LEFT JOIN dbo.adr_Historia AP ON D.dok_PlatnikAdreshId=AP.adrh_Id LEFT JOIN dbo.adr_Historia AO ON D.dok_OdbiorcaAdreshId=AO.adrh_Id WHERE dok_id=" & DokID.ToString
            Dim dokrec As DataRow = Nothing
            Dim strNIPP As String, strNIPO As String
            If sql_select(True, dt_zk_doc, sqlstr3, "Błąd odczytu danych dokumentu") Then
                If dt_zk_doc.Rows.Count > 0 Then
                    dokrec = dt_zk_doc.Rows(0)
                    DokTyp = dokrec("dok_Typ")
                    If Not IsDBNull(dokrec("dok_PlatnikId")) Then GTKhIdP = dokrec("dok_PlatnikId") Else GTKhIdP = -1
                    If Not IsDBNull(dokrec("dok_OdbiorcaId")) Then GTKhIdO = dokrec("dok_OdbiorcaId") Else GTKhIdO = -1
                    ' Both parties are required. On failure the function returns Nothing right
                    ' away, before any log data is read.
                    If GTKhIdP < 0 OrElse GTKhIdO < 0 Then
                        blad("Nie udało się zlokalizować Płatnika/Odbiorcy dla dokumentu", Nothing, Nothing, Nothing)
                        PodajDaneDokumentuzZK = Nothing
                        Exit Function
                    Else
                        strNIPP = dokrec("PNIP")
                        strNIPO = dokrec("ONIP")
                    End If
                    If IdZK > 0 Then
                        If sql_select(True, dt, "SELECT * FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=116 AND glg_DokId=" & IdZK.ToString, "Błąd odczytu logu ZK") Then
                            If dt.Rows.Count > 0 Then
                                Dok_ZK_Rec = dt.Rows(0)
                            End If
                        End If
                    End If
                    ' For type 2 the invoice mapping key is this document itself. For type 6 (a
                    ' correction) it is the document being corrected, or -1 when dok_DoDokId was
                    ' null. Other types leave it at -1.
                    Select Case DokTyp
                        Case 2
                            iDokIDEDYFS = DokID
                        Case 6 'korekta
                            iDokIDEDYFS = dokrec("dok_DoDokId")
                    End Select
                    cAwiz = New cDokumentDaneKhZK
                    ' The EDI version is taken from the payer. Later it decides whether the
                    ' mapping dialog can appear (versions 3 or 4 only).
                    cAwiz.WersjaECOD = PodajWersjaEDI(GTKhIdP)

                    If Not Dok_ZK_Rec Is Nothing Then
                        ' GLN data stored in the ZK log row is used when konf2.VMoney1 is 1. It is
                        ' also used when VMoney1 is 2 and NIPZawarty accepts konf2.VStr1 with the
                        ' payer and recipient NIPs. It is taken only if RozpakujILN can unpack
                        ' glg_Info.
                        If konf2.VMoney1 = 1 OrElse (konf2.VMoney1 = 2 AndAlso NIPZawarty(konf2.VStr1, strNIPP, strNIPO)) Then
                            Dim CA_Dane_ILN_ZK As cDokumentDaneKhZK = RozpakujILN(Dok_ZK_Rec.Item("glg_Info"))
                            If Not CA_Dane_ILN_ZK Is Nothing Then
                                cAwiz.ILNBuyer = CA_Dane_ILN_ZK.ILNBuyer
                                cAwiz.ILNBuyerHQ = CA_Dane_ILN_ZK.ILNBuyerHQ
                                cAwiz.ILNDeliveryPoint = CA_Dane_ILN_ZK.ILNDeliveryPoint
                                cAwiz.ILNInvoicee = CA_Dane_ILN_ZK.ILNInvoicee
                                cAwiz.ILNInvoiceeNIP = CA_Dane_ILN_ZK.ILNInvoiceeNIP
                                cAwiz.UzyjDaneGLNzZK = True
                            End If
                        End If
                    End If
                    ' Fallback when the ZK data was not applied. Selector 0 with the payer gives
                    ' the buyer and invoicee GLN, selector 1 with the recipient gives the delivery
                    ' point, and the invoicee NIP is the payer's.
                    If Not cAwiz.UzyjDaneGLNzZK Then
                        cAwiz.ILNBuyer = PodajILNKhId(0, GTKhIdP)
                        cAwiz.ILNBuyerHQ = ""
                        cAwiz.ILNDeliveryPoint = PodajILNKhId(1, GTKhIdO)
                        cAwiz.ILNInvoicee = PodajILNKhId(0, GTKhIdP)
                        cAwiz.ILNInvoiceeNIP = strNIPP
                    End If
                    ' CodeByBuyer always comes from the contractor data (selector 2), even when
                    ' GLNs were taken from the ZK row.
                    cAwiz.CodeByBuyer = PodajILNKhId(2, GTKhIdP)
                    cAwiz.IdDeliveryPoint = GTKhIdO
                    cAwiz.IdBuyer = GTKhIdP
                    cAwiz.DokTyp = DokTyp
                    cAwiz.IdZam = IdZK
                    ' Without a ZK row, the advice (kind 117) is found by document id. For a
                    ' correction it is found by the corrected document's id. Only types 11 and 2,
                    ' or type 6 with a known original, are looked up.
                    If Dok_ZK_Rec Is Nothing Then
                        If DokTyp = 11 Or DokTyp = 2 Or (DokTyp = 6 AndAlso iDokIDEDYFS > 0) Then
                            If sql_select(True, dt_zk_aw, "SELECT * FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=117 AND glg_DokId=" & If(DokTyp = 6, iDokIDEDYFS.ToString, DokID.ToString), "Błąd odczytu danych awiza do dokumentu") Then
                                If dt_zk_aw.Rows.Count > 0 Then
                                    Dim rec As DataRow = dt_zk_aw.Rows(0)
                                    cAwiz.NumerAwizo = rec("glg_sParam2")
                                    cAwiz.IdAwizoLog = rec("glg_Id")
                                    cAwiz.DataAwizo = rec("glg_DateTime")
                                    iDokIDEDYAw = rec("glg_Id")
                                End If
                            End If
                        End If
                    Else
                        ' With a ZK row, its own id becomes IdZamLog, and glg_iParam1 holds the id
                        ' of the linked advice log row.
                        cAwiz.IdZamLog = Dok_ZK_Rec.Item("glg_Id")
                        cAwiz.IdAwizoLog = Dok_ZK_Rec.Item("glg_iParam1")
                        If sql_select(True, dt_zk_aw, "SELECT * FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=117 AND glg_id=" & cAwiz.IdAwizoLog, "Błąd odczytu danych awiza do dokumentu") AndAlso dt_zk_aw.Rows.Count > 0 Then
                            Dim recaw As DataRow = dt_zk_aw.Rows(0)
                            cAwiz.NumerAwizo = recaw("glg_sParam2")
                            cAwiz.DataAwizo = recaw("glg_DateTime")
                            ' The advice stores its delivery date as a day count from 2010-01-01.
                            ' For example, glg_iParam3 = 5 gives 2010-01-06.
                            cAwiz.DataDostawyAwizo = New Date(2010, 1, 1).AddDays(recaw("glg_iParam3"))
                        Else
                            ' If the advice row cannot be read, the number and dates fall back to
                            ' the ZK row. The delivery date then equals the advice date.
                            cAwiz.NumerAwizo = Dok_ZK_Rec.Item("glg_sParam2")
                            cAwiz.DataAwizo = Dok_ZK_Rec.Item("glg_DateTime")
                            cAwiz.DataDostawyAwizo = cAwiz.DataAwizo
                        End If
                        ' The advice log id is preferred as the mapping key. The ZK log id is used
                        ' only when no advice id is positive.
                        If cAwiz.IdAwizoLog > 0 Then
                            iDokIDEDYAw = cAwiz.IdAwizoLog
                        Else
                            iDokIDEDYAw = cAwiz.IdZamLog
                        End If
                    End If
                    If iDokIDEDYAw > 0 Then
                        sql_select(True, cAwiz.DTDaneMapowaniaZKAw, "SELECT * FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj IN (216,217) AND glg_DokId=" & iDokIDEDYAw.ToString, "Błąd odczytu mapowań towarów z zamówienia/awizo")
                    End If
                    If iDokIDEDYFS > 0 Then
                        ' Rows are ordered by glg_id and the last one is taken, so the newest kind
                        ' 102 record for the invoice supplies the key for its kind 202 line
                        ' mappings.
                        If sql_select(True, dtMapowanieFS, "SELECT * FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=102 AND glg_DokId=" & iDokIDEDYFS.ToString & " ORDER BY glg_id", "Błąd odczytu danych mapowania do faktury") Then
                            If dtMapowanieFS.Rows.Count > 0 Then
                                ik = dtMapowanieFS.Rows.Count - 1
                                sql_select(True, cAwiz.DTDaneMapowaniaFS, "SELECT * FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=202 AND glg_DokId=" & dtMapowanieFS.Rows(ik)("glg_id").ToString, "Błąd odczytu mapowań towarów z faktury pozycje")
                            End If
                        End If
                    End If
                    ' WHERE 1=0 returns no rows, only the log table's columns plus an IloscM money
                    ' column. This gives an empty table with the right schema, which is then
                    ' filled from the document lines.
                    If sql_select(True, cAwiz.DTDaneMapowaniaDok, "SELECT *, CAST (0 as money) as IloscM FROM " & LogZKFS.LogTableName & " WHERE 1=0", "Błąd odczytu danych z bazy SQL.") Then
                        ' Correction lines are enumerated as SuPozycjaKorekty, so their quantity
                        ' is the change made by the correction. Other documents use SuPozycja and
                        ' the plain quantity.
                        If DokTyp = 6 Then
                            For Each Pozka As SuPozycjaKorekty In oDoc.Pozycje
                                Dim rs As DataRow = cAwiz.DTDaneMapowaniaDok.NewRow
                                rs.Item("glg_DokId") = DokID
                                rs.Item("glg_PrgId") = 0
                                rs.Item("glg_Rodzaj") = DokTyp + 200
                                rs.Item("glg_KhId") = -1
                                rs.Item("glg_Status") = -1
                                ' A one-off service without a TowarId is named by UslJednNazwa.
                                ' Any other line uses the product name. A missing TowarId is
                                ' stored as -1 on the next line.
                                rs.Item("glg_Info") = If(Pozka.UslugaJednorazowa AndAlso (IsDBNull(Pozka.TowarId) OrElse Pozka.TowarId Is Nothing), Pozka.UslJednNazwa, Pozka.TowarNazwa)
                                rs.Item("glg_iParam1") = If(IsDBNull(Pozka.TowarId) OrElse Pozka.TowarId Is Nothing, -1, Pozka.TowarId)
                                ' Quantities are stored as integers scaled by 10000, so they can
                                ' be compared with log rows. For example, a correction from 10 to
                                ' 7 gives 3, stored as 30000. IloscM keeps the unscaled value.
                                rs.Item("glg_iParam2") = Int((Pozka.IloscJm - Pozka.IloscJmPoKorekcie) * 10000)
                                rs.Item("glg_iParam3") = Pozka.Lp
                                rs.Item("IloscM") = (Pozka.IloscJm - Pozka.IloscJmPoKorekcie)
                                rs.Item("glg_sParam1") = ""
                                rs.Item("glg_sParam2") = Pozka.Jm
                                cAwiz.DTDaneMapowaniaDok.Rows.Add(rs)
                            Next
                        Else
                            For Each Pozka As SuPozycja In oDoc.Pozycje
                                Dim rs As DataRow = cAwiz.DTDaneMapowaniaDok.NewRow
                                rs.Item("glg_DokId") = DokID
                                rs.Item("glg_PrgId") = 0
                                ' glg_KhId, glg_sParam1 and glg_Status start as unset (-1 or
                                ' empty). The matching below fills them from the chosen
                                ' order/advice line, and glg_PrgId records the match score.
                                rs.Item("glg_Rodzaj") = DokTyp + 200
                                rs.Item("glg_KhId") = -1
                                rs.Item("glg_Status") = -1
                                rs.Item("glg_Info") = If(Pozka.UslugaJednorazowa AndAlso (IsDBNull(Pozka.TowarId) OrElse Pozka.TowarId Is Nothing), Pozka.UslJednNazwa, Pozka.TowarNazwa)
                                rs.Item("glg_iParam1") = If(IsDBNull(Pozka.TowarId) OrElse Pozka.TowarId Is Nothing, -1, Pozka.TowarId)
                                rs.Item("glg_iParam2") = Int(Pozka.IloscJm * 10000)
                                rs.Item("glg_iParam3") = Pozka.Lp
                                rs.Item("IloscM") = Pozka.IloscJm
                                rs.Item("glg_sParam1") = ""
                                rs.Item("glg_sParam2") = Pozka.Jm
                                cAwiz.DTDaneMapowaniaDok.Rows.Add(rs)
                            Next
                        End If
                    End If
                    'PozycjeZK:
                    If cAwiz.IdZamLog > 0 Then
                        ' dtSuma holds the order's kind 216 lines with the quantity unscaled (for
                        ' example 25000 becomes 2.5). It is used only as the EDI side of the
                        ' mapping dialog.
                        sql_select(True, dtSuma, "SELECT *, CAST ((glg_iParam2/10000.0) as money) as IloscM FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=216 AND glg_DokId=" & cAwiz.IdZamLog.ToString, "Błąd odczytu mapowań towarów z zamówienia")

                    End If
                    Dim cUseAw As Boolean = False
                    Select Case CoGenerowane
                        Case 1
                            If cAwiz.DTDaneMapowaniaZKAw.Rows.Count > 0 Then
                                DokTowZK = cAwiz.DTDaneMapowaniaZKAw
                                If cAwiz.IdAwizoLog > 0 Then cUseAw = True
                            End If
                        Case 2
                            ' For CoGenerowane 2 the invoice mappings come first and are matched
                            ' strictly. If there are none, the order/advice mappings are used with
                            ' scored matching only.
                            If cAwiz.DTDaneMapowaniaFS.Rows.Count > 0 Then
                                DokTowZK = cAwiz.DTDaneMapowaniaFS
                                cUseAw = True
                            ElseIf cAwiz.DTDaneMapowaniaZKAw.Rows.Count > 0 Then
                                DokTowZK = cAwiz.DTDaneMapowaniaZKAw
                                cUseAw = False
                            End If
                        Case 3
                            If cAwiz.DTDaneMapowaniaZKAw.Rows.Count > 0 Then
                                DokTowZK = cAwiz.DTDaneMapowaniaZKAw
                                If cAwiz.IdAwizoLog > 0 Then cUseAw = True
                            End If
                    End Select
                    ' Match quality for the whole document: 0 means all lines are sure, 1 means
                    ' some lines matched with score 2, 2 means a line is unmatched or has a low
                    ' score, 3 means a mapped value is shared by several lines. Any value above 0
                    ' can open the dialog.
                    Dim Upd_TowNrPoz_DokZK As Integer = 0
                    If Not DokTowZK Is Nothing Then
                        If DokTowZK.Rows.Count > 0 Then
                            Dim Find_OK As Integer
                            ' Strict pass. Line number, product id, name, scaled quantity and unit
                            ' must all be equal, and the candidate must carry a positive glg_KhId
                            ' and a non-blank glg_sParam1. An accepted match is marked with score
                            ' 5.
                            If cUseAw Then
                                For Each pozdok As DataRow In cAwiz.DTDaneMapowaniaDok.Rows
                                    Dim CommentStr As String = pozdok("glg_Info")
                                    Dim ZK_Kht_ID As Integer = pozdok("glg_iParam1")
                                    Dim ZK_GTId1 As Integer = pozdok("glg_iParam2")
                                    Dim ZK_NrLp As Integer = pozdok("glg_iParam3")
                                    Dim nrpozStr As String = pozdok("glg_sParam2")
                                    Find_OK = 0
                                    For Each poz_zk As DataRow In DokTowZK.Rows
                                        If ZK_NrLp = poz_zk("glg_iParam3") AndAlso ZK_Kht_ID = poz_zk("glg_iParam1") AndAlso CommentStr = poz_zk("glg_Info") AndAlso ZK_GTId1 = poz_zk("glg_iParam2") AndAlso nrpozStr = poz_zk("glg_sParam2") Then
                                            If poz_zk("glg_KhId") > 0 AndAlso Not String.IsNullOrEmpty(poz_zk("glg_sParam1").ToString.Trim) Then
                                                Find_OK = 1
                                                pozdok("glg_KhId") = poz_zk("glg_KhId")
                                                pozdok("glg_sParam1") = poz_zk("glg_sParam1")
                                                pozdok("glg_Status") = poz_zk("glg_Status")
                                                pozdok("glg_PrgId") = 5
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    ' A single document line without a strict match ends strict
                                    ' mode for the whole document.
                                    If Find_OK = 0 Then
                                        cUseAw = False
                                        Exit For
                                    End If
                                Next
                                ' Clears every partial strict result, so the scored pass below
                                ' starts from unset rows.
                                If Not cUseAw Then
                                    For Each pozdok As DataRow In cAwiz.DTDaneMapowaniaDok.Rows
                                        pozdok("glg_KhId") = -1
                                        pozdok("glg_sParam1") = ""
                                        pozdok("glg_Status") = -1
                                        pozdok("glg_PrgId") = 0
                                    Next
                                End If

                            End If
                            If Not cUseAw Then
                                For Each pozdok As DataRow In cAwiz.DTDaneMapowaniaDok.Rows
                                    ' Find_Ok_best is kept per document line. A later candidate
                                    ' replaces an earlier one only with a strictly higher score,
                                    ' so on ties the first candidate in DokTowZK wins.
                                    Find_OK = 0 : Dim Find_Ok_best As Integer = 0
                                    Dim CommentStr As String = pozdok("glg_Info")
                                    Dim ZK_Kht_ID As Integer = pozdok("glg_iParam1")
                                    Dim ZK_GTId1 As Integer = pozdok("glg_iParam2")
                                    Dim ZK_NrLp As Integer = pozdok("glg_iParam3")
                                    Dim nrpozStr As String = pozdok("glg_sParam2")
                                    For Each poz_zk As DataRow In DokTowZK.Rows
                                        Find_OK = 0
                                        ' Four equal fields (name not compared) give 5. Otherwise
                                        ' a match needs the same product id, which gives 1, plus 1
                                        ' each for the same line number, quantity and unit. Same
                                        ' product and unit only gives 2.
                                        If ZK_NrLp = poz_zk("glg_iParam3") AndAlso ZK_Kht_ID = poz_zk("glg_iParam1") AndAlso ZK_GTId1 = poz_zk("glg_iParam2") AndAlso nrpozStr = poz_zk("glg_sParam2") Then
                                            Find_OK = 5
                                        ElseIf ZK_Kht_ID = poz_zk("glg_iParam1") Then
                                            Find_OK = 1
                                            If ZK_NrLp = poz_zk("glg_iParam3") Then Find_OK = Find_OK + 1
                                            If ZK_GTId1 = poz_zk("glg_iParam2") Then Find_OK = Find_OK + 1
                                            If nrpozStr = poz_zk("glg_sParam2") Then Find_OK = Find_OK + 1
                                        End If
                                        ' A score of 1, meaning the product id alone, is never
                                        ' accepted. The candidate must also carry a positive
                                        ' glg_KhId and a non-blank glg_sParam1.
                                        If Find_OK > 1 Then
                                            If poz_zk("glg_KhId") > 0 AndAlso Not String.IsNullOrEmpty(poz_zk("glg_sParam1").ToString.Trim) Then
                                                If Find_OK > Find_Ok_best Then
                                                    pozdok("glg_KhId") = poz_zk("glg_KhId")
                                                    pozdok("glg_sParam1") = poz_zk("glg_sParam1")
                                                    pozdok("glg_Status") = poz_zk("glg_Status")
                                                    pozdok("glg_PrgId") = Find_OK
                                                    Find_Ok_best = Find_OK
                                                    Find_OK = 0
                                                End If

                                            End If
                                        End If
                                    Next
                                Next
                            End If
                            ' Grades the result, stopping at the first line rated 2 or 3. A score
                            ' of 2 raises the level to 1 only while it is still 0, and scores 3 to
                            ' 5 count as sure.
                            For Each pozdok As DataRow In cAwiz.DTDaneMapowaniaDok.Rows
                                If pozdok("glg_KhId") > 0 AndAlso Not String.IsNullOrEmpty(pozdok("glg_sParam1").ToString.Trim) Then
                                    If Not cUseAw Then
                                        Dim wKHID As Integer = pozdok("glg_KhId")
                                        Dim iWKomplV As Integer = 0
                                        ' The count includes the row itself, so more than 1 means
                                        ' another document line received the same glg_KhId. The
                                        ' level 3 dialog message reports this as a shared order
                                        ' position number. The check is skipped after a strict
                                        ' match.
                                        For Each kht As DataRow In cAwiz.DTDaneMapowaniaDok.Rows
                                            If kht("glg_KhId") = wKHID Then iWKomplV = iWKomplV + 1
                                        Next
                                        If iWKomplV > 1 Then
                                            Upd_TowNrPoz_DokZK = 3
                                            Exit For
                                        End If
                                    End If
                                    If pozdok("glg_PrgId") < 2 Then
                                        Upd_TowNrPoz_DokZK = 2
                                        Exit For
                                    ElseIf pozdok("glg_PrgId") = 2 Then
                                        If Upd_TowNrPoz_DokZK = 0 Then Upd_TowNrPoz_DokZK = 1
                                    End If
                                Else
                                    Upd_TowNrPoz_DokZK = 2
                                    Exit For
                                End If
                            Next
                            GoTo WEJSCIE
                        End If
                    End If
                    Upd_TowNrPoz_DokZK = 2
WEJSCIE:

                    If PokazMapowanieJakTrzeba Then
                        ' The dialog appears only when allowed by the caller, when some line is
                        ' uncertain, and when the payer's EDI version is 3 or 4. Otherwise the
                        ' automatic result is returned as it is.
                        If Upd_TowNrPoz_DokZK > 0 AndAlso (cAwiz.WersjaECOD = 3 Or cAwiz.WersjaECOD = 4) Then
                            oLpZam = New fm_DokLpZam
                            oLpZam.tx_Dok.Text = "Dokument Subiekt: " & oDoc.NumerPelny.ToString
                            oLpZam.DtDokGT = cAwiz.DTDaneMapowaniaDok
                            ' Order lines are shown only when an order log id exists and its kind
                            ' 216 lines were read. Otherwise the dialog gets Nothing and a no-data
                            ' caption.
                            If cAwiz.IdZamLog > 0 AndAlso dtSuma.Rows.Count > 0 Then
                                oLpZam.DtDokEDI = dtSuma
                                oLpZam.tx_edi.Text = "Zamówienie EDI: " & ZamNr & " z " & Wspolne_RALSAZA.dt2str(doc_ZamDt, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrPolska)
                            Else
                                oLpZam.tx_edi.Text = "Zamówienie EDI: BRAK DANYCH ZAMÓWIENIA"
                                oLpZam.DtDokEDI = Nothing
                            End If
                            Select Case Upd_TowNrPoz_DokZK
                                Case 1
                                    oLpZam.tx_info2.Text = "Nie wszystkie pozycje są pewne proszę sprawdzić mapowanie numeru pozycji zamówienia"
                                Case 2
                                    oLpZam.tx_info2.Text = "Nie udało się automatycznie ustawić dla wszystkich pozycji dokumentu numeru pozycji zamówienia"
                                Case 3
                                    oLpZam.tx_info2.Text = "Niektóre pozycje dokumentu mają ten sam numer pozycji zamówienia. Proszę sprawdzić."
                            End Select
                            For Each dr As DataRow In oLpZam.DtDokGT.Rows
                                ' Unset mappings (below 1) become DBNull before the dialog sees
                                ' them, so they show as empty rather than as -1.
                                If dr("glg_KhId") < 1 Then
                                    dr("glg_KhId") = DBNull.Value
                                End If
                            Next
                            oLpZam.ShowDialog(Me)
                            ' Cancelling discards the whole result and the caller receives
                            ' Nothing. Otherwise the rows edited in the dialog stay in
                            ' DTDaneMapowaniaDok.
                            If oLpZam.Anulowano Then cAwiz = Nothing
                            oLpZam.Close()
                            oLpZam.Dispose()
                        End If
                    End If
                Else
                    ' cAwiz was never assigned on this path, so the function returns Nothing. The
                    ' same happens when the header query itself fails.
                    blad("Nie znaleziono dokumentu...o ID: " & DokID.ToString, Nothing, Nothing, Nothing)
                End If

            End If

        Catch ex As Exception
            blad("Błąd pobrania danych zamówienia i ustalenia pozycji zamówienia", ex, Nothing, Nothing)
            ' Any exception during reading or matching ends with Nothing, after the error has been
            ' reported through blad.
            cAwiz = Nothing
        End Try
        PodajDaneDokumentuzZK = cAwiz
    End Function
    ''' <summary>
    ''' Loads the Subiekt document by id through OSF.DokManager, then delegates. A non-positive
    ''' DokId or a load error returns Nothing.
    ''' </summary>
    Private Function PodajDaneDokumentuzZK(ByVal DokId As Integer, ByVal IdZK As Integer, ByVal CoGenerowane As Integer, ByVal ZamNr As String, ByVal doc_ZamDt As Date, ByVal PokazMapowanieJakTrzeba As Boolean) As cDokumentDaneKhZK
        PodajDaneDokumentuzZK = Nothing
        Try
            If DokId > 0 Then
                Dim oDok As SuDokument = OSF.DokManager.WczytajDokument(DokId)
                PodajDaneDokumentuzZK = PodajDaneDokumentuzZK(oDok, IdZK, CoGenerowane, ZamNr, doc_ZamDt, PokazMapowanieJakTrzeba)
            End If
        Catch ex As Exception
            blad("Błąd wczytania dokumentu źródłowego", ex, Nothing, Nothing)
            PodajDaneDokumentuzZK = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns glg_sParam2 of the kind 116 row for the given ZK document id, or an empty string
    ''' when the query fails.
    ''' </summary>
    Private Function PodajNumerAwizo(ByVal ZKDokId As Integer) As String
        PodajNumerAwizo = ""
        If Not sql_Select_Value(Myconn.SqlConn, True, PodajNumerAwizo, "SELECT glg_sParam2 FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=116 AND glg_DokId=" & ZKDokId.ToString, "glg_sParam2", "Błąd sprawdzenia numeru awizo", Nothing, 1500) Then PodajNumerAwizo = ""
    End Function
    ''' <summary>
    ''' Follows the ZK row's glg_iParam1 to the advice row with that glg_id and returns the advice's
    ''' glg_DateTime. 1950-01-01 is returned as the marker for not found or failed.
    ''' </summary>
    Private Function PodajDateAwizo(ByVal ZKDokId As Integer) As Date
        PodajDateAwizo = New Date(1950, 1, 1)
        If Not sql_Select_Value(Myconn.SqlConn, True, PodajDateAwizo, "SELECT AW.glg_DateTime FROM " & LogZKFS.LogTableName & " ZK INNER JOIN " & LogZKFS.LogTableName & " AW ON ZK.glg_iParam1=AW.glg_id WHERE ZK.glg_Rodzaj=116 AND ZK.glg_DokId=" & ZKDokId.ToString, "glg_DateTime", "Błąd sprawdzenia daty awizo", Nothing, 1500) Then PodajDateAwizo = New Date(1950, 1, 1)
    End Function
    ''' <summary>
    ''' Returns the next advice number for the date: the highest glg_iparam2 among kind 117 rows on
    ''' that date, plus 1. For example, existing numbers 1, 2 and 3 give 4, and no rows give 0+1 =
    ''' 1.
    ''' </summary>
    Private Function fnNumerAwizoWDniu(ByVal DataAw As Date) As Integer
        fnNumerAwizoWDniu = -1
        ' A failed query or a negative result also yields 1, so the caller always gets a positive
        ' number.
        If Not sql_Select_Value(Myconn.SqlConn, True, fnNumerAwizoWDniu, "SELECT ISNULL (MAX (glg_iparam2),0)+1 as Nr FROM " & LogZKFS.LogTableName & " WHERE glg_Rodzaj=117 AND glg_DateTime=" & dt2str(DataAw, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrSQL), "Nr", "Błąd odczytu kolejnego numeru awiza", Nothing, 1500) OrElse fnNumerAwizoWDniu < 0 Then fnNumerAwizoWDniu = 1
    End Function

End Class
