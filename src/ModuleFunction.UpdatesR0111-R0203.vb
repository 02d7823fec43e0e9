' Brings the data databases in each target folder up to a newer table set by copying tables from
' databases shipped in the application folder. The first routine walks every subfolder under the
' target File folder and opens its LpVal.mdb. It skips the file when CheckDBVersion accepts it;
' otherwise it backs the file up, refreshes many tables from the shipped source with
' HikitugiUserDataBefore and HikitugiUserDataAfter around most groups, and stamps a new version.
' The second routine copies one year folder to a new sibling folder, updates the LpCri.mdb inside
' it, then writes the new folder's name into the LpSet.mdb and LpSetMinPrice.mdb settings. Both
' run under On Error Resume Next, so a failing step is skipped rather than ending the routine, and
' both clear Err before returning.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb

Partial Module ModuleFunction

    '2019年3月版改定
    '2018/08/29
    Friend Sub Update2019ValR0111()
        ' Any statement that raises an error is skipped and the next one runs, so a failed open or
        ' copy for one folder stops neither the remaining copies nor the loop over the other
        ' folders.
        On Error Resume Next

        ' Variant chosen per folder from that folder's LpCri.mdb: 1, 2 or 3 when CheckIsHisai3Ken,
        ' CheckIsKumamoto or CheckIsHiroshima accepts it, else 0. It selects which source tables
        ' feed the Val7xx, Val800 and Val890 _Ind copies.
        Dim iIsHisai As Integer

        Dim Src_db As ClassHandleDatabase
        Dim LpVal_db As ClassHandleDatabase

        'db名リストアップ
        Dim sFileName As String

        Dim sSrcPath As String
        Dim sDstPath As String

        Dim sBackTitle As String

        Dim saFolderList As String()
        Dim iCnt As Integer

        ' Two handle objects serve the whole run: Src_db stays open on the shipped source for all
        ' folders, while LpVal_db is repointed and reopened for each folder's file after being
        ' disposed at the end of the previous iteration.
        Src_db = New ClassHandleDatabase
        LpVal_db = New ClassHandleDatabase

        sSrcPath = gsAppPath                                                  '空データベースPath
        sFileName = sSrcPath & "LpVal2019R0111.mdb"
        ' Without the shipped source there is nothing to copy from, so no folder is touched.
        If System.IO.File.Exists(sFileName) = False Then
            Exit Sub
        End If
        Src_db.ConnectionPath = sFileName                                   ''PathをセットしてOpen
        Src_db.ConnectionOpen()


        ''*********************
        sBackTitle = DialogWait.Message2

        ' Every direct subfolder of the target File folder is a candidate, but only those holding
        ' an LpVal.mdb are processed.
        saFolderList = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For iCnt = 0 To saFolderList.Length - 1
            sDstPath = AddYenMark(saFolderList(iCnt))
            sFileName = sDstPath & "LpVal.mdb"                                    'サイドNo-Db
            If System.IO.File.Exists(sFileName) = False Then
                ' Jumps past the close and dispose as well, since nothing was opened for this
                ' folder.
                GoTo Continue_Renamed
            End If
            LpVal_db.ConnectionPath = sFileName                                   ''PathをセットしてOpen
            LpVal_db.ConnectionOpen()

            'バージョンチェック ver2019.1.4 以降 -----
            If CheckDBVersion(LpVal_db, 2019, 1, 4) = True Then
                ' Accepted by CheckDBVersion: the file is closed and disposed without a backup or
                ' any table changes.
                GoTo Close_Renamed
            End If
            ' Closed before MakeBackupFile so the backup is made while this routine holds no
            ' connection to the file, then reopened on the same path for the updates.
            LpVal_db.ConnectionClose()
            'Open ------------------------------------
            Call MakeBackupFile(sFileName, False)
            LpVal_db.ConnectionPath = sFileName
            LpVal_db.ConnectionOpen()


            ' The Message2 text read once before the loop is reused as the base, so each stage
            ' shows it with a percent suffix; a base of "X" becomes "X 10%". The percentages
            ' restart for every folder.
            DialogWait.Message2 = sBackTitle & " 10%"

            ' Checks run in this order and the first match wins, so a file accepted by both
            ' CheckIsKumamoto and CheckIsHiroshima gets 2.
            If CheckIsHisai3Ken(AddYenMark(saFolderList(iCnt)) & "LpCri.mdb") Then
                iIsHisai = 1
            ElseIf CheckIsKumamoto(AddYenMark(saFolderList(iCnt)) & "LpCri.mdb") Then
                iIsHisai = 2
            ElseIf CheckIsHiroshima(AddYenMark(saFolderList(iCnt)) & "LpCri.mdb") Then
                iIsHisai = 3
            Else
                iIsHisai = 0
            End If

            ' When CheckIsDoboku returns True a comma-joined pair is passed, with Book as its
            ' second name, the same name the plain branch uses.
            If CheckIsDoboku() = False Then
                CopyTable(Src_db, LpVal_db, "Book")
            Else
                CopyTable(Src_db, LpVal_db, "Book_D,Book")
            End If
            CopyTable(Src_db, LpVal_db, "Special_Package")
            '
            DialogWait.Message2 = sBackTitle & " 20%"
            '
            CopyTable(Src_db, LpVal_db, "SpeExe", , "Special")
            ' Runs right after the SpeExe copy, passing a comma-joined name pair and the same
            ' trailing Special argument as that copy.
            DeleteTable(Src_db, LpVal_db, "SpeExe_Delete,SpeExe", , "Special")
            CopyTable(Src_db, LpVal_db, "Val_IndExplain", , "Code,SortOrder")
            '
            DialogWait.Message2 = sBackTitle & " 30%"
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val120")
            ' Most table groups follow one order: HikitugiUserDataBefore for each table of the
            ' group, then the copies, then HikitugiUserDataAfter in the same table order. Moving a
            ' copy outside its bracket would put it outside whatever those two calls do around it.
            CopyTable(Src_db, LpVal_db, "Val120", , "Code")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val120")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val130")
            CopyTable(Src_db, LpVal_db, "Val130")
            CopyTable(Src_db, LpVal_db, "Val130_Ind")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val130")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val150")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val150s")
            CopyTable(Src_db, LpVal_db, "Val150")
            CopyTable(Src_db, LpVal_db, "Val150s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val150")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val150s")
            '
            DialogWait.Message2 = sBackTitle & " 40%"
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val400")
            CopyTable(Src_db, LpVal_db, "Val400")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val400")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val430")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val430s")
            CopyTable(Src_db, LpVal_db, "Val430")
            CopyTable(Src_db, LpVal_db, "Val430s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val430")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val430s")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val450")
            CopyTable(Src_db, LpVal_db, "Val450")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val450")
            '
            DialogWait.Message2 = sBackTitle & " 50%"
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val600")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val600s")
            CopyTable(Src_db, LpVal_db, "Val600")
            CopyTable(Src_db, LpVal_db, "Val600_Ind")
            CopyTable(Src_db, LpVal_db, "Val600s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val600")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val600s")
            '
            DialogWait.Message2 = sBackTitle & " 60%"
            '
            'Val700
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val700")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val700s")
            ' Case 0 copies the plain names. Cases 1, 2 and 3 pass pairs whose first name carries
            ' _Hisai, _HisaiK or _HisaiH and whose second name is the plain one. The same pattern
            ' repeats in the later Val7xx, Val800 and Val890 groups.
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val700")
                    CopyTable(Src_db, LpVal_db, "Val700_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val700_Hisai,Val700")
                    CopyTable(Src_db, LpVal_db, "Val700_Ind_Hisai,Val700_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val700_HisaiK,Val700")
                    CopyTable(Src_db, LpVal_db, "Val700_Ind_HisaiK,Val700_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val700_HisaiH,Val700")
                    CopyTable(Src_db, LpVal_db, "Val700_Ind_HisaiH,Val700_Ind")
            End Select
            ' The s table is copied the same way for every variant, still inside the Before/After
            ' bracket.
            CopyTable(Src_db, LpVal_db, "Val700s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val700")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val700s")
            'Val710
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val710")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val710s")
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val710")
                    CopyTable(Src_db, LpVal_db, "Val710_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val710_Hisai,Val710")
                    CopyTable(Src_db, LpVal_db, "Val710_Ind_Hisai,Val710_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val710_HisaiK,Val710")
                    CopyTable(Src_db, LpVal_db, "Val710_Ind_HisaiK,Val710_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val710_HisaiH,Val710")
                    CopyTable(Src_db, LpVal_db, "Val710_Ind_HisaiH,Val710_Ind")
            End Select
            CopyTable(Src_db, LpVal_db, "Val710s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val710")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val710s")
            '
            DialogWait.Message2 = sBackTitle & " 70%"
            'Val720
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val720")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val720s")
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val720")
                    CopyTable(Src_db, LpVal_db, "Val720_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val720_Hisai,Val720")
                    CopyTable(Src_db, LpVal_db, "Val720_Ind_Hisai,Val720_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val720_HisaiK,Val720")
                    CopyTable(Src_db, LpVal_db, "Val720_Ind_HisaiK,Val720_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val720_HisaiH,Val720")
                    CopyTable(Src_db, LpVal_db, "Val720_Ind_HisaiH,Val720_Ind")
            End Select
            CopyTable(Src_db, LpVal_db, "Val720s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val720")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val720s")
            'Val740
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val740")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val740s")
            ' Here the main table is copied with a Code argument for every variant, and only the
            ' _Ind table depends on iIsHisai.
            CopyTable(Src_db, LpVal_db, "Val740", , "Code")
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val740_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val740_Ind_Hisai,Val740_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val740_Ind_HisaiK,Val740_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val740_Ind_HisaiH,Val740_Ind")
            End Select
            ' The s table takes ValCode as its trailing argument where the main table took Code.
            CopyTable(Src_db, LpVal_db, "Val740s", , "ValCode")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val740")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val740s")
            'Val750
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val750")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val750s")
            CopyTable(Src_db, LpVal_db, "Val750", , "Code")
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val750_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val750_Ind_Hisai,Val750_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val750_Ind_HisaiK,Val750_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val750_Ind_HisaiH,Val750_Ind")
            End Select
            CopyTable(Src_db, LpVal_db, "Val750s", , "ValCode")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val750")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val750s")
            'Val760
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val760")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val760s")
            CopyTable(Src_db, LpVal_db, "Val760", , "Code")
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val760_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val760_Ind_Hisai,Val760_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val760_Ind_HisaiK,Val760_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val760_Ind_HisaiH,Val760_Ind")
            End Select
            CopyTable(Src_db, LpVal_db, "Val760s", , "ValCode")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val760")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val760s")
            'Val770
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val770")
            ' Val770 and Val790 have no s or _Ind companion, so only the main table varies by
            ' variant.
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val770")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val770_Hisai,Val770")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val770_HisaiK,Val770")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val770_HisaiH,Val770")
            End Select
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val770")
            'Val790
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val790")
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val790")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val790_Hisai,Val790")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val790_HisaiK,Val790")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val790_HisaiH,Val790")
            End Select
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val790")
            '
            DialogWait.Message2 = sBackTitle & " 80%"
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val800")
            CopyTable(Src_db, LpVal_db, "Val800")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val800")
            ' For Val800 the After call has already run, so Val800_Ind is copied outside the
            ' Before/After bracket.
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val800_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val800_Ind_Hisai,Val800_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val800_Ind_HisaiK,Val800_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val800_Ind_HisaiH,Val800_Ind")
            End Select
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val810")
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val810s")
            CopyTable(Src_db, LpVal_db, "Val810")
            CopyTable(Src_db, LpVal_db, "Val810s")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val810")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val810s")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val820")
            CopyTable(Src_db, LpVal_db, "Val820")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val820")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val830")
            CopyTable(Src_db, LpVal_db, "Val830")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val830")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val850")
            CopyTable(Src_db, LpVal_db, "Val850")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val850")
            '
            HikitugiUserDataBefore(Src_db, LpVal_db, "Val870")
            CopyTable(Src_db, LpVal_db, "Val870")
            HikitugiUserDataAfter(Src_db, LpVal_db, "Val870")
            '
            DialogWait.Message2 = sBackTitle & " 90%"
            ' Val890_Ind is copied without any Before/After call around it.
            Select Case iIsHisai
                Case 0
                    CopyTable(Src_db, LpVal_db, "Val890_Ind")
                Case 1
                    CopyTable(Src_db, LpVal_db, "Val890_Ind_Hisai,Val890_Ind")
                Case 2
                    CopyTable(Src_db, LpVal_db, "Val890_Ind_HisaiK,Val890_Ind")
                Case 3
                    CopyTable(Src_db, LpVal_db, "Val890_Ind_HisaiH,Val890_Ind")
            End Select

            ' Reached only after all copies for this folder and skipped on the version-check path.
            ' It writes the same 2019,1,4 triple that the version check above tests for.
            Call LetDBVersionString(LpVal_db, "2019,1,4")
