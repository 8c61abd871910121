' Lets the user choose which custom fields, plus one feature row in dbo.sl_CechaKh, to create in
' the database, then creates them and stores their ids in the Form1.konf, konf2 and konf3
' configuration objects. On load, each checkbox is unchecked and disabled when its field already
' exists or when Form1.WersjaUprawenien is below that field's threshold outside demo mode. The
' create button asks for confirmation and then runs ZalozPolaWlasne. That method walks the checked
' boxes in a fixed order, stops creating after the first failed field, and writes each new id to
' configuration as it goes. If the run fails, the form reloads so that fields created in the
' meantime show as disabled.
Imports fenrerex.Wspolne_RALSAZA

Public Class fm_ZalozPolaWlasne
    ''' <summary>
    ''' When True, ZalozPolaWlasne clears konf.VMoney2, konf.VMoney3, konf2.VInt1, konf2.VInt2 and
    ''' konf2.VInt4 to 0, and konf3.VInt4 to -1, before the matching creation step. A field that is
    ''' unchecked, gated out or failed then leaves a cleared value rather than an earlier one. The
    ''' form never changes this flag itself.
    ''' </summary>
    Public Startowe As Boolean = False


    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        Me.Close()
    End Sub
    Private Sub bt_utworz_Click(sender As Object, e As EventArgs) Handles bt_utworz.Click
        ' vbDefaultButton2 makes No the default button, so pressing Enter does not start creation.
        ' On success the form closes; otherwise it stays open.
        If MsgBox("Czy na pewno założyć wybrane pola własne/cechy ?", vbQuestion + vbYesNo + vbDefaultButton2, "Pytanie") = vbYes Then
            If ZalozPolaWlasne() Then
                Me.Close()
            Else
                ' Load only ever unchecks and disables boxes and never re-enables them. Rerunning
                ' it after a partial run therefore locks the fields that were created before the
                ' failure, leaving only the remaining ones selectable.
                fm_ZalozPolaWlasne_Load(Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decides which checkboxes stay selectable. Each check disables its box when the field already
    ''' exists, so ZalozPolaWlasne is not offered a field that is already present.
    ''' </summary>
    Private Sub fm_ZalozPolaWlasne_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Sprawdzam czy istnieje cecha kontrahenta Wyślij Numer WZ
        Dim db_Polacz As New DataTable
        ' If this query fails, the result is treated like "not found" and the feature checkbox
        ' keeps its designer state.
        If Form1.sql_select(True, db_Polacz, "SELECT ckh_Nazwa FROM dbo.sl_CechaKh WHERE ckh_Nazwa='EDI Wyślij Numer WZ'", "Błąd sprawdzania cechy Wyślij Numer WZ") Then
            If db_Polacz.Rows.Count > 0 Then
                ch_cechaWZ.Checked = False
                ch_cechaWZ.Enabled = False
            End If
        End If

        ' Sprawdzam identyfikatory
        If Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "GLN/ILN Centrali", New Integer() {}, Nothing) Then
            ' These five fields have no version gate, so their existence is the only thing
            ' checked.
            ch_gln_centrali.Checked = False
            ch_gln_centrali.Enabled = False
        End If
        If Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "GLN/ILN Oddziału", New Integer() {}, Nothing) Then
            ch_gln_oddzialu.Checked = False
            ch_gln_oddzialu.Enabled = False
        End If
        If Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "CodeByBuyer", New Integer() {}, Nothing) Then
            ch_cbb.Checked = False
            ch_cbb.Enabled = False
        End If
        If Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "Kontrahent BIC", New Integer() {}, Nothing) Then
            ch_kh_bic.Checked = False
            ch_kh_bic.Enabled = False
        End If
        If Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "Synchronizacja Tw", New Integer() {}, Nothing) Then
            ch_synTw.Checked = False
            ch_synTw.Enabled = False
        End If
        ' The OrElse skips the existence query when the version gate already applies. For example,
        ' WersjaUprawenien 150 with Demo False gives 150 < 200, so the box is disabled without
        ' querying. With Demo True the And is False, so only the existence check decides. The
        ' thresholds here (200, 240, 260, 330) match the ones ZalozPolaWlasne checks before
        ' creating each field.
        If (Form1.WersjaUprawenien < 200 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Tekst, "Nr Dokumentu Zwrotu", New Integer() {-26, -37}, Nothing) Then
            ch_kfs_zwrdok.Checked = False
            ch_kfs_zwrdok.Enabled = False
        End If
        If (Form1.WersjaUprawenien < 200 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Data, "Data Dokumentu Zwrotu", New Integer() {-26, -37}, Nothing) Then
            ch_kfs_zwr_dt.Checked = False
            ch_kfs_zwr_dt.Enabled = False
        End If
        If (Form1.WersjaUprawenien < 240 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.SQL, "Nr Rachunku Bankowego dla kontrahenta", New Integer() {-12}, Nothing) Then
            ch_kh_rb.Checked = False
            ch_kh_rb.Enabled = False
        End If
        If (Form1.WersjaUprawenien < 260 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.SQL, "Wersja EDI dla kontrahenta", New Integer() {-12}, Nothing) Then
            ch_kh_ecodVer.Checked = False
            ch_kh_ecodVer.Enabled = False
        End If
        If (Form1.WersjaUprawenien < 240 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Kwota, "Ilość szt detalicznych w jm zbiorczej", New Integer() {-14}, Nothing) Then
            ch_tw_il_detal.Checked = False
            ch_tw_il_detal.Enabled = False
        End If
        If (Form1.WersjaUprawenien < 330 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Tekst, "GLN/ILN Magazynu", New Integer() {-150}, Nothing) Then
            ch_mag_gln.Checked = False
            ch_mag_gln.Enabled = False
        End If
        ' Either the text variant or the standard variant of the field counts as existing. Both
        ' boxes are disabled together, because ZalozPolaWlasne creates only one of the two, chosen
        ' by ch_tw_jm_detal_rozszerzone.
        If (Form1.WersjaUprawenien < 240 And Form1.Demo = False) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Tekst, "Jednostka miary detaliczna w szt. zbiorczej", New Integer() {-14}, Nothing) OrElse
           Wspolne_RALSAZA.CzyIstniejePoleWlase(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweTowary, "Jm Detal w Zbiorczej", New Integer() {}, Nothing) Then
            ch_tw_jm_detal.Checked = False
            ch_tw_jm_detal.Enabled = False
            ch_tw_jm_detal_rozszerzone.Checked = False
            ch_tw_jm_detal_rozszerzone.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Returns True only if every attempted creation succeeded or found its field already present
    ''' (-2). ret starts True and each block runs only while it is still True, so after the first
    ''' failure the later checked fields are skipped. Ids written before that point stay saved,
    ''' because each success calls WriteConfig immediately.
    ''' </summary>
    Friend Function ZalozPolaWlasne() As Boolean
        Dim ret As Boolean = True
        Dim czyok As Boolean
        Dim db_Polacz As New DataTable
        Dim id_Cechy As Integer
        Dim tran As SqlClient.SqlTransaction = Nothing
        Dim sql As String
        Dim error_rollback As Boolean = False

        ' The feature row is created in its own transaction on Form1.Myconn.SqlConn. Both the id
        ' lookup and the insert are passed tran, so they run inside it.
        If (ret = True) AndAlso (ch_cechaWZ.Checked = True) Then
            ' Próba utworzenia cechy
            Try
                tran = Form1.Myconn.SqlConn.BeginTransaction()
                ' The new id comes from tbl_insIdent_max_id. A value of 0 or less means no id was
                ' obtained, so nothing is inserted and the transaction is rolled back.
                id_Cechy = tbl_insIdent_max_id(Form1.Myconn.SqlConn, "sl_CechaKh", 1, tran)
                If id_Cechy > 0 Then
                    sql = "INSERT INTO dbo.sl_CechaKh (ckh_Id, ckh_Nazwa) VALUES (" & id_Cechy.ToString & ",'EDI Wyślij Numer WZ')"
                    czyok = sql_Exec(Form1.Myconn.SqlConn, True, sql, "Bład dodania cechy kontrahenta", tran, Nothing, 1500)
                    If czyok = True Then
                        tran.Commit()
                        ' The feature id is stored as-is in VInt9, unlike the custom-field ids
                        ' below, which are stored minus one.
                        Form1.konf.VInt9 = id_Cechy
                        Form1.konf.WriteConfig(Nothing, Nothing)
                    Else
                        ' The commit is skipped and the rollback below discards the uncommitted
                        ' work.
                        error_rollback = True
                    End If
                Else
                    error_rollback = True
                End If
            Catch ex As Exception
                Call blad("Bład dodania cechy kontrahenta EDI Wyślij Numer WZ", Nothing, Nothing, Nothing)
                error_rollback = True
            End Try

            ' Próba wycofania jeślił udało się cofnąć 
            If (error_rollback = True) AndAlso (Not tran Is Nothing) Then
                Try
                    tran.Rollback()
                Catch exrb As Exception
                    ' Nic!
                End Try
            End If
        End If

        If (ret = True) AndAlso (ch_gln_centrali.Checked = True) Then
            ' Values above 0 are the new field's id, -2 means the field already exists, and any
            ' other value counts as failure.
            id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "GLN/ILN Centrali", "Kontrahenci", New Integer() {}, False, True, True, 0, -1, "", Nothing)
            If id_Cechy > 0 Then
                ' The id is stored minus one; for example, a returned 5 saves VInt4 = 4. The same
                ' offset applies to VInt5 through VInt8 below.
                Form1.konf.VInt4 = id_Cechy - 1
                Form1.konf.WriteConfig(Nothing, Nothing)
            ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                ' Setting ret to False makes every later block skip its creation call.
                ret = False
            End If
        End If

        If (ret = True) AndAlso (ch_gln_oddzialu.Checked = True) Then
            id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "GLN/ILN Oddziału", "Kontrahenci", New Integer() {}, False, True, True, 0, -1, "", Nothing)
            If id_Cechy > 0 Then
                Form1.konf.VInt5 = id_Cechy - 1
                Form1.konf.WriteConfig(Nothing, Nothing)
            ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                ret = False
            End If
        End If

        If (ret = True) AndAlso (ch_cbb.Checked = True) Then
            id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "CodeByBuyer", "Kontrahenci", New Integer() {}, False, True, True, 0, -1, "", Nothing)
            If id_Cechy > 0 Then
                Form1.konf.VInt6 = id_Cechy - 1
                Form1.konf.WriteConfig(Nothing, Nothing)
            ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                ret = False
            End If
        End If

        If (ret = True) AndAlso (ch_kh_bic.Checked = True) Then
            id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "Kontrahent BIC", "Kontrahenci", New Integer() {}, False, True, True, 0, -1, "", Nothing)
            If id_Cechy > 0 Then
                Form1.konf.VInt8 = id_Cechy - 1
                Form1.konf.WriteConfig(Nothing, Nothing)
            ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                ret = False
            End If
        End If

        If (ret = True) AndAlso (ch_synTw.Checked = True) Then
            id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, "Synchronizacja Tw", "Kontrahenci", New Integer() {}, False, True, True, 0, -1, "", Nothing)
            If id_Cechy > 0 Then
                Form1.konf.VInt7 = id_Cechy - 1
                Form1.konf.WriteConfig(Nothing, Nothing)
            ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                ret = False
            End If
        End If

        ' Runs whether or not the version gate below lets the field be created. With Startowe set,
        ' a gated-out field therefore ends with VMoney2 = 0.
        If Startowe = True Then
            Form1.konf.VMoney2 = 0
            Form1.konf.WriteConfig(Nothing, Nothing)
        End If
        ' Same gate as the load check, so a box disabled there by version is never acted on here,
        ' even if it was checked.
        If Form1.WersjaUprawenien >= 200 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_kfs_zwrdok.Checked = True) Then
                id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Tekst, "Nr Dokumentu Zwrotu", "KFS", New Integer() {-26, -37}, False, True, True, 0, -1, "", Nothing)
                If id_Cechy > 0 Then
                    ' The id is stored without the minus-one offset used for the five fields
                    ' above. The same holds for every field from here on.
                    Form1.konf.VMoney2 = id_Cechy
                    Form1.konf.WriteConfig(Nothing, Nothing)
                ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                    ret = False
                End If
            End If
        End If
        If Startowe = True Then
            Form1.konf.VMoney3 = 0
            Form1.konf.WriteConfig(Nothing, Nothing)
        End If
        If Form1.WersjaUprawenien >= 200 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_kfs_zwr_dt.Checked = True) Then
                id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Data, "Data Dokumentu Zwrotu", "KFS", New Integer() {-26, -37}, False, True, True, 0, -1, "", Nothing)
                If id_Cechy > 0 Then
                    Form1.konf.VMoney3 = id_Cechy
                    Form1.konf.WriteConfig(Nothing, Nothing)
                ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                    ret = False
                End If
            End If
        End If
        If Startowe = True Then
            Form1.konf2.VInt1 = 0
            Form1.konf2.WriteConfig(Nothing, Nothing)
        End If
        If Form1.WersjaUprawenien >= 240 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_tw_jm_detal.Checked = True) Then
                ' Only one of the two unit fields is created. The extended choice makes a Tekst
                ' field attached with {-14}; otherwise a StandardoweTowary field with no integer
                ' list is created.
                If ch_tw_jm_detal_rozszerzone.Checked = True Then
                    id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Tekst, "Jednostka miary detaliczna w szt. zbiorczej", "Towary", New Integer() {-14}, False, True, True, 0, -1, "", Nothing)
                    If id_Cechy > 0 Then
                        ' The extended variant stores the negated id, so the sign of VInt1 records
                        ' which field was created. For example, id 7 is saved as -7, while the
                        ' standard variant would save 7.
                        Form1.konf2.VInt1 = -1 * id_Cechy
                        Form1.konf2.WriteConfig(Nothing, Nothing)
                    ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                        ret = False
                    End If
                Else
                    id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.StandardoweTowary, "Jm Detal w Zbiorczej", "Towary", New Integer() {}, False, True, True, 0, -1, "", Nothing)
                    If id_Cechy > 0 Then
                        Form1.konf2.VInt1 = id_Cechy
                        Form1.konf2.WriteConfig(Nothing, Nothing)
                    ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                        ret = False
                    End If
                End If
            End If
        End If
        If Startowe = True Then
            Form1.konf2.VInt2 = 0
            Form1.konf2.WriteConfig(Nothing, Nothing)
        End If
        If Form1.WersjaUprawenien >= 240 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_tw_il_detal.Checked = True) Then
                id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Kwota, "Ilość szt detalicznych w jm zbiorczej", "Towary", New Integer() {-14}, False, True, True, 3, -1, "", Nothing)
                If id_Cechy > 0 Then
                    Form1.konf2.VInt2 = id_Cechy
                    Form1.konf2.WriteConfig(Nothing, Nothing)
                ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                    ret = False
                End If
            End If
        End If
        If Startowe = True Then
            ' The reset value here is -1 rather than the 0 used for the other stored ids.
            Form1.konf3.VInt4 = -1
            Form1.konf3.WriteConfig(Nothing, Nothing)
        End If
        If Form1.WersjaUprawenien >= 330 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_mag_gln.Checked = True) Then
                id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.Tekst, "GLN/ILN Magazynu", "Magazyny", New Integer() {-150}, False, True, True, 255, -1, "", Nothing)
                If id_Cechy > 0 Then
                    Form1.konf3.VInt4 = id_Cechy
                    Form1.konf3.WriteConfig(Nothing, Nothing)
                ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                    ret = False
                End If
            End If
        End If
        If Startowe = True Then
            Form1.konf2.VInt4 = 0
            Form1.konf2.WriteConfig(Nothing, Nothing)
        End If
        If Form1.WersjaUprawenien >= 240 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_kh_rb.Checked = True) Then
                ' The SQL-type field gets a lookup query listing a synthetic row with id -1
                ' labelled '(domyślny)' together with the bank accounts where rb_TypObiektu = 0.
                ' Name and number are concatenated for display, and the rows are sorted by that
                ' text.
                id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.SQL, "Nr Rachunku Bankowego dla kontrahenta", "Kontrahenci", New Integer() {-12}, False, True, True, 0, -1, "SELECT rb_id, nazwa FROM (SELECT -1 as rb_id, '(domyślny)' as nazwa UNION SELECT rb_id, rb_Nazwa+' '+rb_Numer as nazwa FROM dbo.rb__RachBankowy WHERE rb_TypObiektu=0) as A ORDER BY nazwa", Nothing)
                If id_Cechy > 0 Then
                    Form1.konf2.VInt4 = id_Cechy
                    Form1.konf2.WriteConfig(Nothing, Nothing)
                ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                    ret = False
                End If
            End If
        End If
        ' Unlike the blocks above, no Startowe reset comes before this one, so konf2.VInt5 keeps
        ' its previous value when nothing is created.
        If Form1.WersjaUprawenien >= 260 OrElse Form1.Demo = True Then
            If (ret = True) AndAlso (ch_kh_ecodVer.Checked = True) Then
                ' Sorting by ecg_id places the synthetic -1 '(domyślny)' row before the rows read
                ' from dbo.ralsaza_ECODVer, assuming their ids are not lower.
                id_Cechy = Wspolne_RALSAZA.ZalozPoleWlasne(Form1.Myconn.SqlConn, PolaWlasneTypEnum.SQL, "Wersja EDI dla kontrahenta", "Kontrahenci", New Integer() {-12}, False, True, True, 0, -1, "SELECT ecg_id, ecg_Wersja FROM (SELECT -1 as ecg_id, '(domyślny)' as ecg_Wersja UNION SELECT ecg_id, ecg_Wersja FROM dbo.ralsaza_ECODVer) as A ORDER BY ecg_id", Nothing)
                If id_Cechy > 0 Then
                    Form1.konf2.VInt5 = id_Cechy
                    Form1.konf2.WriteConfig(Nothing, Nothing)
                ElseIf id_Cechy <> -2 Then ' Jeżeli założyło się -2 to znaczy, że ID już istnieje i jest OK i nie trzeba zapisywać
                    ret = False
                End If
            End If
        End If
        ' This is also reached when nothing was checked, or when every checked field returned -2,
        ' because neither case clears ret.
        If ret = True Then
            Form1.konf.VBool3 = True ' Jeżeli udało się utworzyć wszystko ustawiam, żeby takiego pytania już więcej nie pokazywał się użytkownikowi
            Form1.konf.WriteConfig(Nothing, Nothing)
        End If

        ' A False result makes bt_utworz_Click keep the form open and rerun the load checks.
        Return ret
    End Function
End Class
