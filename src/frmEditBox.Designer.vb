<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditBox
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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.入力データの一時保存ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.一時保存データの読み込みToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Webに反映ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.テキストボックスを追加ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.テキストボックスで上書きToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ユーザアイコン文字ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.入力データの一時保存ToolStripMenuItem, Me.一時保存データの読み込みToolStripMenuItem, Me.Webに反映ToolStripMenuItem, Me.ユーザアイコン文字ToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(486, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        '入力データの一時保存ToolStripMenuItem
        '
        Me.入力データの一時保存ToolStripMenuItem.Name = "入力データの一時保存ToolStripMenuItem"
        Me.入力データの一時保存ToolStripMenuItem.Size = New System.Drawing.Size(129, 20)
        Me.入力データの一時保存ToolStripMenuItem.Text = "入力データの一時保存"
        '
        '一時保存データの読み込みToolStripMenuItem
        '
        Me.一時保存データの読み込みToolStripMenuItem.Name = "一時保存データの読み込みToolStripMenuItem"
        Me.一時保存データの読み込みToolStripMenuItem.Size = New System.Drawing.Size(151, 20)
        Me.一時保存データの読み込みToolStripMenuItem.Text = "一時保存データの読み込み"
        '
        'Webに反映ToolStripMenuItem
        '
        Me.Webに反映ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.テキストボックスを追加ToolStripMenuItem, Me.テキストボックスで上書きToolStripMenuItem})
        Me.Webに反映ToolStripMenuItem.Name = "Webに反映ToolStripMenuItem"
        Me.Webに反映ToolStripMenuItem.Size = New System.Drawing.Size(77, 20)
        Me.Webに反映ToolStripMenuItem.Text = "Webに反映"
        '
        'テキストボックスを追加ToolStripMenuItem
        '
        Me.テキストボックスを追加ToolStripMenuItem.Name = "テキストボックスを追加ToolStripMenuItem"
        Me.テキストボックスを追加ToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.テキストボックスを追加ToolStripMenuItem.Text = "テキストボックスを追加"
        '
        'テキストボックスで上書きToolStripMenuItem
        '
        Me.テキストボックスで上書きToolStripMenuItem.Name = "テキストボックスで上書きToolStripMenuItem"
        Me.テキストボックスで上書きToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.テキストボックスで上書きToolStripMenuItem.Text = "テキストボックスで上書き"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(12, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(200, 100)
        Me.Panel1.TabIndex = 1
        '
        'ユーザアイコン文字ToolStripMenuItem
        '
        Me.ユーザアイコン文字ToolStripMenuItem.Name = "ユーザアイコン文字ToolStripMenuItem"
        Me.ユーザアイコン文字ToolStripMenuItem.Size = New System.Drawing.Size(108, 20)
        Me.ユーザアイコン文字ToolStripMenuItem.Text = "ユーザアイコン文字"
        '
        'frmEditBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(486, 716)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Name = "frmEditBox"
        Me.Text = "編集画面"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents 入力データの一時保存ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 一時保存データの読み込みToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Webに反映ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents テキストボックスを追加ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents テキストボックスで上書きToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ユーザアイコン文字ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
