' Applies a set of updates to the installed data files. Three routines refresh the LpCri.mdb and
' LpVal.mdb in each folder, and the shared LpPackage.mdb, from matching source databases under
' gsAppPath. A fourth routine replaces the LpCri.mdb in one fixed folder outright. Each refresh
' opens the source as cls and each target as sv, skips targets whose CheckDBVersion already
' passes, backs up the rest with MakeBackupFile, runs the copy and delete helpers, and then calls
' LetDBVersionString so a later run skips that target. All four routines run under On Error Resume
' Next, so a failing statement does not stop the statements after it.
Partial Module ModuleFunction

    '（解説）
    '　2021年10月公表の【変更箇所】について

    '　2021年秋版での元となる販夜関連ファイルは別途用意しておき、アップデート開始時に当関数内のパスに存在することを確認します。

    '　1)LpHandleDB.beppin(LpCriファイル)
    '　　・ 複合単価は現時点で未配布のため、基本単価のみ

    'Cri
    '　単価コピー(追加項目のみ) →企画価格のCriファイルのValueIndexにて管理する
    '　Cri_Delete
    'Cri_KB
    '　単価コピー(追加項目のみ)
    'Cri_Relation
    '　変更はありませんが販夜の追加部材が含まれているので上書き

    Friend Sub Update2021CriR0311()

        ' Every failing statement below is skipped and execution carries on, so a failed open or
        ' copy does not end the folder loop.
        On Error Resume Next

        ' cls stays open on the single source database for the whole run, and sv is reopened on
        ' each target folder's file in turn.
        Dim cls As New ClassHandleDatabase      '既
        Dim sv As New ClassHandleDatabase       '新

        ' If the source database is missing, the routine leaves before anything is opened or
        ' backed up, so no target is touched.
        Dim strAppPath As String = gsAppPath & "LpCri2021R0311.mdb"     '販夜
        If System.IO.File.Exists(strAppPath) = False Then Exit Sub
        cls.ConnectionPath = strAppPath
        cls.ConnectionOpen()

        ' The original wait text is saved once, so each folder's message is rebuilt from it rather
        ' than appended to the previous folder's text.
        Dim sOrg As String = DialogWait.Message2
        ' Only the direct subfolders of File\ are visited, and each one may hold its own
        ' LpCri.mdb.
        Dim sFolder() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For ii As Integer = 0 To sFolder.Length - 1

            '対象ファイル存在チェック
            If sFolder(ii).EndsWith("2020年度") Then
            Else
                ' AddYenMark is applied to the folder path before the file name is appended.
                Dim strMdbPath = AddYenMark(sFolder(ii)) & "LpCri.mdb"
                If System.IO.File.Exists(strMdbPath) = True Then
                    ' The same sv object is reused for every folder, with only ConnectionPath
                    ' changing.
                    sv.ConnectionPath = strMdbPath
                    sv.ConnectionOpen()

                    '2021年度版チェック
                    If CheckDBVersion(sv, 2021, 1, 1) = True Then           'No
                    Else                                                    'Yes
                        ' The connection is closed before MakeBackupFile runs, so the file is not
                        ' held open while its backup is made.
                        sv.ConnectionClose()

                        ' *** バックアップ ***
                        MakeBackupFile(strMdbPath)

                        '再Open
                        sv.ConnectionPath = strMdbPath
                        ' The target is reopened only after the backup, so the update steps below
                        ' work on the original file, not on the copy.
                        sv.ConnectionOpen()

                        ' *** アプデ作業 ***
                        Dim sMsg As String = " / " & System.IO.Path.GetFileName(sFolder(ii)) & "フォルダ"
                        ' For example, with saved text "X" and a folder named "A", the dialog
                        ' shows "X / Aフォルダ".
                        DialogWait.Message2 = sOrg & sMsg

                        ' The order is: copy Cri, then CopyCriPrice on Cri, then DeleteTable
                        ' driven by Cri_Delete against Cri, each keyed on Code.
                        CopyTable(cls, sv, "Cri", "", "Code")
                        CopyCriPrice(cls, sv, "Cri")
                        ' In the two-name form, Cri_Delete comes first and the table it acts on
                        ' second.
                        DeleteTable(cls, sv, "Cri_Delete,Cri", "", "Code")
                        ' CheckIsKensetsubukka is asked about the target connection, so each
                        ' folder decides separately whether its Cri_KB and Cri_Relation steps run.
                        If CheckIsKensetsubukka(sv) = True Then
                            CopyTable(cls, sv, "Cri_KB", "", "Code")
                            CopyCriPrice(cls, sv, "Cri_KB")
                            ' Cri_Relation is keyed on the pair CodeS,CodeK, unlike the single
                            ' Code key used above.
                            CopyTable(cls, sv, "Cri_Relation", "", "CodeS,CodeK") '追加部材のみコピー
                        End If

                        '2021年度版へ
                        LetDBVersionString(sv, "2021,1,1")      '2021年度
                    End If

                    ' Both update and skip paths reach here, so every target that was opened is
                    ' closed and disposed before the next folder.
                    sv.ConnectionClose()
                    sv.ConnectionDispose()
                End If
            End If

        Next
        ' The source connection is released only after all folders are done.
        cls.ConnectionClose()
        cls.ConnectionDispose()

        ' Clears any error still held by Err from a skipped statement before the routine returns.
        If Err.Number <> 0 Then Err.Clear()     'おまじない

    End Sub

    'Val
    'Book
    '　変更なし
    'Special_Package
    '　単価コピー
    'Special_Package_Delete
    'SpeExe
    '　単価コピー
    'SpeExe_Delete
    'Val_IndExplain
    '　単価コピー
    'Val120
    '　引継(追加項目のみ)
    'Val400_Ind
    '　単価コピー
    'Val450
    '　引継(追加項目のみ)
    'Val620
    '　引継(追加項目のみ)
    'Val620s
    '　変更なし
    'Val700s
    '　引継(追加項目のみ)
    'Val710
    '　引継(追加項目のみ)
    'Val710_Ind
    '　単価コピー
    'Val710s
    '　引継(追加項目のみ)
    'Val720
    '　引継(追加項目のみ)
    'Val720_Ind
    '　単価コピー
    'Val720_Ind
    '　引継(追加項目のみ)
    'Val750
    '　単価コピー
    'Val750_Ind
    '　単価コピー
    'Val760
    '　単価コピー
    'Val760_Ind
    '　単価コピー
    'Val760s
    '　引継(追加項目のみ)
    'Val770
    '　変更なし
    'Val800
    '　単価コピー(追加項目のみ)
    'Val810
    '　単価コピー
    'Val810_Ind
    '　変更なし
    'Val810_Ind_Hisai
    '　変更なし
    'Val810s
    '　引継(追加項目のみ)
    'Val850
    '　引継(追加項目のみ)
    'Val870
    '　引継(追加項目のみ)
    'Val890_Ind
    '　単価コピー

    Friend Sub Update2021ValR0311()

        ' As in the Cri routine, errors are skipped so later tables and folders are still
        ' processed.
        On Error Resume Next

        Dim cls As New ClassHandleDatabase      '既
        Dim sv As New ClassHandleDatabase       '新

        ' If LpVal2021R0311.mdb is missing from gsAppPath, the routine exits before opening
        ' anything.
        Dim strAppPath As String = gsAppPath & "LpVal2021R0311.mdb"     '販夜
        If System.IO.File.Exists(strAppPath) = False Then Exit Sub
        cls.ConnectionPath = strAppPath
        cls.ConnectionOpen()

        Dim sOrg As String = DialogWait.Message2
        Dim sFolder() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For ii As Integer = 0 To sFolder.Length - 1

            '対象ファイル存在チェック
            If sFolder(ii).EndsWith("2020年度") Then
            Else
                ' Targets are the LpVal.mdb files in each subfolder, except the folder whose name
                ' ends with the excluded suffix.
                Dim strMdbPath = AddYenMark(sFolder(ii)) & "LpVal.mdb"
                If System.IO.File.Exists(strMdbPath) = True Then
                    sv.ConnectionPath = strMdbPath
                    sv.ConnectionOpen()

                    '2021年度版チェック
                    If CheckDBVersion(sv, 2021, 1, 1) = True Then           'No
                    Else                                                    'Yes
                        sv.ConnectionClose()

                        ' *** バックアップ ***
                        MakeBackupFile(strMdbPath)

                        '再Open
                        sv.ConnectionPath = strMdbPath
                        sv.ConnectionOpen()

                        ' *** アプデ作業 ***
                        Dim sMsg As String = " / " & System.IO.Path.GetFileName(sFolder(ii)) & "フォルダ"
                        ' The percentage is appended to the same folder text at each stage, moving
                        ' from 10% through 90%.
                        DialogWait.Message2 = sOrg & sMsg & " 10%"
                        ' The variant is read from the LpCri.mdb in the same folder, once per
                        ' folder, and reused by every Select Case below.
                        Dim eHisai As ENumHisai = GetHisaiType(AddYenMark(sFolder(ii)) & "LpCri.mdb")

                        ' CheckIsDoboku takes no argument, so the Book choice is the same for
                        ' every folder in one run.
                        If CheckIsDoboku() = False Then
                            CopyTable(cls, sv, "Book")
                        Else
                            CopyTable(cls, sv, "Book_D,Book")
                        End If
                        ' Each copy is immediately followed by the DeleteTable call for its own
                        ' _Delete table, keyed on the same column.
                        CopyTable(cls, sv, "Special_Package", "", "SpecialCode")
                        DeleteTable(cls, sv, "Special_Package_Delete,Special_Package", "", "SpecialCode")
                        DialogWait.Message2 = sOrg & sMsg & " 20%"
                        CopyTable(cls, sv, "SpeExe", "", "Special")
                        DeleteTable(cls, sv, "SpeExe_Delete,SpeExe", "", "Special")
                        ' There is no Case Else, so any other eHisai value copies nothing here and
                        ' the existing rows stay as they are. The same holds for every Select Case
                        ' on eHisai below.
                        Select Case eHisai
                            ' In every variant branch, the second name is the table copied in the
                            ' Normal case, and the first name is the variant table for Sanken,
                            ' Kumamoto or Hiroshima.
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val_IndExplain")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val_IndExplain_Hisai,Val_IndExplain")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val_IndExplain_HisaiK,Val_IndExplain")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val_IndExplain_HisaiH,Val_IndExplain")
                        End Select
                        DialogWait.Message2 = sOrg & sMsg & " 30%"
                        ' Each table is wrapped as Before, then CopyTable, then After, so the
                        ' Before step always sees the table ahead of its copy and the After step
                        ' sees it after.
                        HikitugiUserDataBefore(cls, sv, "Val120")
                        CopyTable(cls, sv, "Val120", "", "Code")
                        HikitugiUserDataAfter(cls, sv, "Val120")
                        DialogWait.Message2 = sOrg & sMsg & " 40%"
                        ' Val400_Ind is copied with no Before/After wrapping.
                        CopyTable(cls, sv, "Val400_Ind")
                        HikitugiUserDataBefore(cls, sv, "Val450")
                        CopyTable(cls, sv, "Val450")
                        HikitugiUserDataAfter(cls, sv, "Val450")
                        HikitugiUserDataBefore(cls, sv, "Val620")
                        ' When two tables are handled together, both Before calls come before both
                        ' copies and both After calls come after them. Each table still has its
                        ' Before ahead of its own copy.
                        HikitugiUserDataBefore(cls, sv, "Val620s")
                        CopyTable(cls, sv, "Val620")
                        CopyTable(cls, sv, "Val620s")
                        HikitugiUserDataAfter(cls, sv, "Val620")
                        HikitugiUserDataAfter(cls, sv, "Val620s")
                        DialogWait.Message2 = sOrg & sMsg & " 50%"
                        HikitugiUserDataBefore(cls, sv, "Val700s")
                        CopyTable(cls, sv, "Val700s")
                        HikitugiUserDataAfter(cls, sv, "Val700s")
                        ' Val710 and Val710s get their Before calls first. Then the
                        ' variant-specific Val710 and Val710_Ind copies run, then Val710s, and
                        ' finally both After calls.
                        HikitugiUserDataBefore(cls, sv, "Val710")
                        HikitugiUserDataBefore(cls, sv, "Val710s")
                        ' Val710_Ind is copied inside the variant branch and has no Before/After
                        ' call of its own.
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val710")
                                CopyTable(cls, sv, "Val710_Ind")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val710_Hisai,Val710")
                                CopyTable(cls, sv, "Val710_Ind_Hisai,Val710_Ind")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val710_HisaiK,Val710")
                                CopyTable(cls, sv, "Val710_Ind_HisaiK,Val710_Ind")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val710_HisaiH,Val710")
                                CopyTable(cls, sv, "Val710_Ind_HisaiH,Val710_Ind")
                        End Select
                        ' Val710s has no variant forms, so it is copied the same way whatever the
                        ' variant.
                        CopyTable(cls, sv, "Val710s")
                        HikitugiUserDataAfter(cls, sv, "Val710")
                        HikitugiUserDataAfter(cls, sv, "Val710s")
                        HikitugiUserDataBefore(cls, sv, "Val720")
                        HikitugiUserDataBefore(cls, sv, "Val720s")
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val720")
                                CopyTable(cls, sv, "Val720_Ind")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val720_Hisai,Val720")
                                CopyTable(cls, sv, "Val720_Ind_Hisai,Val720_Ind")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val720_HisaiK,Val720")
                                CopyTable(cls, sv, "Val720_Ind_HisaiK,Val720_Ind")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val720_HisaiH,Val720")
                                CopyTable(cls, sv, "Val720_Ind_HisaiH,Val720_Ind")
                        End Select
                        CopyTable(cls, sv, "Val720s")
                        HikitugiUserDataAfter(cls, sv, "Val720")
                        HikitugiUserDataAfter(cls, sv, "Val720s")
                        DialogWait.Message2 = sOrg & sMsg & " 60%"
                        HikitugiUserDataBefore(cls, sv, "Val750")
                        HikitugiUserDataBefore(cls, sv, "Val750s")
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val750")
                                CopyTable(cls, sv, "Val750_Ind")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val750_Hisai,Val750")
                                CopyTable(cls, sv, "Val750_Ind_Hisai,Val750_Ind")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val750_HisaiK,Val750")
                                CopyTable(cls, sv, "Val750_Ind_HisaiK,Val750_Ind")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val750_HisaiH,Val750")
                                CopyTable(cls, sv, "Val750_Ind_HisaiH,Val750_Ind")
                        End Select
                        CopyTable(cls, sv, "Val750s")
                        HikitugiUserDataAfter(cls, sv, "Val750")
                        HikitugiUserDataAfter(cls, sv, "Val750s")
                        DialogWait.Message2 = sOrg & sMsg & " 70%"
                        HikitugiUserDataBefore(cls, sv, "Val760")
                        HikitugiUserDataBefore(cls, sv, "Val760s")
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val760")
                                CopyTable(cls, sv, "Val760_Ind")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val760_Hisai,Val760")
                                CopyTable(cls, sv, "Val760_Ind_Hisai,Val760_Ind")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val760_HisaiK,Val760")
                                CopyTable(cls, sv, "Val760_Ind_HisaiK,Val760_Ind")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val760_HisaiH,Val760")
                                CopyTable(cls, sv, "Val760_Ind_HisaiH,Val760_Ind")
                        End Select
                        CopyTable(cls, sv, "Val760s")
                        HikitugiUserDataAfter(cls, sv, "Val760")
                        HikitugiUserDataAfter(cls, sv, "Val760s")
                        ' Val770 has no _Ind or s table, so only its main table switches on the
                        ' variant.
                        HikitugiUserDataBefore(cls, sv, "Val770")
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val770")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val770_Hisai,Val770")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val770_HisaiK,Val770")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val770_HisaiH,Val770")
                        End Select
                        HikitugiUserDataAfter(cls, sv, "Val770")
                        DialogWait.Message2 = sOrg & sMsg & " 80%"
                        ' Val800 follows the simple Before, copy, After pattern with no variant
                        ' choice.
                        HikitugiUserDataBefore(cls, sv, "Val800")
                        CopyTable(cls, sv, "Val800")
                        HikitugiUserDataAfter(cls, sv, "Val800")
                        HikitugiUserDataBefore(cls, sv, "Val810")
                        HikitugiUserDataBefore(cls, sv, "Val810s")
                        CopyTable(cls, sv, "Val810")
                        ' Val810 itself is copied the same way for every variant, and only
                        ' Val810_Ind switches.
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val810_Ind")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val810_Ind_Hisai,Val810_Ind")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val810_Ind_HisaiK,Val810_Ind")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val810_Ind_HisaiH,Val810_Ind")
                        End Select
                        CopyTable(cls, sv, "Val810s")
                        HikitugiUserDataAfter(cls, sv, "Val810")
                        HikitugiUserDataAfter(cls, sv, "Val810s")
                        HikitugiUserDataBefore(cls, sv, "Val850")
                        CopyTable(cls, sv, "Val850")
                        HikitugiUserDataAfter(cls, sv, "Val850")
                        DialogWait.Message2 = sOrg & sMsg & " 90%"
                        HikitugiUserDataBefore(cls, sv, "Val870")
                        CopyTable(cls, sv, "Val870")
                        HikitugiUserDataAfter(cls, sv, "Val870")
                        ' Val890_Ind is copied last and has no Before/After call.
                        Select Case eHisai
                            Case ENumHisai.Normal
                                CopyTable(cls, sv, "Val890_Ind")
                            Case ENumHisai.Sanken
                                CopyTable(cls, sv, "Val890_Ind_Hisai,Val890_Ind")
                            Case ENumHisai.Kumamoto
                                CopyTable(cls, sv, "Val890_Ind_HisaiK,Val890_Ind")
                            Case ENumHisai.Hiroshima
                                CopyTable(cls, sv, "Val890_Ind_HisaiH,Val890_Ind")
                        End Select

                        '2021年度版へ
                        LetDBVersionString(sv, "2021,1,1")      '2021年度
                    End If

                    ' The connection is closed and disposed whether or not the folder was updated.
                    sv.ConnectionClose()
                    sv.ConnectionDispose()
                End If
            End If

        Next
        cls.ConnectionClose()
        cls.ConnectionDispose()

        ' Clears any error left behind by a skipped statement before the routine returns.
        If Err.Number <> 0 Then Err.Clear()     'おまじない

    End Sub

    'Special_Package
    'SpeExe
    '　単価保持

    Friend Sub Update2021PackageR0311()

        ' Errors are skipped here too, so a failed clone or copy still lets the version be
        ' written.
        On Error Resume Next

        Dim cls As New ClassHandleDatabase      '既
        Dim sv As New ClassHandleDatabase       '新

        ' If the source package database is missing, the routine exits before touching the target.
        Dim strAppPath As String = gsAppPath & "LpPackage2021R0311.mdb" '販夜
        If System.IO.File.Exists(strAppPath) = False Then Exit Sub
        cls.ConnectionPath = strAppPath
        cls.ConnectionOpen()

        ' Unlike the folder loops, this routine updates only the one LpPackage.mdb directly under
        ' File\.
        Dim strMdbPath As String = gsTargetPath & "File\LpPackage.mdb"
        If System.IO.File.Exists(strMdbPath) = True Then
            sv.ConnectionPath = strMdbPath
            sv.ConnectionOpen()

            '2021年度版チェック
            If CheckDBVersion(sv, 2021, 1, 1) = True Then           'No
            Else                                                    'Yes
                ' The connection is closed before the backup and the table clone, and stays closed
                ' while both work on the file by path.
                sv.ConnectionClose()

                ' *** バックアップ ***
                MakeBackupFile(strMdbPath)

                'テーブル作成
                If sv.IsExistTable("Cri_ConvertBook") = False Then
                    ' The table is cloned by file path from cls to sv through gclsHandleDao.
                    gclsHandleDao.CloneTable(cls.ConnectionPath, sv.ConnectionPath, "Cri_ConvertBook", "Cri_ConvertBook")
                End If

                '再Open
                sv.ConnectionPath = strMdbPath
                ' Reopening after the clone lets the connection see the newly added table.
                sv.ConnectionOpen()

                ' *** アプデ作業 ***
                If sv.IsExistTable("Cri_ConvertBook") = True Then
                    ' The existence check is repeated, so a clone that failed and was skipped does
                    ' not lead to a copy into a table that is not there.
                    CopyTable(cls, sv, "Cri_ConvertBook")
                End If

                '2021年度版へ
                LetDBVersionString(sv, "2021,1,1")      '2021年度
            End If

            ' The same cleanup runs on both the update and skip paths.
            sv.ConnectionClose()
            sv.ConnectionDispose()
        End If
        ' The source connection is released last.
        cls.ConnectionClose()
        cls.ConnectionDispose()

        ' Clears any leftover error state before returning.
        If Err.Number <> 0 Then Err.Clear()     'おまじない

    End Sub

    '最後にコピー(LpUpdatedR0310.ini)
    Friend Sub Update2021CopyCriValR0310(ByVal sValue As String)

        ' Errors are skipped, and each one that matters is checked through Err.Number right after
        ' the step it guards.
        On Error Resume Next

        ' If CheckNumberB rejects sValue, the user is told and nothing is renamed, copied or
        ' marked.
        If CheckNumberB(sValue) = False Then
            MsgBox("登録されている情報が違います。処理を中止します。", MsgBoxStyle.OkOnly, "確認メッセージ")
            Exit Sub
        End If

        ' The marker file in gsTargetPath records that this update has run, and its presence stops
        ' any repeat.
        If System.IO.File.Exists(gsTargetPath & "LpUpdatedR0310.ini") = True Then
            MsgBox("すでに2021年10月版は適用されています。", MsgBoxStyle.OkOnly, "確認メッセージ")
        Else
            ' The stamp is the eight-digit current date followed by "9999", giving 12 characters,
            ' and it is used in the backup names and passed to LpHikitugi.exe.
            Dim sBackupDate As String = FormatDate(Now, "yyyyMMdd") & "9999"   '日付
            Dim sAppPath As String = gsAppPath      'コピー元
            ' Only the one fixed year folder under File\ is updated, not every subfolder.
            Dim sSaveFolder As String = gsTargetPath & "File\2021年度\"

            Dim strMdbPath As String, strOldName As String

            '排他チェック(すべて)
            Dim bExitFlag As Boolean
            Dim ii As Integer, strMdbFile2 As String
            ' The check repeats until every listed file is free. OK checks again, and Cancel
            ' leaves with nothing changed.
            Do
                bExitFlag = False
                ' The list has one entry, so Choose(1, "LpCri") is the only file checked.
                For ii = 1 To 1
                    strMdbFile2 = ThatsNull(Choose(ii, "LpCri")) & ".mdb"
                    strMdbPath = sSaveFolder & strMdbFile2
                    ' On the first file in use, the flag is set and the For exits, so the Do loop
                    ' starts over after the user answers.
                    If CheckFileAccess(strMdbPath) = False Then
                        bExitFlag = True
                        If MsgBox("更新対象のファイルが使用中です。（" & strMdbFile2 & "）" & vbCrLf & "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" & vbCrLf & vbCrLf & "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。", MsgBoxStyle.OkCancel, gsAppTitle) = MsgBoxResult.Cancel Then Exit Sub
                        Exit For
                    End If
                Next
            Loop Until bExitFlag = False

            '更新(CriのみVal)
            Dim ii2 As Integer, strSrcTitle As String
            For ii2 = 1 To 1

                ' The same one-entry list as the access check, so only LpCri.mdb is replaced.
                strSrcTitle = ThatsNull(Choose(ii2, "LpCri"))
                Dim strMdbFile As String = strSrcTitle & ".mdb"

                ' Replacement happens only when both the new file in gsAppPath and the existing
                ' file in the target folder are present.
                If System.IO.File.Exists(sAppPath & strMdbFile) = True Then         '最新の物がある
                    If System.IO.File.Exists(sSaveFolder & strMdbFile) = True Then  '対象ファイル
                        ' The backup name is the file title, the stamp and ".old", for example
                        ' "LpCri" plus the 12-character stamp plus ".old".
                        strOldName = strSrcTitle & sBackupDate & ".old"
                        If System.IO.File.Exists(sSaveFolder & strOldName) = True Then  'すでにある
                            ' If the backup name is taken, that older backup is moved to the first
                            ' free "-1" to "-100" name, so the plain name is free again. For
                            ' example, if "-1" exists, it goes to "-2".
                            For ii = 1 To 100
                                Dim strOldName2 As String = strSrcTitle & sBackupDate & "-" & ii.ToString & ".old"
                                If System.IO.File.Exists(sSaveFolder & strOldName2) = False Then
                                    Rename(sSaveFolder & strOldName, sSaveFolder & strOldName2)
                                    Exit For
                                End If
                            Next
                        End If
                        If System.IO.File.Exists(sSaveFolder & strMdbFile) = True Then
                            ' The current file is renamed to the backup name. If all 100 suffixed
                            ' names were taken, this rename hits an existing name and the Err
                            ' check below stops the routine.
                            Rename(sSaveFolder & strMdbFile, sSaveFolder & strOldName)      'リネーム
                        End If
                        ' A file whose rename failed has no backup: it is kept, and without the
                        ' marker file a later run tries again.
                        If Err.Number Then Err.Clear() : Exit Sub
                        ' System.IO.File.Copy without overwrite fails when the target exists, so
                        ' the old file must be gone before the copy.
                        If System.IO.File.Exists(sSaveFolder & strMdbFile) = True Then
                            Kill(sSaveFolder & strMdbFile)      '削除
                        End If
                        ' The new file is copied in without overwrite, into the slot emptied by
                        ' the rename.
                        System.IO.File.Copy(sAppPath & strMdbFile, sSaveFolder & strMdbFile)
                        ' A failed copy puts the backup back, and without the marker file a later
                        ' run tries again.
                        If Err.Number Then
                            ' Any partial copy is deleted first, so the backup can be renamed back
                            ' to the original name.
                            Err.Clear()
                            If System.IO.File.Exists(sSaveFolder & strMdbFile) = True Then Kill(sSaveFolder & strMdbFile)
                            Rename(sSaveFolder & strOldName, sSaveFolder & strMdbFile)
                            Exit Sub
                        End If
                        ' ChangeMdb runs on the newly copied file only after the copy succeeded.
                        gclsHandleDao.ChangeMdb(sSaveFolder & strMdbFile)
                    End If
                End If
            Next

            'ヒキツギ実行
            ExecuteFile(gsTargetPath & "LpHikitugi.exe", sBackupDate & " NoMessage", True, ProcessWindowStyle.Hidden)
            ' The marker is copied after LpHikitugi.exe has been started with the stamp and
            ' "NoMessage", so the check at the top of this routine blocks any later run.
            System.IO.File.Copy(gsAppPath & "LpUpdatedR0310.ini", gsTargetPath & "LpUpdatedR0310.ini")
        End If

        ' Clears any leftover error state so Err is not left set when the routine returns.
        If Err.Number <> 0 Then Err.Clear()     'おまじない

    End Sub

End Module
