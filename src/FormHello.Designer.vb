<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormHello
	Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナーで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer
	Public WithEvents ButtonBack As System.Windows.Forms.Button
	Public WithEvents ButtonNext As System.Windows.Forms.Button
	Public WithEvents ButtonCancel As System.Windows.Forms.Button
	Public WithEvents TextHello As System.Windows.Forms.TextBox
	Public WithEvents LabelLine0 As System.Windows.Forms.Label
	Public WithEvents LabelLine1 As System.Windows.Forms.Label
	Public WithEvents LabelTitle As System.Windows.Forms.Label
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	'Windows フォーム デザイナーを使用して変更できます。
	'コード エディターを使用して変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormHello))
Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
Me.ButtonBack = New System.Windows.Forms.Button
Me.ButtonNext = New System.Windows.Forms.Button
Me.ButtonCancel = New System.Windows.Forms.Button
Me.TextHello = New System.Windows.Forms.TextBox
Me.LabelLine0 = New System.Windows.Forms.Label
Me.LabelLine1 = New System.Windows.Forms.Label
Me.LabelTitle = New System.Windows.Forms.Label
Me.SuspendLayout()
Me.ButtonBack.BackColor = System.Drawing.SystemColors.Control
Me.ButtonBack.Cursor = System.Windows.Forms.Cursors.Default
Me.ButtonBack.Enabled = False
Me.ButtonBack.ForeColor = System.Drawing.SystemColors.ControlText
Me.ButtonBack.Location = New System.Drawing.Point(256, 324)
Me.ButtonBack.Name = "ButtonBack"
Me.ButtonBack.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.ButtonBack.Size = New System.Drawing.Size(81, 21)
Me.ButtonBack.TabIndex = 1
Me.ButtonBack.Text = "< 戻る"
Me.ButtonBack.UseVisualStyleBackColor = False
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
Me.TextHello.AcceptsReturn = True
Me.TextHello.BackColor = System.Drawing.SystemColors.Window
Me.TextHello.Cursor = System.Windows.Forms.Cursors.IBeam
Me.TextHello.Font = New System.Drawing.Font("ＭＳ ゴシック", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
Me.TextHello.ForeColor = System.Drawing.SystemColors.WindowText
Me.TextHello.Location = New System.Drawing.Point(12, 44)
Me.TextHello.MaxLength = 0
Me.TextHello.Multiline = True
Me.TextHello.Name = "TextHello"
Me.TextHello.ReadOnly = True
Me.TextHello.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.TextHello.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
Me.TextHello.Size = New System.Drawing.Size(501, 257)
Me.TextHello.TabIndex = 3
Me.LabelLine0.BackColor = System.Drawing.SystemColors.ControlDark
Me.LabelLine0.Location = New System.Drawing.Point(12, 312)
Me.LabelLine0.Name = "LabelLine0"
Me.LabelLine0.Size = New System.Drawing.Size(502, 1)
Me.LabelLine0.TabIndex = 4
Me.LabelLine1.BackColor = System.Drawing.SystemColors.Window
Me.LabelLine1.Location = New System.Drawing.Point(12, 313)
Me.LabelLine1.Name = "LabelLine1"
Me.LabelLine1.Size = New System.Drawing.Size(502, 1)
Me.LabelLine1.TabIndex = 5
Me.LabelTitle.AutoSize = True
Me.LabelTitle.BackColor = System.Drawing.SystemColors.Control
Me.LabelTitle.Cursor = System.Windows.Forms.Cursors.Default
Me.LabelTitle.ForeColor = System.Drawing.SystemColors.ControlText
Me.LabelTitle.Location = New System.Drawing.Point(12, 12)
Me.LabelTitle.Name = "LabelTitle"
Me.LabelTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.LabelTitle.Size = New System.Drawing.Size(86, 12)
Me.LabelTitle.TabIndex = 4
Me.LabelTitle.Text = "データアップデート"
Me.AutoScaleDimensions = New System.Drawing.SizeF(6, 12)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.BackColor = System.Drawing.SystemColors.Control
Me.CancelButton = Me.ButtonCancel
Me.ClientSize = New System.Drawing.Size(527, 354)
Me.Controls.Add(ButtonBack)
Me.Controls.Add(ButtonNext)
Me.Controls.Add(ButtonCancel)
Me.Controls.Add(TextHello)
Me.Controls.Add(LabelLine0)
Me.Controls.Add(LabelLine1)
Me.Controls.Add(LabelTitle)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.Location = New System.Drawing.Point(3, 29)
Me.MaximizeBox = False
Me.Name = "FormHello"
Me.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
Me.Text = "データアップデート"
Me.ResumeLayout(False)
Me.PerformLayout

End Sub
#End Region 
End Class
