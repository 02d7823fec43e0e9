' Runs one-off data updates that copy tables from installer databases in the application folder
' into the user's databases. Each routine opens its installer file, opens a target database, and
' skips the target when CheckDBVersion says it already has the routine's version. Otherwise it
' closes the target, runs CheckFileAccessOnServer, makes a backup, reopens the target, copies
' tables, and stamps a version string or comment so a rerun skips it. The R0804 routines share one
' folder: Update2025CriR0804 copies the current data folder into it, and the Val and Exp routines
' only run once their target files exist there. Every routine uses On Error Resume Next, so a
' failing step does not stop the steps after it, including the version stamp.
Partial Module ModuleFunction

    ''' <summary>
    ''' Chosen per folder by GetHisaiType. The Select blocks below only copy for Normal and
    ''' Kumamoto, so folders typed Sanken or Hiroshima get none of those _Ind or IndExplain tables.
    ''' </summary>
    Private Enum ENumHisai
        Normal
        Sanken
        Hiroshima
        Kumamoto
    End Enum

    ''' <summary>
    ''' Updates LpVal.mdb in every data folder under File\, except the folder whose name ends with
    ''' the excluded suffix. It uses the same connection objects for all folders and reports
    ''' progress through DialogWait.Message2.
    ''' </summary>
    Friend Sub Update2025ValR0711()
        On Error Resume Next

        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim nRow As Integer

        Dim strImportDbPath As String
        Dim strTargetDbPath As String

        Dim i2 As Integer

        Dim str_Folder As String
        Dim strMsgFirst As String
        Dim eHisai As ENumHisai


        ' When the installer file is missing, it jumps straight to _Exit, so no connection is
        ' opened and nothing is closed.
        strImportDbPath = gsAppPath & "LpVal2025R0711.mdb"
        If System.IO.File.Exists(strImportDbPath) = False Then
            GoTo _Exit
        End If

        clsInst.ConnectionPath = strImportDbPath
        clsInst.ConnectionOpen()

        ' 表示
        strMsgFirst = DialogWait.Message2

        ' GetDirectories returns only the direct subfolders of File\, so nested folders are never
        ' visited.
        Dim astr_LpValFolder() As String
        astr_LpValFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For nRow = 0 To astr_LpValFolder.Length - 1

            If astr_LpValFolder(nRow).EndsWith("2024年度") Then
                Continue For
            End If

            strTargetDbPath = AddYenMark(astr_LpValFolder(nRow)) & "LpVal.mdb"
            If System.IO.File.Exists(strTargetDbPath) = False Then
                Continue For
            End If

            clsTarget.ConnectionPath = strTargetDbPath
            ' This connection is opened only to read the version. A folder that already carries
            ' this version is closed and skipped without a backup.
            clsTarget.ConnectionOpen()

            ' バージョンチェック
            If ModuleProc.CheckDBVersion(clsTarget, 2025, 1, 1) = True Then
                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()
                Continue For
            End If

            ' The target is closed before the access check and the backup, and reopened after
            ' them, so neither runs while this routine holds the file open.
            clsTarget.ConnectionClose()

            ' アクセスできるかを確認する
            If CheckFileAccessOnServer(strTargetDbPath) = True Then
                ' A True result leaves the whole loop, not just this folder. Later folders stay
                ' unprocessed, but the installer connection is still closed after the loop.
                Exit For
            End If

            ' バックアップする
            ModuleProc.MakeBackupFile(strTargetDbPath, False)

            ' 目的のDBを開く
            clsTarget.ConnectionPath = strTargetDbPath
            clsTarget.ConnectionOpen()

            ' For a folder path ending in \A, the suffix is " / Aフォルダ", so progress reads as the
            ' captured prefix followed by " / Aフォルダ 10%".
            str_Folder = " / " & System.IO.Path.GetFileName(astr_LpValFolder(nRow)) & "フォルダ"

            DialogWait.Message2 = strMsgFirst & str_Folder & " 10%"

            ' ヒサイ判定をする
            eHisai = GetHisaiType(AddYenMark(astr_LpValFolder(nRow)) & "LpCri.mdb")

            ' Book
            If CheckIsDoboku() = False Then
                ' CheckIsDoboku takes no folder argument, so every folder gets the same choice.
                ' The other branch names the Book_D variant ahead of the same Book name.
                ModuleProc.CopyTable(clsInst, clsTarget, "Book")
            Else
                ' 土木は場所替わり
                ModuleProc.CopyTable(clsInst, clsTarget, "Book_D,Book")
            End If

            ModuleProc.CopyTable(clsInst, clsTarget, "PlantTable", , "Kind")

            ' Kobe is tested only when the Shizuoka check fails, so a database matching both gets
            ' the Shizuoka variant.
            Dim IsSizuoka As Boolean = CheckIsSizuoka(clsTarget)
            If IsSizuoka = True Then
                ModuleProc.CopyTable(clsInst, clsTarget, "Pole_Ind_Shizuoka,Pole_Ind")
            Else
                If CheckIsKoube(clsTarget) = True Then
                    ModuleProc.CopyTable(clsInst, clsTarget, "Pole_Ind_Kobe,Pole_Ind")
                Else
                    ModuleProc.CopyTable(clsInst, clsTarget, "Pole_Ind")
                End If
            End If

            ' プロセス表示
            DialogWait.Message2 = strMsgFirst & str_Folder & " 20%"

            ' SpeExe is copied first, and then DeleteTable is given the SpeExe_Delete list for the
            ' same table, both with Special as the fifth argument.
            ModuleProc.CopyTable(clsInst, clsTarget, "SpeExe", , "Special")
            ModuleProc.DeleteTable(clsInst, clsTarget, "SpeExe_Delete,SpeExe", , "Special")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 30%"

            ' Kumamoto folders get the HisaiK variant in place of the plain table that Normal
            ' folders get. The same choice is repeated for Val710_Ind, Val720_Ind and Val890_Ind.
            Select Case eHisai
                Case ENumHisai.Normal
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val_IndExplain")
                Case ENumHisai.Kumamoto
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val_IndExplain_HisaiK,Val_IndExplain")
            End Select

            ' Each HikitugiUserDataBefore and HikitugiUserDataAfter pair wraps the CopyTable for
            ' the same table name. Keep the copy between them when editing.
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val120")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val120", , "Code")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val120")

            ' Val120_Ind is copied outside any Before/After pair, unlike the tables around it.
            ModuleProc.CopyTable(clsInst, clsTarget, "Val120_Ind", , "[ID]")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val120s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val120s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val120s")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 35%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val150")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val150", , "Code")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val150")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val150s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val150s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val150s")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 40%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val430")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val430")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val430")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val430s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val430s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val430s")

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val450")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val450")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val450")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val450_Ind")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 45%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val620")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val620")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val620")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val620s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val620s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val620s")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 50%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val710")
            ' Here the Val710_Ind copy sits inside the Val710 pair, after the Val710 copy and
            ' before HikitugiUserDataAfter. The same ordering is used for Val720.
            ModuleProc.CopyTable(clsInst, clsTarget, "Val710")
            Select Case eHisai
                Case ENumHisai.Normal
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val710_Ind")
                Case ENumHisai.Kumamoto
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val710_Ind_HisaiK,Val710_Ind")
            End Select
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val710")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val710s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val710s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val710s")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 55%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val720")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val720")
            Select Case eHisai
                Case ENumHisai.Normal
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val720_Ind")
                Case ENumHisai.Kumamoto
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val720_Ind_HisaiK,Val720_Ind")
            End Select
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val720")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val720s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val720s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val720s")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 60%"



            ' The 60% to 75% messages are set one after another with no work between them, so they
            ' only advance the displayed number.
            DialogWait.Message2 = strMsgFirst & str_Folder & " 65%"

            DialogWait.Message2 = strMsgFirst & str_Folder & " 70%"


            DialogWait.Message2 = strMsgFirst & str_Folder & " 75%"

            DialogWait.Message2 = strMsgFirst & str_Folder & " 80%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val800")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val800")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val800")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 85%"

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val810")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val810")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val810")

            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val810s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val810s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val810s")

            DialogWait.Message2 = strMsgFirst & str_Folder & " 90%"


            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val870")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val870", , "Code")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val870")

            Select Case eHisai
                Case ENumHisai.Normal
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val890_Ind")
                Case ENumHisai.Kumamoto
                    ModuleProc.CopyTable(clsInst, clsTarget, "Val890_Ind_HisaiK,Val890_Ind")
            End Select

            DialogWait.Message2 = strMsgFirst & str_Folder & " 95%"

            ' This groups Vals_Delete by the first three characters of ValCode. For example, codes
            ' 720001 and 720105 both yield 720, which maps to table Val720s, so each prefix is
            ' processed once.
            Using dtVals As System.Data.DataTable = clsInst.DataTable("SELECT LEFT([ValCode],3) AS ValTable FROM Vals_Delete GROUP BY LEFT([ValCode],3);")

                For i2 = 0 To dtVals.Rows.Count - 1
                    Dim strTable As String = "Val" & ThatsNull(dtVals.Rows(i2)(0)) & "s"
                    ' Prefixes whose Valnnns table is not in the target are skipped, so a delete
                    ' list can name tables that only some folders have.
                    If clsTarget.IsExistTable(strTable) = True Then
                        ModuleProc.DeleteTable(clsInst, clsTarget, "Vals_Delete," & strTable, , "ValCode")
                    End If
                Next

            End Using

            'バージョンを更新
            ModuleProc.LetDBVersionString(clsTarget, "2025,1,1")

            ' The version is stamped before the close. The same clsTarget object is reused with a
            ' new ConnectionPath on the next pass.
            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        Next

        ' This line is reached both when the loop ends normally and after Exit For.
        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

' Reached directly when the installer file is missing. Clearing Err keeps any swallowed error from
' reaching the caller.
_Exit:
        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Updates the single LpPackage.mdb under File\ with ConvertBookPackageVal, and stamps version
    ''' 2025,1,1 when the database does not already report it.
    ''' </summary>
    Friend Sub Update2025PackageR0711()
        On Error Resume Next
        If Err.Number <> 0 Then Err.Clear()

        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strPath As String
        Dim strTargetPath As String

        ' インストール元の場所
        strPath = gsAppPath & "LpPackage2025R0711.mdb"
        ' Exits before anything is opened, so there is nothing to close.
        If System.IO.File.Exists(strPath) = False Then
            Exit Sub
        End If

        ' インストール元を開く
        clsInst.ConnectionPath = strPath
        clsInst.ConnectionOpen()

        ' インストール先
        strTargetPath = gsTargetPath & "File\LpPackage.mdb"

        ' When the target is missing, only the installer connection is opened and then closed.
        If System.IO.File.Exists(strTargetPath) = True Then

            clsTarget.ConnectionPath = strTargetPath
            clsTarget.ConnectionOpen()

            ' バージョンチェック
            If ModuleProc.CheckDBVersion(clsTarget, 2025, 1, 1) = True Then

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            Else
                ' The target is closed before the backup and reopened for the copy, as in the
                ' per-folder routines.
                clsTarget.ConnectionClose()

                ' バックアップする
                ModuleProc.MakeBackupFile(strTargetPath, False)

                clsTarget.ConnectionPath = strTargetPath
                clsTarget.ConnectionOpen()

                ModuleProc.CopyTable(clsInst, clsTarget, "ConvertBookPackageVal", , "Pref")

                'バージョンを更新
                ModuleProc.LetDBVersionString(clsTarget, "2025,1,1")

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If

        End If

        ' This runs on both the skip path and the update path.
        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Same flow as Update2025PackageR0711, but it checks and stamps 2025,1,2 and also copies
    ''' ConvertBookSpecialVal. Each package routine tests its own version, so each one applies its
    ''' copy once.
    ''' </summary>
    Friend Sub Update2025PackageR0712()
        On Error Resume Next
        If Err.Number <> 0 Then Err.Clear()

        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strPath As String
        Dim strTargetPath As String

        ' インストール元の場所
        strPath = gsAppPath & "LpPackage2025R0712.mdb"
        If System.IO.File.Exists(strPath) = False Then
            Exit Sub
        End If

        ' インストール元を開く
        clsInst.ConnectionPath = strPath
        clsInst.ConnectionOpen()

        ' インストール先
        strTargetPath = gsTargetPath & "File\LpPackage.mdb"

        If System.IO.File.Exists(strTargetPath) = True Then

            clsTarget.ConnectionPath = strTargetPath
            clsTarget.ConnectionOpen()

            ' バージョンチェック
            If ModuleProc.CheckDBVersion(clsTarget, 2025, 1, 2) = True Then

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            Else
                clsTarget.ConnectionClose()

                ' バックアップする
                ModuleProc.MakeBackupFile(strTargetPath, False)

                clsTarget.ConnectionPath = strTargetPath
                clsTarget.ConnectionOpen()

                ' Both tables are copied with Pref as the fifth argument, before the version
                ' stamp.
                ModuleProc.CopyTable(clsInst, clsTarget, "ConvertBookPackageVal", , "Pref")
                ModuleProc.CopyTable(clsInst, clsTarget, "ConvertBookSpecialVal", , "Pref")

                'バージョンを更新
                ModuleProc.LetDBVersionString(clsTarget, "2025,1,2")

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If

        End If

        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Updates LpExp.mdb in each data folder under File\, copying HouteiFukuri with the column list
    ''' Big,Mdl,Sml. It skips the excluded folder and any folder that is already at 2025,1,2.
    ''' </summary>
    Friend Sub Update2025ExpR0802()
        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strSelImportDbPath As String
        Dim strSelTargetDbPath As String

        Dim nRow As Integer

        ' インストール元の場所
        strSelImportDbPath = gsAppPath & "LpExp2025R0802.mdb"
        If System.IO.File.Exists(strSelImportDbPath) = False Then
            Exit Sub
        End If

        ' インストール元を開く
        clsInst.ConnectionPath = strSelImportDbPath
        clsInst.ConnectionOpen()

        Dim astr_LpBigMdlSmlFolder() As String
        astr_LpBigMdlSmlFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For nRow = 0 To astr_LpBigMdlSmlFolder.Length - 1

            If astr_LpBigMdlSmlFolder(nRow).EndsWith("2024年度") Then
                Continue For
            End If

            strSelTargetDbPath = AddYenMark(astr_LpBigMdlSmlFolder(nRow)) & "LpExp.mdb"
            If System.IO.File.Exists(strSelTargetDbPath) = False Then
                Continue For
            End If

            clsTarget.ConnectionPath = strSelTargetDbPath
            clsTarget.ConnectionOpen()

            If ModuleProc.CheckDBVersion(clsTarget, 2025, 1, 2) = True Then
                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()
                Continue For
            End If

            clsTarget.ConnectionClose()

            ' As in the LpVal loop, a True result stops processing of every remaining folder.
            If CheckFileAccessOnServer(strSelTargetDbPath) = True Then
                Exit For
            End If

            ' バックアップする
            ModuleProc.MakeBackupFile(strSelTargetDbPath, False)

            ' 目的のDBを開く
            clsTarget.ConnectionPath = strSelTargetDbPath
            clsTarget.ConnectionOpen()
            ModuleProc.CopyTable(clsInst, clsTarget, "HouteiFukuri", , "Big,Mdl,Sml")

            'バージョンを更新
            ModuleProc.LetDBVersionString(clsTarget, "2025,1,2")


            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        Next

        ' インストール元を閉じる
        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Updates the shared LpSet.mdb Setting table, keyed by Type and Name, when the database is not
    ''' yet at 2025,1,2.
    ''' </summary>
    Friend Sub Update2025SetR0802()
        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strSelPath As String
        Dim strTargetPath As String

        ' インストール元の場所
        strSelPath = gsAppPath & "LpSet2025R0802.mdb"
        If System.IO.File.Exists(strSelPath) = False Then
            Exit Sub
        End If

        ' インストール元を開く
        clsInst.ConnectionPath = strSelPath
        clsInst.ConnectionOpen()

        strTargetPath = gsTargetPath & "File\LpSet.mdb"

        If System.IO.File.Exists(strTargetPath) = True Then

            clsTarget.ConnectionPath = strTargetPath
            clsTarget.ConnectionOpen()

            ' The test is inverted compared with the other routines: the update runs only on
            ' False, and the close at the end handles both outcomes.
            If CheckDBVersion(clsTarget, 2025, 1, 2) = False Then

                clsTarget.ConnectionClose()

                ' A True result closes both connections and returns at once, so neither the backup
                ' nor the version stamp happens.
                If CheckFileAccessOnServer(strTargetPath) = True Then
                    clsTarget.ConnectionDispose()

                    clsInst.ConnectionClose()
                    clsInst.ConnectionDispose()

                    Exit Sub
                End If
                ' バックアップする
                ModuleProc.MakeBackupFile(strTargetPath, False)

                clsTarget.ConnectionPath = strTargetPath
                clsTarget.ConnectionOpen()

                ModuleProc.CopyTable(clsInst, clsTarget, "Setting", , "Type,Name")

                'バージョンを更新
                ModuleProc.LetDBVersionString(clsTarget, "2025,1,2")

            End If

            ' This runs whether the target was updated or already current.
            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        End If

        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Builds the updated-labour folder from File\2025年度\ and reprices its LpCri.mdb. nVersion 0
    ''' creates the folder and registers its name in LpSet and LpSetMinPrice. nVersion 1 re-applies
    ''' the update unless both version comments are already present, and then adds the second
    ''' comment.
    ''' </summary>
    Friend Sub Update2025CriR0803(nVersion As Integer)
        On Error Resume Next

        ' 登録内容が正しいか確認する
        Dim bCheckIsOk As Boolean
        ' The R0803R ini file takes priority. The R0804 ini file is checked only when the R0803R
        ' file is absent.
        If System.IO.File.Exists(gsAppPath & "ml2025updateR0803R.ini") = True Then
            bCheckIsOk = CheckMenteNumberUpdate("ml2025updateR0803R.ini")
        Else
            If System.IO.File.Exists(gsAppPath & "ml2025updateR0804.ini") = True Then
                bCheckIsOk = CheckMenteNumberUpdate("ml2025updateR0804.ini")
            End If
        End If
        ' bCheckIsOk starts False, so when neither ini file exists the routine stops here. The
        ' message is shown only for interactive runs.
        If bCheckIsOk = False Then

            If gbExecAuto = False Then
                MsgBox("登録されている情報が違います。処理を中止します。", MsgBoxStyle.OkOnly, "確認メッセージ")
            End If

            Exit Sub
        End If

        ' 標準積算価格DBを更新する
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strOrg As String
        Dim strTarget As String
        strOrg = gsTargetPath & "File\2025年度\"
        strTarget = gsTargetPath & "File\2025年度(令和8年3月労務更新)\"

        Dim strPath As String
        strPath = strTarget & "\LpCri.mdb"

        ' Checked before the folder copy, so without it no folder is made.
        Dim strValPath As String
        strValPath = gsAppPath & "LpData2025R0803.mdb"

        If System.IO.File.Exists(strValPath) = False Then
            GoTo _Exit
        End If

        ' When the folder already exists, nothing is copied. The else branch creates it by copying
        ' every file of the source folder.
        If System.IO.Directory.Exists(strTarget) = True Then

            ' With nVersion 0, an existing folder ends the routine, so the LpSet and LpSetMinPrice
            ' registration below runs only when this call created the folder.
            If nVersion = 0 Then
                GoTo _Exit
            End If

            ' すでに作成されていた場合はバージョンを確認して終了する
            clsTarget.ConnectionPath = strPath
            clsTarget.ConnectionOpen()

            Dim strVersion As String
            ' The trailing comma lets the IndexOf tests match a token at the end of the list. For
            ' example, ",労務更新R0803,労務更新R0803B" becomes "...R0803,...R0803B,", which contains both
            ' ",労務更新R0803," and ",労務更新R0803B,", so the routine exits.
            strVersion = clsTarget.ExecuteScalarString("SELECT Comment FROM Version") & ","
            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

            If strVersion.IndexOf(",労務更新R0803,") > -1 AndAlso strVersion.IndexOf(",労務更新R0803B,") > -1 Then
                GoTo _Exit
            End If

        Else

            ' 標準積算価格DBを作成する
            ModuleProc.MultiFileCopy(strOrg & "*.*", strTarget, True, False, ".old")

        End If



        ' LpDataを開く
        clsInst.ConnectionPath = strValPath
        clsInst.ConnectionOpen()

        ' If the copy produced no LpCri.mdb, the price update is skipped. With nVersion 0, the
        ' registration below still runs.
        If System.IO.File.Exists(strPath) = True Then
            ' 目的DBに接続する
            ' バックアップする
            ModuleProc.MakeBackupFile(strPath, False)
            clsTarget.ConnectionPath = strPath
            clsTarget.ConnectionOpen()
            ' 労務費を更新する
            UpdateRoumuPrice(clsInst, clsTarget)

            ' RoumuHosei is copied after UpdateRoumuPrice has run on the same pair of connections.
            ModuleProc.CopyTable(clsInst, clsTarget, "RoumuHosei")

            ' バージョンを更新
            ModuleProc.LetDBVersionComment(clsTarget, ",労務更新R0803", True)
            ' The second comment is appended only for nVersion 1. That is what the early-exit test
            ' above looks for together with the first comment.
            If nVersion = 1 Then
                ModuleProc.LetDBVersionComment(clsTarget, ",労務更新R0803B", True)
            End If

            ' 目的DBを閉じる
            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()
        End If

        ' LpDataを閉じる
        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

        '_2025年度の名称を更新し、最低制限価格DBPath2に登録する
        If nVersion = 0 Then
            ' LpSet
            clsTarget.ConnectionPath = gsTargetPath & "File\LpSet.mdb"
            ' clsTarget is reused in turn for LpSet.mdb and then for LpSetMinPrice.mdb, each
            ' opened and disposed separately.
            clsTarget.ConnectionOpen()
            ' 年度名称
            clsTarget.Execute("UPDATE Environ Set SetName='2025年度(令和8年3月労務更新)' WHERE [ID]=110;")
            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()
            ' LpSetMinPrice
            clsTarget.ConnectionPath = gsTargetPath & "File\LpSetMinPrice.mdb"
            clsTarget.ConnectionOpen()
            ' 最低制限価格DBパスを設定
            If clsTarget.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';") = 0 Then
                ' A count of 0 inserts the Type 1 row and otherwise updates it, so repeated runs
                ' leave a single value rather than duplicate rows.
                clsTarget.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2025年度(令和8年3月労務更新)');")
            Else
                clsTarget.Execute("UPDATE Setting SET StrValue='2025年度(令和8年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
            End If
            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()
        End If

' This label is also reached from the two early exits above, before any connection is opened.
_Exit:
        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Updates LpVal.mdb in each data folder with Special_Package and the wrapped Val820s copy, and
    ''' stamps 2025,1,2.
    ''' </summary>
    Friend Sub Update2025ValR0803()

        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim nRow As Integer
        Dim strSelImportDbPath As String
        Dim strSelTargetDbPath As String

        Dim strMsgFirst As String


        ' インストール元の場所
        strSelImportDbPath = gsAppPath & "LpVal2025R0803.mdb"
        If System.IO.File.Exists(strSelImportDbPath) = False Then
            GoTo _Exit
        End If

        clsInst.ConnectionPath = strSelImportDbPath
        clsInst.ConnectionOpen()

        ' 表示
        strMsgFirst = DialogWait.Message2

        Dim astr_LpValFolder() As String
        astr_LpValFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For nRow = 0 To astr_LpValFolder.Length - 1

            ' The folder made by Update2025CriR0804 is excluded here too. Update2025ValR0804
            ' updates that folder on its own.
            If astr_LpValFolder(nRow).EndsWith("2024年度") OrElse astr_LpValFolder(nRow).EndsWith("2026年度(一部更新)") Then
                Continue For
            End If

            strSelTargetDbPath = AddYenMark(astr_LpValFolder(nRow)) & "LpVal.mdb"
            If System.IO.File.Exists(strSelTargetDbPath) = False Then
                Continue For
            End If

            clsTarget.ConnectionPath = strSelTargetDbPath
            clsTarget.ConnectionOpen()

            ' Folders already at 2025,1,2 are skipped. Update2025ValR0711 stamps only 2025,1,1, so
            ' a folder it updated still qualifies here.
            If ModuleProc.CheckDBVersion(clsTarget, 2025, 1, 2) = True Then
                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()
                Continue For
            End If

            clsTarget.ConnectionClose()

            If CheckFileAccessOnServer(strSelTargetDbPath) = True Then
                Exit For
            End If

            ' バックアップする
            ModuleProc.MakeBackupFile(strSelTargetDbPath, False)

            ' 目的のDBを開く
            clsTarget.ConnectionPath = strSelTargetDbPath
            clsTarget.ConnectionOpen()

            ' The same three steps are repeated in Update2025ValR0804 for the new folder.
            ModuleProc.CopyTable(clsInst, clsTarget, "Special_Package", , "SpecialCode")
            ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val820s")
            ModuleProc.CopyTable(clsInst, clsTarget, "Val820s", , "ValCode")
            ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val820s")

            'バージョンを更新
            ModuleProc.LetDBVersionString(clsTarget, "2025,1,2")

            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        Next

        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

_Exit:
        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Third package step: it copies the same two tables as Update2025PackageR0712, but checks and
    ''' stamps 2025,1,3.
    ''' </summary>
    Friend Sub Update2025PackageR0803()
        On Error Resume Next
        If Err.Number <> 0 Then Err.Clear()

        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strPath As String
        Dim strTargetPath As String

        ' インストール元の場所
        strPath = gsAppPath & "LpPackage2025R0803.mdb"
        If System.IO.File.Exists(strPath) = False Then
            Exit Sub
        End If

        ' インストール元を開く
        clsInst.ConnectionPath = strPath
        clsInst.ConnectionOpen()

        ' インストール先
        strTargetPath = gsTargetPath & "File\LpPackage.mdb"

        If System.IO.File.Exists(strTargetPath) = True Then

            clsTarget.ConnectionPath = strTargetPath
            clsTarget.ConnectionOpen()

            ' バージョンチェック
            If ModuleProc.CheckDBVersion(clsTarget, 2025, 1, 3) = True Then

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            Else
                clsTarget.ConnectionClose()

                ' バックアップする
                ModuleProc.MakeBackupFile(strTargetPath, False)

                clsTarget.ConnectionPath = strTargetPath
                clsTarget.ConnectionOpen()

                ModuleProc.CopyTable(clsInst, clsTarget, "ConvertBookPackageVal", , "Pref")
                ModuleProc.CopyTable(clsInst, clsTarget, "ConvertBookSpecialVal", , "Pref")

                'バージョンを更新
                ModuleProc.LetDBVersionString(clsTarget, "2025,1,3")

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If

        End If

        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Copies the chosen folder to 2026年度(一部更新) and sets its labour prices from the regions and
    ''' rates of page 3.
    ''' </summary>
    Friend Sub Update2025CriR0804()
        ' Errors are swallowed, so a failed copy or update continues to the following steps.
        On Error Resume Next

        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strTarget As String
        ' The new folder is a sibling of gsDbPath, built from its parent directory. The R0804 Val
        ' and Exp routines build the same path.
        strTarget = GetUpperDir(gsDbPath) & "2026年度(一部更新)\"

        ' 2026年度(一部更新)を作成する
        ModuleProc.MultiFileCopy(gsDbPath & "*.*", strTarget, True, False, ".old")

        ' The copy above runs before the existence test below, so the folder is created even when
        ' the LpData installer file is missing.
        Dim strPath As String
        strPath = strTarget & "LpCri.mdb"

        Dim strValPath As String
        strValPath = gsAppPath & "LpData2025R0804.mdb"

        If System.IO.File.Exists(strValPath) = False OrElse System.IO.File.Exists(strPath) = False Then
            GoTo _Exit
        End If

        ' LpDataを開く
        clsInst.ConnectionPath = strValPath
        clsInst.ConnectionOpen()

        ' 目的DBに接続する
        clsTarget.ConnectionPath = strPath
        clsTarget.ConnectionOpen()

        ' 画面で指定した地区を登録する
        Dim nIndex As Integer
        Dim sKen As String
        Dim nPercent As Integer
        Dim nRate(9) As Integer
        ' sKen and nPercent are reset on every pass, so an index that GetData leaves unset keeps
        ' an empty name (no row update) and a rate of 100 (no scaling).
        For nIndex = 0 To 9
            sKen = ""
            nPercent = 100
            DialogCri.GetData(nIndex, sKen, nPercent)
            nRate(nIndex) = nPercent
            If sKen <> "" Then
                ' Row ID is the index plus one. For example, index 2 with region X at 90 writes
                ' "単価3,X,90" to row 3.
                clsTarget.Execute("UPDATE 地区名 SET コメント=? WHERE [ID]=?;", "単価" & (nIndex + 1) & "," & sKen & "," & nPercent, nIndex + 1)
            End If
        Next

        ' 労務費を更新する
        UpdateRoumuPrice(clsInst, clsTarget)

        ' 掛け率を掛ける
        For nIndex = 0 To 9
            ' The rates are applied after UpdateRoumuPrice, so they scale the freshly written
            ' prices. A rate of 100 is skipped because it would leave the prices unchanged.
            If nRate(nIndex) <> 100 Then
                ' INT truncates toward a whole number. For example, Price3 = 12345 at rate 90
                ' becomes INT(12345*90/100) = INT(11110.5) = 11110.
                clsTarget.Execute("UPDATE Cri SET Price" & (nIndex + 1) & "=INT(Price" & (nIndex + 1) & "*?/100);", nRate(nIndex))
            End If
        Next

        ' RoumuHosei is copied after the rate scaling, in the same order used by
        ' Update2025CriR0803.
        ModuleProc.CopyTable(clsInst, clsTarget, "RoumuHosei")

        ' バージョンを更新
        ModuleProc.LetDBVersionComment(clsTarget, ",メンテナンスR0804", True)

        ' 目的DBを閉じる
        clsTarget.ConnectionClose()
        clsTarget.ConnectionDispose()

        ' LpDataを閉じる
        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

_Exit:
        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Updates LpVal.mdb in the folder created by Update2025CriR0804. If that routine has not run,
    ''' the target file is missing and nothing happens.
    ''' </summary>
    Friend Sub Update2025ValR0804()

        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strSelImportDbPath As String
        Dim strSelTargetDbPath As String

        ' インストール元の場所
        strSelImportDbPath = gsAppPath & "LpVal2025R0804.mdb"
        strSelTargetDbPath = GetUpperDir(gsDbPath) & "2026年度(一部更新)\LpVal.mdb"
        If System.IO.File.Exists(strSelImportDbPath) = False OrElse System.IO.File.Exists(strSelTargetDbPath) = False Then
            GoTo _Exit
        End If

        ' A True result exits before either connection is opened.
        If CheckFileAccessOnServer(strSelTargetDbPath) = True Then
            GoTo _Exit
        End If

        clsInst.ConnectionPath = strSelImportDbPath
        clsInst.ConnectionOpen()

        ' 目的のDBを開く
        clsTarget.ConnectionPath = strSelTargetDbPath
        clsTarget.ConnectionOpen()

        ' Same copy sequence as Update2025ValR0803, but it marks the file with a version comment
        ' instead of a version string and does no version pre-check.
        ModuleProc.CopyTable(clsInst, clsTarget, "Special_Package", , "SpecialCode")
        ModuleProc.HikitugiUserDataBefore(clsInst, clsTarget, "Val820s")
        ModuleProc.CopyTable(clsInst, clsTarget, "Val820s", , "ValCode")
        ModuleProc.HikitugiUserDataAfter(clsInst, clsTarget, "Val820s")

        'バージョンを更新
        ModuleProc.LetDBVersionComment(clsTarget, ",メンテナンスR0804", True)

        clsTarget.ConnectionClose()
        clsTarget.ConnectionDispose()

        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

_Exit:
        If Err.Number <> 0 Then Err.Clear()

    End Sub

    ''' <summary>
    ''' Updates LpExp.mdb in the R0804 folder, choosing the Expenses variant from that folder's own
    ''' LpCri.mdb.
    ''' </summary>
    Friend Sub Update2025ExpR0804()
        On Error Resume Next
        Dim clsInst As New ClassHandleDatabase
        Dim clsTarget As New ClassHandleDatabase

        Dim strTarget As String
        Dim strSelImportDbPath As String
        Dim strSelTargetDbPath As String

        ' インストール元の場所
        strTarget = GetUpperDir(gsDbPath) & "2026年度(一部更新)\"
        strSelImportDbPath = gsAppPath & "LpExp2025R0804.mdb"
        strSelTargetDbPath = strTarget & "LpExp.mdb"
        If System.IO.File.Exists(strSelImportDbPath) = False OrElse System.IO.File.Exists(strSelTargetDbPath) = False Then
            GoTo _Exit
        End If

        If CheckFileAccessOnServer(strSelTargetDbPath) = True Then
            GoTo _Exit
        End If

        ' インストール元を開く
        clsInst.ConnectionPath = strSelImportDbPath
        clsInst.ConnectionOpen()

        ' 目的のDBを開く
        clsTarget.ConnectionPath = strSelTargetDbPath
        clsTarget.ConnectionOpen()

        ' The check reads the LpCri.mdb copied into the new folder, not the one in gsDbPath.
        ' ExpOption is copied the same way in both cases.
        If CheckIsKumamoto(strTarget & "LpCri.mdb") = True Then
            ModuleProc.CopyTable(clsInst, clsTarget, "Expenses_HisaiK,Expenses", , "Big,Mdl")
        Else
            ModuleProc.CopyTable(clsInst, clsTarget, "Expenses", , "Big,Mdl")
        End If
        ModuleProc.CopyTable(clsInst, clsTarget, "ExpOption", , "Big,Mdl")

        'バージョンを更新
        ModuleProc.LetDBVersionComment(clsTarget, ",メンテナンスR0804", True)

        clsTarget.ConnectionClose()
        clsTarget.ConnectionDispose()

        ' インストール元を閉じる
        clsInst.ConnectionClose()
        clsInst.ConnectionDispose()

_Exit:
        If Err.Number <> 0 Then Err.Clear()

    End Sub

End Module
