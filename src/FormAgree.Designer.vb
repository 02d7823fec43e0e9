<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormAgree
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents ButtonBack As System.Windows.Forms.Button
    Public WithEvents ButtonOK As System.Windows.Forms.Button
    Public WithEvents ButtonCancel As System.Windows.Forms.Button
    Public WithEvents LabelMessage As System.Windows.Forms.Label
    Public WithEvents LabelLine1 As System.Windows.Forms.Label
    Public WithEvents LabelLine0 As System.Windows.Forms.Label
    Public WithEvents LabelTitle As System.Windows.Forms.Label
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAgree))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.LabelLine1 = New System.Windows.Forms.Label()
        Me.LabelLine0 = New System.Windows.Forms.Label()
        Me.LabelTitle = New System.Windows.Forms.Label()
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
        'ButtonOK
        '
        Me.ButtonOK.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.ButtonOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonOK.Location = New System.Drawing.Point(342, 324)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ButtonOK.Size = New System.Drawing.Size(81, 21)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "実行"
        Me.ButtonOK.UseVisualStyleBackColor = False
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
        'LabelMessage
        '
        Me.LabelMessage.BackColor = System.Drawing.SystemColors.Control
        Me.LabelMessage.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelMessage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelMessage.Location = New System.Drawing.Point(12, 56)
        Me.LabelMessage.Name = "LabelMessage"
        Me.LabelMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelMessage.Size = New System.Drawing.Size(501, 237)
        Me.LabelMessage.TabIndex = 4
        Me.LabelMessage.Text = "$"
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
        Me.LabelTitle.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelTitle.Location = New System.Drawing.Point(12, 12)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTitle.Size = New System.Drawing.Size(177, 13)
        Me.LabelTitle.TabIndex = 3
        Me.LabelTitle.Text = "更新の確認"
        '
        'FormAgree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(527, 354)
        Me.Controls.Add(Me.ButtonBack)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.LabelMessage)
        Me.Controls.Add(Me.LabelLine1)
        Me.Controls.Add(Me.LabelLine0)
        Me.Controls.Add(Me.LabelTitle)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.Name = "FormAgree"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "データアップデート"
        Me.ResumeLayout(False)

    End Sub
End Class
