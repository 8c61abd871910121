Namespace fenrerex
    ''' <summary>
    ''' Log window of a run without the user (e.g. started with a command-line switch): the
    ''' program writes its progress into it (ab, LogProcent) and at the end shows the close button
    ''' (LogPrzyciski) and waits until the user closes the window (CzekajNaZamkniecieLoguPrzyciski).
    ''' Use: New, PgStart, ab / LogToFront / LogProcent, LogPrzyciski,
    ''' CzekajNaZamkniecieLoguPrzyciski, PgStop.
    ''' </summary>
    Public Class LogResult
        Inherits Form

        Private tx_Log As New TextBox
        Private pg_Procent As New ProgressBar
        Private WithEvents bt_Zamknij As New Button
        Private Okno As Form
        Private Zamkniety As Boolean = False

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            tx_Log.Name = "tx_Log"
            tx_Log.Multiline = True
            tx_Log.ReadOnly = True
            tx_Log.ScrollBars = ScrollBars.Vertical
            tx_Log.BackColor = SystemColors.Window
            tx_Log.Location = New Point(8, 8)
            tx_Log.Size = New Size(584, 300)
            tx_Log.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            pg_Procent.Name = "pg_Procent"
            pg_Procent.Location = New Point(8, 318)
            pg_Procent.Size = New Size(584, 18)
            pg_Procent.Minimum = 0
            pg_Procent.Maximum = 100
            pg_Procent.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            bt_Zamknij.Name = "bt_Zamknij"
            bt_Zamknij.Text = "&Zamknij"
            bt_Zamknij.Location = New Point(497, 344)
            bt_Zamknij.Size = New Size(95, 25)
            bt_Zamknij.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            bt_Zamknij.Visible = False

            Me.Controls.AddRange(New Control() {tx_Log, pg_Procent, bt_Zamknij})
            Me.ClientSize = New Size(600, 377)
            Me.ControlBox = False
            Me.MinimizeBox = False
            Me.MaximizeBox = False
            Me.StartPosition = FormStartPosition.CenterScreen
            Me.Name = "LogResult"
            Me.Text = "Przebieg operacji"
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Opens the window (Pokaz) for the program's window Wlasciciel; PokazLog shows the text
        ''' of the log, PokazProcent the progress bar from the start, NaWierzchu keeps the window
        ''' above the others.
        ''' </summary>
        Public Sub PgStart(ByVal Pokaz As Boolean, ByVal PokazLog As Boolean, ByVal Wlasciciel As Form, ByVal PokazProcent As Boolean, ByVal NaWierzchu As Boolean)
            Okno = Wlasciciel
            tx_Log.Visible = PokazLog
            pg_Procent.Visible = PokazProcent
            pg_Procent.Value = 0
            Me.TopMost = NaWierzchu
            If Okno IsNot Nothing AndAlso Not String.IsNullOrEmpty(Okno.Text) Then Me.Text = Okno.Text & " - przebieg operacji"
            If Pokaz Then
                Me.Show()
                Me.Update()
            End If
        End Sub

        ''' <summary>Appends the text to the log as it is (the caller adds the line ends).</summary>
        Public Sub ab(ByVal Tekst As String)
            If Me.IsDisposed Then Exit Sub
            tx_Log.AppendText(If(Tekst, "").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf))
            tx_Log.Update()
        End Sub

        ''' <summary>Brings the window to the front and repaints it.</summary>
        Public Sub LogToFront()
            If Me.IsDisposed Then Exit Sub
            Me.BringToFront()
            Me.Update()
        End Sub

        ''' <summary>Shows the progress (0-100 %).</summary>
        Public Sub LogProcent(ByVal Procent As Integer)
            If Me.IsDisposed Then Exit Sub
            pg_Procent.Visible = True
            pg_Procent.Value = Math.Min(Math.Max(Procent, 0), 100)
            pg_Procent.Update()
        End Sub

        ''' <summary>At the end of the run: the window gets its close button.</summary>
        Public Sub LogPrzyciski()
            If Me.IsDisposed Then Exit Sub
            bt_Zamknij.Visible = True
            Me.ControlBox = True
            Me.AcceptButton = bt_Zamknij
            Me.CancelButton = bt_Zamknij
        End Sub

        ''' <summary>
        ''' Waits until the user closes the log window (its button or its frame). The program's
        ''' window is disabled for the time of waiting.
        ''' </summary>
        Public Sub CzekajNaZamkniecieLoguPrzyciski()
            If Me.IsDisposed Then Exit Sub
            Zamkniety = False
            If Not Me.Visible Then Me.Show()
            Dim OknoWlaczone As Boolean = Okno IsNot Nothing AndAlso Okno.Enabled
            If OknoWlaczone Then Okno.Enabled = False
            Try
                Do While Not Zamkniety AndAlso Not Me.IsDisposed AndAlso Me.Visible
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(20)
                Loop
            Finally
                If OknoWlaczone AndAlso Not Okno.IsDisposed Then Okno.Enabled = True
            End Try
        End Sub

        ''' <summary>Closes the window and frees it.</summary>
        Public Sub PgStop()
            If Me.IsDisposed Then Exit Sub
            Me.Close()
            Me.Dispose()
        End Sub

        Private Sub bt_Zamknij_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bt_Zamknij.Click
            Zamkniety = True
            Me.Hide()
        End Sub

    End Class
End Namespace
