<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormCri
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
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents ComboPer0 As System.Windows.Forms.ComboBox
	Public WithEvents ButtonNext As System.Windows.Forms.Button
	Public WithEvents ComboPer9 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer8 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer7 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer6 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer5 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer4 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer3 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer2 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPer1 As System.Windows.Forms.ComboBox
	Public WithEvents ButtonBack As System.Windows.Forms.Button
	Public WithEvents ButtonCancel As System.Windows.Forms.Button
	Public WithEvents ComboPref9 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref8 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref7 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref6 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref5 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref4 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref3 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref2 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref1 As System.Windows.Forms.ComboBox
	Public WithEvents ComboPref0 As System.Windows.Forms.ComboBox
	Public WithEvents Label14 As System.Windows.Forms.Label
	Public WithEvents Label23 As System.Windows.Forms.Label
	Public WithEvents Label22 As System.Windows.Forms.Label
	Public WithEvents Label21 As System.Windows.Forms.Label
	Public WithEvents Label20 As System.Windows.Forms.Label
	Public WithEvents Label19 As System.Windows.Forms.Label
	Public WithEvents Label18 As System.Windows.Forms.Label
	Public WithEvents Label17 As System.Windows.Forms.Label
	Public WithEvents Label16 As System.Windows.Forms.Label
	Public WithEvents Label15 As System.Windows.Forms.Label
	Public WithEvents Label12 As System.Windows.Forms.Label
	Public WithEvents Label13 As System.Windows.Forms.Label
	Public WithEvents LabelLine1 As System.Windows.Forms.Label
	Public WithEvents LabelLine0 As System.Windows.Forms.Label
	Public WithEvents LabelBefore9 As System.Windows.Forms.Label
	Public WithEvents LabelBefore8 As System.Windows.Forms.Label
	Public WithEvents LabelBefore7 As System.Windows.Forms.Label
	Public WithEvents LabelBefore6 As System.Windows.Forms.Label
	Public WithEvents LabelBefore5 As System.Windows.Forms.Label
	Public WithEvents LabelBefore4 As System.Windows.Forms.Label
	Public WithEvents LabelBefore3 As System.Windows.Forms.Label
	Public WithEvents LabelBefore2 As System.Windows.Forms.Label
	Public WithEvents LabelBefore1 As System.Windows.Forms.Label
	Public WithEvents LabelBefore0 As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label0 As System.Windows.Forms.Label
	'注意: 以下のプロシージャは Windows フォーム デザイナーで必要です。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormCri))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ComboPer0 = New System.Windows.Forms.ComboBox()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.ComboPer9 = New System.Windows.Forms.ComboBox()
        Me.ComboPer8 = New System.Windows.Forms.ComboBox()
        Me.ComboPer7 = New System.Windows.Forms.ComboBox()
        Me.ComboPer6 = New System.Windows.Forms.ComboBox()
        Me.ComboPer5 = New System.Windows.Forms.ComboBox()
        Me.ComboPer4 = New System.Windows.Forms.ComboBox()
        Me.ComboPer3 = New System.Windows.Forms.ComboBox()
        Me.ComboPer2 = New System.Windows.Forms.ComboBox()
        Me.ComboPer1 = New System.Windows.Forms.ComboBox()
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ComboPref9 = New System.Windows.Forms.ComboBox()
        Me.ComboPref8 = New System.Windows.Forms.ComboBox()
        Me.ComboPref7 = New System.Windows.Forms.ComboBox()
        Me.ComboPref6 = New System.Windows.Forms.ComboBox()
        Me.ComboPref5 = New System.Windows.Forms.ComboBox()
        Me.ComboPref4 = New System.Windows.Forms.ComboBox()
        Me.ComboPref3 = New System.Windows.Forms.ComboBox()
        Me.ComboPref2 = New System.Windows.Forms.ComboBox()
        Me.ComboPref1 = New System.Windows.Forms.ComboBox()
        Me.ComboPref0 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.LabelLine1 = New System.Windows.Forms.Label()
        Me.LabelLine0 = New System.Windows.Forms.Label()
        Me.LabelBefore9 = New System.Windows.Forms.Label()
        Me.LabelBefore8 = New System.Windows.Forms.Label()
        Me.LabelBefore7 = New System.Windows.Forms.Label()
        Me.LabelBefore6 = New System.Windows.Forms.Label()
        Me.LabelBefore5 = New System.Windows.Forms.Label()
        Me.LabelBefore4 = New System.Windows.Forms.Label()
        Me.LabelBefore3 = New System.Windows.Forms.Label()
        Me.LabelBefore2 = New System.Windows.Forms.Label()
        Me.LabelBefore1 = New System.Windows.Forms.Label()
        Me.LabelBefore0 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ComboPer0
        '
        Me.ComboPer0.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer0.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer0.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer0.Location = New System.Drawing.Point(400, 62)
        Me.ComboPer0.Name = "ComboPer0"
        Me.ComboPer0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer0.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer0.TabIndex = 4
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
        'ComboPer9
        '
        Me.ComboPer9.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer9.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer9.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer9.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer9.Location = New System.Drawing.Point(400, 278)
        Me.ComboPer9.Name = "ComboPer9"
        Me.ComboPer9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer9.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer9.TabIndex = 22
        '
        'ComboPer8
        '
        Me.ComboPer8.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer8.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer8.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer8.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer8.Location = New System.Drawing.Point(400, 254)
        Me.ComboPer8.Name = "ComboPer8"
        Me.ComboPer8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer8.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer8.TabIndex = 20
        '
        'ComboPer7
        '
        Me.ComboPer7.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer7.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer7.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer7.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer7.Location = New System.Drawing.Point(400, 230)
        Me.ComboPer7.Name = "ComboPer7"
        Me.ComboPer7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer7.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer7.TabIndex = 18
        '
        'ComboPer6
        '
        Me.ComboPer6.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer6.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer6.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer6.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer6.Location = New System.Drawing.Point(400, 206)
        Me.ComboPer6.Name = "ComboPer6"
        Me.ComboPer6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer6.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer6.TabIndex = 16
        '
        'ComboPer5
        '
        Me.ComboPer5.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer5.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer5.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer5.Location = New System.Drawing.Point(400, 182)
        Me.ComboPer5.Name = "ComboPer5"
        Me.ComboPer5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer5.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer5.TabIndex = 14
        '
        'ComboPer4
        '
        Me.ComboPer4.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer4.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer4.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer4.Location = New System.Drawing.Point(400, 158)
        Me.ComboPer4.Name = "ComboPer4"
        Me.ComboPer4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer4.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer4.TabIndex = 12
        '
        'ComboPer3
        '
        Me.ComboPer3.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer3.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer3.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer3.Location = New System.Drawing.Point(400, 134)
        Me.ComboPer3.Name = "ComboPer3"
        Me.ComboPer3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer3.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer3.TabIndex = 10
        '
        'ComboPer2
        '
        Me.ComboPer2.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer2.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer2.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer2.Location = New System.Drawing.Point(400, 110)
        Me.ComboPer2.Name = "ComboPer2"
        Me.ComboPer2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer2.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer2.TabIndex = 8
        '
        'ComboPer1
        '
        Me.ComboPer1.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPer1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPer1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPer1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.ComboPer1.Location = New System.Drawing.Point(400, 86)
        Me.ComboPer1.Name = "ComboPer1"
        Me.ComboPer1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPer1.Size = New System.Drawing.Size(88, 20)
        Me.ComboPer1.TabIndex = 6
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
        'ComboPref9
        '
        Me.ComboPref9.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref9.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref9.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref9.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref9.Location = New System.Drawing.Point(243, 278)
        Me.ComboPref9.Name = "ComboPref9"
        Me.ComboPref9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref9.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref9.TabIndex = 21
        '
        'ComboPref8
        '
        Me.ComboPref8.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref8.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref8.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref8.Location = New System.Drawing.Point(243, 254)
        Me.ComboPref8.Name = "ComboPref8"
        Me.ComboPref8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref8.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref8.TabIndex = 19
        '
        'ComboPref7
        '
        Me.ComboPref7.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref7.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref7.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref7.Location = New System.Drawing.Point(243, 230)
        Me.ComboPref7.Name = "ComboPref7"
        Me.ComboPref7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref7.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref7.TabIndex = 17
        '
        'ComboPref6
        '
        Me.ComboPref6.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref6.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref6.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref6.Location = New System.Drawing.Point(243, 206)
        Me.ComboPref6.Name = "ComboPref6"
        Me.ComboPref6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref6.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref6.TabIndex = 15
        '
        'ComboPref5
        '
        Me.ComboPref5.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref5.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref5.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref5.Location = New System.Drawing.Point(243, 182)
        Me.ComboPref5.Name = "ComboPref5"
        Me.ComboPref5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref5.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref5.TabIndex = 13
        '
        'ComboPref4
        '
        Me.ComboPref4.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref4.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref4.Location = New System.Drawing.Point(243, 158)
        Me.ComboPref4.Name = "ComboPref4"
        Me.ComboPref4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref4.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref4.TabIndex = 11
        '
        'ComboPref3
        '
        Me.ComboPref3.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref3.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref3.Location = New System.Drawing.Point(243, 134)
        Me.ComboPref3.Name = "ComboPref3"
        Me.ComboPref3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref3.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref3.TabIndex = 9
        '
        'ComboPref2
        '
        Me.ComboPref2.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref2.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref2.Location = New System.Drawing.Point(243, 110)
        Me.ComboPref2.Name = "ComboPref2"
        Me.ComboPref2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref2.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref2.TabIndex = 7
        '
        'ComboPref1
        '
        Me.ComboPref1.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref1.Location = New System.Drawing.Point(243, 86)
        Me.ComboPref1.Name = "ComboPref1"
        Me.ComboPref1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref1.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref1.TabIndex = 5
        '
        'ComboPref0
        '
        Me.ComboPref0.BackColor = System.Drawing.SystemColors.Window
        Me.ComboPref0.Cursor = System.Windows.Forms.Cursors.Default
        Me.ComboPref0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPref0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ComboPref0.Location = New System.Drawing.Point(243, 62)
        Me.ComboPref0.Name = "ComboPref0"
        Me.ComboPref0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComboPref0.Size = New System.Drawing.Size(153, 20)
        Me.ComboPref0.TabIndex = 3
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label14.Location = New System.Drawing.Point(492, 66)
        Me.Label14.Name = "Label14"
        Me.Label14.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label14.Size = New System.Drawing.Size(17, 12)
        Me.Label14.TabIndex = 46
        Me.Label14.Text = "％"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label23.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label23.Location = New System.Drawing.Point(492, 282)
        Me.Label23.Name = "Label23"
        Me.Label23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label23.Size = New System.Drawing.Size(17, 12)
        Me.Label23.TabIndex = 45
        Me.Label23.Text = "％"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(492, 258)
        Me.Label22.Name = "Label22"
        Me.Label22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label22.Size = New System.Drawing.Size(17, 12)
        Me.Label22.TabIndex = 44
        Me.Label22.Text = "％"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(492, 234)
        Me.Label21.Name = "Label21"
        Me.Label21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label21.Size = New System.Drawing.Size(17, 12)
        Me.Label21.TabIndex = 43
        Me.Label21.Text = "％"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label20.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label20.Location = New System.Drawing.Point(492, 210)
        Me.Label20.Name = "Label20"
        Me.Label20.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label20.Size = New System.Drawing.Size(17, 12)
        Me.Label20.TabIndex = 42
        Me.Label20.Text = "％"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label19.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label19.Location = New System.Drawing.Point(492, 186)
        Me.Label19.Name = "Label19"
        Me.Label19.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label19.Size = New System.Drawing.Size(17, 12)
        Me.Label19.TabIndex = 41
        Me.Label19.Text = "％"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(492, 162)
        Me.Label18.Name = "Label18"
        Me.Label18.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label18.Size = New System.Drawing.Size(17, 12)
        Me.Label18.TabIndex = 40
        Me.Label18.Text = "％"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label17.Location = New System.Drawing.Point(492, 138)
        Me.Label17.Name = "Label17"
        Me.Label17.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label17.Size = New System.Drawing.Size(17, 12)
        Me.Label17.TabIndex = 39
        Me.Label17.Text = "％"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(492, 114)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(17, 12)
        Me.Label16.TabIndex = 38
        Me.Label16.Text = "％"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label15.Location = New System.Drawing.Point(492, 90)
        Me.Label15.Name = "Label15"
        Me.Label15.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label15.Size = New System.Drawing.Size(17, 12)
        Me.Label15.TabIndex = 37
        Me.Label15.Text = "％"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label12.Location = New System.Drawing.Point(400, 46)
        Me.Label12.Name = "Label12"
        Me.Label12.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label12.Size = New System.Drawing.Size(105, 12)
        Me.Label12.TabIndex = 36
        Me.Label12.Text = "基準額に対する掛率"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(12, 12)
        Me.Label13.Name = "Label13"
        Me.Label13.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label13.Size = New System.Drawing.Size(333, 24)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "単価データの更新方法を設定してください。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "労務単価・市場単価データが設定した地区と掛け率で設定されます。"
        '
        'LabelLine1
        '
        Me.LabelLine1.BackColor = System.Drawing.SystemColors.Window
        Me.LabelLine1.Location = New System.Drawing.Point(12, 313)
        Me.LabelLine1.Name = "LabelLine1"
        Me.LabelLine1.Size = New System.Drawing.Size(502, 1)
        Me.LabelLine1.TabIndex = 47
        '
        'LabelLine0
        '
        Me.LabelLine0.BackColor = System.Drawing.SystemColors.ControlDark
        Me.LabelLine0.Location = New System.Drawing.Point(12, 312)
        Me.LabelLine0.Name = "LabelLine0"
        Me.LabelLine0.Size = New System.Drawing.Size(502, 1)
        Me.LabelLine0.TabIndex = 48
        '
        'LabelBefore9
        '
        Me.LabelBefore9.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore9.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore9.Location = New System.Drawing.Point(19, 280)
        Me.LabelBefore9.Name = "LabelBefore9"
        Me.LabelBefore9.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore9.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore9.TabIndex = 34
        Me.LabelBefore9.Text = "$"
        '
        'LabelBefore8
        '
        Me.LabelBefore8.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore8.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore8.Location = New System.Drawing.Point(19, 256)
        Me.LabelBefore8.Name = "LabelBefore8"
        Me.LabelBefore8.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore8.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore8.TabIndex = 33
        Me.LabelBefore8.Text = "$"
        '
        'LabelBefore7
        '
        Me.LabelBefore7.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore7.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore7.Location = New System.Drawing.Point(19, 232)
        Me.LabelBefore7.Name = "LabelBefore7"
        Me.LabelBefore7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore7.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore7.TabIndex = 32
        Me.LabelBefore7.Text = "$"
        '
        'LabelBefore6
        '
        Me.LabelBefore6.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore6.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore6.Location = New System.Drawing.Point(19, 208)
        Me.LabelBefore6.Name = "LabelBefore6"
        Me.LabelBefore6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore6.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore6.TabIndex = 31
        Me.LabelBefore6.Text = "$"
        '
        'LabelBefore5
        '
        Me.LabelBefore5.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore5.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore5.Location = New System.Drawing.Point(19, 184)
        Me.LabelBefore5.Name = "LabelBefore5"
        Me.LabelBefore5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore5.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore5.TabIndex = 30
        Me.LabelBefore5.Text = "$"
        '
        'LabelBefore4
        '
        Me.LabelBefore4.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore4.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore4.Location = New System.Drawing.Point(19, 160)
        Me.LabelBefore4.Name = "LabelBefore4"
        Me.LabelBefore4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore4.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore4.TabIndex = 29
        Me.LabelBefore4.Text = "$"
        '
        'LabelBefore3
        '
        Me.LabelBefore3.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore3.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore3.Location = New System.Drawing.Point(19, 136)
        Me.LabelBefore3.Name = "LabelBefore3"
        Me.LabelBefore3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore3.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore3.TabIndex = 28
        Me.LabelBefore3.Text = "$"
        '
        'LabelBefore2
        '
        Me.LabelBefore2.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore2.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore2.Location = New System.Drawing.Point(19, 112)
        Me.LabelBefore2.Name = "LabelBefore2"
        Me.LabelBefore2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore2.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore2.TabIndex = 27
        Me.LabelBefore2.Text = "$"
        '
        'LabelBefore1
        '
        Me.LabelBefore1.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore1.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore1.Location = New System.Drawing.Point(19, 88)
        Me.LabelBefore1.Name = "LabelBefore1"
        Me.LabelBefore1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore1.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore1.TabIndex = 26
        Me.LabelBefore1.Text = "$"
        '
        'LabelBefore0
        '
        Me.LabelBefore0.BackColor = System.Drawing.Color.Transparent
        Me.LabelBefore0.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LabelBefore0.Cursor = System.Windows.Forms.Cursors.Default
        Me.LabelBefore0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBefore0.Location = New System.Drawing.Point(19, 64)
        Me.LabelBefore0.Name = "LabelBefore0"
        Me.LabelBefore0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelBefore0.Size = New System.Drawing.Size(217, 17)
        Me.LabelBefore0.TabIndex = 25
        Me.LabelBefore0.Text = "$"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(19, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "単価種別"
        '
        'Label0
        '
        Me.Label0.AutoSize = True
        Me.Label0.BackColor = System.Drawing.Color.Transparent
        Me.Label0.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label0.Location = New System.Drawing.Point(243, 46)
        Me.Label0.Name = "Label0"
        Me.Label0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label0.Size = New System.Drawing.Size(53, 12)
        Me.Label0.TabIndex = 23
        Me.Label0.Text = "単価地区"
        '
        'FormCri
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(527, 354)
        Me.Controls.Add(Me.ComboPer0)
        Me.Controls.Add(Me.ButtonNext)
        Me.Controls.Add(Me.ComboPer9)
        Me.Controls.Add(Me.ComboPer8)
        Me.Controls.Add(Me.ComboPer7)
        Me.Controls.Add(Me.ComboPer6)
        Me.Controls.Add(Me.ComboPer5)
        Me.Controls.Add(Me.ComboPer4)
        Me.Controls.Add(Me.ComboPer3)
        Me.Controls.Add(Me.ComboPer2)
        Me.Controls.Add(Me.ComboPer1)
        Me.Controls.Add(Me.ButtonBack)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ComboPref9)
        Me.Controls.Add(Me.ComboPref8)
        Me.Controls.Add(Me.ComboPref7)
        Me.Controls.Add(Me.ComboPref6)
        Me.Controls.Add(Me.ComboPref5)
        Me.Controls.Add(Me.ComboPref4)
        Me.Controls.Add(Me.ComboPref3)
        Me.Controls.Add(Me.ComboPref2)
        Me.Controls.Add(Me.ComboPref1)
        Me.Controls.Add(Me.ComboPref0)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.LabelLine1)
        Me.Controls.Add(Me.LabelLine0)
        Me.Controls.Add(Me.LabelBefore9)
        Me.Controls.Add(Me.LabelBefore8)
        Me.Controls.Add(Me.LabelBefore7)
        Me.Controls.Add(Me.LabelBefore6)
        Me.Controls.Add(Me.LabelBefore5)
        Me.Controls.Add(Me.LabelBefore4)
        Me.Controls.Add(Me.LabelBefore3)
        Me.Controls.Add(Me.LabelBefore2)
        Me.Controls.Add(Me.LabelBefore1)
        Me.Controls.Add(Me.LabelBefore0)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label0)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.Name = "FormCri"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "データアップデート"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
