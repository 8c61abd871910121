<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class fm_DokLpZam
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_DokLpZam))
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.tx_info2 = New System.Windows.Forms.TextBox()
        Me.lb_Info = New System.Windows.Forms.Label()
        Me.pnlDown = New System.Windows.Forms.Panel()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.bt_ok = New System.Windows.Forms.Button()
        Me.pnlData = New System.Windows.Forms.Panel()
        Me.spl_Contain = New System.Windows.Forms.SplitContainer()
        Me.tx_Dok = New System.Windows.Forms.TextBox()
        Me.dgvDok = New System.Windows.Forms.DataGridView()
        Me.tx_edi = New System.Windows.Forms.TextBox()
        Me.dgvDokEDI = New System.Windows.Forms.DataGridView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlTop.SuspendLayout()
        Me.pnlDown.SuspendLayout()
        Me.pnlData.SuspendLayout()
        Me.spl_Contain.Panel1.SuspendLayout()
        Me.spl_Contain.Panel2.SuspendLayout()
        Me.spl_Contain.SuspendLayout()
        CType(Me.dgvDok, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvDokEDI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.tx_info2)
        Me.pnlTop.Controls.Add(Me.lb_Info)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(1174, 64)
        Me.pnlTop.TabIndex = 2
        '
        'tx_info2
        '
        Me.tx_info2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_info2.BackColor = System.Drawing.SystemColors.Control
        Me.tx_info2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_info2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.tx_info2.ForeColor = System.Drawing.Color.Blue
        Me.tx_info2.Location = New System.Drawing.Point(0, 38)
        Me.tx_info2.Name = "tx_info2"
        Me.tx_info2.ReadOnly = True
        Me.tx_info2.Size = New System.Drawing.Size(1171, 19)
        Me.tx_info2.TabIndex = 1
        Me.tx_info2.Text = "Tu bedzie informacja"
        Me.tx_info2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lb_Info
        '
        Me.lb_Info.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lb_Info.AutoSize = True
        Me.lb_Info.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_Info.Location = New System.Drawing.Point(160, 9)
        Me.lb_Info.Name = "lb_Info"
        Me.lb_Info.Size = New System.Drawing.Size(863, 24)
        Me.lb_Info.TabIndex = 0
        Me.lb_Info.Text = "Ustalanie pozcyji dokumentu Subiekta i odpowiadającej linii Zamówienia otrzymanego" &
    " z EDI"
        '
        'pnlDown
        '
        Me.pnlDown.Controls.Add(Me.bt_anuluj)
        Me.pnlDown.Controls.Add(Me.bt_ok)
        Me.pnlDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlDown.Location = New System.Drawing.Point(0, 529)
        Me.pnlDown.Name = "pnlDown"
        Me.pnlDown.Size = New System.Drawing.Size(1174, 52)
        Me.pnlDown.TabIndex = 1
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_anuluj.Image = My.Resources.Resources.Cancel_16x16
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(1056, 10)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(85, 30)
        Me.bt_anuluj.TabIndex = 1
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'bt_ok
        '
        Me.bt_ok.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_ok.Image = My.Resources.Resources.Check_16x16
        Me.bt_ok.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_ok.Location = New System.Drawing.Point(944, 10)
        Me.bt_ok.Name = "bt_ok"
        Me.bt_ok.Size = New System.Drawing.Size(85, 30)
        Me.bt_ok.TabIndex = 0
        Me.bt_ok.Text = "&OK"
        Me.bt_ok.UseVisualStyleBackColor = True
        '
        'pnlData
        '
        Me.pnlData.Controls.Add(Me.spl_Contain)
        Me.pnlData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlData.Location = New System.Drawing.Point(0, 64)
        Me.pnlData.Name = "pnlData"
        Me.pnlData.Size = New System.Drawing.Size(1174, 465)
        Me.pnlData.TabIndex = 0
        '
        'spl_Contain
        '
        Me.spl_Contain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spl_Contain.IsSplitterFixed = True
        Me.spl_Contain.Location = New System.Drawing.Point(0, 0)
        Me.spl_Contain.Name = "spl_Contain"
        '
        'spl_Contain.Panel1
        '
        Me.spl_Contain.Panel1.Controls.Add(Me.tx_Dok)
        Me.spl_Contain.Panel1.Controls.Add(Me.dgvDok)
        Me.spl_Contain.Panel1MinSize = 50
        '
        'spl_Contain.Panel2
        '
        Me.spl_Contain.Panel2.Controls.Add(Me.tx_edi)
        Me.spl_Contain.Panel2.Controls.Add(Me.dgvDokEDI)
        Me.spl_Contain.Panel2MinSize = 50
        Me.spl_Contain.Size = New System.Drawing.Size(1174, 465)
        Me.spl_Contain.SplitterDistance = 587
        Me.spl_Contain.TabIndex = 0
        '
        'tx_Dok
        '
        Me.tx_Dok.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_Dok.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_Dok.Location = New System.Drawing.Point(3, 3)
        Me.tx_Dok.Name = "tx_Dok"
        Me.tx_Dok.ReadOnly = True
        Me.tx_Dok.Size = New System.Drawing.Size(189, 13)
        Me.tx_Dok.TabIndex = 1
        Me.tx_Dok.Text = "Dokument Subiekt: "
        Me.tx_Dok.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'dgvDok
        '
        Me.dgvDok.AllowUserToAddRows = False
        Me.dgvDok.AllowUserToDeleteRows = False
        Me.dgvDok.AllowUserToResizeRows = False
        Me.dgvDok.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvDok.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvDok.BackgroundColor = System.Drawing.Color.White
        Me.dgvDok.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvDok.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvDok.GridColor = System.Drawing.SystemColors.Control
        Me.dgvDok.Location = New System.Drawing.Point(3, 22)
        Me.dgvDok.MultiSelect = False
        Me.dgvDok.Name = "dgvDok"
        Me.dgvDok.RowHeadersVisible = False
        Me.dgvDok.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvDok.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvDok.Size = New System.Drawing.Size(581, 440)
        Me.dgvDok.TabIndex = 0
        '
        'tx_edi
        '
        Me.tx_edi.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_edi.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_edi.Location = New System.Drawing.Point(77, 3)
        Me.tx_edi.Name = "tx_edi"
        Me.tx_edi.ReadOnly = True
        Me.tx_edi.Size = New System.Drawing.Size(59, 13)
        Me.tx_edi.TabIndex = 1
        Me.tx_edi.Text = "Zamówienie EDI:"
        Me.tx_edi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'dgvDokEDI
        '
        Me.dgvDokEDI.AllowUserToAddRows = False
        Me.dgvDokEDI.AllowUserToDeleteRows = False
        Me.dgvDokEDI.AllowUserToResizeRows = False
        Me.dgvDokEDI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvDokEDI.BackgroundColor = System.Drawing.Color.MintCream
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvDokEDI.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvDokEDI.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.MintCream
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.MintCream
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvDokEDI.DefaultCellStyle = DataGridViewCellStyle3
        Me.dgvDokEDI.Location = New System.Drawing.Point(3, 22)
        Me.dgvDokEDI.MultiSelect = False
        Me.dgvDokEDI.Name = "dgvDokEDI"
        Me.dgvDokEDI.ReadOnly = True
        Me.dgvDokEDI.RowHeadersVisible = False
        Me.dgvDokEDI.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvDokEDI.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvDokEDI.Size = New System.Drawing.Size(577, 440)
        Me.dgvDokEDI.TabIndex = 0
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'fm_DokLpZam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1174, 581)
        Me.Controls.Add(Me.pnlData)
        Me.Controls.Add(Me.pnlDown)
        Me.Controls.Add(Me.pnlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(900, 465)
        Me.Name = "fm_DokLpZam"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ustalenie numerów pozycji zamówienia"
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.pnlDown.ResumeLayout(False)
        Me.pnlData.ResumeLayout(False)
        Me.spl_Contain.Panel1.ResumeLayout(False)
        Me.spl_Contain.Panel1.PerformLayout()
        Me.spl_Contain.Panel2.ResumeLayout(False)
        Me.spl_Contain.Panel2.PerformLayout()
        Me.spl_Contain.ResumeLayout(False)
        CType(Me.dgvDok, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvDokEDI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTop As Panel
    Friend WithEvents pnlDown As Panel
    Friend WithEvents pnlData As Panel
    Friend WithEvents spl_Contain As SplitContainer
    Friend WithEvents dgvDok As DataGridView
    Friend WithEvents dgvDokEDI As DataGridView
    Friend WithEvents bt_anuluj As Button
    Friend WithEvents bt_ok As Button
    Friend WithEvents lb_Info As Label
    Friend WithEvents tx_Dok As TextBox
    Friend WithEvents tx_edi As TextBox
    Friend WithEvents tx_info2 As TextBox
    Friend WithEvents ToolTip1 As ToolTip
End Class
