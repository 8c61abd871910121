' Stands in for the outside component FlexibleMessageBox (namespace JR.Utils.GUI.Forms), a
' resizable message box that the program and the plug-in call with a small markup in the text.
' No package registry serves it, so it is written here from its callers only:
' Show(text, caption, buttons, icon[, defaultButton]) As DialogResult, where the text may hold
' <cr> (new line), <b>...</b> (bold) and <c>...</c> (centred lines; without </c> the rest of
' the text stays centred).
Namespace JR.Utils.GUI.Forms

    Public Class FlexibleMessageBox

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
            Using fm As New FlexibleMessageBoxForm(text, caption, buttons, icon, defaultButton)
                Return fm.ShowDialog()
            End Using
        End Function

        Private Class FlexibleMessageBoxForm
            Inherits Form

            Private rtb As New RichTextBox
            Private pb As New PictureBox
            Private pnButtons As New FlowLayoutPanel
            Private Shared ReadOnly Odstep As Integer = 12

            Public Sub New(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton)
                Me.Text = If(caption, "")
                Me.FormBorderStyle = FormBorderStyle.Sizable
                Me.MinimizeBox = False
                Me.MaximizeBox = False
                Me.ShowInTaskbar = False
                Me.StartPosition = FormStartPosition.CenterScreen
                Me.Font = SystemFonts.MessageBoxFont

                Dim ikona As Icon = PodajIkone(icon)
                If ikona IsNot Nothing Then
                    pb.Image = ikona.ToBitmap()
                    pb.SizeMode = PictureBoxSizeMode.AutoSize
                    pb.Location = New Point(Odstep, Odstep)
                    Controls.Add(pb)
                End If

                rtb.ReadOnly = True
                rtb.BorderStyle = BorderStyle.None
                rtb.BackColor = Me.BackColor
                rtb.TabStop = False
                rtb.ScrollBars = RichTextBoxScrollBars.Vertical
                rtb.WordWrap = True
                rtb.Font = Me.Font
                WstawTekst(If(text, ""))
                Controls.Add(rtb)

                pnButtons.FlowDirection = FlowDirection.RightToLeft
                pnButtons.WrapContents = False
                pnButtons.AutoSize = True
                pnButtons.AutoSizeMode = AutoSizeMode.GrowAndShrink
                Controls.Add(pnButtons)
                DodajPrzyciski(buttons, defaultButton)

                UstawRozmiar()
            End Sub

            Private Shared Function PodajIkone(ByVal icon As MessageBoxIcon) As Icon
                Select Case icon
                    Case MessageBoxIcon.Question
                        Return SystemIcons.Question
                    Case MessageBoxIcon.Information ' = Asterisk
                        Return SystemIcons.Information
                    Case Else
                        Return Nothing
                End Select
            End Function

            ''' <summary>
            ''' Turns the text into RTF for the box, reading the markup: &lt;cr&gt; (and a line break)
            ''' starts a new line, &lt;b&gt; and &lt;/b&gt; switch bold, &lt;c&gt; and &lt;/c&gt; switch
            ''' centring of the lines. Also keeps the plain text, for the window size.
            ''' </summary>
            Private Sub WstawTekst(ByVal text As String)
                Dim rtf As New System.Text.StringBuilder
                Dim czysty As New System.Text.StringBuilder
                rtf.Append("{\rtf1\ansi\deff0{\fonttbl{\f0 " & rtb.Font.Name & ";}}\pard\f0\fs" & CInt(rtb.Font.SizeInPoints * 2).ToString & " ")
                Dim czesci() As String = System.Text.RegularExpressions.Regex.Split(text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf), "(<cr>|</?b>|</?c>|\n)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                For Each czesc As String In czesci
                    Select Case czesc.ToLowerInvariant()
                        Case "<cr>", vbLf
                            rtf.Append("\par ")
                            czysty.Append(vbLf)
                        Case "<b>"
                            rtf.Append("\b ")
                        Case "</b>"
                            rtf.Append("\b0 ")
                        Case "<c>"
                            rtf.Append("\qc ")
                        Case "</c>"
                            rtf.Append("\ql ")
                        Case Else
                            For Each ch As Char In czesc
                                Select Case ch
                                    Case "\"c, "{"c, "}"c
                                        rtf.Append("\" & ch)
                                    Case Else
                                        If AscW(ch) < 128 Then
                                            rtf.Append(ch)
                                        Else
                                            ' RTF writes other characters as signed 16-bit numbers.
                                            rtf.Append("\u" & CShort(AscW(ch) - If(AscW(ch) > 32767, 65536, 0)).ToString & "?")
                                        End If
                                End Select
                            Next
                            czysty.Append(czesc)
                    End Select
                Next
                rtf.Append("}")
                TekstRtf = rtf.ToString
                rtb.Text = czysty.ToString
            End Sub

            Private TekstRtf As String = ""

            Protected Overrides Sub OnShown(ByVal e As EventArgs)
                ' The formatted text goes in once the box is on screen, where every runtime shows it.
                rtb.Rtf = TekstRtf
                MyBase.OnShown(e)
            End Sub

            Private Sub DodajPrzyciski(ByVal buttons As MessageBoxButtons, ByVal defaultButton As MessageBoxDefaultButton)
                Dim lista As New List(Of Button)
                ' The callers ask for OK or Yes/No.
                Select Case buttons
                    Case MessageBoxButtons.OK
                        lista.Add(NowyPrzycisk("OK", DialogResult.OK))
                    Case MessageBoxButtons.YesNo
                        lista.Add(NowyPrzycisk("&Tak", DialogResult.Yes))
                        lista.Add(NowyPrzycisk("&Nie", DialogResult.No))
                End Select
                ' Right to left flow: the last button is added first so the order reads left to right.
                For i As Integer = lista.Count - 1 To 0 Step -1
                    pnButtons.Controls.Add(lista(i))
                Next

                ' As in the standard message box: Escape and the close box answer OK when OK is the
                ' only button; with Yes/No the close box is hidden.
                If lista.Count = 1 Then Me.CancelButton = lista(0) Else Me.ControlBox = False

                Dim idx As Integer = If(defaultButton = MessageBoxDefaultButton.Button2 AndAlso lista.Count > 1, 1, 0)
                If lista.Count > 0 Then
                    Me.AcceptButton = lista(idx)
                    Me.ActiveControl = lista(idx)
                End If
            End Sub

            Private Function NowyPrzycisk(ByVal tekst As String, ByVal wynik As DialogResult) As Button
                Dim b As New Button
                b.Text = tekst
                b.DialogResult = wynik
                b.Size = New Size(90, 26)
                b.Margin = New Padding(6, 0, 0, 0)
                Return b
            End Function

            ''' <summary>
            ''' Fits the window to the text: as wide as the longest line needs (at most 70% of the
            ''' screen), as high as the wrapped text needs (at most 70% of the screen, the rest scrolls).
            ''' </summary>
            Private Sub UstawRozmiar()
                Dim ekran As Rectangle = Screen.PrimaryScreen.WorkingArea
                Dim maxSzer As Integer = CInt(ekran.Width * 0.7)
                Dim maxWys As Integer = CInt(ekran.Height * 0.7)
                Dim lewy As Integer = Odstep + If(pb.Image IsNot Nothing, pb.Width + Odstep, 0)

                Dim szerTekstu As Integer = 200
                Dim fPogrubiona As New Font(rtb.Font, FontStyle.Bold)
                For Each linia As String In rtb.Lines
                    Dim w As Integer = TextRenderer.MeasureText(linia, fPogrubiona).Width + 40
                    If w > szerTekstu Then szerTekstu = w
                Next
                szerTekstu = Math.Min(szerTekstu, maxSzer - lewy - Odstep)

                Dim wysTekstu As Integer = TextRenderer.MeasureText(rtb.Text & "X", fPogrubiona, New Size(szerTekstu - 20, Integer.MaxValue), TextFormatFlags.WordBreak).Height + 10
                wysTekstu = Math.Max(wysTekstu, If(pb.Image IsNot Nothing, pb.Height, 0))

                Dim szerPrzyciskow As Integer = pnButtons.PreferredSize.Width + 2 * Odstep
                Dim szer As Integer = Math.Max(lewy + szerTekstu + Odstep, szerPrzyciskow)
                Dim wys As Integer = Math.Min(Odstep + wysTekstu + Odstep + pnButtons.PreferredSize.Height + Odstep, maxWys)

                Me.ClientSize = New Size(szer, wys)
                Me.MinimumSize = New Size(Math.Min(Me.Width, 250), Math.Min(Me.Height, 150))

                rtb.Location = New Point(lewy, Odstep)
                rtb.Size = New Size(Me.ClientSize.Width - lewy - Odstep, Me.ClientSize.Height - 3 * Odstep - pnButtons.PreferredSize.Height)
                rtb.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right Or AnchorStyles.Bottom
                pnButtons.Location = New Point(Me.ClientSize.Width - Odstep - pnButtons.PreferredSize.Width, Me.ClientSize.Height - Odstep - pnButtons.PreferredSize.Height)
                pnButtons.Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
            End Sub
        End Class
    End Class
End Namespace
