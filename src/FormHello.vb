' Welcome screen that runs ModuleMain.Main, reads the title from the XML settings, fills TextHello
' with usage notes and centers itself on the primary screen. It then waits for the user or, when
' gbExecAuto is set, moves straight on to DialogPath. Cancel and a user-initiated close both end
' through DisposeApp, while Next hands this form's position to DialogPath and hides this form.
Option Explicit On

Friend Class FormHello
#Region "フォーム変数"
#End Region

#Region "起動時処理"
	Private Sub FormHello_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		' Under On Error Resume Next a failing step is skipped and the rest still run; any
		' leftover error is cleared at the end.
		On Error Resume Next
		Dim sExeTitle As String

		'はじめにメインを初期化
		ModuleMain.Main()

		'タイトル表示
		sExeTitle = GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeTitle")
		LabelTitle.Text = "メンテナンス 2026年4月分 for " & sExeTitle

		'使い方の説明
		With TextHello
			' The text is cleared and then built by appending; ChrW(&H3000) is the full-width
			' ideographic space, used here for indentation.
			.Text = ""
			.Text = .Text & "[本ソフトウェアについて]" & vbNewLine & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & sExeTitle & "に2026年4月版の経費・市場単価・施工パッケージなどの" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "データを追加します。また、" & sExeTitle & "を最新版へアップデートします。" & vbNewLine & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "※" & sExeTitle & "専用です。他のバージョンには適用できません。" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "※今まで使用していたデータ(2025年度のデータなど)はそのまま残ります。" & vbNewLine & vbNewLine
			.Text = .Text & "[使用データの切替方法]" & vbNewLine & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & sExeTitle & "を起動してすぐに表示されるファイルを開く画面の" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "左上部の「見積書で使用する歩掛・経費データ」で使用したい年度に設定します。" & vbNewLine & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "・2026年度(一部更新)：" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & "労務単価・市場単価・施工パッケージ・経費などを" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & "2026年4月のデータに置き換えたものです｡ " & vbNewLine & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "・2025年度：" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & "メンテナンス適用前のデータです。" & vbNewLine & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & "・2025年度(令和8年3月労務更新)：" & vbNewLine
			.Text = .Text & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & ChrW(&H3000) & "労務単価を2026年3月のデータに置き換えたものです｡ " & vbNewLine & vbNewLine
		End With

		'フォーム位置調整
		Dim nLeft As Integer
		Dim nTop As Integer
		' "/" yields a Double that is rounded when stored in an Integer; for example, a 1920-wide
		' screen and a 700-wide form give 610.
		nLeft = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
		nTop = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
		' A form larger than the screen would get a negative offset, so it is clamped to the
		' top-left corner.
		If nLeft < 0 Then nLeft = 0
		If nTop < 0 Then nTop = 0
		Me.SetBounds(nLeft, nTop, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)

		'表示自動移動
		If gbExecAuto Then
			Call ShowNextPage()
		End If

		If Err.Number Then
			Err.Clear()
		End If
	End Sub
#End Region

#Region "終了処理"
	Private Sub FormHello_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		On Error Resume Next

		'ユーザー操作で終了の時
		If e.CloseReason = CloseReason.UserClosing Then

			Call DisposeApp()
		End If

		If Err.Number Then
			Err.Clear()
		End If
	End Sub
#End Region

#Region "終了ボタン処理"
	Private Sub ButtonCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonCancel.Click
		On Error Resume Next

		Call DisposeApp()

		If Err.Number Then
			Err.Clear()
		End If
	End Sub
#End Region

#Region "移動処理"
	Private Sub ButtonMove_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles ButtonNext.Click
		On Error Resume Next

		Call ShowNextPage()

		If Err.Number Then
			Err.Clear()
		End If
	End Sub

	Private Sub ShowNextPage()
		On Error Resume Next

		' DialogPath takes this form's position so it opens in the same place; this form is then
		' hidden, not closed, so FormClosing does not fire here.
		Call DialogPath.SetBounds(Me.Left, Me.Top, 0, 0, BoundsSpecified.X Or BoundsSpecified.Y)
		Call DialogPath.ShowForm()
		Me.Visible = False

		If Err.Number Then
			Err.Clear()
		End If
	End Sub
#End Region

	Private Sub TextHello_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextHello.TextChanged

	End Sub
End Class
