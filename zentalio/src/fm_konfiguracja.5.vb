' Handlers of the configuration form. Most help buttons only show a Polish help text about the
' option beside them, and checkbox and combo handlers enable or disable the controls that depend
' on them. Two link handlers create the database records that the export marking options rely on:
' an "exported document" flag in three flag groups, and a "Wyeksportowany" category. Both follow
' one order: stop if Form1's cached table already holds the entry, insert in a transaction on
' Form1's shared connection, reload that cache inside the same transaction, commit, store the new
' ID in Form1.konf2, then select it in the form's combo.
Imports JR.Utils.GUI.Forms

Partial Public Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Help for the contractor feature option: a feature assigned to a contractor switches the
    ''' DespatchNumber sent with sales invoices from the invoice number to the WZ number.
    ''' </summary>
    Private Sub pb_Wz_Click(sender As Object, e As EventArgs) Handles pb_kh_cecha_wz.Click
        MsgBox("Jeżeli współpracujemy z kontrahentem, który wymaga, aby przy eksporcie faktur sprzedaży był wysyłany w polu DespatchNumber numer WZ, a nie numer faktury, wtedy musimy dodać do Subiekta cechę kontrahenta np. Wysyłaj numer WZ i tą cechę przypisujemy kontrahentowi, którywymaga tego sposobu wysyłki danych. W konfiguracji wybieramy tę cechę. Ze znanych kontrahentów wymaga tego sieć OBI.", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_nip_FS_Click(sender As Object, e As EventArgs) Handles pb_nip_FS.Click
        ' Like the other NIP-list help texts, this tells the user that a single "*" in the NIP
        ' field applies the setting to every contractor.
        MsgBox("Wpisujemy w tym polu nr NIP kontrahentów, którzy wymagają dodatkowych ustawień dla faktur sprzedaży (np. podania numer WZ ustalanego ręcznie)" & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Help for the NIP list whose contractors need extra correction data, namely the return reason
    ''' and the return document number.
    ''' </summary>
    Private Sub pb_nip_KFS_Click(sender As Object, e As EventArgs) Handles pb_nip_KFS.Click
        MsgBox("Wpisujemy w tym polu nr NIP kontrahentów, którzy wymagają dodatkowych ustawień w przypadku korekt faktur sprzedaży (przyczyna zwrotu, nr dokumentu zwrotu)" & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Help for the one-off product feature. Products marked with it are always matched to the same
    ''' item. The buyer's name goes into the line description and is used as the item name on the
    ''' outgoing invoice. The text states that purchase documents work the same way.
    ''' </summary>
    Private Sub pb_ch_Tw_Click(sender As Object, e As EventArgs) Handles pb_tw_jednoraz.Click
        MsgBox("Jeżeli przy współpracy z daną siecią tworzymy dla tej sieci towar jednorazowy np. roleta na wymiar i ten towar jednorazowy ma zawsze ten sam numer kodu kupującego/EAN oraz w Subiekcie nie chcemy toworzyć do każdego zamówienia osobnego towaru/osobnego indeksu, to wtedy taki towar oznaczamy specjalną cechą np. Towar jednorazowy. W takim przypadku za każdym razem będzie wybierany ten sam towar w Subiekcie. Nazwa przekazywana przez Zamawiającego będzie wpisywana do opisu pozycji zamówienia, a przy wysyłaniu faktury do klienta jako nazwa również będzie użyta nazwa z opisu pozycji" & vbCrLf & vbCrLf & "W tym przypadku towar w Subiekcie będzie zawsze miał nazwę np. Roleta na wymiar, a w opisie pozycji będzie nazwa przekazana przez kupującego np. Roleta na wymiar biała 300x400 ze sznurkiem. I taka też nazwa zostanie przekazana na fakturze sprzedaży." & vbCrLf & "Działą to też analogicznie do faktur zakupu/zamówień do dostawcy", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Help for the custom KFS field holding the return notice number, sent as ReturnsNoticeNumber.
    ''' </summary>
    Private Sub pb_KFS_Numer_Zwrotu_Click(sender As Object, e As EventArgs) Handles pb_KFS_Numer_Zwrotu.Click
        MsgBox("Pole własne dla KFS które przechowuje numer dowodu zwrotu (używany przez sieci handlowe). Jest to używane w przypadku np. Castoramy do oznaczenia czy korekta faktury dotyczy zamówienia (konkretnego) czy jest ogólnym zwrotem. Informację taką można wpisać w tym polu w Subiekcie lub bezpośrednio przed wysyłką do EDI. " & System.Environment.NewLine & "Pole EDI: ReturnsNoticeNumber", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Help for choosing whether an imported order's client and payer are both the buyer, or the
    ''' delivery place and the headquarters payer taken from the EDI data.
    ''' </summary>
    Private Sub pb_ZK_delivey_place_Click(sender As Object, e As EventArgs) Handles pb_ZK_delivey_place.Click
        MsgBox("W tym polu ustalamy czy przy przyjęciu zamówienia do Subiekta GT Zamawiający (Klient) i Płatnik to będzie ten sam kontrahent na którego jest zamówienie - Kupujący lub też Zamawiający (Klient) w zamówieniu Subiekta będzie Miejsce dostawy z EDI, a Płatnik Zamówienia: Centala Firmy z EDI (Płatnik)" & System.Environment.NewLine & System.Environment.NewLine & "Czyli Klientem zamówienia będzie np. TESCO Wrocław, a płatnikiem TESCO Polska. W takim też przypadku przy stworzeniu WZ lub FS płatnikiem będzie TESCO Polska, a WZ zostanie stworzona na TESCO Wrocław", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Same help as for the return number field, here for the return notice date sent as
    ''' ReturnsNoticeDate.
    ''' </summary>
    Private Sub pb_KFS_dt_Dok_Zwrotu_Click(sender As Object, e As EventArgs) Handles pb_KFS_dt_Dok_Zwrotu.Click
        MsgBox("Pole własne dla KFS które przechowuje datę dowodu zwrotu (używany przez sieci handlowe). Jest to używane w przypadku np. Castoramy do oznaczenia czy korekta faktury dotyczy zamówienia (konkretnego) czy jest ogólnym zwrotem. Informację taką można wpisać w tym polu w Subiekcie lub bezpośrednio przed wysyłką do EDI. " & System.Environment.NewLine & "Pole EDI: ReturnsNoticeDate", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_tw_kod_sprzedawcy_Click(sender As Object, e As EventArgs) Handles pb_tw_kod_sprzedawcy.Click
        ' Help for selecting the field that holds the seller item code, sent as SupplierItemCode.
        MsgBox("Wybór pola, które przechowuje kod sprzedawcy, " & System.Environment.NewLine & "Pole EDI: SupplierItemCode", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_tw_sych_edi_Click(sender As Object, e As EventArgs) Handles pb_tw_sych_edi.Click
        ' Lists the three default product matching methods (EAN, buyer item code, seller item
        ' code). The text notes that each contractor can override the default.
        MsgBox("Wybór domyślnego sposobu synchronizacji towarów miedzy Subiektem a EDI. Możliwe opcje: " & System.Environment.NewLine & "- EAN produktu (kod paskowy)" & System.Environment.NewLine & "- Kod produktu wg nabywcy (BuyerItemCode)" & System.Environment.NewLine &
               "- Kod produktu u sprzedawcy" & System.Environment.NewLine & System.Environment.NewLine & "Jest to wybór sposobu domyślnego. Każdy kontrahent może mieć ustawienia indywidualne !!!", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_tw_jm_zbiorcza_Click(sender As Object, e As EventArgs) Handles pb_tw_jm_zbiorcza.Click
        MsgBox("Wybór pola, które przechowuje jednostkę miary sztuki detalicznej w jednostce zbiorczej, " & System.Environment.NewLine & "Pole EDI: PackItemUnitOfMeasure", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_tw_il_zbiorcza_Click(sender As Object, e As EventArgs) Handles pb_tw_il_zbiorcza.Click
        ' Help for selecting the amount-type custom field that holds the units-per-pack count,
        ' sent as InvoiceUnitPacksize.
        MsgBox("Wybór pola własnego rozszerzonego typu kwota, które przechowuje liczbę sztuk detalicznych w jednostce zbiorczej, " & System.Environment.NewLine & "Pole EDI: InvoiceUnitPacksize", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_pyt_aktual_symbol_Click(sender As Object, e As EventArgs) Handles pb_pyt_aktual_symbol.Click
        ' Help for what happens when an imported code differs from the stored one: ask, do not
        ' update, or update without asking.
        MsgBox("Przy wczytywaniu dokumentów z EDI do Subiekta program może aktualizować kody w Subiekcie w oparciu o dane z EDI (czyli kody od otrzymane od zamawiającego (ZK) lub sprzedającego (FZ). Domyślnie jeśli w Subiekcie jest inny kod niż w pliku EDI program pyta się o aktualizację. Możliwe opcje (pytaj się/nie aktualizuj/aktualizuj bez pytania).", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_kh_rach_bank_Click(sender As Object, e As EventArgs) Handles pb_kh_rach_bank.Click
        ' Help for the dictionary field choosing, per contractor, which bank account is sent as
        ' Seller/AccountNumber. The global default account is used otherwise.
        MsgBox("Wybór pola własnego typu słownik, które przechowuje informację jaki rachunek bankowy sprzedawcy (FS/KFS)/kupującego (FZ/KFZ) przekazać do EDI dla danego kontrahenta. Do wyboru domyślny główny dla całego Subiekta (domyślnie) lub każdy kontrahent ma swój numer rachunku bankowego" & System.Environment.NewLine & "Pole EDI: Seller/AccountNumber", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_kh_Schema_Click(sender As Object, e As EventArgs) Handles pb_kh_Schema.Click
        ' Help for the dictionary field choosing the EDI file version per contractor instead of
        ' the program-wide default.
        MsgBox("Wybór pola własnego typu słownik, które przechowuje informację jaka będzie wersja pliku EDI używana dla danego kontrahenta. Do wyboru domyślny główny dla całego programu ECOD (domyślnie) lub każdy kontrahent ma swóją własnę wersjię pliku EDI", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_PL_NIP_Click(sender As Object, e As EventArgs) Handles pb_PL_NIP.Click
        ' Help for the NIP list whose contractors get NIPs with a country prefix. The worked
        ' example in the text turns 1111111111 into PL1111111111.
        MsgBox("Wpisujemy w tym polu nr NIP kontrahentów, którzy wymagają aby w wysyłanych dokumentach NIPy firm miały podane PL. Czyli jeśli NIP firmy jest 1111111111 to do opisanego kontrahenta będzie raportowany jako PL1111111111" & System.Environment.NewLine & System.Environment.NewLine & "Problem dotyczy na pewno Lidl sp. z o.o. sp. k. NIP: 7811897358" & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Each of these CheckedChanged handlers ties a numeric control's Enabled state to its
    ''' checkbox, so the number can be edited only while the option is ticked. The control's value
    ''' is kept when it is disabled.
    ''' </summary>
    Private Sub ch_exp_xml_ZK_Archiw_CheckedChanged(sender As Object, e As EventArgs) Handles ch_kasuj_exp_xml_ZK.CheckedChanged
        num_kasuj_exp_xml_ZK.Enabled = ch_kasuj_exp_xml_ZK.Checked
    End Sub

    Private Sub ch_exp_xml_ZKPotw_Archiw_CheckedChanged(sender As Object, e As EventArgs) Handles ch_kasuj_exp_xml_ZKPotw.CheckedChanged
        num_kasuj_exp_xml_ZKPotw.Enabled = ch_kasuj_exp_xml_ZKPotw.Checked
    End Sub

    Private Sub ch_exp_xml_FS_KFS_Archiw_CheckedChanged(sender As Object, e As EventArgs) Handles ch_kasuj_exp_xml_FS_KFS.CheckedChanged
        num_kasuj_exp_xml_FS_KFS.Enabled = ch_kasuj_exp_xml_FS_KFS.Checked
    End Sub

    Private Sub ch_exp_xml_FZ_Archiw_CheckedChanged(sender As Object, e As EventArgs) Handles ch_kasuj_exp_xml_FZ.CheckedChanged
        num_kasuj_exp_xml_FZ.Enabled = ch_kasuj_exp_xml_FZ.Checked
    End Sub

    Private Sub ch_exp_xml_AW_Archiw_CheckedChanged(sender As Object, e As EventArgs) Handles ch_kasuj_exp_xml_AW.CheckedChanged
        num_kasuj_exp_xml_AW.Enabled = ch_kasuj_exp_xml_AW.Checked
    End Sub

    ''' <summary>
    ''' Same coupling for the ZD document type.
    ''' </summary>
    Private Sub ch_exp_xml_ZD_Archiw_CheckedChanged(sender As Object, e As EventArgs) Handles ch_kasuj_exp_xml_ZD.CheckedChanged
        num_kasuj_exp_xml_ZD.Enabled = ch_kasuj_exp_xml_ZD.Checked
    End Sub

    ''' <summary>
    ''' Creates the "Wyeksportowany dokument" flag under one flag number in groups 4, 5 and 9 at
    ''' once. It then stores the group-4 flag ID in the configuration.
    ''' </summary>
    Private Sub lk_StworzFlage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_StworzFlage.LinkClicked

        Dim DT_Flagi As New DataTable
        Dim sql_string As String
        Dim tab_sql(2) As String
        Dim Ident_wew As Integer
        Dim TR As SqlClient.SqlTransaction = Nothing
        Dim wybrana_flaga As Integer

        ' DTFlagiFS caches only group-4 flags, the same set reloaded below. An existing flag with
        ' this text, in any letter case, stops the method before any database work.
        For Each iRW As DataRow In Form1.DTFlagiFS.Rows
            If iRW.Item("flg_Text").ToString.ToUpper.Equals("Wyeksportowany dokument", StringComparison.OrdinalIgnoreCase) = True Then
                Call blad("Flagi oznaczające Wyeksportowany dokument są założone !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next

        Try

            ' Builds the candidate numbers 1 to 10 and drops every number already used in any of
            ' groups 4, 5 or 9. A number is offered only if it is free in all three groups. For
            ' example, if group 5 uses 2 and group 9 uses 7, the list offered is 1, 3–6 and 8–10.
            sql_string = "SELECT ID, FLW FROM (SELECT 1 As ID, CAST(null As image) As flw UNION ALL Select 2, CAST(null As image) As flw UNION ALL Select 3, CAST(null As image) As flw UNION ALL Select 4, CAST(null As image) As flw "
            sql_string += "UNION ALL Select 5, CAST(null As image) As flw UNION ALL Select 6, CAST(null As image) As flw UNION ALL Select 7, CAST(null As image) As flw UNION ALL Select 8, CAST(null As image) As flw UNION ALL Select 9, CAST(null As image) As flw "
            sql_string += "UNION ALL Select 10, CAST(null As image) As flw) FLID WHERE ID NOT IN (SELECT flg_Numer FROM dbo.fl__Flagi WHERE flg_IdGrupy In (4,5,9))"
            ' If the query fails, sql_Select is expected to report the error itself, and the
            ' method simply ends.
            If sql_Select(Form1.Myconn.SqlConn, True, DT_Flagi, sql_string, "Błąd odczytu wolnych flag", Nothing, 1500, Nothing) = True Then

                If DT_Flagi.Rows.Count > 0 Then

                    ' The modal chooser is bound to the free-number table. The picked number is
                    ' read from WybranaFlagaId after the dialog closes.
                    Dim fm_modFIRMA As New fm_WybierzFlage
                    fm_modFIRMA.dgv.DataSource = DT_Flagi
                    fm_modFIRMA.ShowDialog(Me)
                    wybrana_flaga = fm_modFIRMA.WybranaFlagaId
                    fm_modFIRMA.Close()
                    fm_modFIRMA.Dispose()

                    ' Only a positive number continues. Otherwise no transaction is opened and
                    ' nothing is written.
                    If wybrana_flaga > 0 Then

                        ' The ID lookup, the three inserts and the cache reload all run in this
                        ' one transaction. Any failure can therefore undo everything together.
                        TR = Form1.Myconn.SqlConn.BeginTransaction()
                        ' Three IDs are requested. The inserts use Ident_wew, Ident_wew+1 and
                        ' Ident_wew+2, one for each group.
                        Ident_wew = tbl_insIdent_max_id(Form1.Myconn.SqlConn, "fl__Flagi", 3, TR)
                        If Ident_wew > 0 Then
                            ' All three rows share the chosen flag number and text and differ only
                            ' in ID and group (4, 5, 9). The string concatenation only inserts
                            ' Integer values.
                            tab_sql(0) = "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & Ident_wew.ToString & "," & wybrana_flaga.ToString & ",'Wyeksportowany dokument',4,0,'')"
                            tab_sql(1) = "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & (Ident_wew + 1).ToString & "," & wybrana_flaga.ToString & ",'Wyeksportowany dokument',5,0,'')"
                            tab_sql(2) = "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & (Ident_wew + 2).ToString & "," & wybrana_flaga.ToString & ",'Wyeksportowany dokument',9,0,'')"

                            ' A failed insert sets Ident_wew to -1. That skips the reload below
                            ' and leads to the rollback branch.
                            If sql_Exec(Form1.Myconn.SqlConn, True, tab_sql, "Bład dodania flag własnych", TR, Nothing, 1500) = False Then Ident_wew = -1

                            ' The reload runs inside the open transaction so that the uncommitted
                            ' group-4 row is already visible. Its return value is not checked, so
                            ' a failed reload still commits.
                            If Ident_wew > 0 Then sql_Select(Form1.Myconn.SqlConn, True, Form1.DTFlagiFS, "SELECT flg_Id, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text", Nothing, TR, 1500, Nothing)
                        End If

                        If Ident_wew > 0 Then
                            TR.Commit()
                            ' VInt6 receives Ident_wew, the ID of the group-4 row, which is the
                            ' same ID selected in cmbD_Flaga below. The configuration is written
                            ' only after the commit succeeds.
                            Form1.konf2.VInt6 = Ident_wew
                            Call Form1.konf2.WriteConfig(Nothing, Nothing)
                            ch_oznaczFlaga.Checked = True
                            ' The combo is rebuilt from the reloaded DTFlagiFS because the new
                            ' flag must exist in its items before SetSelectedID can select it.
                            cmbD_Flaga.Clear()
                            cmbD_Flaga.Add(Form1.DTFlagiFS, "flg_Id", "flg_Text", "")
                            cmbD_Flaga.SetSelectedID(Ident_wew)
                            TipShowUni(lk_StworzFlage, ToolTip1, "Gotowe", True, 1.5D)
                        Else
                            ' This path covers both an invalid reserved ID and a failed insert.
                            TR.Rollback()
                        End If

                    End If
                Else
                    ' All ten numbers are taken in at least one of the three groups.
                    Call blad("Nie udało się znaleźć wolnych flag", Nothing, Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            ' Exceptions after the commit, such as from writing the config or updating the UI,
            ' also land here. The rollback attempt then fails and is swallowed, so only the first
            ' error is reported.
            Call blad("Błąd tworzenia flag własnych", ex, Nothing, Nothing)
            If Not TR Is Nothing Then
                Try
                    TR.Rollback()
                Catch ex2 As Exception
                End Try
            End If

        End Try

    End Sub

    ''' <summary>
    ''' The flag combo is usable only while flag marking is ticked. Creating a flag ticks the box,
    ''' which enables the combo.
    ''' </summary>
    Private Sub ch_oznaczFlaga_CheckedChanged(sender As Object, e As EventArgs) Handles ch_oznaczFlaga.CheckedChanged
        cmb_oznaczFlaga.Enabled = ch_oznaczFlaga.Checked
    End Sub

    ''' <summary>
    ''' Same coupling for category marking, which lk_StworzKategorie also switches on.
    ''' </summary>
    Private Sub ch_oznaczKategoria_CheckedChanged(sender As Object, e As EventArgs) Handles ch_oznaczKategoria.CheckedChanged
        cmb_oznaczKategoria.Enabled = ch_oznaczKategoria.Checked
    End Sub

    Private Sub pb_iln_centralaHQ_Click(sender As Object, e As EventArgs) Handles pb_iln_centralaHQ.Click
        ' Help for buyers that send a headquarters ILN/GLN and a different buyer ILN/GLN with each
        ' order. It advises sending the ILN/GLN numbers taken from the order.
        MsgBox("Jeżeli współpracujemy z kontrahentem, który podaje w danych zamówienia Numer ILN/GLN  BuyerHeadquarters - siedziby kupującego i przy każdym zamówieniupodaje inny numer ILN/GLN Kupującego (Buyer) należy zaznaczyć tę opcję. Zaleca się przytym użyć opcji wysyłki numerów ILN/GLN pobranych z dokumentuzamówienia" & NewLine(1) & NewLine(1) & "Ze znanych kontrahentów tak postępuje sieć Auchan.", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub cmb_dok_iln_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_dok_iln.SelectedIndexChanged
        ' Only the third entry (index 2) needs the NIP list. Any other choice, including no
        ' selection (-1), disables the box.
        If cmb_dok_iln.SelectedIndex = 2 Then
            tx_dok_iln_nip.Enabled = True
        Else
            tx_dok_iln_nip.Enabled = False
        End If
    End Sub

    Private Sub pb_iln_global_Click(sender As Object, e As EventArgs) Handles pb_iln_global.Click
        ' Help for the global GLN field, used only in the EDIFACT interchange header. When the
        ' field is empty or unused, the headquarters GLN is used instead.
        MsgBox("Pole własne w danych kontrahenta przechowujące numer Globalny GLN, który TYLKO przy komunikacji EDIFACT ma się pojawiać w sekcji UNBW przypadku nie używania tego pola lub jeśli pole będzie puste, w sekcji UBN będzie użyty numer GLN Centrali", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_mag_GLN_Click(sender As Object, e As EventArgs) Handles pb_mag_GLN.Click
        ' This longer help text goes through FlexibleMessageBox instead of MsgBox, with an OK
        ' button and an asterisk icon. It lists the effect of warehouse GLNs on ZK, FZ, KFZ and ZD
        ' documents.
        FlexibleMessageBox.Show("<c>Ustawiamy, czy program ECOD GT ma obsługiwać oddziały firmy (magazyny mogą mieć swoje własne numery GLN/ILN)<cr>Należy wybrać gdzie jest przechowywany numer GLN/ILN - w polu własnym magazynu czy w opisie magazynu.<cr><cr><b>UWAGA !</b> Należy wypełnić również adres magazynu, który będzie przekazany do dokumentów<cr>jako pole ShipFrom lub DeliveryLocation.<cr></c><cr>Opcja ma wpływ na dokumenty:<cr>ZK (automatycznie wykrywa czy na poprawny magazyn wczytujemy dokument info z XML z pola: DeliveryLocation)<cr>FZ (automatycznie wykrywa czy na poprawny magazyn wczytujemy dokument info z XML z pola: DeliveryLocation)<cr>KFZ (automatycznie wykrywa czy na poprawny magazyn wczytujemy dokument info z XML z pola: DeliveryLocation)<cr>ZD (Przekazuje informację o miejscu dostawy w polu DeliveryLocation)", "Informacja", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    Private Sub pb_dok_iln_Click(sender As Object, e As EventArgs) Handles pb_dok_iln.Click
        ' Same text as the headquarters ILN help, plus the "*" note for the NIP list enabled by
        ' cmb_dok_iln.
        MsgBox("Jeżeli współpracujemy z kontrahentem, który podaje w danych zamówienia Numer ILN/GLN  BuyerHeadquarters - siedziby kupującego i przy każdym zamówieniu podaje inny numer ILN/GLN Kupującego (Buyer) należy zaznaczyć tę opcję. Zaleca się przy tym użyć opcji wysyłki numerów ILN/GLN pobranych z dokumentu zamówienia" & NewLine(1) & NewLine(1) & "Ze znanych kontrahentów tak postępuje sieć Auchan." & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub cmb_KFS_PrzyczynaKorekty_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_KFS_PrzyczynaKorekty.SelectedIndexChanged
        ' Index 2 cannot be combined with a whole-document reason, so the checkbox is forced off
        ' and locked. Choosing another index unlocks it but leaves it unticked.
        If cmb_KFS_PrzyczynaKorekty.SelectedIndex = 2 Then
            ch_KFS_PowodKorektyDlaCalegoDokumentu.Checked = False
            ch_KFS_PowodKorektyDlaCalegoDokumentu.Enabled = False
        Else
            ch_KFS_PowodKorektyDlaCalegoDokumentu.Enabled = True
        End If
    End Sub

    Private Sub pb_nr_krotki_Click(sender As Object, e As EventArgs) Handles pb_nr_krotki.Click
        ' Help for the NIP list whose contractors get document numbers without the type prefix.
        ' The text's example turns "FS 1000/10/MAG/2013" into "1000/10/MAG/2013" for length limits
        ' of about 15–16 characters.
        MsgBox("Wpisujemy w tym polu nr NIP kontrahentów, którzy wymagają dodatkowych ustawień dla numerów faktur sprzedaży, korekt faktur sprzedaży, WZ. Firmy z tymi NIPami mają dodatkowe ograniczenia z długością numerów dokumentów. Zwykle ograniczenie dotyczy 15-16 znaków. Dla firm z tymi NIPami przekazywany numer do EDI nie będzie posiadał przedrostka typu dokumentu. Czyli FS 1000/10/MAG/2013 zostanie przekazany do EDI jako 1000/10/MAG/2013." & System.Environment.NewLine & System.Environment.NewLine & "Problem dotyczy na pewno TESCO Polska NIP: 5261037737 oraz Castorama Polska NIP: 5261037737" & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub pb_NIP_PKWIU_Click(sender As Object, e As EventArgs) Handles pb_NIP_PKWIU.Click
        MsgBox("Wpisujemy w tym polu nr NIP kontrahentów, którzy wymagają aby w danych pola PKWiU kolejne cyfry były oddzielane myślnikiem zamiast jak domyślnie kropką. Pole PKWiU ma być raportowane jako: 10-12-20-0, a nie jak domyślnie 10.12.20.0" & System.Environment.NewLine & System.Environment.NewLine & "Problem dotyczy na pewno KAUFLAND  NIP: 8992367273" & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    Private Sub cmb_KFZ_PrzyczynaKorekty_SelectedIndexChanged(sender As Object, e As EventArgs)
    End Sub

    Private Sub pb_FS_Zam_Click(sender As Object, e As EventArgs) Handles pb_FS_Zam.Click
        ' Help for the NIP list whose contractors receive documents without the order number.
        MsgBox("Wpisujemy w tym polu nr NIP kontrahentów, którzy wymagają aby nie był przekazywany numer zamówienia. Problem dotyczy sprzedających rolników (tylko) dostarczających do Lidl sp. z o.o. sp. k. NIP: 7811897358" & System.Environment.NewLine & System.Environment.NewLine & "Jeśli opcja ma dotyczyć wszystkich kontrahentów, proszę w polu numer NIP wpisać * (znak gwiazdka)", MsgBoxStyle.Information, "Informacja")
    End Sub

    ''' <summary>
    ''' Creates the single "Wyeksportowany" category of type 2 and stores its ID in the
    ''' configuration. Unlike the flag handler, there is no chooser, so the transaction starts right
    ''' away.
    ''' </summary>
    Private Sub lk_StworzKategorie_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_StworzKategorie.LinkClicked

        Dim sql_string As String
        Dim Ident_wew As Integer
        Dim TR As SqlClient.SqlTransaction = Nothing

        ' DtKat holds the type-2 categories, the same set reloaded below. The name check ignores
        ' letter case and stops before any transaction is opened.
        For Each iRW As DataRow In Form1.DtKat.Rows
            If iRW.Item("kat_nazwa").ToString.ToUpper.Equals("WYEKSPORTOWANY", StringComparison.OrdinalIgnoreCase) = True Then
                Call blad("Kategoria Wyeksportowany jest już założona !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next

        Try
            TR = Form1.Myconn.SqlConn.BeginTransaction()
            ' Only one ID is needed because exactly one row is inserted.
            Ident_wew = tbl_insIdent_max_id(Form1.Myconn.SqlConn, "sl_Kategoria", 1, TR)
            If Ident_wew > 0 Then
                sql_string = "INSERT INTO dbo.sl_Kategoria (kat_Id,kat_Nazwa,kat_Typ,kat_Podtytul) VALUES (" & Ident_wew.ToString & ",'Wyeksportowany',2,'')"
                ' As with the flags, failure is signalled by setting Ident_wew to -1, which leads
                ' to the rollback.
                If sql_Exec(Form1.Myconn.SqlConn, True, sql_string, "Bład dodania kategorii Wyeksportowany", TR, Nothing, 1500) = False Then Ident_wew = -1
                ' Reloaded inside the transaction so that the new uncommitted category is
                ' included. The result of the reload is not checked.
                If Ident_wew > 0 Then sql_Select(Form1.Myconn.SqlConn, True, Form1.DtKat, "SELECT kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa", Nothing, TR, 1500, Nothing)
            End If

            If Ident_wew > 0 Then
                TR.Commit()
                ' VInt7 is saved only after a successful commit, so the configuration never points
                ' at a rolled-back category.
                Form1.konf2.VInt7 = Ident_wew
                Call Form1.konf2.WriteConfig(Nothing, Nothing)
                ch_oznaczKategoria.Checked = True
                cmbD_Kategoria.Clear()
                ' The combo is refilled before SetSelectedID because the new ID has to be among
                ' its items to be selected.
                cmbD_Kategoria.Add(Form1.DtKat, "kat_Id", "kat_Nazwa", "")
                cmbD_Kategoria.SetSelectedID(Ident_wew)
                TipShowUni(lk_StworzKategorie, ToolTip1, "Gotowe", True, 1.5D)
            Else
                TR.Rollback()
            End If

        Catch ex As Exception
            ' As in the flag handler, a failing rollback is swallowed, which keeps the reported
            ' error the original one. The same applies after a commit that has already succeeded.
            Call blad("Błąd tworzenia kategorii", ex, Nothing, Nothing)
            If Not TR Is Nothing Then
                Try
                    TR.Rollback()
                Catch ex2 As Exception
                End Try
            End If
        End Try

    End Sub
End Class
