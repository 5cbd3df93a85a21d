<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mainMenuAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mainMenuRedraw = New System.Windows.Forms.ToolStripMenuItem()
        Me.mainMenuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mainMenuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mainMenuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.mainMenuNick = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "付箋"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mainMenuAdd, Me.mainMenuRedraw, Me.mainMenuClose, Me.mainMenuNick, Me.mainMenuHelp, Me.mainMenuExit})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(261, 194)
        '
        'mainMenuAdd
        '
        Me.mainMenuAdd.Name = "mainMenuAdd"
        Me.mainMenuAdd.Size = New System.Drawing.Size(260, 28)
        Me.mainMenuAdd.Text = "新しい付箋"
        '
        'mainMenuRedraw
        '
        Me.mainMenuRedraw.Name = "mainMenuRedraw"
        Me.mainMenuRedraw.Size = New System.Drawing.Size(260, 28)
        Me.mainMenuRedraw.Text = "付箋再表示"
        '
        'mainMenuClose
        '
        Me.mainMenuClose.Name = "mainMenuClose"
        Me.mainMenuClose.Size = New System.Drawing.Size(260, 28)
        Me.mainMenuClose.Text = "付箋を閉じる"
        '
        'mainMenuHelp
        '
        Me.mainMenuHelp.Name = "mainMenuHelp"
        Me.mainMenuHelp.Size = New System.Drawing.Size(260, 28)
        Me.mainMenuHelp.Text = "ヘルプ・サポートサイトへ"
        '
        'mainMenuExit
        '
        Me.mainMenuExit.Name = "mainMenuExit"
        Me.mainMenuExit.Size = New System.Drawing.Size(260, 28)
        Me.mainMenuExit.Text = "終了"
        '
        'Timer1
        '
        Me.Timer1.Interval = 60000
        '
        'mainMenuNick
        '
        Me.mainMenuNick.Name = "mainMenuNick"
        Me.mainMenuNick.Size = New System.Drawing.Size(260, 28)
        Me.mainMenuNick.Text = "ニックネーム登録"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(322, 54)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fusen"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mainMenuRedraw As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mainMenuAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mainMenuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mainMenuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mainMenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mainMenuNick As System.Windows.Forms.ToolStripMenuItem

End Class
