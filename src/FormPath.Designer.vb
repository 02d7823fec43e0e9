<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPath
#Region "Windows フォーム デザイナで必要です。"
	Inherits System.Windows.Forms.Form
#End Region
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。  
	'コード エディタを使って変更しないでください。
	Public WithEvents ButtonBack As System.Windows.Forms.Button
	Public WithEvents ButtonNext As System.Windows.Forms.Button
	Public WithEvents ButtonCancel As System.Windows.Forms.Button
    Public WithEvents GroupPath As System.Windows.Forms.GroupBox
    Public WithEvents ButtonDir As Button
    Public WithEvents TextDir As TextBox
    Public WithEvents LabelExplain As Label
    Public WithEvents LabelLine1 As Label
    Public WithEvents LabelLine0 As Label
    Public WithEvents LabelTitle As Label
    <System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPath))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.GroupPath = New System.Windows.Forms.GroupBox()
        Me.ButtonDir = New System.Windows.Forms.Button()
        Me.TextDir = New System.Windows.Forms.TextBox()
        Me.LabelExplain = New System.Windows.Forms.Label()
        Me.LabelLine1 = New System.Windows.Forms.Label()
        Me.LabelLine0 = New System.Windows.Forms.Label()
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.GroupPath.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonBack
        '
        Me.ButtonBack.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonBack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonBack.Location = New System.Drawing.Point(256, 324)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonBack.Size = New System.Drawing.Size(81, 21)
        Me.ButtonBack.TabIndex = 1
        Me.ButtonBack.Text = "< 戻る"
        Me.ButtonBack.UseVisualStyleBackColor = False
        '
        'ButtonNext
        '
        Me.ButtonNext.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonNext.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonNext.Location = New System.Drawing.Point(342, 324)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonNext.Size = New System.Drawing.Size(81, 21)
        Me.ButtonNext.TabIndex = 0
        Me.ButtonNext.Text = "次へ >"
        Me.ButtonNext.UseVisualStyleBackColor = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonCancel.Location = New System.Drawing.Point(432, 324)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonCancel.Size = New System.Drawing.Size(81, 21)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "キャンセル"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'GroupPath
        '
        Me.GroupPath.BackColor = System.Drawing.SystemColors.Control
        Me.GroupPath.Controls.Add(Me.ButtonDir)
        Me.GroupPath.Controls.Add(Me.TextDir)
        Me.GroupPath.Controls.Add(Me.LabelExplain)
        Me.GroupPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupPath.Location = New System.Drawing.Point(12, 48)
        Me.GroupPath.Name = "GroupPath"
        Me.GroupPath.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupPath.Size = New System.Drawing.Size(501, 133)
        Me.GroupPath.TabIndex = 5
        Me.GroupPath.TabStop = False
        Me.GroupPath.Text = "$のデータフォルダ"
        '
        'ButtonDir
        '
        Me.ButtonDir.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonDir.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonDir.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonDir.Location = New System.Drawing.Point(412, 32)
        Me.ButtonDir.Name = "ButtonDir"
        Me.ButtonDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonDir.Size = New System.Drawing.Size(73, 21)
        Me.ButtonDir.TabIndex = 4
        Me.ButtonDir.Text = "参照(&B)..."
        Me.ButtonDir.UseVisualStyleBackColor = False
        '
        'TextDir
        '
        Me.TextDir.AcceptsReturn = True
        Me.TextDir.BackColor = System.Drawing.SystemColors.Window
        Me.TextDir.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.TextDir.ForeColor = System.Drawing.SystemColors.WindowText
        Me.TextDir.Location = New System.Drawing.Point(12, 32)
        Me.TextDir.MaxLength = 0
        Me.TextDir.Name = "TextDir"
        Me.TextDir.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextDir.Size = New System.Drawing.Size(397, 19)
        Me.TextDir.TabIndex = 3
        '
        'LabelExplain
        '
        Me.LabelExplain.AutoSize = True
        Me.LabelExplain.BackColor = System.Drawing.SystemColors.Control
        Me.LabelExplain.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelExplain.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelExplain.Location = New System.Drawing.Point(17, 68)
        Me.LabelExplain.Name = "LabelExplain"
        Me.LabelExplain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelExplain.Size = New System.Drawing.Size(361, 24)
        Me.LabelExplain.TabIndex = 7
        Me.LabelExplain.Text = "現在使用中のコンピュータのデータフォルダが初期値として設定されています。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "通常は変更せずにそのまま" &
    " 「次へ」 ボタンをクリックしてください。"
        '
        'LabelLine1
        '
        Me.LabelLine1.BackColor = System.Drawing.SystemColors.Window
        Me.LabelLine1.Location = New System.Drawing.Point(12, 313)
        Me.LabelLine1.Name = "LabelLine1"
        Me.LabelLine1.Size = New System.Drawing.Size(502, 1)
        Me.LabelLine1.TabIndex = 6
        '
        'LabelLine0
        '
        Me.LabelLine0.BackColor = System.Drawing.SystemColors.ControlDark
        Me.LabelLine0.Location = New System.Drawing.Point(12, 312)
        Me.LabelLine0.Name = "LabelLine0"
        Me.LabelLine0.Size = New System.Drawing.Size(502, 1)
        Me.LabelLine0.TabIndex = 7
        '
        'LabelTitle
        '
        Me.LabelTitle.AutoSize = True
        Me.LabelTitle.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelTitle.Location = New System.Drawing.Point(12, 12)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTitle.Size = New System.Drawing.Size(263, 12)
        Me.LabelTitle.TabIndex = 6
        Me.LabelTitle.Text = "更新する見積ランドのデータフォルダを指定してください。"
        '
        'FormPath
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(527, 354)
        Me.Controls.Add(Me.ButtonBack)
        Me.Controls.Add(Me.ButtonNext)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.GroupPath)
        Me.Controls.Add(Me.LabelLine1)
        Me.Controls.Add(Me.LabelLine0)
        Me.Controls.Add(Me.LabelTitle)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.Name = "FormPath"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "データアップデート"
        Me.GroupPath.ResumeLayout(False)
        Me.GroupPath.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
