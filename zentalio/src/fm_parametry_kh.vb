' Lets the user pick a contractor, shows its name, symbol and address, and edits per-contractor
' settings kept in custom fields: three code text boxes, a custom-field choice, a sync mode, an
' EDI file version and a bank account. Picking a contractor goes through kh_wybrany, which
' rebuilds the combo lists in fm_init, reads one row into KhRw and passes it to kh_na_formularz,
' which turns the stored values into combo indexes. bt_Zapisz_Click checks Form1.WersjaUprawenien
' thresholds, turns the indexes back into stored values and writes each one through
' Form1.UpdateKhPoleWlasne. The full contractor editor runs on a background thread while this form
' keeps pumping messages, and the data is read again afterwards.
Imports InsERT
Public Class fm_parametry_kh

    ''' <summary>
    ''' Contractor object opened for the full editor; any earlier one is closed before a new one is
    ''' loaded and again when the form is left.
    ''' </summary>
    Private oKh As Kontrahent = Nothing
    ''' <summary>
    ''' -1 means no contractor is loaded; saving needs a value of at least 0 and the editor needs a
    ''' value above 0.
    ''' </summary>
    Private oKhId As Integer = -1
    ''' <summary>
    ''' Row read by kh_wybrany; kh_na_formularz reads from it, so it must be set first.
    ''' </summary>
    Private KhRw As DataRow

    ''' <summary>
    ''' Column names, taken from Form1 in fm_init, that index into the P.* part of KhRw; when one is
    ''' empty, its setting is skipped on both load and save.
    ''' </summary>
    Private PoleWrb As String
    Private PoleWedi As String

    ''' <summary>
    ''' Lets Load skip fm_init when kh_wybrany already built the lists before the form was shown.
    ''' </summary>
    Private FmInited As Boolean = False

    Private Sub bt_wybierz_Click(sender As Object, e As EventArgs) Handles bt_wybierz.Click

        Dim oSql_Kh As List(Of GT_KhList.StrKhResult)

        Try
            oSql_Kh = GT_KhList.GTKhListInit(Me, Form1.Myconn.SqlConn, GT_KhList.RodzajKontrahentowEnum.OdbirocyDostawcy, True, False, False, True, True, True, True, "", Nothing)
        Catch ex As Exception
            blad("Błąd wyboru dokumentu", ex, Nothing, Nothing)
            Exit Sub
        End Try

        If oSql_Kh.Count = 0 Then
            TipShowUni(bt_wybierz, ToolTip1, "Nie wybrano kontrahenta", True, 1.5D)
            Exit Sub
        End If

        ' Only the id of the last returned entry is kept, so if several are returned the last one
        ' wins.
        Dim NowyKhId As Integer = -1
        For Each Kontrh As GT_KhList.StrKhResult In oSql_Kh
            NowyKhId = Kontrh.KhId
        Next

        If NowyKhId > 0 Then
            If kh_wybrany(NowyKhId) Then
                bt_Zapisz.Enabled = True
                bt_edycja.Enabled = True
                tx_ILNCentrala.Enabled = True
                tx_ILNOddzial.Enabled = True
                tx_CodeByBuyer.Enabled = True
                cmb_kh_EcodVer.Enabled = True
                cmb_kh_RachBank.Enabled = True
                kh_na_formularz()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the form to its no-contractor state: texts cleared, inputs disabled, the
    ''' custom-field combo on "not used" and sync on index 3.
    ''' </summary>
    Private Sub NieZnalezionoKh()
        tx_KhAdres.Text = ""
        tx_CodeByBuyer.Text = ""
        tx_ILNCentrala.Text = ""
        tx_ILNOddzial.Text = ""
        tx_KhNazwa.Text = ""
        tx_KhSymbol.Text = ""
        cmb_tw_BiC.SelectedIndex = 0
        cmb_tw_BiC.Enabled = False
        cmb_tw_syn.SelectedIndex = 3
        cmb_tw_syn.Enabled = False
        cmb_kh_EcodVer.Enabled = False
        cmb_kh_EcodVer.SelectedIndex = -1
        cmb_kh_RachBank.SelectedIndex = -1
        bt_Zapisz.Enabled = False
        bt_edycja.Enabled = False
        tx_ILNCentrala.Enabled = False
        tx_ILNOddzial.Enabled = False
        tx_CodeByBuyer.Enabled = False
        oKhId = -1
        KhRw = Nothing
    End Sub

    ''' <summary>
    ''' Loads contractor IdKhWybr and returns True only when its row was found and put on the form;
    ''' a missing row resets the form and reports the id, and a failed query returns False with the
    ''' state left as it was.
    ''' </summary>
    Public Function kh_wybrany(ByVal IdKhWybr As Integer) As Boolean

        kh_wybrany = False

        Dim DtKh As New DataTable

        ' Rebuilds the combo lists first, so the indexes chosen in kh_na_formularz match the
        ' current Form1 tables.
        fm_init()

        Dim SQLk As String = "SELECT K.kh_Id, K.kh_symbol, K.kh_Rodzaj, ISNULL (A.adr_Nazwa,'') as Nazwa, ISNULL (A.adr_NazwaPelna,'') as NazwaP, ISNULL (A.adr_Adres,'') as Adres, ISNULL (A.adr_Miejscowosc,'') as Miasto, ISNULL (A.adr_NIP,'') as NIP, ISNULL (K.kh_IdGrupa,0) as kh_IdGrupa, " & Environment.NewLine
        ' Both left joins keep the contractor even without an address of type 1 or a custom-data
        ' row, and the columns from P then come back as DBNull.
        SQLk = SQLk & "P.* FROM dbo.kh__Kontrahent K LEFT JOIN dbo.adr__Ewid A ON (K.kh_id=A.adr_IdObiektu AND A.adr_TypAdresu=1) LEFT JOIN dbo.pw_Dane P ON (P.pwd_IdObiektu=K.kh_id AND P.pwd_TypObiektu=-12) WHERE K.kh_id=" & IdKhWybr.ToString

        If sql_Select(Form1.Myconn.SqlConn, True, DtKh, SQLk, "Błąd odczytu danych kontrhaneta", Nothing, 1500, Nothing) Then

            If DtKh.Rows.Count > 0 Then
                KhRw = DtKh.Rows(0)
                oKhId = IdKhWybr
                bt_wybierz.Visible = True
                bt_Zapisz.Enabled = True
                bt_edycja.Enabled = True
                tx_ILNCentrala.Enabled = True
                tx_ILNOddzial.Enabled = True
                tx_CodeByBuyer.Enabled = True
                cmb_kh_EcodVer.Enabled = True
                cmb_kh_RachBank.Enabled = True
                cmb_tw_BiC.Enabled = True
                cmb_tw_syn.Enabled = True
                kh_na_formularz()
                kh_wybrany = True
            Else
                NieZnalezionoKh()
                blad("Nie znaleziono szukanego kontrahenta o ID: " & IdKhWybr.ToString, Nothing, Nothing, Nothing)
            End If
        End If
    End Function
    ''' <summary>
    ''' Fills the form from KhRw and oKhId; the custom-field and sync values are read through
    ''' Form1.PodajILNKhId codes 3 and 4, after codes 0 to 2 fill the three text boxes.
    ''' </summary>
    Private Sub kh_na_formularz()
        Dim j As Integer = 0

        tx_KhNazwa.Text = KhRw.Item("NazwaP").ToString
        tx_KhSymbol.Text = CStr(KhRw.Item("kh_symbol"))
        tx_KhAdres.Text = CStr(KhRw.Item("Miasto") & " " & KhRw.Item("Adres"))
        tx_ILNCentrala.Text = Form1.PodajILNKhId(0, oKhId)
        tx_ILNOddzial.Text = Form1.PodajILNKhId(1, oKhId)
        tx_CodeByBuyer.Text = Form1.PodajILNKhId(2, oKhId)
        cmb_kh_EcodVer.SelectedIndex = 0
        cmb_kh_RachBank.SelectedIndex = 0

        Dim Tmp As String
        Try
            Tmp = Form1.PodajILNKhId(3, oKhId)
            ' An empty or non-numeric value becomes -1, which selects index 0 after the increment
            ' below.
            If String.IsNullOrEmpty(Tmp) OrElse Not IsNumeric(Tmp) OrElse Not Integer.TryParse(Tmp, j) Then
                j = -1
            End If
        Catch ex As Exception
            j = -1
        End Try

        ' Stored value to index: 9 disables the combo and selects 0, 8 selects 0, 0 to 7 select 1
        ' to 8, and 10 or more select the value minus 1. For example, 3 gives index 4 and 12 gives
        ' index 11.
        If j = 9 Then
            j = -1
            cmb_tw_BiC.Enabled = False
        Else
            cmb_tw_BiC.Enabled = True
            If j = 8 Then
                j = -1
            ElseIf j >= 10 Then
                j = j - 2
            End If
        End If
        j = j + 1

        cmb_tw_BiC.SelectedIndex = j

        Try
            Tmp = Form1.PodajILNKhId(4, oKhId)
            If String.IsNullOrEmpty(Tmp) OrElse Not IsNumeric(Tmp) OrElse Not Integer.TryParse(Tmp, j) Then
                j = 3
            End If
        Catch ex As Exception
            j = 3
        End Try

        ' The sync value is used directly as the index. Unreadable values give 3, and 9 gives 3
        ' with the combo disabled. It is applied only at the end of the method.
        If j = 9 Then
            j = 3
            cmb_tw_syn.Enabled = False
        Else
            cmb_tw_syn.Enabled = True
        End If

        If Not String.IsNullOrEmpty(PoleWedi) Then
            Dim RW_IdRodN As Integer
            ' A value of 0 or more is matched against ecg_id; a match at row x selects x+1,
            ' because index 0 is the "not used" entry, and no match leaves the 0 set above.
            If Not IsDBNull(KhRw.Item(PoleWedi)) AndAlso KhRw.Item(PoleWedi) >= 0 Then
                RW_IdRodN = CInt(KhRw.Item(PoleWedi))
                For x As Integer = 0 To Form1.DTWersjeEDI.Rows.Count - 1
                    If Form1.DTWersjeEDI.Rows(x).Item("ecg_id") = RW_IdRodN Then
                        cmb_kh_EcodVer.SelectedIndex = x + 1
                        Exit For
                    End If
                Next
            End If
        End If

        If Not String.IsNullOrEmpty(PoleWrb) Then
            Dim RW_IdRodN As Integer
            ' The bank account works like the EDI version but needs a value above 0; it is matched
            ' on rb_id.
            If Not IsDBNull(KhRw.Item(PoleWrb)) AndAlso KhRw.Item(PoleWrb) > 0 Then
                RW_IdRodN = CInt(KhRw.Item(PoleWrb))
                For x As Integer = 0 To Form1.DtRachBankowy.Rows.Count - 1
                    If Form1.DtRachBankowy.Rows(x).Item("rb_id") = RW_IdRodN Then
                        cmb_kh_RachBank.SelectedIndex = x + 1
                        Exit For
                    End If
                Next
            End If
        End If

        cmb_tw_syn.SelectedIndex = j

    End Sub

    Private Sub bt_Zapisz_Click(sender As Object, e As EventArgs) Handles bt_Zapisz.Click

        ' Rejects sync index 2 while no custom field is chosen, because that sync mode needs a
        ' custom field.
        If cmb_tw_BiC.SelectedIndex = 0 AndAlso cmb_tw_syn.SelectedIndex = 2 Then
            TipShowUni(cmb_tw_syn, ToolTip1, "Brak wybranego pola własnego, a ustawiono synchronizację w.g. pól własnych", True, 1.5D)
            Exit Sub
        End If

        ' Each later check blocks the save when a feature is chosen that needs a higher
        ' WersjaUprawenien: indexes above 8 need 200, any EDI version needs 260, EDI indexes above
        ' 3 need 300 and any bank account needs 240.
        If cmb_tw_BiC.Enabled AndAlso cmb_tw_BiC.SelectedIndex > 8 AndAlso Form1.WersjaUprawenien < 200 Then
            blad("Możliwość obsługi kodów rozszerzonych wymaga zakupienia aktualizacji programu." & NewLine(1) & "Zmiany nie zostały zapisane", Nothing, Nothing, Nothing)
            Exit Sub
        End If

        If cmb_kh_EcodVer.Enabled AndAlso cmb_kh_EcodVer.SelectedIndex > 0 AndAlso Form1.WersjaUprawenien < 260 Then
            blad("Możliwość obsługi wersji pliku EDI per kontrahent wymaga zakupienia aktualizacji programu." & NewLine(1) & "Zmiany nie zostały zapisane", Nothing, Nothing, Nothing)
            Exit Sub
        End If

        If cmb_kh_EcodVer.Enabled AndAlso cmb_kh_EcodVer.SelectedIndex > 3 AndAlso Form1.WersjaUprawenien < 300 Then
            blad("Obsługa wersji dla Sollemex wymaga wykupienia aktualizacji programu." & NewLine(1) & "Zmiany nie zostały zapisane", Nothing, Nothing, Nothing)
            Exit Sub
        End If

        If cmb_kh_RachBank.Enabled AndAlso cmb_kh_RachBank.SelectedIndex > 0 AndAlso Form1.WersjaUprawenien < 240 Then
            blad("Możliwość obsługi numeru rachunku bankowego per kontrahent wymaga zakupienia aktualizacji programu." & NewLine(1) & "Zmiany nie zostały zapisane", Nothing, Nothing, Nothing)
            Exit Sub
        End If

        If oKhId >= 0 Then

            Try
                Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt4, tx_ILNCentrala.Text.Trim, "", False)
                Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt5, tx_ILNOddzial.Text.Trim, "", False)
                Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt6, tx_CodeByBuyer.Text.Trim, "", False)
                ' Index back to stored value, the reverse of kh_na_formularz: 0 stores "8", 1 to 8
                ' store 0 to 7, and 9 or more store pwp_id from row index-9 of
                ' DtPolaRozszerzoneTw. For example, index 4 stores "3".
                If cmb_tw_BiC.Enabled Then
                    If cmb_tw_BiC.SelectedIndex < 1 Then
                        Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt8, "8", "", False)
                    ElseIf cmb_tw_BiC.SelectedIndex < 9 Then
                        Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt8, (cmb_tw_BiC.SelectedIndex - 1).ToString, "", False)
                    Else
                        Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt8, Form1.DtPolaRozszerzoneTw.Rows(cmb_tw_BiC.SelectedIndex - 9).Item("pwp_id").ToString, "", False)
                    End If
                End If
                If cmb_tw_syn.Enabled Then
                    Form1.UpdateKhPoleWlasne(oKhId, Form1.konf.VInt7, cmb_tw_syn.SelectedIndex.ToString, "", False)
                End If

                If Not String.IsNullOrEmpty(PoleWedi) Then
                    Dim NewVal As String
                    Dim CzyNull As Boolean
                    ' "Not used", or an empty table, writes NULL with the null flag set; otherwise
                    ' the index is shifted back by 1 to the row whose id is stored.
                    If cmb_kh_EcodVer.SelectedIndex < 1 OrElse Form1.DTWersjeEDI.Rows.Count = 0 Then
                        NewVal = "NULL"
                        CzyNull = True
                    Else
                        CzyNull = False
                        NewVal = Form1.DTWersjeEDI.Rows(cmb_kh_EcodVer.SelectedIndex - 1).Item("ecg_id").ToString
                    End If
                    ' Unlike the calls above, this one names the target column and passes the null
                    ' flag.
                    Form1.UpdateKhPoleWlasne(oKhId, 10, NewVal, PoleWedi, CzyNull)
                End If

                If Not String.IsNullOrEmpty(PoleWrb) Then
                    Dim NewVal As String
                    Dim CzyNull As Boolean
                    If cmb_kh_RachBank.SelectedIndex < 1 OrElse Form1.DtRachBankowy.Rows.Count = 0 Then
                        NewVal = "NULL"
                        CzyNull = True
                    Else
                        CzyNull = False
                        NewVal = Form1.DtRachBankowy.Rows(cmb_kh_RachBank.SelectedIndex - 1).Item("rb_id").ToString
                    End If
                    Form1.UpdateKhPoleWlasne(oKhId, 10, NewVal, PoleWrb, CzyNull)
                End If

                TipShowUni(bt_Zapisz, ToolTip1, "Zapisane...", True, 1.5D)
            Catch ex As Exception
                MsgBox("Błąd Sfera GT Aktualizacji danych kontrahenta. Opis błędu: " & ex.Message, MsgBoxStyle.Critical, "ECOD GT")
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Closes any open contractor object and then the form.
    ''' </summary>
    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_Wyjdz.Click
        Try
            If oKh IsNot Nothing Then
                oKh.Zamknij()
            End If
        Catch ex As Exception
            ' Errors while closing the contractor are ignored, so the form still closes.
            Exit Try
        End Try
        Me.Close()
    End Sub
    ''' <summary>
    ''' Refills the three combos from Form1 tables, each with a "not used" entry at index 0, and
    ''' reloads the custom column names. The selected item is kept only for the custom-field combo.
    ''' </summary>
    Private Sub fm_init()

        Dim x As Integer
        ' On the first call the list is empty, so 0 is used instead of -1.
        Dim OldIdBic As Integer = CInt(IIf(cmb_tw_BiC.Items.Count = 0, 0, cmb_tw_BiC.SelectedIndex))

        cmb_tw_BiC.Items.Clear()
        cmb_kh_EcodVer.Items.Clear()
        cmb_kh_RachBank.Items.Clear()

        cmb_tw_BiC.Items.Add("Nie używane u tego kontrahenta")
        cmb_kh_EcodVer.Items.Add("Nie używane u tego kontrahenta")
        cmb_kh_RachBank.Items.Add("Nie używane u tego kontrahenta")

        For x = 0 To Form1.TwPolaWlasne.Length - 1
            cmb_tw_BiC.Items.Add(Form1.TwPolaWlasne(x))
        Next

        For x = 0 To Form1.DtRachBankowy.Rows.Count - 1
            cmb_kh_RachBank.Items.Add(Form1.DtRachBankowy.Rows(x).Item("rb_nazwa") & " " & Form1.DtRachBankowy.Rows(x).Item("rb_numer"))
        Next

        For x = 0 To Form1.DTWersjeEDI.Rows.Count - 1
            cmb_kh_EcodVer.Items.Add(Form1.DTWersjeEDI.Rows(x).Item("ecg_Wersja"))
        Next

        cmb_tw_BiC.SelectedIndex = OldIdBic
        tx_KhAdres.Text = ""
        tx_KhNazwa.Text = ""
        tx_KhSymbol.Text = ""

        PoleWedi = Form1.PoleWlasneEDI()
        PoleWrb = Form1.PoleWlasneRB()

        ' With no contractor loaded yet, the form is put in its disabled state.
        If oKhId < 0 Then
            NieZnalezionoKh()
        End If

        FmInited = True

    End Sub

    Private Sub fm_parametry_kh_Load(sender As Object, e As EventArgs) Handles Me.Load

        If Not FmInited Then fm_init()

    End Sub
    ''' <summary>
    ''' Runs on the worker thread started by bt_edycja_Click and returns when the contractor window
    ''' closes.
    ''' </summary>
    Private Sub aktywuj_oKh()
        oKh.Wyswietl(False) 'okno edycji kontrahenta
    End Sub

    Private Sub bt_edycja_Click(sender As Object, e As EventArgs) Handles bt_edycja.Click
        If oKhId > 0 Then

            Try
                If oKh IsNot Nothing Then oKh.Zamknij()
                oKh = Form1.OSF.KhManager.WczytajKontrahenta(oKhId)
                ' The loop checks every 100 ms and calls DoEvents, so this form keeps handling
                ' messages until the editor thread ends.
                Dim t As New System.Threading.Thread(AddressOf aktywuj_oKh)
                t.IsBackground = True
                t.Start()

                Do While t.IsAlive
                    System.Threading.Thread.Sleep(100)
                    System.Windows.Forms.Application.DoEvents()
                Loop

                ' Saves the edited contractor, then reads it again so the form shows the changes.
                oKh.Zapisz()
                If kh_wybrany(oKhId) Then kh_na_formularz()
                MeTopMost(Me)
            Catch ex As Exception
                MeTopMost(Me)
                blad("Błąd Sfera GT edycji kontrahenta.", ex, Nothing, Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Choosing "not used" also moves sync to index 3, which avoids the combination that saving
    ''' rejects.
    ''' </summary>
    Private Sub cb_tw_BiC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmb_tw_BiC.SelectedIndexChanged
        If cmb_tw_BiC.SelectedIndex = 0 Then
            cmb_tw_syn.SelectedIndex = 3
        End If
    End Sub

End Class
