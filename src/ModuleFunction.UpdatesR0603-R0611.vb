' Applies update databases shipped in the application folder to the user's data files under the
' File folder of the target path. The files are the LpCri.mdb of a new 2024 folder, the LpExp.mdb,
' LpVal.mdb and LpCri.mdb of each year folder, LpPackage.mdb, LpSet.mdb and LpSetMinPrice.mdb.
' Each method opens its update database as hOldDb and opens each target as hNewDb. It backs the
' target up, copies or deletes rows through CopyTable, DeleteTable and related helpers, then
' writes a version string or comment so a later run can tell the file is done. A target is closed
' before the server-access check and the backup, then reopened for writing. Every method runs
' under On Error Resume Next and clears Err at its end, so a failing step is skipped and nothing
' is raised to the caller.
Imports EldeBex.LpHandleDao

Partial Module ModuleFunction

    ''' <summary>
    ''' ユーザー積算資料2023年度 R0603版 アップデート
    ''' </summary>
    ''' <param name="nVersion">0:R0603 1:R0603B</param>
    Friend Sub Update2023CriR0603(ByVal nVersion As Integer)

        ' With Resume Next, a failed open, query or copy does not stop the method; the later
        ' statements still run against whatever state is left.
        On Error Resume Next

        Dim hOldDb As New ClassHandleDatabase

        ' hNewDb is reused in turn for LpCri.mdb, LpSet.mdb and LpSetMinPrice.mdb, each time by
        ' setting ConnectionPath again after the previous dispose.
        Dim hNewDb As New ClassHandleDatabase

        Dim sSourcePath As String = gsTargetPath & "File\2023年度\"

        ' The same folder name is written as a literal into LpSet.mdb and LpSetMinPrice.mdb below,
        ' so renaming it means changing all three.
        Dim sNewPath As String = gsTargetPath & "File\2024年度(令和6年3月労務更新)\"

        Dim sNewSetPath As String = sNewPath & "\LpCri.mdb"

        Dim bForceUpdate As Boolean = True

        Dim sUpdateMdbPath As String = gsAppPath & "LpData2023R0603.mdb"

        ' Without the update database, the method returns before the folder copy and before
        ' LpSet.mdb and LpSetMinPrice.mdb are touched.
        If System.IO.File.Exists(sUpdateMdbPath) = False Then Exit Sub

        ' When the 2024 folder already exists, nVersion 0 stops here and nVersion 1 goes on only
        ' if a marker is missing. Otherwise the 2023 folder's files are copied in to create it.
        If System.IO.Directory.Exists(sNewPath) Then

            If nVersion = 0 Then
                Exit Sub
            End If

            hNewDb.ConnectionPath = sNewSetPath
            hNewDb.ConnectionOpen("")

            ' The appended comma lets the comma-delimited search below match a marker at the very
            ' end of the comment. For example, a comment ending in ',労務更新R0603B' becomes
            ' '...R0603B,', which contains ',労務更新R0603B,' but not ',労務更新R0603,', because the B
            ' sits before the comma.
            Dim sVerComment As String = hNewDb.ExecuteScalarString("SELECT Comment FROM Version") & ","

            hNewDb.ConnectionClose("")
            hNewDb.ConnectionDispose()

            ' The method skips only when both markers are present; with the R0603 marker alone,
            ' the tables are rewritten and both comments are written again.
            If sVerComment.IndexOf(",労務更新R0603,") > -1 AndAlso sVerComment.IndexOf(",労務更新R0603B,") > -1 Then
                Exit Sub
            End If

        Else
            '2024年度フォルダがない場合、2023年度フォルダをコピー
            MultiFileCopy(sSourcePath & "*.*", sNewPath, True, False, ".old")

        End If

        ' The update database stays open through the LpCri.mdb work and is closed before the
        ' settings files are edited.
        hOldDb.ConnectionPath = sUpdateMdbPath
        hOldDb.ConnectionOpen("")

        ' Without an LpCri.mdb in the new folder, no tables are copied, but the LpSet.mdb and
        ' LpSetMinPrice.mdb steps below still run.
        If System.IO.File.Exists(sNewSetPath) Then

            ' The backup is taken while the file is closed, before any table changes.
            MakeBackupFile(sNewSetPath, False)

            hNewDb.ConnectionPath = sNewSetPath
            hNewDb.ConnectionOpen("")

            '歩掛かり労務単価
            UpdateRoumuPrice(hOldDb, hNewDb)

            ' Cri_KB rows, then their prices, are refreshed only when CheckIsKensetsubukka returns
            ' true for this file.
            If CheckIsKensetsubukka(hNewDb) Then
                'リフォーム区分(2023/10/18)
                CopyTable(hOldDb, hNewDb, "Cri_KB", "", "Code")

                'リフォーム区分に仕様書単価を書き換え
                CopyCriPrice(hOldDb, hNewDb, "Cri_KB")
            End If

            '労務費補正
            CopyTable(hOldDb, hNewDb, "RoumuHosei", "", "")

            ' Version 1 writes both markers in this order, which is the pair the check above looks
            ' for; version 0 writes only the first.
            Dim sAddComment As String = ",労務更新R0603"
            LetDBVersionComment(hNewDb, sAddComment, True)

            If nVersion = 1 Then

                sAddComment = ",労務更新R0603B"
                LetDBVersionComment(hNewDb, sAddComment, True)

            End If

            hNewDb.ConnectionClose("")
            hNewDb.ConnectionDispose()

        End If

        hOldDb.ConnectionClose("")
        hOldDb.ConnectionDispose()

        'LpSet.mdb 設定名変更
        hNewDb.ConnectionPath = gsTargetPath & "File\LpSet.mdb"
        hNewDb.ConnectionOpen("")

        ' Runs whether or not LpCri.mdb was updated, renaming the Environ row with ID 110 to the
        ' new folder name.
        hNewDb.Execute("UPDATE Environ Set SetName='2024年度(令和6年3月労務更新)' WHERE [ID]=110;")

        hNewDb.ConnectionClose("")
        hNewDb.ConnectionDispose()

        'LpSetMinPrice.mdb 最低制限価格設定ファイルの関連付
        hNewDb.ConnectionPath = gsTargetPath & "File\LpSetMinPrice.mdb"
        hNewDb.ConnectionOpen("")

        ' Counting first turns this into an upsert: a row is inserted when none exists, otherwise
        ' its StrValue is replaced, so a repeat run adds no second row.
        Dim nCnt As Integer = hNewDb.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
        If nCnt = 0 Then
            hNewDb.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2024年度(令和6年3月労務更新)');")
        Else
            hNewDb.Execute("UPDATE Setting SET StrValue='2024年度(令和6年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
        End If

        hNewDb.ConnectionClose("")
        hNewDb.ConnectionDispose()


        If nVersion = 1 Then
            'LpUpdatedR0603R2.ini(2023/11/16)
            Const sIniName As String = "LpUpdatedR0603R2.ini"
            ' The ini file is copied only when the application folder has it and the target folder
            ' does not; an existing copy is never overwritten.
            If System.IO.File.Exists(gsAppPath & sIniName) Then
                If Not System.IO.File.Exists(gsTargetPath & sIniName) Then
                    System.IO.File.Copy(gsAppPath & sIniName, gsTargetPath & sIniName)
                End If
            End If

        End If


        ' Clearing here keeps a skipped error from leaving Err set for the caller.
        If Err.Number Then Err.Clear()

    End Sub

    ''' <summary>
    ''' 経費ファイル 2023年度 R0605 アップデート
    ''' </summary>
    Friend Sub Update2023ExpR0605()

        On Error Resume Next

        Dim hOldDb As New ClassHandleDatabase

        Dim hNewDb As New ClassHandleDatabase

        '更新mdbの確認
        Dim sUpdateMdbPath As String = gsAppPath & "LpExp2023R0605.mdb"

        If Not System.IO.File.Exists(sUpdateMdbPath) Then
            Exit Sub
        End If

        hOldDb.ConnectionPath = sUpdateMdbPath
        hOldDb.ConnectionOpen("")

        Dim i As Integer
        Dim sExpPath As String
        ' Every direct subfolder of File is visited; names ending in '2022年度' are skipped, so
        ' '2023年度' and the 2024 folder are processed.
        For Each sFolderPath As String In System.IO.Directory.GetDirectories(gsTargetPath & "File\")

            If sFolderPath.EndsWith("2022年度") Then Continue For

            sExpPath = AddYenMark(sFolderPath) & "LpExp.mdb"

            If System.IO.File.Exists(sExpPath) Then

                hNewDb.ConnectionPath = sExpPath
                hNewDb.ConnectionOpen("")
                ' A file that passes the 2024,1,2 check is only closed. The same triple is written
                ' after the update, so an updated file is left alone on later runs.
                If CheckDBVersion(hNewDb, 2024, 1, 2) Then

                    hNewDb.ConnectionClose("")

                Else
                    hNewDb.ConnectionClose("")

                    ' A true result ends the whole loop, leaving this folder and every later one
                    ' unchanged for this run.
                    If CheckFileAccessOnServer(sExpPath) Then Exit For

                    MakeBackupFile(sExpPath, False)

                    hNewDb.ConnectionPath = sExpPath
                    hNewDb.ConnectionOpen("")

                    ' Rows are copied with Big,Mdl,Sml as key columns first; then DeleteTable gets
                    ' Expenses_Delete paired with Expenses and the same keys.
                    CopyTable(hOldDb, hNewDb, "Expenses", "", "Big,Mdl,Sml")

                    DeleteTable(hOldDb, hNewDb, "Expenses_Delete,Expenses", "", "Big,Mdl,Sml")

                    LetDBVersionString(hNewDb, "2024,1,2", "")

                    hNewDb.ConnectionClose("")

                End If

                hNewDb.ConnectionDispose()

            End If

        Next

        hOldDb.ConnectionClose("")
        hOldDb.ConnectionDispose()


        If Err.Number Then Err.Clear()

    End Sub


    ''' <summary>
    ''' 梱包資料 2023年度 R0605 アップデート
    ''' </summary>
    Friend Sub Update2023PackageR0605()

        On Error Resume Next

        Dim hOldDb As New ClassHandleDatabase

        Dim hNewDb As New ClassHandleDatabase

        Dim sUpdateMdbPath As String = gsAppPath & "LpPackage2023R0605.mdb"

        If System.IO.File.Exists(sUpdateMdbPath) = False Then Exit Sub

        hOldDb.ConnectionPath = sUpdateMdbPath
        hOldDb.ConnectionOpen("")

        Dim sTargetPath As String = gsTargetPath & "File\LpPackage.mdb"

        If System.IO.File.Exists(sTargetPath) Then

            hNewDb.ConnectionPath = sTargetPath
            hNewDb.ConnectionOpen("")
            ' As in the folder loops, a package file already at 2024,1,2 is closed and left as it
            ' is.
            If CheckDBVersion(hNewDb, 2024, 1, 2) Then

                hNewDb.ConnectionClose("")

            Else
                hNewDb.ConnectionClose("")

                ' Here a true result ends the method at once, after closing the update database.
                If CheckFileAccessOnServer(sTargetPath) Then
                    hOldDb.ConnectionClose("")
                    hOldDb.ConnectionDispose()
                    Exit Sub
                End If

                MakeBackupFile(sTargetPath, False)

                hNewDb.ConnectionPath = sTargetPath
                hNewDb.ConnectionOpen("")

                ' Both package tables are copied with no key columns before the version is
                ' stamped.
                CopyTable(hOldDb, hNewDb, "ConvertBookPackageVal", "", "")

                CopyTable(hOldDb, hNewDb, "ConvertBookSpecialVal", "", "")

                LetDBVersionString(hNewDb, "2024,1,2", "")

                hNewDb.ConnectionClose("")

            End If

            hNewDb.ConnectionDispose()

        End If

        hOldDb.ConnectionClose("")
        hOldDb.ConnectionDispose()


        If Err.Number Then Err.Clear()

    End Sub


    ''' <summary>
    ''' 2024年度単価 R0608 アップデート
    ''' </summary>
    Friend Sub Update2024ValR0608()

        On Error Resume Next

        Dim hOldDb As New ClassHandleDatabase

        Dim hNewDb As New ClassHandleDatabase

        Dim sUpdateMdbPath As String = gsAppPath & "LpVal2024R0608.mdb"

        If System.IO.File.Exists(sUpdateMdbPath) = False Then Exit Sub

        hOldDb.ConnectionPath = sUpdateMdbPath
        hOldDb.ConnectionOpen("")

        ' The wait dialog's current second line is saved so each progress step can rebuild it as
        ' the saved text, folder name and percentage, e.g. saved text followed by ' / 2024年度フォルダ
        ' 50%'.
        Dim sTmpMessage As String = DialogWait.Message2

        Dim sItems() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        Dim sTargetPath As String
        For i As Integer = 0 To sItems.Length - 1

            ' This loop skips folders ending in '2023年度', unlike the R0605 expenses loop, which
            ' skips '2022年度'.
            If sItems(i).EndsWith("2023年度") Then Continue For

            sTargetPath = AddYenMark(sItems(i)) & "LpVal.mdb"

            If IO.File.Exists(sTargetPath) Then

                hNewDb.ConnectionPath = sTargetPath
                hNewDb.ConnectionOpen("")
                If CheckDBVersion(hNewDb, 2024, 1, 1) Then

                    hNewDb.ConnectionClose("")

                Else
                    hNewDb.ConnectionClose("")

                    ' The connection is disposed before leaving, and the remaining folders are not
                    ' updated.
                    If CheckFileAccessOnServer(sTargetPath) Then
                        hNewDb.ConnectionDispose()
                        Exit For
                    End If

                    MakeBackupFile(sTargetPath, False)

                    hNewDb.ConnectionPath = sTargetPath
                    hNewDb.ConnectionOpen("")

                    Dim sPrgName As String = " / " & System.IO.Path.GetFileName(sItems(i)) & "フォルダ"

                    DialogWait.Message2 = sTmpMessage & sPrgName & " 10%"

                    ' The disaster type is read from the same folder's LpCri.mdb and picks the
                    ' table pair passed for Val_IndExplain below; a value matching no case leaves
                    ' Val_IndExplain unchanged.
                    Dim nHisaiType As ENumHisai = GetHisaiType(AddYenMark(sItems(i)) & "LpCri.mdb")

                    ' SpeExe is copied keyed on Special before DeleteTable applies SpeExe_Delete
                    ' to it with the same key.
                    CopyTable(hOldDb, hNewDb, "SpeExe", "", "Special")

                    DeleteTable(hOldDb, hNewDb, "SpeExe_Delete,SpeExe", "", "Special")

                    DialogWait.Message2 = sTmpMessage & sPrgName & " 50%"

                    Select Case nHisaiType

                        Case ENumHisai.Normal

                            '単価項目の書き出し
                            CopyTable(hOldDb, hNewDb, "Val_IndExplain", "", "")


                        Case ENumHisai.Sanken

                            '単価項目の書き出し
                            CopyTable(hOldDb, hNewDb, "Val_IndExplain_Hisai,Val_IndExplain", "", "")

                        Case ENumHisai.Kumamoto

                            '単価項目の書き出し
                            CopyTable(hOldDb, hNewDb, "Val_IndExplain_HisaiK,Val_IndExplain", "", "")

                        Case ENumHisai.Hiroshima

                            '単価項目の書き出し
                            CopyTable(hOldDb, hNewDb, "Val_IndExplain_HisaiH,Val_IndExplain", "", "")

                    End Select

                    DialogWait.Message2 = sTmpMessage & sPrgName & " 65%"

                    ' Each of Val150, Val150s and Val850 is copied between HikitugiUserDataBefore
                    ' and HikitugiUserDataAfter for that table; keep the three calls together and
                    ' in this order.
                    HikitugiUserDataBefore(hOldDb, hNewDb, "Val150")
                    '標準単価150の書き出し
                    CopyTable(hOldDb, hNewDb, "Val150", "", "Code")
                    HikitugiUserDataAfter(hOldDb, hNewDb, "Val150")

                    HikitugiUserDataBefore(hOldDb, hNewDb, "Val150s")
                    '標準単価150の書き出し(写し)
                    CopyTable(hOldDb, hNewDb, "Val150s", "", "ValCode")
                    HikitugiUserDataAfter(hOldDb, hNewDb, "Val150s")

                    DialogWait.Message2 = sTmpMessage & sPrgName & " 80%"

                    HikitugiUserDataBefore(hOldDb, hNewDb, "Val850")
                    '明細単価の書き出し
                    CopyTable(hOldDb, hNewDb, "Val850", "", "")
                    HikitugiUserDataAfter(hOldDb, hNewDb, "Val850")

                    ' Val850_Ind is copied without the Hikitugi pair, after Val850.
                    CopyTable(hOldDb, hNewDb, "Val850_Ind", "", "")

                    ' This writes the same 2024,1,1 triple checked above, so the folder is skipped
                    ' on a later run.
                    LetDBVersionString(hNewDb, "2024,1,1", "")

                    hNewDb.ConnectionClose("")

                End If

                hNewDb.ConnectionDispose()

            End If

        Next

        hOldDb.ConnectionClose("")
        hOldDb.ConnectionDispose()


        If Err.Number Then Err.Clear()

    End Sub

    ''' <summary>
    ''' 経費ファイル 2024年度 R0611 アップデート
    ''' </summary>
    Friend Sub Update2024ExpR0611()

        On Error Resume Next

        Dim hOldDb As New ClassHandleDatabase

        Dim hNewDb As New ClassHandleDatabase

        '更新mdbの確認
        Dim sUpdateMdbPath As String = gsAppPath & "LpExp2024R0611.mdb"

        If Not System.IO.File.Exists(sUpdateMdbPath) Then
            Exit Sub
        End If

        hOldDb.ConnectionPath = sUpdateMdbPath
        hOldDb.ConnectionOpen("")

        Dim i As Integer
        Dim sExpPath As String
        For Each sFolderPath As String In System.IO.Directory.GetDirectories(gsTargetPath & "File\")

            ' Folders ending in '2023年度' are skipped; a file already at 2024,1,1 is closed without
            ' changes.
            If sFolderPath.EndsWith("2023年度") Then Continue For

            sExpPath = AddYenMark(sFolderPath) & "LpExp.mdb"

            If System.IO.File.Exists(sExpPath) Then

                hNewDb.ConnectionPath = sExpPath
                hNewDb.ConnectionOpen("")
                If CheckDBVersion(hNewDb, 2024, 1, 1) Then

                    hNewDb.ConnectionClose("")

                Else
                    hNewDb.ConnectionClose("")

                    ' A true result stops the loop, so this folder and all later ones wait for the
                    ' next run.
                    If CheckFileAccessOnServer(sExpPath) Then Exit For

                    MakeBackupFile(sExpPath, False)

                    hNewDb.ConnectionPath = sExpPath
                    hNewDb.ConnectionOpen("")

                    '追加工法DB
                    CopyTable(hOldDb, hNewDb, "Expenses", "", "Big,Mdl")
                    DeleteTable(hOldDb, hNewDb, "Expenses_Delete,Expenses", "", "Big,Mdl,Sml")

                    '追加大工種オプションフラグ
                    CopyTable(hOldDb, hNewDb, "ExpOption", "", "Big,Mdl")

                    LetDBVersionString(hNewDb, "2024,1,1", "")

                    hNewDb.ConnectionClose("")

                End If

                hNewDb.ConnectionDispose()

            End If

        Next

        hOldDb.ConnectionClose("")
        hOldDb.ConnectionDispose()


        If Err.Number Then Err.Clear()

    End Sub

    ''' <summary>
    ''' 設定ファイル Setting 2024年度 R0611 アップデート
    ''' </summary>
    Friend Sub Update2024SetSettingTip()

        On Error Resume Next


        If Err.Number Then Err.Clear()


        On Error Resume Next

        ' The ini file in the target folder marks this update as done. It is copied only after the
        ' Setting rows are written, so a missing LpSet.mdb or a busy file lets the update run
        ' again next time.
        If Not System.IO.File.Exists(gsTargetPath & "LpUpdatedSetSettingTip.ini") Then

            Dim hOldDb As New ClassHandleDatabase
            Dim hNewDb As New ClassHandleDatabase


            '更新mdbの確認
            Dim sUpdateMdbPath As String = gsAppPath & "LpSet2024R0611.mdb"

            If Not System.IO.File.Exists(sUpdateMdbPath) Then
                Exit Sub
            End If


            hOldDb.ConnectionPath = sUpdateMdbPath
            hOldDb.ConnectionOpen("")

            Dim sUserMdbSet As String = gsTargetPath & "File\LpSet.mdb"
            If System.IO.File.Exists(sUserMdbSet) Then

                ' A busy LpSet.mdb ends the method after closing the update database, with no
                ' backup and no ini file written.
                If CheckFileAccessOnServer(sUserMdbSet) Then
                    hOldDb.ConnectionClose("")
                    hOldDb.ConnectionDispose()
                    Exit Sub
                End If

                MakeBackupFile(sUserMdbSet, False)

                hNewDb.ConnectionPath = sUserMdbSet
                hNewDb.ConnectionOpen("")

                ' Setting rows are matched on the Type and Name pair.
                CopyTable(hOldDb, hNewDb, "Setting", "", "Type,Name")

                hNewDb.ConnectionClose("")
                hNewDb.ConnectionDispose()

                'LpUpdatedSetSettingTip.ini  出力
                System.IO.File.Copy(gsAppPath & "LpUpdatedSetSettingTip.ini", gsTargetPath & "LpUpdatedSetSettingTip.ini")

            End If

            hOldDb.ConnectionClose("")
            hOldDb.ConnectionDispose()

        End If


        If Err.Number Then Err.Clear()

    End Sub

    ''' <summary>
    ''' 単価DB 2024年度 R0611 アップデート
    ''' </summary>
    Friend Sub Update2024CriR0611()

        On Error Resume Next

        Dim hOldDb As New ClassHandleDatabase

        Dim hNewDb As New ClassHandleDatabase

        Dim sUpdateMdbPath As String = gsAppPath & "LpCri2024R0611.mdb"

        If System.IO.File.Exists(sUpdateMdbPath) = False Then Exit Sub

        hOldDb.ConnectionPath = sUpdateMdbPath
        hOldDb.ConnectionOpen("")

        ' The saved dialog text is rebuilt per folder with the folder name appended, without a
        ' percentage.
        Dim sTmpMessage As String = DialogWait.Message2

        Dim sItems() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        Dim sTargetPath As String = ""

        For i As Integer = 0 To sItems.Length - 1

            If sItems(i).EndsWith("2023年度") Then Continue For

            sTargetPath = AddYenMark(sItems(i)) & "LpCri.mdb"

            ' A missing LpCri.mdb and a file already at 2024,1,1 are skipped with Continue For; a
            ' busy file ends the loop instead.
            If System.IO.File.Exists(sTargetPath) = False Then Continue For

            hNewDb.ConnectionPath = sTargetPath
            hNewDb.ConnectionOpen("")

            If CheckDBVersion(hNewDb, 2024, 1, 1) Then

                hNewDb.ConnectionClose("")
                hNewDb.ConnectionDispose()
                Continue For

            End If

            hNewDb.ConnectionClose("")

            If CheckFileAccessOnServer(sTargetPath) Then
                Exit For
            End If

            MakeBackupFile(sTargetPath, False)

            hNewDb.ConnectionPath = sTargetPath
            hNewDb.ConnectionOpen("")

            Dim sPrgName As String = " / " & System.IO.Path.GetFileName(sItems(i)) & "フォルダ"

            DialogWait.Message2 = sTmpMessage & sPrgName

            ' ChangeCode is copied before any Cri rows are touched.
            CopyTable(hOldDb, hNewDb, "ChangeCode", "", "")

            '事前処理
            HikitugiCriPriceBefore(hOldDb, hNewDb, "Cri")

            '仕様単価の書き出し
            CopyTable(hOldDb, hNewDb, "Cri", "", "Code")

            ' CopyCriPrice runs after the Cri rows are copied and before HikitugiCriPriceAfter,
            ' which takes only the target database.
            CopyCriPrice(hOldDb, hNewDb, "Cri")

            '事後処理
            HikitugiCriPriceAfter(hNewDb, "Cri")

            ' As in the R0603 update, Cri_KB is handled only when CheckIsKensetsubukka is true:
            ' rows first, then prices.
            If CheckIsKensetsubukka(hNewDb) Then
                'リフォーム区分 書き出し
                CopyTable(hOldDb, hNewDb, "Cri_KB", "", "Code")

                '仕様単価の書き出し
                CopyCriPrice(hOldDb, hNewDb, "Cri_KB")
            End If

            ' The version is stamped last, after every table step for this folder.
            LetDBVersionString(hNewDb, "2024,1,1", "")

            hNewDb.ConnectionClose("")
            hNewDb.ConnectionDispose()

        Next

        hOldDb.ConnectionClose("")
        hOldDb.ConnectionDispose()


        If Err.Number Then Err.Clear()

    End Sub

End Module