Close_Renamed:

            ' Both the skip path and the full update end here, so each opened file is closed and
            ' disposed before the next folder reuses the object.
            LpVal_db.ConnectionClose()                                           'LpVal Close 
            LpVal_db.ConnectionDispose()
Continue_Renamed:
        Next

        ''*** Close **************************************************
        Src_db.ConnectionClose()                                           'SideN_mdb Close 
        ' The source is closed only once, after the last folder.
        Src_db.ConnectionDispose()

        ' Clears any error left by skipped statements so it is not left pending in Err when the
        ' routine returns.
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '2019年3月版改定
    '2018/09/25
    '労務費のみ変更
    Friend Sub Update2019CriR0203()
        ' As above, failing statements are skipped. The two settings updates near the end run even
        ' when no LpCri.mdb was found in the new folder.
        On Error Resume Next

        Dim Src_db As ClassHandleDatabase
        Dim LpCri_db As ClassHandleDatabase

        'db名リストアップ
        Dim sFileName As String

        Dim sSrcPath As String
        Dim sDstPath As String

        Dim sBackTitle As String

        Src_db = New ClassHandleDatabase
        LpCri_db = New ClassHandleDatabase

        sSrcPath = gsAppPath
        ' This is the source year folder to duplicate. sBackTitle below holds the new folder's
        ' path, not a dialog title.
        sDstPath = gsTargetPath & "File\2019年度\"

        sBackTitle = gsTargetPath & "File\2019年度(令和2年3月労務更新)\"
        ' An existing destination folder ends the routine at once, so a second run after a
        ' completed one changes nothing.
        If System.IO.Directory.Exists(sBackTitle) = True Then
            Exit Sub
        End If

        sSrcPath = gsAppPath                                                  '空データベースPath
        sFileName = sSrcPath & "LpData2019R0203.mdb"
        ' This exit comes before the folder copy, so a later run with the file still finds no
        ' folder and does the whole update.
        If System.IO.File.Exists(sFileName) = False Then
            Exit Sub
        End If
        'フォルダコピー
        Call MultiFileCopy(sDstPath & "*.*", sBackTitle, True, False)

        ' Opened only after the folder copy, so the updates below are aimed at the LpCri.mdb in
        ' the new folder, not at the one in the source year folder.
        Src_db.ConnectionPath = sFileName
        Src_db.ConnectionOpen()

        ''----------------------------------------------------------------------------------
        ''工事Db
        sFileName = sBackTitle & "\LpCri.mdb"
        ' Skipped when there is no LpCri.mdb in the new folder. Otherwise the steps run in this
        ' order: backup, UpdateRoumuPrice, the RoumuHosei copy, then the version comment.
        If System.IO.File.Exists(sFileName) = True Then
            Call MakeBackupFile(sFileName, False)
            '
            LpCri_db.ConnectionPath = sFileName
            LpCri_db.ConnectionOpen()
            '
            Call UpdateRoumuPrice(Src_db, LpCri_db)

            'テーブルコピー
            Call CopyTable(Src_db, LpCri_db, "RoumuHosei")

            Call LetDBVersionComment(LpCri_db, ",労務更新R0203", True)
            LpCri_db.ConnectionClose()
            LpCri_db.ConnectionDispose()
        End If
        'コピー元を閉じる
        Src_db.ConnectionClose()
        ' The source is released before the settings files, which need only LpCri_db.
        Src_db.ConnectionDispose()

        '施工者設定マスタ<適用年度>
        sFileName = gsTargetPath & "File\LpSet.mdb"
        ' The same LpCri_db object is repointed at LpSet.mdb. Its earlier connection was disposed
        ' inside the If above, or never opened if LpCri.mdb was missing.
        LpCri_db.ConnectionPath = sFileName
        LpCri_db.ConnectionOpen()
        ' The name written into the row with ID 110 is the new folder's name without its path,
        ' matching the folder created above.
        LpCri_db.Execute("UPDATE Environ SET SetName='2019年度(令和2年3月労務更新)' WHERE [ID]=110;")
        LpCri_db.ConnectionClose()
        LpCri_db.ConnectionDispose()

        '適用価格
        sFileName = gsTargetPath & "File\LpSetMinPrice.mdb"
        LpCri_db.ConnectionPath = sFileName
        LpCri_db.ConnectionOpen()
        ' Insert-or-update on the setting row. A count of 0 inserts one row with Type 1, and any
        ' higher count updates StrValue on every matching row, so duplicate entries all get the
        ' new folder name.
        If LpCri_db.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';") = 0 Then
            LpCri_db.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2019年度(令和2年3月労務更新)');")
        Else
            LpCri_db.Execute("UPDATE Setting SET StrValue='2019年度(令和2年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
        End If
        LpCri_db.ConnectionClose()
        LpCri_db.ConnectionDispose()

        ''********************
        If Err.Number <> 0 Then Err.Clear()
    End Sub
End Module
