' Runs the yearly database updates: each routine opens a source .mdb from the application folder
' and a target .mdb under the target folder. Targets not yet stamped with the new version string
' are backed up, refreshed table by table, and then stamped, so a second run skips them. The Val
' routine brackets each copied table with HikitugiUserDataBefore and HikitugiUserDataAfter and
' chooses variant source tables from a flag read from the same year's LpCri.mdb. GetNecilCount
' validates a 30-character code string, and UpdateRoumuPrice merges Cri rows and fills Price1 to
' Price10 from another database.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO

Partial Module ModuleFunction

	''' <summary>
	''' ナシールを計算する
	''' </summary>
	''' <param name="s">持越ナシールデータ</param>
	Private Function GetNecilCount(ByVal s As String) As Integer

		' Any runtime error, such as a non-numeric character, is skipped here and caught by the
		' Err check at the end, which turns the result into 1.
		On Error Resume Next


		' The string is read as six groups of five characters; any other length yields 1 without
		' checking anything.
		If Len(s) <> 30 Then
			GetNecilCount = 1
			Exit Function
		End If

		Dim SumX As Integer
		Dim P(5) As Integer

		' The fifth character of each group (index 5*ii+4) is that group's check value; for
		' example, group 0 uses index 4 and group 5 uses index 29.
		For ii As Integer = 0 To 5
			P(ii) = ThatsNullInt(s.Substring(5 * ii + 4, 1))
		Next

		' The result is taken from the check values alone, added or subtracted by fixed sign; the
		' loop below only decides whether it is kept.
		SumX = P(0) + P(1) + P(2) - P(3) - P(4) + P(5)

		' Each group's first four digits are weighted and must equal that group's check value; for
		' example, group 0 "1010" gives 7+0-5-0=2, so "10102" passes.
		For i As Integer = 0 To 5
			Dim p2(3) As Integer
			For j As Integer = 0 To 3
				p2(j) = ThatsNullInt(s.Substring(5 * i + j, 1))
			Next
			Dim PP As Boolean
			Select Case i
				Case 0, 2, 3
					PP = (p2(0) * 7) + (p2(1) * 3) - (p2(2) * 5) - p2(3) = P(i)
				Case 1
					PP = (p2(0) * 3) + (p2(1) * 3) - (p2(2) * 7) - p2(3) = P(i)
				Case Else
					PP = (p2(0) * 2) + (p2(1) * 1) - (p2(2) * 3) - p2(3) = P(i)
			End Select
			' A failed group does not stop the loop, but SumX stays 1 because no later step
			' restores it.
			If Not PP Then
				SumX = 1
			End If
		Next

		If Err.Number <> 0 Then
			SumX = 1
			Err.Clear()
		End If

		GetNecilCount = SumX

	End Function


	''' <summary>
	''' 労務単価の反映
	''' </summary>
	''' <param name="dbSource">現行データベース</param>
	''' <param name="dbTarget">更新データベース</param>
	Private Sub UpdateRoumuPrice(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase)

		Const TABLE_NAME As String = "LinkHikitugi"

		On Error Resume Next


		' Queries below read from LinkHikitugi inside dbTarget, so this call must run before them.
		ModuleProc.MakeLinkTable(dbSource, dbTarget, "Cri", TABLE_NAME)

		' Inserts only the codes that exist in LinkHikitugi but not yet in Cri; the right join
		' with a null Cri.Code picks out those codes.
		dbTarget.Execute("INSERT INTO [Cri] ([Code],[cName],[cStand],[cUnit]) SELECT LinkHikitugi.[Code],LinkHikitugi.[cName],LinkHikitugi.[cStand],LinkHikitugi.[cUnit] FROM [LinkHikitugi] WHERE Code IN (SELECT LinkHikitugi.Code FROM Cri RIGHT JOIN LinkHikitugi ON Cri.Code = LinkHikitugi.Code WHERE Cri.Code Is Null);")
		' Refreshes the descriptive columns of every matched code, including the rows just
		' inserted; prices are not touched here.
		dbTarget.Execute("UPDATE Cri INNER JOIN LinkHikitugi ON Cri.Code=LinkHikitugi.Code SET Cri.[Code]=LinkHikitugi.[Code],Cri.[cName]=LinkHikitugi.[cName],Cri.[cStand]=LinkHikitugi.[cStand],Cri.[cUnit]=LinkHikitugi.[cUnit];")

		' Each 地区名 row maps its ID to one price slot; ID 1 to 10 index the arrays below, and an
		' out-of-range ID raises an error that On Error Resume Next skips.
		Using dt As System.Data.DataTable = dbTarget.DataTable("SELECT * FROM 地区名")
			Dim sSetList As String = ""
			If dt.Rows.Count > 0 Then
				Dim bCopied(9) As Boolean
				Dim Rate1(9) As Decimal
				Dim nBaseSlot(9) As Integer

				For i As Integer = 0 To dt.Rows.Count - 1
					Dim No As Integer
					Dim sFields() As String
					Dim sPrefFullName As String
					Dim sPref As String

					No = ThatsNullInt(dt.Rows(i).Item("ID"))
					' ReDim Preserve pads the split comment to three elements, so sFields(1) and sFields(2)
					' exist even when the comment has fewer fields.
					sFields = Split(ThatsNull(dt.Rows(i).Item("コメント")), ",")
					ReDim Preserve sFields(2)

					' A "×" entry derives the slot from another slot; for example, "単価3,×,110"
					' gives rate 1.1 and base slot 3.
					If Trim(sFields(1)) = "×" Then
						Rate1(No - 1) = ThatsNullNum(sFields(2)) / 100
						nBaseSlot(No - 1) = ThatsNullInt(Replace(sFields(0), "単価", ""))
					Else
						' Otherwise the second field is turned into a full name, and the slot is
						' copied straight from the linked column of that name if dbSource's Cri
						' has it.
						sPref = Trim(sFields(1))
						sPrefFullName = ModuleProc.GetPrefFullName(sPref)
						If dbSource.IsExistDbField("Cri", sPrefFullName) = True Then
							bCopied(No - 1) = True
							sSetList &= ",Cri.Price" & No & "=LinkHikitugi." & sPrefFullName
						End If
					End If

				Next

				' Mid drops the leading comma built up by the loop, so every direct copy goes in
				' one UPDATE.
				If sSetList <> "" Then
					sSetList = Mid(sSetList, 2)
					dbTarget.Execute("UPDATE Cri INNER JOIN LinkHikitugi ON Cri.Code=LinkHikitugi.Code SET " & sSetList)
				End If

				sSetList = ""
				' Derived slots are computed after the direct copies, so they scale the freshly
				' copied base price; for example, Price5=INT(Cri.Price3*1.1) turns 1000 into 1100.
				For i As Integer = 1 To 10
					If Not bCopied(i - 1) Then
						' A slot needs both a nonzero rate and a nonzero base slot; slots already
						' copied directly are never overwritten by a derived value.
						If Rate1(i - 1) <> 0 And nBaseSlot(i - 1) <> 0 Then
							sSetList &= ",Cri.Price" & i & "=INT(Cri.Price" & nBaseSlot(i - 1) & "*" & Rate1(i - 1) & ")"
						End If
					End If
				Next

				If sSetList <> "" Then
					sSetList = Mid(sSetList, 2)
					dbTarget.Execute("UPDATE Cri INNER JOIN LinkHikitugi ON Cri.Code=LinkHikitugi.Code SET " & sSetList)
				End If

				' Cri価格の ""の行に0をセットする 
				For i As Integer = 1 To 10
					' Runs for all ten slots, but only on rows matched in LinkHikitugi, so other
					' Cri rows keep their nulls.
					dbTarget.Execute("UPDATE Cri INNER JOIN LinkHikitugi ON Cri.Code=LinkHikitugi.Code SET Cri.Price" & i & "=0 WHERE ISNULL(Cri.Price" & i & ")")
				Next i

			End If
		End Using

		' The linked table is dropped after every step, so a later call can make it again.
		If (dbTarget.IsExistTable(TABLE_NAME)) Then
			dbTarget.Execute("DROP Table " & TABLE_NAME & ";")
		End If

		If Err.Number <> 0 Then
			Err.Clear()
		End If

	End Sub


	''' <summary>
	''' リリース前の操作
	''' </summary>
	Friend Sub Update2018CriH3011()

		' Errors skip the failing statement and the loop continues; the final check only clears
		' Err, so nothing reaches the caller.
		On Error Resume Next


		Dim Path_lpCri1 As String
		Dim Path_lpCri2 As String

		Dim DBCurrent As New ClassHandleDatabase
		Dim DBTarget As New ClassHandleDatabase

		'   平成30年度から開始年度
		For i As Integer = 1 To 1

			' 更新先データがあればバージョンチェックをしバックアップ後、複写する
			Path_lpCri2 = gsTargetPath & "File\" & ThatsNull(Choose(i, "平成30年度")) & "\LpCri.mdb"
			' A missing target file is skipped silently and is not an error.
			If System.IO.File.Exists(Path_lpCri2) Then

				DBTarget.ConnectionPath = Path_lpCri2
				DBTarget.ConnectionOpen()

				' Files already stamped 2018,1,1 are left as they are and only closed.
				If Not CheckDBVersion(DBTarget, 2018, 1, 1) Then

					DBTarget.ConnectionClose()

					' The connection is closed around the backup and reopened afterwards at the
					' same path.
					MakeBackupFile(Path_lpCri2, False)

					DBTarget.ConnectionPath = Path_lpCri2
					DBTarget.ConnectionOpen()

					Path_lpCri1 = gsAppPath & "LpCri201811.mdb"
					' If the source is missing, the routine returns after the backup but before
					' stamping, so the next run backs up again.
					If Not System.IO.File.Exists(Path_lpCri1) Then
						DBTarget.ConnectionClose()
						DBTarget.ConnectionDispose()
						Exit Sub
					End If

					DBCurrent.ConnectionPath = Path_lpCri1
					DBCurrent.ConnectionOpen()

					' Cri is merged on Code, and then CopyCriPrice fills the prices; the version
					' is stamped only after both.
					CopyTable(DBCurrent, DBTarget, "Cri", , "Code")
					CopyCriPrice(DBCurrent, DBTarget, "Cri")

					LetDBVersionString(DBTarget, "2018,1,1")

					DBCurrent.ConnectionClose()
					DBCurrent.ConnectionDispose()

				End If

				DBTarget.ConnectionClose()
				DBTarget.ConnectionDispose()
			End If

		Next

		If Err.Number <> 0 Then
			Err.Clear()
		End If


	End Sub

	''' <summary>
	''' 年度切り替え時の操作
	''' </summary>
	Friend Sub Update2018ValH3011()

		On Error Resume Next

		Dim Path_LpVal1 As String
		Dim Path_LpVal2 As String

		Dim DBCurrent As New ClassHandleDatabase
		Dim DBTarget As New ClassHandleDatabase

		' The source database is opened once, outside the year loop, and closed after it.
		Path_LpVal1 = gsAppPath & "LpVal201811.mdb"
		If Not System.IO.File.Exists(Path_LpVal1) Then Exit Sub

		DBCurrent.ConnectionPath = Path_LpVal1
		DBCurrent.ConnectionOpen()

		' The original message is captured once, so each progress update replaces the percentage
		' instead of adding to it.
		Dim DialogTitle As String = DialogWait.Message2

		' Takes 1 or 2 from the checks on that year's LpCri.mdb, with the first check winning if
		' both are true, and 0 otherwise; it selects which variant source table feeds each _Ind
		' and explanation table.
		Dim HisaiFlag As Integer

		'   平成30年度から開始年度
		For j As Integer = 1 To 1

			' 更新先データがあればバージョンチェックをしバックアップ後、複写する
			Path_LpVal2 = gsTargetPath & "File\" & ThatsNull(Choose(j, "平成30年度")) & "\LpVal.mdb"
			If System.IO.File.Exists(Path_LpVal2) Then

				DBTarget.ConnectionPath = Path_LpVal2
				DBTarget.ConnectionOpen()

				If Not CheckDBVersion(DBTarget, 2018, 1, 1) Then

					DBTarget.ConnectionClose()

					'   バックアップファイル作成
					MakeBackupFile(Path_LpVal2, False)

					DBTarget.ConnectionPath = Path_LpVal2
					DBTarget.ConnectionOpen()

					'   特別１０件印刷
					If CheckIsHisai3Ken(gsTargetPath & "File\" & ThatsNull(Choose(j, "平成30年度")) & "\LpCri.mdb") Then
						HisaiFlag = 1
					ElseIf CheckIsKumamoto(gsTargetPath & "File\" & ThatsNull(Choose(j, "平成30年度")) & "\LpCri.mdb") Then
						HisaiFlag = 2
					Else
						HisaiFlag = 0
					End If

					' A two-name argument passes a variant table before the target name; here the
					' variant is used when CheckIsDoboku is true.
					If Not CheckIsDoboku() Then
						' 予定単価が土木積算でない場合
						CopyTable(DBCurrent, DBTarget, "Book")
					Else
						CopyTable(DBCurrent, DBTarget, "Book_D,Book")    'Book
					End If

					CopyTable(DBCurrent, DBTarget, "PlantTable", , "Kind,Col,HC")
					CopyTable(DBCurrent, DBTarget, "Special_Package", , "SpecialCode")
					DialogWait.Message2 = DialogTitle & " 10%"

					CopyTable(DBCurrent, DBTarget, "SpeExe", , "Special")
					' After SpeExe is copied, DeleteTable is given SpeExe_Delete and SpeExe with
					' the Special key.
					DeleteTable(DBCurrent, DBTarget, "SpeExe_Delete,SpeExe", , "Special")

					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val_IndExplain")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val_IndExplain_Hisai,Val_IndExplain")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val_IndExplain_HisaiK,Val_IndExplain")
					End Select

					DialogWait.Message2 = DialogTitle & " 30%"

					' Each table's copy is bracketed by a Before call and an After call on the
					' same name; a new table added here must keep that order around its CopyTable.
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val120")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val120s")

					If Not CheckIsSizuoka(DBTarget) Then
						CopyTable(DBCurrent, DBTarget, "Val120")
						CopyTable(DBCurrent, DBTarget, "Val120s")
					Else
						CopyTable(DBCurrent, DBTarget, "Val120_Shizuoka,Val120")
						CopyTable(DBCurrent, DBTarget, "Val120s_Shizuoka,Val120s")
					End If

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val120")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val120s")

					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val130")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val130s")

					CopyTable(DBCurrent, DBTarget, "Val130")
					' Val130_Ind is copied without the Before and After calls, as are the other
					' _Ind and variant tables.
					CopyTable(DBCurrent, DBTarget, "Val130_Ind")
					CopyTable(DBCurrent, DBTarget, "Val130s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val130")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val130s")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val150")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val150s")

					CopyTable(DBCurrent, DBTarget, "Val150")
					CopyTable(DBCurrent, DBTarget, "Val150s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val150")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val150s")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val190")
					CopyTable(DBCurrent, DBTarget, "Val190")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val190")


					DialogWait.Message2 = DialogTitle & " 40%"

					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val400")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val400s")

					CopyTable(DBCurrent, DBTarget, "Val400")
					CopyTable(DBCurrent, DBTarget, "Val400s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val400")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val400s")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val450")

					CopyTable(DBCurrent, DBTarget, "Val450")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val450")


					DialogWait.Message2 = DialogTitle & " 70%"

					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val700")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val700s")

					CopyTable(DBCurrent, DBTarget, "Val700")

					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val700_Ind")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val700_Ind_Hisai,Val700_Ind")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val700_Ind_HisaiK,Val700_Ind")
					End Select

					CopyTable(DBCurrent, DBTarget, "Val700s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val700")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val700s")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val710")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val710s")

					CopyTable(DBCurrent, DBTarget, "Val710")

					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val710_Ind")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val710_Ind_Hisai,Val710_Ind")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val710_Ind_HisaiK,Val710_Ind")
					End Select

					CopyTable(DBCurrent, DBTarget, "Val710s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val710")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val710s")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val720")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val720s")

					CopyTable(DBCurrent, DBTarget, "Val720")

					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val720_Ind")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val720_Ind_Hisai,Val720_Ind")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val720_Ind_HisaiK,Val720_Ind")
					End Select

					CopyTable(DBCurrent, DBTarget, "Val720s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val720")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val720s")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val740")

					CopyTable(DBCurrent, DBTarget, "Val740")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val740")

					' 750
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val750")

					CopyTable(DBCurrent, DBTarget, "Val750")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val750")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val760")

					CopyTable(DBCurrent, DBTarget, "Val760")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val760")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val790")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val790s")
					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val790")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val790_Hisai,Val790")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val790_HisaiK,Val790")
					End Select

					CopyTable(DBCurrent, DBTarget, "Val790s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val790")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val790s")


					DialogWait.Message2 = DialogTitle & " 80%"

					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val800")

					CopyTable(DBCurrent, DBTarget, "Val800")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val800")


					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val810")
					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val810s")

					CopyTable(DBCurrent, DBTarget, "Val810")

					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val810_Ind")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val810_Ind_Hisai,Val810_Ind")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val810_Ind_HisaiK,Val810_Ind")
					End Select

					CopyTable(DBCurrent, DBTarget, "Val810s")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val810")
					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val810s")

					HikitugiUserDataBefore(DBCurrent, DBTarget, "Val850")

					CopyTable(DBCurrent, DBTarget, "Val850")

					HikitugiUserDataAfter(DBCurrent, DBTarget, "Val850")

					DialogWait.Message2 = DialogTitle & " 90%"

					Select Case HisaiFlag
						Case 0
							CopyTable(DBCurrent, DBTarget, "Val890_Ind")
						Case 1
							CopyTable(DBCurrent, DBTarget, "Val890_Ind_Hisai,Val890_Ind")
						Case 2
							CopyTable(DBCurrent, DBTarget, "Val890_Ind_HisaiK,Val890_Ind")
					End Select

					' Stamped only after every copy, so a rerun skips this file; errors skipped
					' along the way still lead to the stamp.
					LetDBVersionString(DBTarget, "2018,1,1")

				End If

				' The target is closed per year inside the loop, while DBCurrent stays open for
				' the whole loop.
				DBTarget.ConnectionClose()
				DBTarget.ConnectionDispose()

			End If

		Next

		DBCurrent.ConnectionClose()
		DBCurrent.ConnectionDispose()

		If Err.Number <> 0 Then
			Err.Clear()
		End If

	End Sub

	''' <summary>
	''' リリース前の操作
	''' </summary>
	Friend Sub Update2018ExpH3011()

		On Error Resume Next

		Dim Path_LpExp1 As String
		Dim Path_LpExp2 As String

		Dim DBCurrent As New ClassHandleDatabase
		Dim DBTarget As New ClassHandleDatabase

		Path_LpExp1 = gsAppPath & "LpExp201811.mdb"
		If Not System.IO.File.Exists(Path_LpExp1) Then Exit Sub

		DBCurrent.ConnectionPath = Path_LpExp1
		DBCurrent.ConnectionOpen()


		'   平成30年度から開始年度
		For i As Integer = 1 To 1

			Path_LpExp2 = gsTargetPath & "File\" & ThatsNull(Choose(i, "平成30年度")) & "\LpExp.mdb"
			If System.IO.File.Exists(Path_LpExp2) Then

				'   更新作業が行われているかチェックする
				DBTarget.ConnectionPath = Path_LpExp2
				DBTarget.ConnectionOpen()


				' This database uses its own version stamp, 2018,1,2, checked and written here.
				If Not CheckDBVersion(DBTarget, 2018, 1, 2) Then

					DBTarget.ConnectionClose()
					MakeBackupFile(Path_LpExp2, False)

					DBTarget.ConnectionPath = Path_LpExp2
					DBTarget.ConnectionOpen()

					' Rows with Big=4 are removed before the copy, so that group ends up with only
					' the rows the copy brings from the source.
					DBTarget.Execute("DELETE FROM Expenses WHERE Big=4")

					' The Kumamoto check reads the year's LpCri.mdb, not LpExp.mdb, and chooses
					' the Expenses_HisaiK source.
					If Not CheckIsKumamoto(gsTargetPath & "File\" & ThatsNull(Choose(i, "平成30年度")) & "\LpCri.mdb") Then
						CopyTable(DBCurrent, DBTarget, "Expenses", , "Big,Mdl,Sml")
					Else
						CopyTable(DBCurrent, DBTarget, "Expenses_HisaiK,Expenses", , "Big,Mdl,Sml")
					End If

					CopyTable(DBCurrent, DBTarget, "ExpOption", , "Big,Mdl")
					LetDBVersionString(DBTarget, "2018,1,2")

				End If

				DBTarget.ConnectionClose()
				DBTarget.ConnectionDispose()
			End If

		Next

		DBCurrent.ConnectionClose()
		DBCurrent.ConnectionDispose()

		If Err.Number <> 0 Then
			Err.Clear()
		End If

	End Sub


	''' <summary>
	''' 年度切り替え時の操作
	''' </summary>
	Friend Sub Update2018SetH3011()

		On Error Resume Next

		Dim Path_lpSet1 As String
		Dim Path_lpSet2 As String

		Dim DBCurrent As New ClassHandleDatabase
		Dim DBTarget As New ClassHandleDatabase

		Path_lpSet1 = gsAppPath & "LpSet201811.mdb"
		If Not System.IO.File.Exists(Path_lpSet1) Then Exit Sub

		DBCurrent.ConnectionPath = Path_lpSet1
		DBCurrent.ConnectionOpen()

		' LpSet.mdb sits directly under the File folder, so there is no year loop, and a single
		' file is checked.
		Path_lpSet2 = gsTargetPath & "File\LpSet.mdb"
		If System.IO.File.Exists(Path_lpSet2) Then

			DBTarget.ConnectionPath = Path_lpSet2
			DBTarget.ConnectionOpen()

			If Not CheckDBVersion(DBTarget, 2018, 1, 1) Then

				DBTarget.ConnectionClose()

				MakeBackupFile(Path_lpSet2, False)

				DBTarget.ConnectionPath = Path_lpSet2
				DBTarget.ConnectionOpen()

				' Setting rows are matched on the Type and Name pair before the version is
				' stamped.
				CopyTable(DBCurrent, DBTarget, "Setting", , "Type,Name")
				LetDBVersionString(DBTarget, "2018,1,1")

			End If


			DBTarget.ConnectionClose()
			DBTarget.ConnectionDispose()
		End If

		DBCurrent.ConnectionClose()
		DBCurrent.ConnectionDispose()

		If Err.Number <> 0 Then
			Err.Clear()
		End If


	End Sub


End Module
