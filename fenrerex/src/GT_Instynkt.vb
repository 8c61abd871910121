Imports System.Data.SqlClient

Namespace fenrerex
    ''' <summary>
    ''' Search as you type over an ERP table, attached to a TextBox and a Label (the common part of
    ''' GT_KhInstynkt and GT_TwInstynkt). Typing shows a list of matching records under (or above)
    ''' the text box; Up/Down move in it. The first Enter takes the highlighted record: its name goes
    ''' into the text box, its symbol into the label, and the preliminary choice is reported
    ''' (PoWyborzeWstepnym). The next Enter, with the text unchanged, confirms it (PoWyborze). An Enter
    ''' on a text that matches nothing reports that no record is chosen (PoWyborzeWstepnym, id -1).
    ''' F2 adds a new record through the ERP API object given to InitSfera (prefilled with the data of
    ''' the derived class), or asks the caller for a symbol (PoF2Lista) when the derived class says so.
    ''' </summary>
    Public MustInherit Class GT_Instynkt

        Private WithEvents tx As TextBox
        Private lb As Label
        Protected conn As SqlConnection
        Private SzerokoscListy As Integer
        Private IloscWierszy As Integer
        Private WithEvents lv As ListView
        Protected oSfera As Object = Nothing
        Private WybranyId As Integer = -1
        Private WybranySymbol As String = ""
        Private BezSzukania As Boolean = False
        Private WatekSfera As System.Threading.Thread = Nothing

        ''' <summary>Columns of the list: header texts, and per column its share of the list width.</summary>
        Protected MustOverride ReadOnly Property KolumnyListy As String()
        Protected MustOverride ReadOnly Property SzerokosciKolumn As Single()

        ''' <summary>
        ''' The query for the typed words: the result's first three columns are id, symbol and name,
        ''' the next ones are the further columns of the list. Each word is in the parameter @w0,
        ''' @w1 ... as '%word%'.
        ''' </summary>
        Protected MustOverride Function SqlSzukaj(ByVal IloscSlow As Integer) As String
        ''' <summary>The same columns for one record: by id (@id) or by symbol (@symbol).</summary>
        Protected MustOverride Function SqlWgId() As String
        Protected MustOverride Function SqlWgSymbolu() As String

        Protected MustOverride Sub PoWyborzeWstepnym(ByVal Symbol As String, ByVal Id As Integer)
        Protected MustOverride Sub PoWyborze(ByVal Symbol As String, ByVal Id As Integer)

        ''' <summary>
        ''' True when F2 should ask the caller for a symbol (PoF2Lista) instead of adding a new
        ''' record through the ERP API.
        ''' </summary>
        Protected Overridable ReadOnly Property F2Lista As Boolean
            Get
                Return False
            End Get
        End Property
        Protected Overridable Sub PoF2Lista(ByRef Symbol As String)
        End Sub

        ''' <summary>
        ''' Adds the new record through the ERP API object and returns its id (-1 when nothing was
        ''' added). Runs on a worker thread, as the ERP's editor window stays open meanwhile.
        ''' </summary>
        Protected MustOverride Function DodajNowyWSferze() As Integer

        Protected Sub InitBaza(ByVal Tekst As TextBox, ByVal Etykieta As Label, ByVal SqlConn As SqlConnection, ByVal Szerokosc As Integer, ByVal Wiersze As Integer)
            Zakoncz(True)
            tx = Tekst
            lb = Etykieta
            conn = SqlConn
            SzerokoscListy = Szerokosc
            IloscWierszy = Math.Max(1, Wiersze)
            WybranyId = -1
            WybranySymbol = ""
        End Sub

        ''' <summary>
        ''' The ERP API object (Subiekt or Navireo) that F2 uses to add a new record.
        ''' </summary>
        Public Sub InitSfera(ByVal Sfera As Object)
            oSfera = Sfera
        End Sub

        ''' <summary>
        ''' Detaches from the text box and removes the list. Returns False, and does nothing, while
        ''' the ERP's editor window opened by F2 is still open, unless Wymus.
        ''' </summary>
        Public Function Zakoncz(ByVal Wymus As Boolean) As Boolean
            If Not Wymus AndAlso WatekSfera IsNot Nothing AndAlso WatekSfera.IsAlive Then Return False
            tx = Nothing
            lb = Nothing
            If lv IsNot Nothing Then
                If lv.Parent IsNot Nothing Then lv.Parent.Controls.Remove(lv)
                lv.Dispose()
                lv = Nothing
            End If
            Return True
        End Function

        Private Sub Szukaj()
            Dim slowa() As String = tx.Text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If slowa.Length = 0 Then
                UkryjListe()
                Exit Sub
            End If
            Dim par As New List(Of SqlParameter)
            For i As Integer = 0 To slowa.Length - 1
                par.Add(New SqlParameter("@w" & i.ToString, "%" & slowa(i) & "%"))
            Next
            Dim dt As DataTable = GT_BAZY_DANYCH.CzytajTabele(conn, SqlSzukaj(slowa.Length), "Błąd wyszukiwania.", Nothing, par)
            If dt IsNot Nothing Then PokazListe(dt)
        End Sub

        Private Sub PokazListe(ByVal dt As DataTable)
            If dt.Rows.Count = 0 Then
                UkryjListe()
                Exit Sub
            End If
            Dim fm As Form = tx.FindForm()
            If fm Is Nothing Then Exit Sub
            If lv Is Nothing Then
                lv = New ListView
                lv.View = View.Details
                lv.FullRowSelect = True
                lv.HideSelection = False
                lv.MultiSelect = False
                lv.GridLines = True
                lv.HeaderStyle = ColumnHeaderStyle.Nonclickable
                lv.TabStop = False
                Dim kol() As String = KolumnyListy
                Dim szer() As Single = SzerokosciKolumn
                For i As Integer = 0 To kol.Length - 1
                    lv.Columns.Add(kol(i), CInt(szer(i) * (SzerokoscListy - 24)))
                Next
                fm.Controls.Add(lv)
            End If

            lv.BeginUpdate()
            lv.Items.Clear()
            For Each rw As DataRow In dt.Rows
                Dim poz As New ListViewItem(PoleTekst(rw(1)))
                For c As Integer = 2 To dt.Columns.Count - 1
                    poz.SubItems.Add(PoleTekst(rw(c)))
                Next
                poz.Tag = CInt(rw(0))
                lv.Items.Add(poz)
            Next
            lv.Items(0).Selected = True
            lv.Items(0).Focused = True
            lv.EndUpdate()

            ' Below the text box when the rows fit there, otherwise on the side with more room.
            Dim wysWiersza As Integer = lv.Font.Height + 6
            Dim gora As Point = fm.PointToClient(tx.Parent.PointToScreen(tx.Location))
            Dim miejscePod As Integer = fm.ClientSize.Height - (gora.Y + tx.Height)
            Dim miejsceNad As Integer = gora.Y
            Dim wys As Integer = wysWiersza * (Math.Min(IloscWierszy, dt.Rows.Count) + 1) + 6
            If wys <= miejscePod OrElse miejscePod >= miejsceNad Then
                wys = Math.Min(wys, miejscePod)
                lv.SetBounds(gora.X, gora.Y + tx.Height, SzerokoscListy, wys)
            Else
                wys = Math.Min(wys, miejsceNad)
                lv.SetBounds(gora.X, gora.Y - wys, SzerokoscListy, wys)
            End If
            lv.Visible = True
            lv.BringToFront()
        End Sub

        Private Shared Function PoleTekst(ByVal o As Object) As String
            If o Is Nothing OrElse IsDBNull(o) Then Return ""
            Return o.ToString.Trim
        End Function

        Private Sub UkryjListe()
            If lv IsNot Nothing Then lv.Visible = False
        End Sub

        Private ReadOnly Property ListaWidoczna As Boolean
            Get
                Return lv IsNot Nothing AndAlso lv.Visible AndAlso lv.Items.Count > 0
            End Get
        End Property

        Private Sub PrzesunWLiscie(ByVal o As Integer)
            Dim idx As Integer = If(lv.SelectedIndices.Count > 0, lv.SelectedIndices(0), -1) + o
            idx = Math.Max(0, Math.Min(lv.Items.Count - 1, idx))
            lv.Items(idx).Selected = True
            lv.Items(idx).Focused = True
            lv.EnsureVisible(idx)
        End Sub

        ''' <summary>
        ''' Takes the highlighted record of the list as the preliminary choice.
        ''' </summary>
        Private Sub WybierzZListy()
            Dim poz As ListViewItem = If(lv.SelectedItems.Count > 0, lv.SelectedItems(0), lv.Items(0))
            WyborWstepny(CInt(poz.Tag), poz.Text, If(poz.SubItems.Count > 1, poz.SubItems(1).Text, ""))
        End Sub

        Private Sub WyborWstepny(ByVal Id As Integer, ByVal Symbol As String, ByVal Nazwa As String)
            UkryjListe()
            BezSzukania = True
            tx.Text = Nazwa
            tx.SelectionStart = tx.TextLength
            BezSzukania = False
            If lb IsNot Nothing Then lb.Text = Symbol
            WybranyId = Id
            WybranySymbol = Symbol
            PoWyborzeWstepnym(Symbol, Id)
        End Sub

        ''' <summary>
        ''' Makes the record with this id (or symbol) the preliminary choice, as if picked in the list.
        ''' </summary>
        Private Sub WybierzRekord(ByVal sql As String, ByVal p As SqlParameter)
            Dim dt As DataTable = GT_BAZY_DANYCH.CzytajTabele(conn, sql, "Błąd odczytu danych.", Nothing, {p})
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then WyborWstepny(CInt(dt.Rows(0)(0)), PoleTekst(dt.Rows(0)(1)), PoleTekst(dt.Rows(0)(2)))
        End Sub

        Private Sub tx_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles tx.PreviewKeyDown
            ' Enter and the arrows belong to the search; Escape too while the list is open.
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Up, Keys.Down
                    e.IsInputKey = True
                Case Keys.Escape
                    If ListaWidoczna Then e.IsInputKey = True
            End Select
        End Sub

        Private Sub tx_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tx.TextChanged
            If BezSzukania Then Exit Sub
            WybranyId = -1
            WybranySymbol = ""
            If lb IsNot Nothing Then lb.Text = ""
            Szukaj()
        End Sub

        Private Sub tx_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles tx.KeyDown
            Select Case e.KeyCode
                Case Keys.Down, Keys.Up
                    e.Handled = True
                    If ListaWidoczna Then
                        PrzesunWLiscie(If(e.KeyCode = Keys.Down, 1, -1))
                    ElseIf e.KeyCode = Keys.Down Then
                        Szukaj()
                    End If
                Case Keys.Escape
                    If ListaWidoczna Then
                        e.Handled = True
                        UkryjListe()
                    End If
                Case Keys.Enter
                    e.Handled = True
                    e.SuppressKeyPress = True
                    If ListaWidoczna Then
                        WybierzZListy()
                    ElseIf WybranyId > 0 Then
                        PoWyborze(WybranySymbol, WybranyId)
                    Else
                        Szukaj()
                        If Not ListaWidoczna Then PoWyborzeWstepnym("", -1)
                    End If
                Case Keys.F2
                    e.Handled = True
                    F2()
            End Select
        End Sub

        Private Sub F2()
            UkryjListe()
            If F2Lista Then
                Dim Symbol As String = ""
                PoF2Lista(Symbol)
                If tx IsNot Nothing AndAlso Not String.IsNullOrEmpty(Symbol) Then
                    WybierzRekord(SqlWgSymbolu(), New SqlParameter("@symbol", Symbol))
                End If
            ElseIf oSfera IsNot Nothing Then
                ' The ERP's editor runs on its own thread while this one keeps the window painted.
                Dim NoweId As Integer = -1
                Dim Blad As Exception = Nothing
                WatekSfera = New System.Threading.Thread(Sub()
                                                              Try
                                                                  NoweId = DodajNowyWSferze()
                                                              Catch ex As Exception
                                                                  Blad = ex
                                                              End Try
                                                          End Sub)
                WatekSfera.IsBackground = True
                WatekSfera.Start()
                Do While WatekSfera.IsAlive
                    System.Threading.Thread.Sleep(50)
                    Application.DoEvents()
                Loop
                WatekSfera = Nothing
                If Blad IsNot Nothing Then
                    Wspolne_RALSAZA.blad("Błąd Sfera dodawania nowej pozycji.", Blad, Nothing, Nothing)
                ElseIf NoweId > 0 AndAlso tx IsNot Nothing Then
                    WybierzRekord(SqlWgId(), New SqlParameter("@id", NoweId))
                End If
            End If
        End Sub

        Private Sub lv_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lv.DoubleClick
            If Not ListaWidoczna Then Exit Sub
            WybierzZListy()
            If tx IsNot Nothing Then tx.Focus()
        End Sub

        Private Sub tx_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles tx.Leave
            ' The list stays while the mouse works in it, and goes when the focus moves elsewhere.
            If lv IsNot Nothing AndAlso Not lv.ClientRectangle.Contains(lv.PointToClient(Control.MousePosition)) Then UkryjListe()
        End Sub

        Private Sub lv_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles lv.Leave
            If tx Is Nothing OrElse Not tx.Focused Then UkryjListe()
        End Sub
    End Class
End Namespace
