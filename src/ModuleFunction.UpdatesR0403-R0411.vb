' Brings the user's data databases under the File folder of gsTargetPath up to later data
' releases, mostly by copying rows from an .mdb shipped in gsAppPath into each matching LpCri.mdb.
' The subs share gsAppPath and gsTargetPath and follow one pattern: check that the source exists,
' keep a backup of the target, open it through ClassHandleDatabase, copy or update tables, then
' record what was applied as a version comment, a version string or a marker .ini file. Every sub
' runs under On Error Resume Next, so a failing statement is skipped and the error is cleared at
' the end rather than reported.
Option Strict Off
Option Explicit On

Partial Module ModuleFunction

    ''' <summary>
    ''' 2021年度(令和4年3月労務更新)更新
    ''' </summary>
    Friend Sub Update2021CriR0403(nVersion As Integer)

        ' Brings the 2021 data up to the March labour-price revision in a separate folder, made
        ' the first time by copying the 2021年度 folder, then points the settings databases at that
        ' folder. nVersion 0 does nothing once the folder exists; nVersion 1 also adds the
        ' 労務更新R0403B tag and copies LpUpdatedR0403R2.ini.
        On Error Resume Next

        Dim pSourceDb As New ClassHandleDatabase
        Dim pTargetDb As New ClassHandleDatabase

        Dim sCriPath As String = gsTargetPath & "File\" & "2021年度\"
        Dim sCriMainPath As String = gsTargetPath & "File\" & "2021年度(令和4年3月労務更新)\"

        Dim sCriPath_Target As String = sCriMainPath & "\LpCri.mdb"

        ' bDo is never changed, so the settings block below always runs once the sub gets past its
        ' early returns.
        Dim bDo As Boolean = True
        Dim bRet As Boolean
        Dim sSourceDbPath As String

        ' Checked before the folder copy, so without it no folder is made.
        sSourceDbPath = gsAppPath & "LpData2021R0403.mdb"

        If Not System.IO.File.Exists(sSourceDbPath) Then
            Return
        End If

        If System.IO.Directory.Exists(sCriMainPath) Then
            If nVersion = 0 Then
                Return
            End If

            pTargetDb.ConnectionPath = sCriPath_Target

            pTargetDb.ConnectionOpen("")

            Dim sVersion As String = pTargetDb.ExecuteScalarString("SELECT Comment FROM Version") & ","
            pTargetDb.ConnectionClose("")
            pTargetDb.ConnectionDispose()
            ' The added trailing comma lets the last tag match too. A Comment of
            ' ",労務更新R0403,労務更新R0403B" becomes ",労務更新R0403,労務更新R0403B,", which holds both
            ' ",労務更新R0403," and ",労務更新R0403B,", so the sub returns. A Comment of ",労務更新R0403"
            ' matches only the first, so the update runs again.
            If sVersion.IndexOf(",労務更新R0403,") > -1 AndAlso sVersion.IndexOf(",労務更新R0403B,") > -1 Then
                Return

            End If

        ElseIf MultiFileCopy(sCriPath & "*.*", sCriMainPath, True, False, ".old") = False Then
            ' Reached only when the folder is missing: the whole 2021年度 folder is copied into it
            ' first, and if MultiFileCopy reports failure nothing else is touched.
            Return
        End If

        pSourceDb.ConnectionPath = sSourceDbPath
        pSourceDb.ConnectionOpen("")

        If System.IO.File.Exists(sCriPath_Target) Then

            ' The backup is taken before this sub opens the target, and only when LpCri.mdb
            ' exists; without it only the settings below change.
            MakeBackupFile(sCriPath_Target, False)

            pTargetDb.ConnectionPath = sCriPath_Target
            pTargetDb.ConnectionOpen("")

            '見積価格
            UpdateRoumuPrice(pSourceDb, pTargetDb)

            bRet = CopyTable(pSourceDb, pTargetDb, "RoumuHosei", "", "")

            ' The tags are appended to the Version Comment that the check near the top reads on a
            ' later call with nVersion other than 0.
            LetDBVersionComment(pTargetDb, ",労務更新R0403", True)
            If nVersion = 1 Then
                LetDBVersionComment(pTargetDb, ",労務更新R0403B", True)
            End If


            pTargetDb.ConnectionClose("")
            pTargetDb.ConnectionDispose()
        End If

        pSourceDb.ConnectionClose("")
        pSourceDb.ConnectionDispose()

        If bDo = True Then
            ' pTargetDb is reused for each settings database by setting ConnectionPath again after
            ' every close and dispose.
            pTargetDb.ConnectionPath = gsTargetPath & "File\LpSet.mdb"
            pTargetDb.ConnectionOpen("")
            pTargetDb.Execute("UPDATE Environ Set SetName='2021年度(令和4年3月労務更新)' WHERE [ID]=110;")
            pTargetDb.ConnectionClose("")
            pTargetDb.ConnectionDispose()

            pTargetDb.ConnectionPath = gsTargetPath & "File\LpSetMinPrice.mdb"
            pTargetDb.ConnectionOpen("")

            ' The 制限価格DbPath2 row is inserted when the count is 0 and overwritten otherwise, so a
            ' repeated run does not add a second row.
            If pTargetDb.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';") = 0 Then
                pTargetDb.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2021年度(令和4年3月労務更新)')")
            Else
                pTargetDb.Execute("UPDATE Setting SET StrValue='2021年度(令和4年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
            End If
            pTargetDb.ConnectionClose("")
            pTargetDb.ConnectionDispose()

            If nVersion = 1 Then
                If System.IO.File.Exists(gsAppPath & "LpUpdatedR0403R2.ini") Then
                    ' An LpUpdatedR0403R2.ini already in the target is left as it is.
                    If Not System.IO.File.Exists(gsTargetPath & "LpUpdatedR0403R2.ini") Then
                        System.IO.File.Copy(gsAppPath & "LpUpdatedR0403R2.ini", gsTargetPath & "LpUpdatedR0403R2.ini")
                    End If
                End If
            End If

        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' 2021年度(令和4年3月労務更新)更新
    ''' </summary>
    Friend Sub Update2021CriR0403B()

        ' Adds the 労務更新R0403B price update to each LpCri.mdb directly under File that has the
        ' R0403 tag but not the B tag, whatever its folder name; databases without R0403 are
        ' passed over.
        On Error Resume Next

        Dim pSourceDb As New ClassHandleDatabase
        Dim pTargetDb As New ClassHandleDatabase
        Dim sSourceDbPath As String

        Dim bRet As Boolean

        sSourceDbPath = gsAppPath & "LpCri2021R0403B.mdb"

        If Not System.IO.File.Exists(sSourceDbPath) Then
            Return
        End If

        pSourceDb.ConnectionPath = sSourceDbPath
        pSourceDb.ConnectionOpen("")


        Dim sFolder As String = gsTargetPath & "File\"
        Dim sFolderAry() As String = System.IO.Directory.GetDirectories(sFolder)
        Dim nCou As Integer
        Dim sCriPath2 As String

        For nCou = 0 To sFolderAry.Length - 1
            sCriPath2 = AddYenMark(sFolderAry(nCou)) & "LpCri.mdb"
            If System.IO.File.Exists(sCriPath2) Then
                pTargetDb.ConnectionPath = sCriPath2
                pTargetDb.ConnectionOpen("")

                Dim sVersion As String = pTargetDb.ExecuteScalarString("SELECT Comment FROM Version") & ","

                If sVersion.IndexOf(",労務更新R0403,") > -1 AndAlso sVersion.IndexOf(",労務更新R0403B,") = -1 Then
                    ' The connection is closed for MakeBackupFile and opened again on the same
                    ' path before the prices are written.
                    pTargetDb.ConnectionClose("")
                    MakeBackupFile(sCriPath2, False)

                    pTargetDb.ConnectionPath = sCriPath2
                    pTargetDb.ConnectionOpen("")

                    '見積価格
                    UpdateRoumuPrice(pSourceDb, pTargetDb)

                    LetDBVersionComment(pTargetDb, ",労務更新R0403B", True)
                End If

                ' Reached for every LpCri.mdb found, updated or not, so each connection opened in
                ' the loop is closed before the next folder.
                pTargetDb.ConnectionClose("")
                pTargetDb.ConnectionDispose()
            End If
        Next nCou

        pSourceDb.ConnectionClose("")
        pSourceDb.ConnectionDispose()

        ' Runs even when no database was updated; if the .ini is already in the target, File.Copy
        ' raises an error, which the Err check below clears.
        System.IO.File.Copy(gsAppPath & "LpUpdatedR0403R2.ini", gsTargetPath & "LpUpdatedR0403R2.ini")

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Makes sure the 印刷 table of Cover\LpCoverUser.mdb has six user-setting rows with Ptn1 11 to
    ''' 16 and Ptn2 0, adding only the missing ones, after a backup of the file.
    ''' </summary>
    Friend Sub Update2022LpCoverUser()

        On Error Resume Next

        Dim pCoverDB As New ClassHandleDatabase
        Dim sCoverDBPath As String = gsTargetPath & "Cover\LpCoverUser.mdb"

        If System.IO.File.Exists(sCoverDBPath) Then

            MakeBackupFile(sCoverDBPath, False)

            pCoverDB.ConnectionPath = sCoverDBPath
            pCoverDB.ConnectionOpen("")

            For cnt As Integer = 11 To 16
                ' A found row returns its Ptn1, at least 11, so 0 is read as absent. For cnt 13
                ' the inserted Ptn_Nm is "ユーザー設定３": 13 - 10 = 3, made full-width by StrConv.
                If pCoverDB.ExecuteScalarInteger("SELECT Ptn1 FROM 印刷 WHERE [Ptn1]=" & cnt.ToString & " AND [Ptn2]=0;") = 0 Then
                    pCoverDB.Execute("INSERT INTO 印刷 (Ptn1,Ptn2,Ptn_Nm,Ptn3,Flg,種別) VALUES (" & cnt.ToString & ",0,'" & _
                    "ユーザー設定" & StrConv((cnt - 10).ToString, VbStrConv.Wide) & _
                    "',0,1,0)")
                End If
            Next cnt

            pCoverDB.ConnectionClose("")
            pCoverDB.ConnectionDispose()
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Replaces 2022年度\LpCri.mdb with the LpCri.mdb in gsAppPath, keeping the old file as a dated
    ''' .old backup, then runs LpHikitugi.exe and copies the LpUpdatedR0410.ini marker, whose
    ''' presence makes later calls only show a message. sValue must pass CheckNumberB before
    ''' anything is touched.
    ''' </summary>
    Friend Sub Update2022CopyCriValR0410(sValue As String)
        On Error Resume Next

        If Not CheckNumberB(sValue) Then
            MsgBox("登録されている情報が違います。処理を中止します。", , "確認メッセージ")
            Return
        End If

        Dim sFlgFileName As String = gsTargetPath & "LpUpdatedR0410.ini"

        If Not System.IO.File.Exists(sFlgFileName) Then

            ' sMake is the current date as yyyyMMdd followed by 9999, twelve characters; it names
            ' the backup and is passed to LpHikitugi.exe.
            Dim sMake As String = ModuleProc.FormatDate(Now, "yyyyMMdd") & "9999"

            Dim sAppPath As String = gsAppPath
            Dim sTargetPath As String = gsTargetPath & "File\" & "2022年度\"
            Dim sSourceDbPath As String
            Dim sTargetDbPath As String

            Dim bRet As Boolean
            Dim nCou As Integer
            Dim bFlg As Boolean
            Dim sDbName As String

            Dim nNo As Integer
            Dim sBackupFileName As String
            Dim sNewBackupFileName As String

            ' Repeats until CheckFileAccess accepts every listed file; each OK click retries, and
            ' Cancel leaves with nothing changed.
            Do
                bFlg = False
                For nCou = 1 To 1

                    ' Choose with one name makes the list just LpCri; another file needs another
                    ' name in Choose and a higher upper bound here and in the copy loop below.
                    sDbName = ThatsNull(Choose(nCou, "LpCri")) & ".mdb"
                    sTargetDbPath = sTargetPath & sDbName

                    If Not CheckFileAccess(sTargetDbPath) Then
                        bFlg = True
                        If MsgBox("更新対象のファイルが使用中です。（" & sDbName & "）" & vbCrLf & _
                                   "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" & vbCrLf & vbCrLf & _
                                   "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。", MsgBoxStyle.OkCancel, gsAppTitle) = MsgBoxResult.Cancel Then
                            Return
                        End If

                        Exit For
                    End If
                Next nCou
            Loop Until bFlg = False

            For nCou = 1 To 1

                sDbName = ThatsNull(Choose(nCou, "LpCri"))
                sSourceDbPath = sAppPath & sDbName & ".mdb"
                sTargetDbPath = sTargetPath & sDbName & ".mdb"

                If System.IO.File.Exists(sSourceDbPath) AndAlso System.IO.File.Exists(sTargetDbPath) Then

                    sBackupFileName = sDbName & sMake & ".old"

                    ' A backup already holding today's name is moved to the first free name from
                    ' LpCri<sMake>-1.old to -100.old, so the new backup can take the plain name.
                    If System.IO.File.Exists(sTargetPath & sBackupFileName) Then
                        For nNo = 1 To 100
                            sNewBackupFileName = sDbName & sMake & "-" & nNo.ToString & ".old"
                            If Not System.IO.File.Exists(sTargetPath & sNewBackupFileName) Then
                                Rename(sTargetPath & sBackupFileName, sTargetPath & sNewBackupFileName)
                                Exit For
                            End If
                        Next nNo
                    End If

                    If System.IO.File.Exists(sTargetPath & sDbName & ".mdb") Then
                        ' If all hundred names were taken, the earlier backup still holds
                        ' sBackupFileName, and this rename raises an error that ends the sub just
                        ' below.
                        Rename(sTargetPath & sDbName & ".mdb", sTargetPath & sBackupFileName)
                    End If
                    ' A file whose rename failed has no backup: it is kept, and without the marker
                    ' file a later run tries again.
                    If Err.Number Then Err.Clear() : Exit Sub

                    ' File.Copy does not overwrite, so any LpCri.mdb left is deleted first.
                    If System.IO.File.Exists(sTargetPath & sDbName & ".mdb") Then
                        Kill(sTargetPath & sDbName & ".mdb")
                    End If

                    System.IO.File.Copy(sSourceDbPath, sTargetPath & sDbName & ".mdb")
                    ' A failed copy puts the backup back, and without the marker file a later run
                    ' tries again.
                    If Err.Number Then
                        Err.Clear()
                        If System.IO.File.Exists(sTargetPath & sDbName & ".mdb") Then Kill(sTargetPath & sDbName & ".mdb")
                        Rename(sTargetPath & sBackupFileName, sTargetPath & sDbName & ".mdb")
                        Exit Sub
                    End If
                    gclsHandleDao.ChangeMdb(sTargetPath & sDbName & ".mdb")

                End If
            Next nCou

            ' Runs after the copy loop even when a source or target file was missing and nothing
            ' was replaced; the same sMake that names the backup goes first on the command line.
            Call ExecuteFile(gsTargetPath & "LpHikitugi.exe", sMake & " NoMessage", True, ProcessWindowStyle.Hidden)

            ' Copied last, so a run that left through an earlier Exit Sub is repeated in full next
            ' time.
            System.IO.File.Copy(gsAppPath & "LpUpdatedR0410.ini", gsTargetPath & "LpUpdatedR0410.ini")
        Else
            MsgBox("すでに2022年10月版は適用されています。", , "確認メッセージ")
        End If

        If Err.Number Then
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' 2022年度(令和4年11月改正)更新
    ''' </summary>
    Friend Sub Update2022CriR0411()

        ' Applies version 2022,1,1 to the LpCri.mdb in each File subfolder except one whose path
        ' ends in 2021年度, skipping databases for which CheckDBVersion already reports that
        ' version.
        On Error Resume Next

        Dim pSourceDb As New ClassHandleDatabase
        Dim pTargetDb As New ClassHandleDatabase
        Dim sSourceDbPath As String

        Dim bRet As Boolean

        sSourceDbPath = gsAppPath & "LpCri2022R0411.mdb"

        If System.IO.File.Exists(sSourceDbPath) = False Then
            Return
        End If

        pSourceDb.ConnectionPath = sSourceDbPath
        pSourceDb.ConnectionOpen("")

        ' The starting message is kept so each folder's suffix replaces the previous one instead
        ' of piling up; it is not put back after the loop.
        Dim sMessage2 As String = DialogWait.Message2

        Dim sFolder As String = gsTargetPath & "File\"
        Dim sFolderAry() As String = System.IO.Directory.GetDirectories(sFolder)
        Dim nCou As Integer
        Dim sCriPath2 As String

        For nCou = 0 To sFolderAry.Length - 1
            ' The test is on the end of the path: File\2021年度 is skipped, but
            ' File\2021年度(令和4年3月労務更新) ends in a bracket and is updated.
            If sFolderAry(nCou).EndsWith("2021年度") = False Then
                sCriPath2 = AddYenMark(sFolderAry(nCou)) & "LpCri.mdb"
                If System.IO.File.Exists(sCriPath2) Then
                    pTargetDb.ConnectionPath = sCriPath2
                    pTargetDb.ConnectionOpen("")

                    If CheckDBVersion(pTargetDb, 2022, 1, 1) = False Then
                        pTargetDb.ConnectionClose("")
                        MakeBackupFile(sCriPath2, False)

                        pTargetDb.ConnectionPath = sCriPath2
                        pTargetDb.ConnectionOpen("")

                        Dim sAddMessage As String = " / " & System.IO.Path.GetFileName(sFolderAry(nCou)) & "フォルダ"
                        DialogWait.Message2 = sMessage2 & sAddMessage

                        '7月改正における標準歩掛、積上工多位中分類名名称変更
                        'まとめてコピー
                        bRet = CopyTable(pSourceDb, pTargetDb, "ChangeCode", "", "")

                        bRet = CopyTable(pSourceDb, pTargetDb, "Cri", "", "Code")

                        CopyCriPrice(pSourceDb, pTargetDb, "Cri")

                        bRet = DeleteTable(pSourceDb, pTargetDb, "Cri_Delete,Cri", "", "Code")

                        ' The relation tables, keyed by CodeS and CodeK, are copied only when
                        ' CheckIsKensetsubukka holds for the target.
                        If CheckIsKensetsubukka(pTargetDb) Then
                            bRet = CopyTable(pSourceDb, pTargetDb, "Cri_IndRelation", "", "CodeS,CodeK")
                            bRet = CopyTable(pSourceDb, pTargetDb, "Cri_Relation", "", "CodeS,CodeK")
                        End If

                        ' Written after all copies, with the same 2022,1,1 that CheckDBVersion is
                        ' asked about above.
                        LetDBVersionString(pTargetDb, "2022,1,1", "")
                    End If

                    pTargetDb.ConnectionClose("")
                    pTargetDb.ConnectionDispose()
                End If
            End If
        Next nCou

        pSourceDb.ConnectionClose("")
        pSourceDb.ConnectionDispose()

        If Err.Number Then
            Err.Clear()
        End If
    End Sub
End Module
