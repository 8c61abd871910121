<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wybor_kh
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(wybor_kh))
        Me.lb_Naglowek = New System.Windows.Forms.Label()
        Me.lb_Nazwa = New System.Windows.Forms.Label()
        Me.lb_GLN = New System.Windows.Forms.Label()
        Me.lb_GTNazwa = New System.Windows.Forms.Label()
        Me.tx_GTnazwa = New System.Windows.Forms.TextBox()
        Me.lb_GTsymbol = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lb_symbol = New System.Windows.Forms.Label()
        Me.lb_Onazwa = New System.Windows.Forms.Label()
        Me.lb_OGln = New System.Windows.Forms.Label()
        Me.lb_zatwierdz = New System.Windows.Forms.Label()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.bt_ok = New System.Windows.Forms.Button()
        Me.lb_NIP = New System.Windows.Forms.Label()
        Me.lb_ONip = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lb_Naglowek
        '
        Me.lb_Naglowek.AutoSize = True
        Me.lb_Naglowek.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_Naglowek.Location = New System.Drawing.Point(13, 24)
        Me.lb_Naglowek.Name = "lb_Naglowek"
        Me.lb_Naglowek.Size = New System.Drawing.Size(594, 25)
        Me.lb_Naglowek.TabIndex = 0
        Me.lb_Naglowek.Text = "Nie znaleziono firmy w Subiekcie. Dopasuj Kontrahenta"
        '
        'lb_Nazwa
        '
        Me.lb_Nazwa.AutoSize = True
        Me.lb_Nazwa.Location = New System.Drawing.Point(15, 71)
        Me.lb_Nazwa.Name = "lb_Nazwa"
        Me.lb_Nazwa.Size = New System.Drawing.Size(139, 13)
        Me.lb_Nazwa.TabIndex = 1
        Me.lb_Nazwa.Text = "Nazwa firmy u kontrahenta: "
        '
        'lb_GLN
        '
        Me.lb_GLN.AutoSize = True
        Me.lb_GLN.Location = New System.Drawing.Point(15, 92)
        Me.lb_GLN.Name = "lb_GLN"
        Me.lb_GLN.Size = New System.Drawing.Size(100, 13)
        Me.lb_GLN.TabIndex = 2
        Me.lb_GLN.Text = "Kod GLN/ILN firmy:"
        '
        'lb_GTNazwa
        '
        Me.lb_GTNazwa.AutoSize = True
        Me.lb_GTNazwa.Location = New System.Drawing.Point(18, 161)
        Me.lb_GTNazwa.Name = "lb_GTNazwa"
        Me.lb_GTNazwa.Size = New System.Drawing.Size(143, 13)
        Me.lb_GTNazwa.TabIndex = 7
        Me.lb_GTNazwa.Text = "Subiekt Nazwa Kontrahenta:"
        '
        'tx_GTnazwa
        '
        Me.tx_GTnazwa.Location = New System.Drawing.Point(168, 158)
        Me.tx_GTnazwa.Name = "tx_GTnazwa"
        Me.tx_GTnazwa.Size = New System.Drawing.Size(561, 20)
        Me.tx_GTnazwa.TabIndex = 8
        '
        'lb_GTsymbol
        '
        Me.lb_GTsymbol.AutoSize = True
        Me.lb_GTsymbol.Location = New System.Drawing.Point(18, 183)
        Me.lb_GTsymbol.Name = "lb_GTsymbol"
        Me.lb_GTsymbol.Size = New System.Drawing.Size(144, 13)
        Me.lb_GTsymbol.TabIndex = 10
        Me.lb_GTsymbol.Text = "Subiekt Symbol Kontrahenta:"
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'lb_symbol
        '
        Me.lb_symbol.AutoSize = True
        Me.lb_symbol.Location = New System.Drawing.Point(165, 183)
        Me.lb_symbol.Name = "lb_symbol"
        Me.lb_symbol.Size = New System.Drawing.Size(65, 13)
        Me.lb_symbol.TabIndex = 14
        Me.lb_symbol.Text = "Symbol firmy"
        '
        'lb_Onazwa
        '
        Me.lb_Onazwa.AutoSize = True
        Me.lb_Onazwa.Location = New System.Drawing.Point(165, 71)
        Me.lb_Onazwa.Name = "lb_Onazwa"
        Me.lb_Onazwa.Size = New System.Drawing.Size(133, 13)
        Me.lb_Onazwa.TabIndex = 15
        Me.lb_Onazwa.Text = "Nazwa firmy u kontrahenta"
        '
        'lb_OGln
        '
        Me.lb_OGln.AutoSize = True
        Me.lb_OGln.Location = New System.Drawing.Point(165, 92)
        Me.lb_OGln.Name = "lb_OGln"
        Me.lb_OGln.Size = New System.Drawing.Size(97, 13)
        Me.lb_OGln.TabIndex = 16
        Me.lb_OGln.Text = "Kod GLN/ILN firmy"
        '
        'lb_zatwierdz
        '
        Me.lb_zatwierdz.AutoSize = True
        Me.lb_zatwierdz.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_zatwierdz.ForeColor = System.Drawing.Color.Red
        Me.lb_zatwierdz.Location = New System.Drawing.Point(165, 142)
        Me.lb_zatwierdz.Name = "lb_zatwierdz"
        Me.lb_zatwierdz.Size = New System.Drawing.Size(307, 13)
        Me.lb_zatwierdz.TabIndex = 38
        Me.lb_zatwierdz.Text = "Wciśnij jeszcze raz Enter aby zatwierdzić wybór firmy"
        Me.lb_zatwierdz.Visible = False
        '
        'bt_anuluj
        '
        Me.bt_anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_anuluj.Image = My.Resources.Resources.Cancel_16x16
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(654, 246)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 25)
        Me.bt_anuluj.TabIndex = 12
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'bt_ok
        '
        Me.bt_ok.Image = My.Resources.Resources.Check_16x16
        Me.bt_ok.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_ok.Location = New System.Drawing.Point(545, 246)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 25)
        Me.bt_ok.TabIndex = 11
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'lb_NIP
        '
        Me.lb_NIP.AutoSize = True
        Me.lb_NIP.Location = New System.Drawing.Point(15, 113)
        Me.lb_NIP.Name = "lb_NIP"
        Me.lb_NIP.Size = New System.Drawing.Size(90, 13)
        Me.lb_NIP.TabIndex = 39
        Me.lb_NIP.Text = "NIP/VAT Id firmy:"
        '
        'lb_ONip
        '
        Me.lb_ONip.AutoSize = True
        Me.lb_ONip.Location = New System.Drawing.Point(165, 113)
        Me.lb_ONip.Name = "lb_ONip"
        Me.lb_ONip.Size = New System.Drawing.Size(89, 13)
        Me.lb_ONip.TabIndex = 40
        Me.lb_ONip.Text = "NIP/VAT ID firmy"
        '
        'wybor_kh
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_anuluj
        Me.ClientSize = New System.Drawing.Size(741, 301)
        Me.ControlBox = False
        Me.Controls.Add(Me.lb_ONip)
        Me.Controls.Add(Me.lb_NIP)
        Me.Controls.Add(Me.lb_zatwierdz)
        Me.Controls.Add(Me.lb_OGln)
        Me.Controls.Add(Me.lb_Onazwa)
        Me.Controls.Add(Me.lb_symbol)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.lb_GTsymbol)
        Me.Controls.Add(Me.tx_GTnazwa)
        Me.Controls.Add(Me.lb_GTNazwa)
        Me.Controls.Add(Me.lb_GLN)
        Me.Controls.Add(Me.lb_Nazwa)
        Me.Controls.Add(Me.lb_Naglowek)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "wybor_kh"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dopasowanie Kontrahenta"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lb_Naglowek As Label
    Friend WithEvents lb_Nazwa As Label
    Friend WithEvents lb_GLN As Label
    Friend WithEvents lb_GTNazwa As Label
    Friend WithEvents tx_GTnazwa As TextBox
    Friend WithEvents lb_GTsymbol As Label
    Friend WithEvents bt_ok As Button
    Friend WithEvents bt_anuluj As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lb_symbol As Label
    Friend WithEvents lb_Onazwa As Label
    Friend WithEvents lb_OGln As Label
    Friend WithEvents lb_zatwierdz As Label
    Friend WithEvents lb_NIP As Label
    Friend WithEvents lb_ONip As Label
End Class
