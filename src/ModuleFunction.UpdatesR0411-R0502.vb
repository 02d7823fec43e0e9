' Upgrades the user's Access databases and one XML settings file to the 2022 release by pulling
' content from master files in gsAppPath into the working copies under gsTargetPath. Each database
' routine follows the same order: stop unless the master exists, open it, find each target, skip
' any target whose CheckDBVersion test passes, close the target, back it up with MakeBackupFile,
' reopen it, copy tables, then stamp the new version with LetDBVersionString. LpVal, LpCri and
' LpExp are found in the per-year subfolders of File\, while LpPackage and LpSet sit directly in
' File\. Every routine runs under On Error Resume Next and clears Err before returning.
Option Strict Off
Option Explicit On


Partial Module ModuleFunction


	''' <summary>
	'''  2022.1.1対応（LpVal)　-2021.11.2
	''' </summary>
	Friend Sub Update2022ValR0411()

		' With Resume Next, a statement that raises an error is skipped and the next one runs, so
		' one failed CopyTable still lets the later tables, the version stamp and the connection
		' cleanup run.
		On Error Resume Next

		' srcCon stays open on the shipped master for the whole folder loop, while the single
		' dstCon object is repointed at each folder's LpVal.mdb in turn.
		Dim srcCon As New ClassHandleDatabase
		Dim dstCon As New ClassHandleDatabase

		' The master is LpVal2022R0411.mdb in gsAppPath; if it is absent the routine returns
		' before any connection is opened.
		Dim srcPath As String = gsAppPath & "LpVal" & "2022R0411" & ".mdb"

		If System.IO.File.Exists(srcPath) = False Then Exit Sub
		srcCon.ConnectionPath = srcPath
		srcCon.ConnectionOpen()

		' The original second message line is kept so each progress text is rebuilt from it rather
		' than appended to the previous one, e.g. saveMsg2 & " / 2022年度フォルダ 10%".
		Dim saveMsg2 As String = DialogWait.Message2

		'公共工事代価見積書（公共）データベースの場合
		Dim fldrs As String() = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
		' Each subfolder of File\ holds its own set of databases; a folder whose path ends in
		' 2021年度, such as File\2021年度, is left untouched, while e.g. File\2022年度 is processed.
		For i As Integer = 0 To fldrs.Length - 1

			'既存フォルダでない場合
			If fldrs(i).EndsWith("2021年度") = False Then

				' The folder path goes through AddYenMark before LpVal.mdb is appended; folders
				' without that file are passed over.
				Dim dstPath As String = AddYenMark(fldrs(i)) & "LpVal" & ".mdb"

				'既存DBを更新する場合
				If System.IO.File.Exists(dstPath) = True Then
					dstCon.ConnectionPath = dstPath
					dstCon.ConnectionOpen()

					Dim eHisai As ENumHisai

					' CheckDBVersion decides whether this database still needs the 2022.1.1
					' content; once LetDBVersionString writes 2022,1,1 at the end, a later run
					' takes the False branch no more and only closes the database.
					If CheckDBVersion(dstCon, 2022, 1, 1) = False Then

						' The connection is closed before MakeBackupFile and reopened after it, so
						' the backup is taken while this code holds no connection on the file.
						dstCon.ConnectionClose()

						'データベースのバックアップを作成する2017.09
						MakeBackupFile(dstPath)

						'　valデータベース再度接続する
						dstCon.ConnectionPath = dstPath
						dstCon.ConnectionOpen()

						Dim stMsg As String = " / " & System.IO.Path.GetFileName(fldrs(i)) & "フォルダ"

						'１０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 10%"

						' The regional variant is read from the sibling LpCri.mdb in the same
						' folder and selects, in each Select Case below, which table set is
						' copied; a value matching none of the four cases copies nothing in that
						' block.
						eHisai = GetHisaiType(AddYenMark(fldrs(i)) & "LpCri.mdb")

						Dim TableStr As String
						Dim stWhere As String
						Dim stKey As String

						' CheckIsDoboku takes no argument, so the choice between Book and the
						' Book_D,Book pair is not tied to the folder being processed. A comma pair
						' passes a variant table together with the base table to CopyTable; an
						' empty stWhere takes all rows, as the existing comment says.
						If CheckIsDoboku() = False Then
							'本（そのまま）
							TableStr = "Book"
							stWhere = ""			' 空は全て対象
							stKey = ""
							CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						Else
							'土木（土木工事代価見積書でbook_dに変更）
							TableStr = "Book_D,Book"
							stWhere = ""
							stKey = ""
							CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						End If

						'パッケージ
						TableStr = "Special_Package"
						stWhere = ""			' 空は全て対象
						stKey = "SpecialCode"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)

						'２０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 20%"

						'特殊費
						stKey = "SpeExe"
						stWhere = ""			' 空は全て対象
						TableStr = "Special"
						' CopyTable's arguments are positional, so here SpeExe goes in as the
						' table argument and Special as the key argument; wherever stKey is filled
						' with table names below, it is likewise the table argument and TableStr
						' the key.
						CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)

						'３０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 30%"

						' Normal copies the base table alone, while Sanken, Kumamoto and Hiroshima
						' pass the _Hisai, _HisaiK or _HisaiH variant paired with the base name
						' Val_IndExplain.
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val_IndExplain"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val_IndExplain_Hisai,Val_IndExplain"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val_IndExplain_HisaiK,Val_IndExplain"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val_IndExplain_HisaiH,Val_IndExplain"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)

						End Select

						' Each user-facing table is copied between a HikitugiUserDataBefore and a
						' HikitugiUserDataAfter call naming the same table; the three calls must
						' stay in that order with matching names so the copy falls inside the
						' bracket.
						HikitugiUserDataBefore(srcCon, dstCon, "Val120")
						TableStr = "Val120"
						stWhere = ""			' 空は全て対象
						stKey = "Code"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val120")

						'３５％
						DialogWait.Message2 = saveMsg2 & stMsg & " 35%"

						HikitugiUserDataBefore(srcCon, dstCon, "Val150")
						stKey = "Val150"
						stWhere = ""
						TableStr = ""
						CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						HikitugiUserDataAfter(srcCon, dstCon, "Val150")

						HikitugiUserDataBefore(srcCon, dstCon, "Val150s")
						TableStr = "Val150s"
						stWhere = ""
						stKey = "ValCode"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val150s")

						'Val150sは、ユーザー手入力のVal150s_Deleteを全て削除したものをコピーする。
						stKey = "Val150s_Delete,Val150s"
						stWhere = ""
						TableStr = "ValCode"
						' DeleteTable receives Val150s_Delete,Val150s as its table argument and
						' ValCode as its key argument, and runs only after the Val150s copy and
						' its After call.
						DeleteTable(srcCon, dstCon, stKey, stWhere, TableStr)

						'４０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 40%"

						'総括表
						HikitugiUserDataBefore(srcCon, dstCon, "Val450")
						TableStr = "Val450"
						stWhere = ""
						stKey = ""
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val450")

						'集成表
						HikitugiUserDataBefore(srcCon, dstCon, "Val600s")
						stKey = "Val600s"
						stWhere = ""
						TableStr = "ValCode"
						CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						HikitugiUserDataAfter(srcCon, dstCon, "Val600s")

						'諸経表
						HikitugiUserDataBefore(srcCon, dstCon, "Val620")
						TableStr = "Val620"
						stWhere = ""
						stKey = ""
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val620")

						HikitugiUserDataBefore(srcCon, dstCon, "Val620s")
						stKey = "Val620s"
						stWhere = ""
						TableStr = "ValCode"
						CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						HikitugiUserDataAfter(srcCon, dstCon, "Val620s")

						'５０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 50%"

						'明細
						HikitugiUserDataBefore(srcCon, dstCon, "Val700")
						' The Before and After calls wrap the whole Select, so they run for Val700
						' even when the region matches no case.
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val700"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val700_Hisai,Val700"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val700_HisaiK,Val700"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val700_HisaiH,Val700"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)

						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val700")

						'内訳書
						HikitugiUserDataBefore(srcCon, dstCon, "Val710")
						' For Val710 each region copies two tables, the main one and its _Ind
						' companion, each with its own suffix; e.g. Kumamoto passes
						' Val710_HisaiK,Val710 and then Val710_Ind_HisaiK,Val710_Ind.
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val710"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								TableStr = "Val710_Ind"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val710_Hisai,Val710"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
								stKey = "Val710_Ind_Hisai,Val710_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val710_HisaiK,Val710"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								stKey = "Val710_Ind_HisaiK,Val710_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Hiroshima
								TableStr = "Val710_HisaiH,Val710"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								stKey = "Val710_Ind_HisaiH,Val710_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val710")

						'内訳集成表
						HikitugiUserDataBefore(srcCon, dstCon, "Val710s")
						TableStr = "Val710s"
						stWhere = ""
						stKey = "ValCode"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val710s")

						'Val710sは、ユーザー手入力のVal710s_Deleteを全て削除したものをコピーする。
						stKey = "Val710s_Delete,Val710s"
						stWhere = ""
						TableStr = "ValCode"
						' The same copy-then-delete order as for Val150s: Val710s is copied inside
						' its bracket first, then DeleteTable gets the _Delete table paired with
						' the base and ValCode as key.
						DeleteTable(srcCon, dstCon, stKey, stWhere, TableStr)

						'５５％
						DialogWait.Message2 = saveMsg2 & stMsg & " 55%"

						'訂正表
						HikitugiUserDataBefore(srcCon, dstCon, "Val720")
						' Val720 uses the same two-table region scheme as Val710, main table first
						' and _Ind companion second.
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val720"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								TableStr = "Val720_Ind"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								TableStr = "Val720_Hisai,Val720"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								stKey = "Val720_Ind_Hisai,Val720_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val720_HisaiK,Val720"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								stKey = "Val720_Ind_HisaiK,Val720_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Hiroshima
								TableStr = "Val720_HisaiH,Val720"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
								stKey = "Val720_Ind_HisaiH,Val720_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val720")

						'訂正集成表
						HikitugiUserDataBefore(srcCon, dstCon, "Val720s")
						TableStr = "Val720s"
						stWhere = ""
						stKey = "ValCode"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val720s")

						'Val720sは、ユーザー手入力のVal720s_Deleteを全て削除したものをコピーする。
						stKey = "Val720s_Delete,Val720s"
						stWhere = ""
						TableStr = "ValCode"
						DeleteTable(srcCon, dstCon, stKey, stWhere, TableStr)


						'６０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 60%"

						'提出書類（県に提出する書類などをエクセル貼付けして使用）
						HikitugiUserDataBefore(srcCon, dstCon, "Val740")
						' Val740 and the Val750, Val760 and Val770 blocks below use the
						' single-table region scheme of Val700, each wrapped in its own
						' Before/After pair.
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val740"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val740_Hisai,Val740"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val740_HisaiK,Val740"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val740_HisaiH,Val740"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val740")

						'設計書
						HikitugiUserDataBefore(srcCon, dstCon, "Val750")
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val750"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val750_Hisai,Val750"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val750_HisaiK,Val750"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val750_HisaiH,Val750"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val750")

						'７０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 70%"

						'内訳書（燃料：山形市）
						HikitugiUserDataBefore(srcCon, dstCon, "Val760")
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val760"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val760_Hisai,Val760"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val760_HisaiK,Val760"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val760_HisaiH,Val760"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val760")

						'内訳書（据付）
						HikitugiUserDataBefore(srcCon, dstCon, "Val770")
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val770"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val770_Hisai,Val770"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val770_HisaiK,Val770"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val770_HisaiH,Val770"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select
						HikitugiUserDataAfter(srcCon, dstCon, "Val770")

						'８０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 80%"

						'見図り
						HikitugiUserDataBefore(srcCon, dstCon, "Val800")
						TableStr = "Val800"
						stWhere = ""			' 空は全て対象
						stKey = ""
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val800")

						'日当
						HikitugiUserDataBefore(srcCon, dstCon, "Val810")
						stKey = "Val810"
						stWhere = ""
						TableStr = ""
						CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						HikitugiUserDataAfter(srcCon, dstCon, "Val810")

						' This Val810_Ind region copy comes after the After call for Val810 and
						' has no bracket of its own.
						Select Case eHisai
							Case ENumHisai.Normal										'標準
								TableStr = "Val810_Ind"
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val810_Ind_Hisai,Val810_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val810_Ind_HisaiK,Val810_Ind"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val810_Ind_HisaiH,Val810_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select

						'日当集成表には対応してないが、定義を作成するためエラー回避のためコピーしておく
						HikitugiUserDataBefore(srcCon, dstCon, "Val810s")
						' Val810s is copied, per the existing comment, only so its definition
						' exists in the target; its DeleteTable step then follows the Val150s and
						' Val710s pattern.
						TableStr = "Val810s"
						stWhere = ""
						stKey = "ValCode"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val810s")

						'すべて消えてしまったため、対応済の追加処理があれば削除を追加していく
						'Val810sのすべてを対象として自動削除がかからないようにする
						'Val810sは、ユーザー手入力のVal810s_Deleteを全て削除したものをコピーする。
						stKey = "Val810s_Delete,Val810s"
						stWhere = ""
						TableStr = "ValCode"
						DeleteTable(srcCon, dstCon, stKey, stWhere, TableStr)

						'９０％
						DialogWait.Message2 = saveMsg2 & stMsg & " 90%"

						'特殊費
						HikitugiUserDataBefore(srcCon, dstCon, "Val850")
						TableStr = "Val850"
						stWhere = ""
						stKey = ""
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						HikitugiUserDataAfter(srcCon, dstCon, "Val850")

						'特殊費の集成表
						HikitugiUserDataBefore(srcCon, dstCon, "Val870")
						stKey = "Val870"
						stWhere = ""
						TableStr = ""
						CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						HikitugiUserDataAfter(srcCon, dstCon, "Val870")


						'２０２０.06.21
						Select Case eHisai
							' Val890_Ind follows the same region scheme as the other _Ind tables
							' and, like Val810_Ind, has no Before/After bracket.
							Case ENumHisai.Normal										'標準
								TableStr = "Val890_Ind"									'再生密粒度アスコン
								stWhere = ""			' 空は全て対象
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Sanken										'山形県
								stKey = "Val890_Ind_Hisai,Val890_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							Case ENumHisai.Kumamoto										'熊本県
								TableStr = "Val890_Ind_HisaiK,Val890_Ind"
								stWhere = ""
								stKey = ""
								CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
							Case ENumHisai.Hiroshima
								stKey = "Val890_Ind_HisaiH,Val890_Ind"
								TableStr = ""
								stWhere = ""
								CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
						End Select


						'データベースのバージョンを更新
						LetDBVersionString(dstCon, "2022,1,1")

					End If
					' Close and dispose run for every LpVal.mdb that exists, whether or not it
					' needed the update; the same dstCon is repointed at the next folder on the
					' following pass.
					dstCon.ConnectionClose()
					dstCon.ConnectionDispose()
				End If
			End If

		Next i

		' The master is closed once, after all folders; the early Exit Sub above happens before it
		' is opened, so nothing is left open on that path.
		srcCon.ConnectionClose()
		srcCon.ConnectionDispose()

		' Err is cleared so an error skipped under Resume Next is not left visible to the caller.
		If Err.Number <> 0 Then Err.Clear()

	End Sub

	''' <summary>
	'''  2022.1.1対応（LpPackage)
	''' </summary>
	Friend Sub Update2022PackageR0411()

		On Error Resume Next

		Dim srcCon As New ClassHandleDatabase
		Dim dstCon As New ClassHandleDatabase

		' LpPackage is a single database directly under File\, so unlike LpVal there is no folder
		' loop and no per-region branching.
		Dim srcPath As String = gsAppPath & "LpPackage" & "2022R0411" & ".mdb"

		If System.IO.File.Exists(srcPath) = False Then Exit Sub
		srcCon.ConnectionPath = srcPath
		srcCon.ConnectionOpen()

		Dim dstPath As String

		dstPath = gsTargetPath & "File\" & "LpPackage" & ".mdb"

		'既存DBを更新する場合
		If System.IO.File.Exists(dstPath) = True Then
			dstCon.ConnectionPath = dstPath
			dstCon.ConnectionOpen()

			' Same gate, backup and reopen sequence as the LpVal update, checked and stamped
			' against 2022,1,1.
			If CheckDBVersion(dstCon, 2022, 1, 1) = False Then
				dstCon.ConnectionClose()

				'データベースのバックアップを作成する2017.09
				MakeBackupFile(dstPath)

				'　valデータベース再度接続する
				dstCon.ConnectionPath = dstPath
				dstCon.ConnectionOpen()

				Dim TableStr As String
				Dim stWhere As String
				Dim stKey As String

				'工事情報
				TableStr = "ConvertBookPackageCri"
				stWhere = ""			' 空は全て対象
				stKey = ""
				' All three conversion tables are passed with an empty stWhere and an empty stKey.
				CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)

				'デフォルト情報
				TableStr = "ConvertBookPackageVal"
				stWhere = ""			' 空は全て対象
				stKey = ""
				CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)

				'デフォルト情報
				TableStr = "ConvertBookSpecialVal"
				stWhere = ""			' 空は全て対象
				stKey = ""
				CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)


				'データベースのバージョンを更新
				LetDBVersionString(dstCon, "2022,1,1")

			End If
			dstCon.ConnectionClose()
			dstCon.ConnectionDispose()

		End If

		srcCon.ConnectionClose()
		srcCon.ConnectionDispose()

		If Err.Number <> 0 Then Err.Clear()

	End Sub

	''' <summary>
	'''  2022.1.0対応（LpSet)
	''' </summary>
	Friend Sub Update2022SetR0411()

		On Error Resume Next

		Dim srcCon As New ClassHandleDatabase
		Dim dstCon As New ClassHandleDatabase

		Dim srcPath As String = gsAppPath & "LpSet" & "2022R0411" & ".mdb"
		If System.IO.File.Exists(srcPath) = False Then Exit Sub
		srcCon.ConnectionPath = srcPath
		srcCon.ConnectionOpen()

		Dim dstPath As String
		dstPath = gsTargetPath & "File\" & "LpSet" & ".mdb"

		If System.IO.File.Exists(dstPath) = True Then
			dstCon.ConnectionPath = dstPath
			dstCon.ConnectionOpen()

			If CheckDBVersion(dstCon, 2022, 1, 1) = False Then
				dstCon.ConnectionClose()

				'データベースのバックアップを作成する2017.09
				MakeBackupFile(dstPath)

				'　valデータベース再度接続する
				dstCon.ConnectionPath = dstPath
				dstCon.ConnectionOpen()

				' Settings are merged row by row rather than with CopyTable, so rows already in
				' the user's Setting table keep their values and only Type/Name pairs absent from
				' it are added.
				Dim sql As String = "SELECT * FROM Setting"

				Using dataTable As DataTable = srcCon.DataTable(sql)

					For i As Integer = 0 To dataTable.Rows.Count - 1

						Dim strType As String = ThatsNull(dataTable.Rows(i)("Type"))
						Dim strName As String = ThatsNull(dataTable.Rows(i)("Name"))
						' Single quotes are doubled so the name stays one SQL literal, e.g. A'B
						' becomes 'A''B'.
						Dim sqlName As String = Replace(strName, "'", "''")

						' Type is spliced in without quotes, so it is treated as a number in the
						' WHERE clause; an empty string back from ExecuteScalarString is read as
						' no matching row.
						Dim name As String = dstCon.ExecuteScalarString("SELECT Name FROM Setting" & " WHERE Type=" & strType & " AND  Name='" & sqlName & "'")

						If name = "" Then
							' The new row takes the master's NumValue, also spliced in unquoted,
							' so existing user rows are never touched by this INSERT.
							dstCon.Execute("INSERT INTO Setting (Type,Name,NumValue)" & " VALUES (" & strType & "," & "'" & sqlName & "'" & "," & ThatsNull(dataTable.Rows(i)("NumValue")) & ")")
						End If
					Next
				End Using
				'データベースのバージョンを更新
				LetDBVersionString(dstCon, "2022,1,1")

			End If
			dstCon.ConnectionClose()
			dstCon.ConnectionDispose()
		End If

		srcCon.ConnectionClose()
		srcCon.ConnectionDispose()

		If Err.Number <> 0 Then Err.Clear()

	End Sub

	''' <summary>
	'''  2022.1.0対応（CsvConv)-2021.11.2
	''' </summary>
	Friend Sub Update2022CsvConvR0411()

		On Error Resume Next

		' Both files are XML settings files; the target sits directly in gsTargetPath, not under
		' File\.
		Dim srcPath As String = gsAppPath & "CSVConv" & "2022R0411" & ".xml"
		Dim dstPath As String = gsTargetPath & "CsvConv" & ".xml"

		Dim stSecName As String
		Dim vResultStr As String
		Dim ins As Integer

		'コピーするファイルがないときは終了
		If System.IO.File.Exists(srcPath) = False Then Exit Sub
		' Both files must exist; a missing target is not created here, and no version check is
		' made, so keys are re-examined on every run.
		If System.IO.File.Exists(dstPath) = False Then Exit Sub

		'ユーザーコード、合併取込をしている設定であれば設定
		stSecName = "oSyosiki"

		' These six keys of the oSyosiki section are the only ones examined.
		Dim stKeys As New List(Of String)(New String() {"Fukugou", "OutlineUserCode", "OutlineUserCodeType", "MeisaiUserCode", "ValUserCode", "ValReference"})

		'サブノートのところもするように変更
		For ins = 0 To stKeys.Count - 1
			'設定がないとき
			vResultStr = GetXmlSettingStr(dstPath, stSecName, stKeys(ins))
			' Only keys the user has no value for are taken from the master; e.g. a Fukugou value
			' already in the target is kept, and a key empty in both files stays unwritten.
			If vResultStr = "" Then
				'コピー元より取得
				vResultStr = GetXmlSettingStr(srcPath, stSecName, stKeys(ins))
				If vResultStr <> "" Then
					PutXmlSetting(dstPath, stSecName, stKeys(ins), vResultStr)
				End If
			End If
		Next
		If Err.Number <> 0 Then Err.Clear()

	End Sub

	'経費のPKを変更して更新
	''' <summary>
	'''  2022.1.0対応（LpCri)-2022.2.2
	''' </summary>
	Friend Sub Update2022CriR0502()

		On Error Resume Next

		Dim srcCon As New ClassHandleDatabase
		Dim dstCon As New ClassHandleDatabase

		Dim srcPath As String = gsAppPath & "LpCri" & "2022R0502" & ".mdb"

		If System.IO.File.Exists(srcPath) = False Then Exit Sub
		srcCon.ConnectionPath = srcPath
		srcCon.ConnectionOpen()

		' As in the LpVal update, the original message is kept so each folder's text is built from
		' it.
		Dim saveMsg2 = DialogWait.Message2

		'工種フォルダ（東京都土木）で全ての物を処理するよう変更

		Dim fldrs() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
		Dim i As Integer
		'公共以降init_file内を繰り返し
		For i = 0 To fldrs.Length - 1

			If fldrs(i).EndsWith("2021年度") = False Then
				Dim dstPath As String = AddYenMark(fldrs(i)) & "LpCri" & ".mdb"
				If System.IO.File.Exists(dstPath) = True Then
					dstCon.ConnectionPath = dstPath
					dstCon.ConnectionOpen()

					' This gate checks 2022,1,2 and the stamp below writes the same value, a
					' different number from the 2022,1,1 used by the other routines, so this
					' update is tracked by its own stamp.
					If CheckDBVersion(dstCon, 2022, 1, 2) = False Then
						dstCon.ConnectionClose()

						'データベースのバックアップを作成する2017.09
						MakeBackupFile(dstPath)

						'　valデータベース再度接続する
						dstCon.ConnectionPath = dstPath
						dstCon.ConnectionOpen()

						Dim stMsg As String = " / " & System.IO.Path.GetFileName(fldrs(i)) & "フォルダ"

						Dim TableStr As String
						Dim stWhere As String
						Dim stKey As String

						' Only the folder name is added here; no percentages are shown for this
						' shorter update.
						DialogWait.Message2 = saveMsg2 & stMsg

						'経費 2022.2.2
						TableStr = "Cri"
						stWhere = ""			' 空は全て対象
						stKey = "Code"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)
						' CopyCriPrice runs right after the Cri row copy on the same open
						' connections, so it works on the rows just written.
						CopyCriPrice(srcCon, dstCon, "Cri")

						' Cri_KB is updated only when CheckIsKensetsubukka reports True for the
						' target; the call passes Cri_KB as table and Code as key, matching the
						' Cri call above.
						If CheckIsKensetsubukka(dstCon) = True Then
							stKey = "Cri_KB"
							stWhere = ""
							TableStr = "Code"
							CopyTable(srcCon, dstCon, stKey, stWhere, TableStr)
							CopyCriPrice(srcCon, dstCon, "Cri_KB")
						End If

						'データベースのバージョンを更新
						LetDBVersionString(dstCon, "2022,1,2")

					End If
					dstCon.ConnectionClose()
					dstCon.ConnectionDispose()

				End If
			End If
		Next i

		srcCon.ConnectionClose()
		srcCon.ConnectionDispose()

		If Err.Number <> 0 Then Err.Clear()

	End Sub

	''' <summary>
	'''  2022.1.0対応（LpExp)-2022.2.2
	''' </summary>
	Friend Sub Update2022ExpR0502()

		On Error Resume Next

		Dim srcCon As New ClassHandleDatabase
		Dim dstCon As New ClassHandleDatabase

		Dim srcPath As String = gsAppPath & "LpExp" & "2022R0502" & ".mdb"
		If System.IO.File.Exists(srcPath) = False Then Exit Sub
		srcCon.ConnectionPath = srcPath
		srcCon.ConnectionOpen()

		Dim dstPath As String
		Dim i As Integer

		' Same per-folder walk and 2021年度 skip as the LpVal and LpCri updates, with the version
		' gate at 2022,1,1.
		Dim fldrs() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

		'公共以降でinit_file内を繰り返し
		For i = 0 To fldrs.Length - 1
			If fldrs(i).EndsWith("2021年度") = False Then
				dstPath = AddYenMark(fldrs(i)) & "LpExp" & ".mdb"
				If System.IO.File.Exists(dstPath) = True Then
					dstCon.ConnectionPath = dstPath
					dstCon.ConnectionOpen()

					If CheckDBVersion(dstCon, 2022, 1, 1) = False Then
						dstCon.ConnectionClose()

						'データベースのバックアップを作成する2017.09
						MakeBackupFile(dstPath)

						'　valデータベース再度接続する
						dstCon.ConnectionPath = dstPath
						dstCon.ConnectionOpen()

						Dim TableStr As String
						Dim stWhere As String
						Dim stKey As String

						'本
						TableStr = "MinPrice"
						stWhere = ""			' 空は全て対象
						' MinPrice is keyed on two columns passed together as the comma list
						' Big,Mdl.
						stKey = "Big,Mdl"
						CopyTable(srcCon, dstCon, TableStr, stWhere, stKey)

						'データベースのバージョンを更新
						LetDBVersionString(dstCon, "2022,1,1")

					End If
					dstCon.ConnectionClose()
					dstCon.ConnectionDispose()
				End If
			End If
		Next i

		srcCon.ConnectionClose()
		srcCon.ConnectionDispose()

		If Err.Number <> 0 Then Err.Clear()

	End Sub

End Module
