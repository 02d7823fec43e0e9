<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormWait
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
    Public WithEvents LabelTitle As System.Windows.Forms.Label
    Public WithEvents LabelMessage2 As System.Windows.Forms.Label
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormWait))
        Me.LabelTitle = New System.Windows.Forms.Label()
        Me.LabelMessage2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelTitle
        '
        Me.LabelTitle.Location = New System.Drawing.Point(12, 12)
        Me.LabelTitle.Name = "LabelTitle"
        Me.LabelTitle.Size = New System.Drawing.Size(501, 13)
        Me.LabelTitle.TabIndex = 0
        Me.LabelTitle.Text = "データを更新しています。しばらくお待ちください。"
        '
        'LabelMessage2
        '
        Me.LabelMessage2.Location = New System.Drawing.Point(12, 56)
        Me.LabelMessage2.Name = "LabelMessage2"
        Me.LabelMessage2.Size = New System.Drawing.Size(501, 237)
        Me.LabelMessage2.TabIndex = 1
        '
        'FormWait
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(527, 354)
        Me.Controls.Add(Me.LabelTitle)
        Me.Controls.Add(Me.LabelMessage2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "FormWait"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "データアップデート"
        Me.ResumeLayout(False)

    End Sub
End Class
