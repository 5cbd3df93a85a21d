<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFusen
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFusen))
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuCol1 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol2 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol3 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol9 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol8 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol4 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol5 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol6 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol0 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuCol7 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol999 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol1 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol2 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol3 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol4 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol5 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol6 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFontCol0 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.menuAlpha100 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuAlpha80 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuAlpha60 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuAlpha40 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuAlpha20 = New System.Windows.Forms.ToolStripMenuItem
        Me.menuSend = New System.Windows.Forms.ToolStripMenuItem
        Me.menuSendRireki = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEnd = New System.Windows.Forms.ToolStripMenuItem
        Me.lbltitle = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.RichTextBox1.Font = New System.Drawing.Font("MS UI Gothic", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RichTextBox1.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.RichTextBox1.Location = New System.Drawing.Point(10, 40)
        Me.RichTextBox1.MaxLength = 1000
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(480, 116)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuCol1, Me.menuCol2, Me.menuCol3, Me.menuCol9, Me.menuCol8, Me.menuCol4, Me.menuCol5, Me.menuCol6, Me.menuCol0, Me.menuCol7, Me.ToolStripMenuItem2, Me.ToolStripMenuItem, Me.menuSend, Me.menuEnd})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(126, 396)
        '
        'menuCol1
        '
        Me.menuCol1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.menuCol1.Name = "menuCol1"
        Me.menuCol1.Size = New System.Drawing.Size(125, 28)
        Me.menuCol1.Text = "黄"
        '
        'menuCol2
        '
        Me.menuCol2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.menuCol2.Name = "menuCol2"
        Me.menuCol2.Size = New System.Drawing.Size(125, 28)
        Me.menuCol2.Text = "水色"
        '
        'menuCol3
        '
        Me.menuCol3.BackColor = System.Drawing.Color.FromArgb(CType(CType(186, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.menuCol3.Name = "menuCol3"
        Me.menuCol3.Size = New System.Drawing.Size(125, 28)
        Me.menuCol3.Text = "薄緑"
        '
        'menuCol9
        '
        Me.menuCol9.BackColor = System.Drawing.Color.Olive
        Me.menuCol9.Name = "menuCol9"
        Me.menuCol9.Size = New System.Drawing.Size(125, 28)
        Me.menuCol9.Text = "松葉色"
        '
        'menuCol8
        '
        Me.menuCol8.BackColor = System.Drawing.Color.Orange
        Me.menuCol8.Name = "menuCol8"
        Me.menuCol8.Size = New System.Drawing.Size(125, 28)
        Me.menuCol8.Text = "橙"
        '
        'menuCol4
        '
        Me.menuCol4.BackColor = System.Drawing.Color.DarkOrchid
        Me.menuCol4.Name = "menuCol4"
        Me.menuCol4.Size = New System.Drawing.Size(125, 28)
        Me.menuCol4.Text = "紫"
        '
        'menuCol5
        '
        Me.menuCol5.BackColor = System.Drawing.Color.LightPink
        Me.menuCol5.Name = "menuCol5"
        Me.menuCol5.Size = New System.Drawing.Size(125, 28)
        Me.menuCol5.Text = "桃"
        '
        'menuCol6
        '
        Me.menuCol6.BackColor = System.Drawing.Color.Red
        Me.menuCol6.Name = "menuCol6"
        Me.menuCol6.Size = New System.Drawing.Size(125, 28)
        Me.menuCol6.Text = "赤"
        '
        'menuCol0
        '
        Me.menuCol0.BackColor = System.Drawing.Color.White
        Me.menuCol0.Name = "menuCol0"
        Me.menuCol0.Size = New System.Drawing.Size(125, 28)
        Me.menuCol0.Text = "白"
        '
        'menuCol7
        '
        Me.menuCol7.BackColor = System.Drawing.Color.LightGray
        Me.menuCol7.Name = "menuCol7"
        Me.menuCol7.Size = New System.Drawing.Size(125, 28)
        Me.menuCol7.Text = "灰色"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFontCol999, Me.menuFontCol1, Me.menuFontCol2, Me.menuFontCol3, Me.menuFontCol4, Me.menuFontCol5, Me.menuFontCol6, Me.menuFontCol0})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(125, 28)
        Me.ToolStripMenuItem2.Text = "文字色"
        '
        'menuFontCol999
        '
        Me.menuFontCol999.Name = "menuFontCol999"
        Me.menuFontCol999.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol999.Text = "黒"
        '
        'menuFontCol1
        '
        Me.menuFontCol1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.menuFontCol1.Name = "menuFontCol1"
        Me.menuFontCol1.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol1.Text = "黄"
        '
        'menuFontCol2
        '
        Me.menuFontCol2.BackColor = System.Drawing.Color.Blue
        Me.menuFontCol2.Name = "menuFontCol2"
        Me.menuFontCol2.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol2.Text = "青"
        '
        'menuFontCol3
        '
        Me.menuFontCol3.BackColor = System.Drawing.Color.Green
        Me.menuFontCol3.Name = "menuFontCol3"
        Me.menuFontCol3.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol3.Text = "緑"
        '
        'menuFontCol4
        '
        Me.menuFontCol4.BackColor = System.Drawing.Color.DarkOrchid
        Me.menuFontCol4.Name = "menuFontCol4"
        Me.menuFontCol4.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol4.Text = "紫"
        '
        'menuFontCol5
        '
        Me.menuFontCol5.BackColor = System.Drawing.Color.LightPink
        Me.menuFontCol5.Name = "menuFontCol5"
        Me.menuFontCol5.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol5.Text = "桃"
        '
        'menuFontCol6
        '
        Me.menuFontCol6.BackColor = System.Drawing.Color.Red
        Me.menuFontCol6.Name = "menuFontCol6"
        Me.menuFontCol6.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol6.Text = "赤"
        '
        'menuFontCol0
        '
        Me.menuFontCol0.Name = "menuFontCol0"
        Me.menuFontCol0.Size = New System.Drawing.Size(95, 28)
        Me.menuFontCol0.Text = "白"
        '
        'ToolStripMenuItem
        '
        Me.ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAlpha100, Me.menuAlpha80, Me.menuAlpha60, Me.menuAlpha40, Me.menuAlpha20})
        Me.ToolStripMenuItem.Name = "ToolStripMenuItem"
        Me.ToolStripMenuItem.Size = New System.Drawing.Size(125, 28)
        Me.ToolStripMenuItem.Text = "透明度"
        '
        'menuAlpha100
        '
        Me.menuAlpha100.Name = "menuAlpha100"
        Me.menuAlpha100.Size = New System.Drawing.Size(122, 28)
        Me.menuAlpha100.Text = "100%"
        '
        'menuAlpha80
        '
        Me.menuAlpha80.Name = "menuAlpha80"
        Me.menuAlpha80.Size = New System.Drawing.Size(122, 28)
        Me.menuAlpha80.Text = "80%"
        '
        'menuAlpha60
        '
        Me.menuAlpha60.Name = "menuAlpha60"
        Me.menuAlpha60.Size = New System.Drawing.Size(122, 28)
        Me.menuAlpha60.Text = "60%"
        '
        'menuAlpha40
        '
        Me.menuAlpha40.Name = "menuAlpha40"
        Me.menuAlpha40.Size = New System.Drawing.Size(122, 28)
        Me.menuAlpha40.Text = "40%"
        '
        'menuAlpha20
        '
        Me.menuAlpha20.Name = "menuAlpha20"
        Me.menuAlpha20.Size = New System.Drawing.Size(122, 28)
        Me.menuAlpha20.Text = "20%"
        '
        'menuSend
        '
        Me.menuSend.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuSendRireki})
        Me.menuSend.Name = "menuSend"
        Me.menuSend.Size = New System.Drawing.Size(125, 28)
        Me.menuSend.Text = "送る"
        '
        'menuSendRireki
        '
        Me.menuSendRireki.Name = "menuSendRireki"
        Me.menuSendRireki.Size = New System.Drawing.Size(140, 28)
        Me.menuSendRireki.Text = "履歴確認"
        '
        'menuEnd
        '
        Me.menuEnd.Name = "menuEnd"
        Me.menuEnd.Size = New System.Drawing.Size(125, 28)
        Me.menuEnd.Text = "削除"
        '
        'lbltitle
        '
        Me.lbltitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbltitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lbltitle.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lbltitle.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.lbltitle.Enabled = False
        Me.lbltitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbltitle.Font = New System.Drawing.Font("MS UI Gothic", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbltitle.Location = New System.Drawing.Point(0, 0)
        Me.lbltitle.Name = "lbltitle"
        Me.lbltitle.Size = New System.Drawing.Size(500, 35)
        Me.lbltitle.TabIndex = 4
        Me.lbltitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.Color.Silver
        Me.Label2.Location = New System.Drawing.Point(466, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(26, 25)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "X"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.Color.Silver
        Me.Label3.Location = New System.Drawing.Point(7, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 25)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "+"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        Me.Timer1.Interval = 10000
        '
        'frmFusen
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(500, 194)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.lbltitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFusen"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Fusen"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents lbltitle As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol999 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFontCol6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAlpha100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAlpha80 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAlpha60 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAlpha40 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAlpha20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEnd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCol9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSendRireki As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
