<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wybor_tw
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(wybor_tw))
        Me.Naglowek = New System.Windows.Forms.Label()
        Me.lb_NazwaOp = New System.Windows.Forms.Label()
        Me.lb_symbol_supllierOp = New System.Windows.Forms.Label()
        Me.lb_BicOp = New System.Windows.Forms.Label()
        Me.lb_GTNazwa = New System.Windows.Forms.Label()
        Me.tx_GTNazwa = New System.Windows.Forms.TextBox()
        Me.lb_GTSymbolOp = New System.Windows.Forms.Label()
        Me.bt_ok = New System.Windows.Forms.Button()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lb_GTSymbol = New System.Windows.Forms.Label()
        Me.lb_eanOp = New System.Windows.Forms.Label()
        Me.lb_nazwa = New System.Windows.Forms.Label()
        Me.lb_symbol_supllier = New System.Windows.Forms.Label()
        Me.lb_bic = New System.Windows.Forms.Label()
        Me.lb_ean = New System.Windows.Forms.Label()
        Me.lb_zatwierdz = New System.Windows.Forms.Label()
        Me.lb_CenaOp = New System.Windows.Forms.Label()
        Me.lb_Cena = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Naglowek
        '
        Me.Naglowek.AutoSize = True
        Me.Naglowek.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Naglowek.Location = New System.Drawing.Point(12, 24)
        Me.Naglowek.Name = "Naglowek"
        Me.Naglowek.Size = New System.Drawing.Size(542, 25)
        Me.Naglowek.TabIndex = 6
        Me.Naglowek.Text = "Nie znaleziono towaru w Subiekcie. Dopasuj towar"
        '
        'lb_NazwaOp
        '
        Me.lb_NazwaOp.AutoSize = True
        Me.lb_NazwaOp.Location = New System.Drawing.Point(15, 71)
        Me.lb_NazwaOp.Name = "lb_NazwaOp"
        Me.lb_NazwaOp.Size = New System.Drawing.Size(150, 13)
        Me.lb_NazwaOp.TabIndex = 7
        Me.lb_NazwaOp.Text = "Nazwa towaru u kontrahenta: "
        '
        'lb_symbol_supllierOp
        '
        Me.lb_symbol_supllierOp.AutoSize = True
        Me.lb_symbol_supllierOp.Location = New System.Drawing.Point(15, 92)
        Me.lb_symbol_supllierOp.Name = "lb_symbol_supllierOp"
        Me.lb_symbol_supllierOp.Size = New System.Drawing.Size(123, 13)
        Me.lb_symbol_supllierOp.TabIndex = 9
        Me.lb_symbol_supllierOp.Text = "Kod towaru u Dostawcy:"
        '
        'lb_BicOp
        '
        Me.lb_BicOp.AutoSize = True
        Me.lb_BicOp.Location = New System.Drawing.Point(14, 114)
        Me.lb_BicOp.Name = "lb_BicOp"
        Me.lb_BicOp.Size = New System.Drawing.Size(136, 13)
        Me.lb_BicOp.TabIndex = 11
        Me.lb_BicOp.Text = "Kod towaru u Kupującego: "
        '
        'lb_GTNazwa
        '
        Me.lb_GTNazwa.AutoSize = True
        Me.lb_GTNazwa.Location = New System.Drawing.Point(18, 199)
        Me.lb_GTNazwa.Name = "lb_GTNazwa"
        Me.lb_GTNazwa.Size = New System.Drawing.Size(121, 13)
        Me.lb_GTNazwa.TabIndex = 0
        Me.lb_GTNazwa.Text = "Subiekt Nazwa Towaru:"
        '
        'tx_GTNazwa
        '
        Me.tx_GTNazwa.Location = New System.Drawing.Point(203, 192)
        Me.tx_GTNazwa.Name = "tx_GTNazwa"
        Me.tx_GTNazwa.Size = New System.Drawing.Size(476, 20)
        Me.tx_GTNazwa.TabIndex = 1
        '
        'lb_GTSymbolOp
        '
        Me.lb_GTSymbolOp.AutoSize = True
        Me.lb_GTSymbolOp.Location = New System.Drawing.Point(18, 221)
        Me.lb_GTSymbolOp.Name = "lb_GTSymbolOp"
        Me.lb_GTSymbolOp.Size = New System.Drawing.Size(122, 13)
        Me.lb_GTSymbolOp.TabIndex = 2
        Me.lb_GTSymbolOp.Text = "Subiekt Symbol Towaru:"
        '
        'bt_ok
        '
        Me.bt_ok.Image = My.Resources.Resources.Check_16x16
        Me.bt_ok.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_ok.Location = New System.Drawing.Point(505, 288)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(75, 25)
        Me.bt_ok.TabIndex = 4
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'bt_anuluj
        '
        Me.bt_anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_anuluj.Image = My.Resources.Resources.Cancel_16x16
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(604, 288)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(75, 25)
        Me.bt_anuluj.TabIndex = 5
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'lb_GTSymbol
        '
        Me.lb_GTSymbol.AutoSize = True
        Me.lb_GTSymbol.Location = New System.Drawing.Point(203, 220)
        Me.lb_GTSymbol.Name = "lb_GTSymbol"
        Me.lb_GTSymbol.Size = New System.Drawing.Size(75, 13)
        Me.lb_GTSymbol.TabIndex = 3
        Me.lb_GTSymbol.Text = "Nazwa towaru"
        '
        'lb_eanOp
        '
        Me.lb_eanOp.AutoSize = True
        Me.lb_eanOp.Location = New System.Drawing.Point(15, 134)
        Me.lb_eanOp.Name = "lb_eanOp"
        Me.lb_eanOp.Size = New System.Drawing.Size(93, 13)
        Me.lb_eanOp.TabIndex = 13
        Me.lb_eanOp.Text = "Kod EAN Towaru:"
        '
        'lb_nazwa
        '
        Me.lb_nazwa.AutoSize = True
        Me.lb_nazwa.Location = New System.Drawing.Point(203, 71)
        Me.lb_nazwa.Name = "lb_nazwa"
        Me.lb_nazwa.Size = New System.Drawing.Size(150, 13)
        Me.lb_nazwa.TabIndex = 8
        Me.lb_nazwa.Text = "Nazwa towaru u kontrahenta: "
        '
        'lb_symbol_supllier
        '
        Me.lb_symbol_supllier.AutoSize = True
        Me.lb_symbol_supllier.Location = New System.Drawing.Point(203, 92)
        Me.lb_symbol_supllier.Name = "lb_symbol_supllier"
        Me.lb_symbol_supllier.Size = New System.Drawing.Size(215, 13)
        Me.lb_symbol_supllier.TabIndex = 10
        Me.lb_symbol_supllier.Text = "Kod towaru u Dostawcy (SupplierItemCode):"
        '
        'lb_bic
        '
        Me.lb_bic.AutoSize = True
        Me.lb_bic.Location = New System.Drawing.Point(203, 114)
        Me.lb_bic.Name = "lb_bic"
        Me.lb_bic.Size = New System.Drawing.Size(182, 13)
        Me.lb_bic.TabIndex = 12
        Me.lb_bic.Text = "Kod Buyer Item Code u kontrahenta: "
        '
        'lb_ean
        '
        Me.lb_ean.AutoSize = True
        Me.lb_ean.Location = New System.Drawing.Point(203, 134)
        Me.lb_ean.Name = "lb_ean"
        Me.lb_ean.Size = New System.Drawing.Size(90, 13)
        Me.lb_ean.TabIndex = 14
        Me.lb_ean.Text = "Kod EAN Towaru"
        '
        'lb_zatwierdz
        '
        Me.lb_zatwierdz.AutoSize = True
        Me.lb_zatwierdz.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_zatwierdz.ForeColor = System.Drawing.Color.Red
        Me.lb_zatwierdz.Location = New System.Drawing.Point(203, 176)
        Me.lb_zatwierdz.Name = "lb_zatwierdz"
        Me.lb_zatwierdz.Size = New System.Drawing.Size(319, 13)
        Me.lb_zatwierdz.TabIndex = 17
        Me.lb_zatwierdz.Text = "Wciśnij jeszcze raz Enter aby zatwierdzić wybór towaru"
        Me.lb_zatwierdz.Visible = False
        '
        'lb_CenaOp
        '
        Me.lb_CenaOp.AutoSize = True
        Me.lb_CenaOp.Location = New System.Drawing.Point(15, 154)
        Me.lb_CenaOp.Name = "lb_CenaOp"
        Me.lb_CenaOp.Size = New System.Drawing.Size(74, 13)
        Me.lb_CenaOp.TabIndex = 15
        Me.lb_CenaOp.Text = "Cena Towaru:"
        '
        'lb_Cena
        '
        Me.lb_Cena.AutoSize = True
        Me.lb_Cena.Location = New System.Drawing.Point(203, 154)
        Me.lb_Cena.Name = "lb_Cena"
        Me.lb_Cena.Size = New System.Drawing.Size(28, 13)
        Me.lb_Cena.TabIndex = 16
        Me.lb_Cena.Text = "0.00"
        '
        'wybor_tw
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_anuluj
        Me.ClientSize = New System.Drawing.Size(733, 358)
        Me.ControlBox = False
        Me.Controls.Add(Me.lb_Cena)
        Me.Controls.Add(Me.lb_CenaOp)
        Me.Controls.Add(Me.lb_zatwierdz)
        Me.Controls.Add(Me.lb_ean)
        Me.Controls.Add(Me.lb_bic)
        Me.Controls.Add(Me.lb_symbol_supllier)
        Me.Controls.Add(Me.lb_nazwa)
        Me.Controls.Add(Me.lb_eanOp)
        Me.Controls.Add(Me.lb_GTSymbol)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_ok)
        Me.Controls.Add(Me.lb_GTSymbolOp)
        Me.Controls.Add(Me.tx_GTNazwa)
        Me.Controls.Add(Me.lb_GTNazwa)
        Me.Controls.Add(Me.lb_BicOp)
        Me.Controls.Add(Me.lb_symbol_supllierOp)
        Me.Controls.Add(Me.lb_NazwaOp)
        Me.Controls.Add(Me.Naglowek)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "wybor_tw"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dopasowanie towaru"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Naglowek As System.Windows.Forms.Label
    Friend WithEvents lb_NazwaOp As System.Windows.Forms.Label
    Friend WithEvents lb_symbol_supllierOp As System.Windows.Forms.Label
    Friend WithEvents lb_BicOp As System.Windows.Forms.Label
    Friend WithEvents lb_GTNazwa As System.Windows.Forms.Label
    Friend WithEvents tx_GTNazwa As System.Windows.Forms.TextBox
    Friend WithEvents lb_GTSymbolOp As System.Windows.Forms.Label
    Friend WithEvents bt_ok As System.Windows.Forms.Button
    Friend WithEvents bt_anuluj As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lb_GTSymbol As System.Windows.Forms.Label
    Friend WithEvents lb_eanOp As System.Windows.Forms.Label
    Friend WithEvents lb_nazwa As System.Windows.Forms.Label
    Friend WithEvents lb_symbol_supllier As System.Windows.Forms.Label
    Friend WithEvents lb_bic As System.Windows.Forms.Label
    Friend WithEvents lb_ean As System.Windows.Forms.Label
    Friend WithEvents lb_zatwierdz As System.Windows.Forms.Label
    Friend WithEvents lb_CenaOp As Label
    Friend WithEvents lb_Cena As Label
End Class
