' Collects an area choice and a percentage for each of ten rows, as one page in a sequence of
' forms: Back goes to DialogPath and Next goes to DialogAgree. ShowForm builds the control lists
' once through InitControl. It then reloads rows from LpCri.mdb through SetTiku only when gsDbPath
' has changed, and either shows the form or, when gbExecAuto is set, tries to move straight on.
' SetTiku parses each row's comment into mtTiku with GetKenPerFromComent, and mtTiku then seeds
' the combo boxes. CheckInputPercent validates the percentages before leaving, and GetData hands
' one row's values to callers.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class FormCri
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Lists indexed 0 to 9, so one row's area combo, percent combo and label share an index.
	''' </summary>
	Private ComboPref As System.Collections.Generic.List(Of System.Windows.Forms.ComboBox)
	Private ComboPer As System.Collections.Generic.List(Of System.Windows.Forms.ComboBox)
	Private LabelBefore As System.Collections.Generic.List(Of System.Windows.Forms.Label)
	
	Private Structure mtypTiku
		Dim sComment As String 
		Dim nLink As Integer 
		Dim sKen As String 
		Dim nPercent As Integer 
	End Structure 
	''' <summary>
	''' Per-row values parsed from the database comment, indexed by ID minus 1; nLink is -1 for a
	''' row without a link, otherwise the linked row's index.
	''' </summary>
	Private mtTiku(9) As mtypTiku 
	
	''' <summary>
	''' Path last loaded by SetTiku; comparing it with gsDbPath keeps the user's edits when the form
	''' is shown again without a path change.
	''' </summary>
	Private msBeforeDbPath As String 
	
	Friend Sub ShowForm()
		On Error Resume Next
		
		InitControl()
		
		If msBeforeDbPath <> gsDbPath Then 
			SetTiku()
			msBeforeDbPath = gsDbPath
		End If 
		
		If Not gbExecAuto Then 
			Me.Show()
		Else
			' In automatic mode, if the percentages fail the check, automatic mode is switched off
			' and the form is shown so the user can correct them.
			If Not ShowNextPage() Then
				gbExecAuto = False 
				Me.Show()
			End If
		End If 
		
		If  Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub InitControl()
		On Error Resume Next
		
		' The Nothing check makes this run once, whether reached from Load or ShowForm; SetTiku
		' depends on these lists existing.
		If ComboPref Is Nothing Then 
			ComboPref = New System.Collections.Generic.List(Of System.Windows.Forms.ComboBox)(New System.Windows.Forms.ComboBox() _
				{ComboPref0, ComboPref1, ComboPref2, ComboPref3, ComboPref4, ComboPref5, _
				 ComboPref6, ComboPref7, ComboPref8, ComboPref9})
			ComboPer = New System.Collections.Generic.List(Of System.Windows.Forms.ComboBox)(New System.Windows.Forms.ComboBox() _
				{ComboPer0, ComboPer1, ComboPer2, ComboPer3, ComboPer4, ComboPer5, _
				 ComboPer6, ComboPer7, ComboPer8, ComboPer9})
			LabelBefore = New System.Collections.Generic.List(Of System.Windows.Forms.Label)(New System.Windows.Forms.Label() _
				{LabelBefore0, LabelBefore1, LabelBefore2, LabelBefore3, LabelBefore4, LabelBefore5, _
				 LabelBefore6, LabelBefore7, LabelBefore8, LabelBefore9})
			
			For i As Integer = 0 To 9
				ComboPer(i).Items.Clear()
				' Fills 100, 95 … 70 (seven items), then "0", so index 0 selects 100.
				For j As Integer = 100 To 70 Step - 5
					ComboPer(i).Items.Add(j)
				Next j
				ComboPer(i).Items.Add("0")
				ComboPer(i).SelectedIndex = 0
			Next 
		End If 
		
		If  Err.Number <> 0 Then Err.Clear()
	End Sub
	Friend Sub GetData(ByRef nIndex As Integer, ByRef sKen As String, ByRef nPercent As Integer)
		On Error Resume Next
		
		sKen = ComboPref(nIndex).Text
		' If the text does not convert, the error is skipped and nPercent keeps the value the
		' caller passed in.
		nPercent = CShort(ComboPer(nIndex).Text)
		
		If  Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub SetTiku()
		Dim nIndex As Integer 
		Dim nItemIndex As Integer 
		Dim Db As ClassHandleDatabase = New ClassHandleDatabase
		
		On Error GoTo ErrorHandle
		For nIndex = 0 To 9
			' Default captions, kept for any index whose ID is absent from the table.
			LabelBefore(nIndex).Text = "単価" & CStr(nIndex + 1)
		Next 
		
		Db.ConnectionPath = gsDbPath & "LpCri.mdb"
		Db.ConnectionOpen("")
		
		Using dtTiku As DataTable = Db.DataTable("SELECT * FROM 地区名 WHERE ID BETWEEN 1 AND 10;")
			With dtTiku
				
				If Not (dtTiku Is Nothing OrElse .Rows.Count = 0) Then 
					For nRowIndex As Integer = 0 To .Rows.Count - 1
						
						' IDs 1 to 10 map to indexes 0 to 9, matching the WHERE clause.
						nIndex = ThatsNullInt(.Rows(nRowIndex)("ID")) - 1
						
						LabelBefore(nIndex).Text = ThatsNull(.Rows(nRowIndex)("地区名"))
						
						'地区名の修正
						mtTiku(nIndex).sComment = ThatsNull(.Rows(nRowIndex)("コメント"))
						' Must follow the sComment assignment, because the parser reads the
						' comment from mtTiku rather than taking it as an argument.
						GetKenPerFromComent(nIndex, _
											mtTiku(nIndex).nLink, _
											mtTiku(nIndex).sKen, _
											mtTiku(nIndex).nPercent)
						
						mtTiku(nIndex).sKen = GetPrefFullName(mtTiku(nIndex).sKen)
						
					Next nRowIndex 
				End If 
			End With 
		End Using
		Db.ConnectionClose("")
		Db.ConnectionDispose()
		
		'初期化
		For nIndex = 0 To 9
			ComboPref(nIndex).Items.Clear()
		Next 
		
		'地区の設定
		For nIndex = 0 To 9
			' Only rows without a link offer their area, and each such area is added to all ten
			' combos so any row can pick it.
			If (Len(mtTiku(nIndex).sKen) > 0 And mtTiku(nIndex).nLink = -1) Then 
				For nItemIndex = 0 To 9
					ComboPref(nItemIndex).Items.Add(mtTiku(nIndex).sKen)
				Next 
			End If 
		Next 
		
		'なしの設定
		For nIndex = 0 To 9
			' A blank entry is appended last, so a row whose parsed area is empty selects it.
			ComboPref(nIndex).Items.Add("")
		Next 
		
		'コンボボックスの初期位置設定
		For nIndex = 0 To 9
			For nItemIndex = 0 To ComboPref(nIndex).Items.Count - 1
				' Selects the item equal to this row's own area; a linked row carries its target's
				' area, so it finds that row's item. If nothing matches, the selection is left as
				' it was.
				If mtTiku(nIndex).sKen = ThatsNull(ComboPref(nIndex).Items.Item(nItemIndex)) Then 
					ComboPref(nIndex).SelectedIndex = nItemIndex
					Exit For 
				End If 
			Next 
			ComboPer(nIndex).Text = CStr(mtTiku(nIndex).nPercent)
		Next 
		
		Exit Sub 
		
ErrorHandle: 
		' Any failure during the load jumps here; the connection is closed and the remaining combo
		' setup is skipped.
		If Db Is Nothing = False Then 
			Db.ConnectionClose("")
			Db.ConnectionDispose()
		End If 
		Err.Clear()
	End Sub
	Private Sub GetKenPerFromComent(ByRef nTikuId As Integer, ByRef nLink As Integer, ByRef sKen As String, ByRef nPercent As Integer)
		On Error Resume Next
		
		''TokyoData=0, 100
		''SaitamaData=0, -1, 107
		''労務他=0, SaitamaData, 104
		
		Dim sargument() As String 
		Dim nColNum As Integer 
		Dim sLink As String 
		
		' The field count decides the form: three fields give an unlinked entry, four give a link,
		' and anything else gives an empty area.
		sargument = VB.Split(mtTiku(nTikuId).sComment, ",")
		
		Select Case UBound(sargument)
			Case 2
				'ガイド単価の場合
				sKen = Trim(sargument(1))
				nPercent = 100
				nLink = - 1
			Case 3
				'リンクの場合
				sLink = Trim(sargument(0))
				
				' Drops the first two characters and reads the rest as a 1-based row number; for
				' example, a first field of "ab3" gives row index 2.
				nColNum = CInt(CDbl(VB.Right(sLink, Len(sLink) - 2)) - 1)
				' The recursion reads the linked row's comment as currently stored in mtTiku and
				' takes its area; the literal 0 only fills the ByRef slot. The percent is then
				' replaced by this row's own third field.
				Call GetKenPerFromComent( _
												nColNum, _
												0, _
												sKen, _
												nPercent _
											)
				nLink = nColNum
				
				nPercent = CShort(sargument(2))
			Case Else
				sKen = ""
				nPercent = 100
				nLink = - 1 
		End Select 
		
		If  Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub ComboPer_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboPer0.KeyPress, ComboPer1.KeyPress, ComboPer2.KeyPress, ComboPer3.KeyPress, ComboPer4.KeyPress, ComboPer5.KeyPress, ComboPer6.KeyPress, ComboPer7.KeyPress, ComboPer8.KeyPress, ComboPer9.KeyPress
		On Error Resume Next
		
		' TenKeyOnly returns 0 for a rejected key, and marking the event Handled suppresses that
		' key.
		Dim KeyAscii As Integer = Asc(e.KeyChar)
		KeyAscii = TenKeyOnly(KeyAscii, sender, 2, False, 0)
		e.KeyChar = Chr(KeyAscii)
		If KeyAscii = 0 Then e.Handled = True
		
		If Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub FormCri_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error Resume Next
		
		Call InitControl()
		
		If Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub FormCri_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		On Error Resume Next
		' Only a close started by the user ends the application.
		If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then 
			Call DisposeApp()
		End If 
		
		If Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub ButtonCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonCancel.Click
		On Error Resume Next
		
		Call DisposeApp()
		
		If  Err.Number <> 0 Then Err.Clear()
	End Sub
	Private Sub ButtonMove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ButtonBack.Click, ButtonNext.Click
		On Error Resume Next
		
		If eventSender.Equals(ButtonBack) Then 
			' The previous page opens at this form's screen position before this form hides.
			Call DialogPath.SetBounds(Me.Left, Me.Top, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
			Call DialogPath.ShowForm()
			Me.Visible = False 
		Else
			Call ShowNextPage()
		End If 
		
		If  Err.Number <> 0 Then Err.Clear()
		
	End Sub
	Private Function ShowNextPage() As Boolean
		On Error Resume Next
		
		Dim bMoved As Boolean
		
		'入力された掛け率を確認する
		If Not CheckInputPercent() Then 
			Call DialogAgree.SetBounds(Me.Left, Me.Top, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
			Call DialogAgree.ShowForm()
			Me.Visible = False 
			bMoved = True
		Else
			bMoved = False 
		End If 
		
		If  Err.Number <> 0 Then Err.Clear()
		
		Return bMoved
		
	End Function
	Private Function CheckInputPercent() As Boolean
		On Error Resume Next
		
		Dim nIndex As Integer
		For nIndex = 0 To 9
			
			' Becomes True at the first bad row and exits the loop; after a clean pass the loop
			' ends with False.
			CheckInputPercent = Not IsNumeric(ComboPer(nIndex).Text)
			If CheckInputPercent Then Exit For 
			
			Dim nPercent As Integer = CShort(ComboPer(nIndex).Text)
			' A CShort failure, such as a value above 32767, is skipped by Resume Next but leaves
			' Err.Number set, which is caught here.
			CheckInputPercent = (Err.Number <> 0)
			If CheckInputPercent Then Exit For 
			
			CheckInputPercent = (nPercent < 0 Or nPercent > 200)
			If CheckInputPercent Then Exit For 
			
			If CheckInputPercent Then 
				ComboPer(nIndex).Focus()
			Else
				' Rewrites the text in normalized form: "95.5" passes IsNumeric and CShort rounds
				' it to 96, so the box shows "96".
				ComboPer(nIndex).Text = CStr(nPercent)
			End If 
			
		Next nIndex 
		
		If CheckInputPercent Then 
			' Exit For leaves nIndex at the failing row, so focus goes to that box.
			ComboPer(nIndex).Focus()
			MsgBox("掛け率には0～200までの数値を入力して下さい。", MsgBoxStyle.Critical, gsAppTitle)
		End If 
		
		If  Err.Number <> 0 Then 
			Err.Clear()
		End If 
		
	End Function
End Class
