' Applies dated data updates to the Access databases under gsTargetPath's File folder, taking the
' data from update .mdb files in gsAppPath. Each routine opens its source through
' ClassHandleDatabase and picks its targets. It skips a target already marked in its Version
' comment or passing CheckDBVersion. Otherwise it runs MakeBackupFile, copies tables and writes
' the new marker or version. Every routine runs under On Error Resume Next, so a failing statement
' is skipped and Err is cleared on exit. Some steps also copy .ini files from gsAppPath into
' gsTargetPath, and the R0503B routine relies on the comment markers written by the R0503 routine.
Option Strict Off
Option Explicit On

Imports System.IO
Imports EldeBex.LpHandleDao

Partial Module ModuleFunction

#Region "内部変数"
#End Region

    ''' <summary>
    ''' nVersion 0 stops as soon as the target folder exists. 1 also writes the R0503B marker and
    ''' copies LpUpdatedR0503R2.ini. Any other nonzero value runs the update with only the R0503
    ''' marker.
    ''' </summary>
    Friend Sub Update2022CriR0503(nVersion As Integer)
        ' Errors do not stop the routine: a failed open, query or copy is skipped and the next
        ' statement runs.
        On Error Resume Next

        Dim clsSDB As New ClassHandleDatabase
        Dim clsTDB As New ClassHandleDatabase

        Dim sSource As String = gsTargetPath & "File\2022年度\"
        Dim sTarget As String = gsTargetPath & "File\2022年度(令和5年3月労務更新)\"
        Dim sTargetMdb As String = sTarget & "\LpCri.mdb"

        Dim sWork As String

        Dim bFirst As Boolean = True

        Dim sComment As String
        ' This exit comes before the folder copy, so without the file no folder is made and LpSet
        ' and LpSetMinPrice stay unchanged.
        sWork = gsAppPath & "LpData2022R0503.mdb"
        If File.Exists(sWork) = False Then
            Exit Sub
        End If

        ' When the folder is missing, it is first filled from the 2022年度 folder. Existing files
        ' are then set aside with a .old suffix, and the update below runs on that copy.
        If Directory.Exists(sTarget) Then
            If nVersion = 0 Then
                Exit Sub
            End If

            'データベースファイルを開く
            clsTDB.ConnectionPath = sTargetMdb
            clsTDB.ConnectionOpen("")

            'コメント取得
            sComment = clsTDB.ExecuteScalarString("SELECT Comment FROM Version") & ","
            clsTDB.ConnectionClose("")
            clsTDB.ConnectionDispose()

            ' The comma appended to the comment lets the last entry match the comma-delimited
            ' search. For example, ",労務更新R0503" becomes ",労務更新R0503,", which contains the R0503
            ' pattern but not the R0503B one. So the update runs again, and only a comment holding
            ' both markers exits here.
            If sComment.IndexOf(",労務更新R0503,") > -1 AndAlso sComment.IndexOf(",労務更新R0503B,") > -1 Then
                Exit Sub
            End If
        Else
            'フォルダーコピー
            MultiFileCopy(sSource & "*.*", sTarget, True, False, ".old")
        End If

        clsSDB.ConnectionPath = sWork
        clsSDB.ConnectionOpen("")

        ' Without LpCri.mdb, no price data is written, but the LpSet and LpSetMinPrice settings
        ' below are still changed.
        If File.Exists(sTargetMdb) Then
            'バックアップファイル作成
            MakeBackupFile(sTargetMdb, False)

            clsTDB.ConnectionPath = sTargetMdb
            clsTDB.ConnectionOpen("")

            '労務単価・補正
            UpdateRoumuPrice(clsSDB, clsTDB)

            '労務補正
            CopyTable(clsSDB, clsTDB, "RoumuHosei", "", "")

            ' The markers are passed with a leading comma so that they match the ",name," search
            ' above on later runs.
            Call LetDBVersionComment(clsTDB, ",労務更新R0503", True)
            If nVersion = 1 Then
                Call LetDBVersionComment(clsTDB, ",労務更新R0503B", True)
            End If

            clsTDB.ConnectionClose("")
            clsTDB.ConnectionDispose()

        End If

        clsSDB.ConnectionClose("")
        clsSDB.ConnectionDispose()

        'LpSet.mdb //////////////////////////////////////////////////////////////////////////////////
        clsTDB.ConnectionPath = gsTargetPath & "File\LpSet.mdb"
        ' This runs once the routine gets past the checks above, even when LpCri.mdb was missing.
        ' It points record 110 of Environ at the new folder name.
        clsTDB.ConnectionOpen("")
        clsTDB.Execute("UPDATE Environ Set SetName='2022年度(令和5年3月労務更新)' WHERE [ID]=110;")
        clsTDB.ConnectionClose("")
        clsTDB.ConnectionDispose()

        'LpSetMinPrice.mdb //////////////////////////////////////////////////////////////////////////
        clsTDB.ConnectionPath = gsTargetPath & "File\LpSetMinPrice.mdb"
        clsTDB.ConnectionOpen("")

        ' This is an insert-or-update: the row for 制限価格DbPath2 is created when the count is 0 and
        ' overwritten otherwise, so repeated runs leave one row.
        If clsTDB.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';") = 0 Then
            clsTDB.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2022年度(令和5年3月労務更新)')")
        Else
            clsTDB.Execute("UPDATE Setting SET StrValue='2022年度(令和5年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
        End If

        clsTDB.ConnectionClose("")
        clsTDB.ConnectionDispose()


        ' The marker .ini is copied only when gsTargetPath lacks it, so an existing copy is never
        ' overwritten.
        If nVersion = 1 Then
            If File.Exists(gsAppPath & "LpUpdatedR0503R2.ini") Then
                If File.Exists(gsTargetPath & "LpUpdatedR0503R2.ini") = False Then
                    File.Copy(gsAppPath & "LpUpdatedR0503R2.ini", gsTargetPath & "LpUpdatedR0503R2.ini")
                End If
            End If
        End If

        If Err.Number Then Err.Clear()

    End Sub

    ' ************************************************
    '   機能： 令和5年3月労務更新
    ' ************************************************
    Friend Sub Update2022CriR0503B()
        ' Goes over every folder under File, not just the 2022 one, and updates each LpCri.mdb
        ' that has the R0503 marker but not R0503B.
        On Error Resume Next

        Dim clsSDB As New ClassHandleDatabase
        Dim clsTDB As New ClassHandleDatabase

        Dim sWork As String

        sWork = gsAppPath & "LpCri2022R0503B.mdb"
        If File.Exists(sWork) = False Then
            Exit Sub
        End If

        clsSDB.ConnectionPath = sWork
        clsSDB.ConnectionOpen("")

        Dim sComment As String


        Dim sWkDirs() As String = Directory.GetDirectories(gsTargetPath & "File\")
        Dim i As Integer
        Dim sTargetMdb As String

        For i = 0 To sWkDirs.Length - 1
            sTargetMdb = AddYenMark(sWkDirs(i)) & "LpCri.mdb"
            If File.Exists(sTargetMdb) Then
                clsTDB.ConnectionPath = sTargetMdb
                clsTDB.ConnectionOpen("")

                'コメント取得
                sComment = clsTDB.ExecuteScalarString("SELECT Comment FROM Version") & ","

                ' A comment of ",労務更新R0503" qualifies. ",労務更新R0503,労務更新R0503B" does not, and a
                ' comment with no R0503 marker is left alone.
                If sComment.IndexOf(",労務更新R0503,") > -1 AndAlso sComment.IndexOf(",労務更新R0503B,") = -1 Then
                    ' The connection is closed before MakeBackupFile and reopened after, so the
                    ' backup is made while this code holds no open connection to the file.
                    clsTDB.ConnectionClose("")

                    'バックアップファイル作成
                    MakeBackupFile(sTargetMdb, False)

                    clsTDB.ConnectionPath = sTargetMdb
                    clsTDB.ConnectionOpen("")

                    '労務単価・補正
                    UpdateRoumuPrice(clsSDB, clsTDB)

                    Call LetDBVersionComment(clsTDB, ",労務更新R0503B", True)
                End If

                clsTDB.ConnectionClose("")
                clsTDB.ConnectionDispose()
            End If
        Next

        clsSDB.ConnectionClose("")
        clsSDB.ConnectionDispose()

        ' This copy runs whether or not any folder was updated. Under File.Copy's rules it fails
        ' when the destination already exists, and that error is only cleared at the end.
        File.Copy(gsAppPath & "LpUpdatedR0503R2.ini", gsTargetPath & "LpUpdatedR0503R2.ini")

        If Err.Number Then Err.Clear()

    End Sub


    ' ************************************************
    '   機能： K2022労務更新用パッケージメンテナンスライセンス
    ' ************************************************
    Friend Sub Update2022PackageR0503()
        On Error Resume Next

        Dim clsSDB As New ClassHandleDatabase
        Dim clsTDB As New ClassHandleDatabase

        Dim sSource As String = gsAppPath & "LpPackage2022R0503.mdb"
        If File.Exists(sSource) = False Then
            Exit Sub
        End If

        clsSDB.ConnectionPath = sSource
        clsSDB.ConnectionOpen("")

        Dim sTargetMdb As String = gsTargetPath & "File\LpPackage.mdb"
        If File.Exists(sTargetMdb) Then
            clsTDB.ConnectionPath = sTargetMdb
            clsTDB.ConnectionOpen("")

            ' The package tables are replaced only when CheckDBVersion returns False for 2022,1,2.
            ' Afterward the same triple is written as the version.
            If CheckDBVersion(clsTDB, 2022, 1, 2) = False Then
                clsTDB.ConnectionClose("")

                'バックアップファイル作成
                MakeBackupFile(sTargetMdb, False)

                clsTDB.ConnectionPath = sTargetMdb
                clsTDB.ConnectionOpen("")
                CopyTable(clsSDB, clsTDB, "ConvertBookPackageCri", "", "")
                CopyTable(clsSDB, clsTDB, "ConvertBookPackageVal", "", "")

                LetDBVersionString(clsTDB, "2022,1,2", "")
            End If

            clsTDB.ConnectionClose("")
            clsTDB.ConnectionDispose()
        End If

        clsSDB.ConnectionClose("")
        clsSDB.ConnectionDispose()

        If Err.Number Then Err.Clear()

    End Sub

    ' ************************************************
    '   機能： K2022エクスポートライセンス
    ' ************************************************
    Friend Sub Update2022ExpR0504()
        On Error Resume Next

        Dim i As Integer
        Dim sTargetMdb As String

        Dim clsSDB As New ClassHandleDatabase
        Dim clsTDB As New ClassHandleDatabase

        Dim sSource As String = gsAppPath & "LpExp2022R0504.mdb"
        If File.Exists(sSource) = False Then
            Exit Sub
        End If

        clsSDB.ConnectionPath = sSource
        clsSDB.ConnectionOpen("")

        '部分処理可能にする
        Dim sWkDirs() As String = Directory.GetDirectories(gsTargetPath & "File\")

        For i = 0 To sWkDirs.Length - 1
            ' Folders whose path ends in 2021年度 are skipped, so only LpExp.mdb files in other year
            ' folders are updated.
            If sWkDirs(i).EndsWith("2021年度") = False Then
                sTargetMdb = AddYenMark(sWkDirs(i)) & "LpExp.mdb"
                If File.Exists(sTargetMdb) Then
                    clsTDB.ConnectionPath = sTargetMdb
                    clsTDB.ConnectionOpen("")

                    If CheckDBVersion(clsTDB, 2022, 1, 2) = False Then
                        clsTDB.ConnectionClose("")

                        'バックアップファイル作成
                        MakeBackupFile(sTargetMdb, False)

                        clsTDB.ConnectionPath = sTargetMdb
                        clsTDB.ConnectionOpen("")

                        CopyTable(clsSDB, clsTDB, "ExpOption", "", "Big,Mdl")
                        LetDBVersionString(clsTDB, "2022,1,2", "")
                    End If

                    clsTDB.ConnectionClose("")
                    clsTDB.ConnectionDispose()
                End If
            End If
        Next

        clsSDB.ConnectionClose("")
        clsSDB.ConnectionDispose()


        If Err.Number Then Err.Clear()

    End Sub

    ''' <summary>
    ''' sValue must pass CheckNumberB and LpHikitugi.exe must exist in gsTargetPath. The 2023年度
    ''' LpCri.mdb is then replaced once, with LpUpdatedR0510.ini as the done marker.
    ''' </summary>
    Friend Sub Update2023CopyCriValR0510(sValue As String)
        On Error Resume Next

        Dim sSource As String
        Dim sTarget As String

        Dim sTargetMdb As String
        Dim sBaseName As String

        Dim DateFormat As String
        Dim sAppend As String
        Dim sOldFileName As String
        Dim i As Integer
        Dim j As Integer

        Dim bLoop As Boolean

        If CheckNumberB(sValue) = False Then
            MsgBox("登録されている情報が違います。処理を中止します。", MsgBoxStyle.OkOnly, "確認メッセージ")
            Exit Sub
        End If

        If File.Exists(gsTargetPath & "LpHikitugi.exe") = False Then Exit Sub

        If File.Exists(gsTargetPath & "LpUpdatedR0510.ini") = False Then
            ' The stamp is the current date as yyyyMMdd followed by 9999, 12 characters in all. It
            ' names the backup and is passed to LpHikitugi.exe, so the two match.
            DateFormat = FormatDate(Now(), "yyyyMMdd") & "9999"

            sSource = gsAppPath
            sTarget = gsTargetPath & "File\2023年度\"

            ' This repeats until CheckFileAccess reports LpCri.mdb as accessible. Each round asks
            ' the user to close other programs; Cancel leaves the routine with nothing changed.
            Do
                bLoop = False
                ' Choose with j from 1 to 1 yields only "LpCri", so exactly one file is handled.
                For j = 1 To 1
                    sBaseName = ThatsNull(Choose(j, "LpCri"))

                    sTargetMdb = sBaseName & ".mdb"

                    If CheckFileAccess(sTarget & sTargetMdb) = False Then
                        bLoop = True
                        ' The server suffix only changes the name shown in the message, because
                        ' sTargetMdb is rebuilt on the next pass.
                        If gbUpdateServer Then
                            sTargetMdb = sTargetMdb & "（サーバー）"
                        End If
                        If MsgBox("更新対象のファイルが使用中です。（" & sTargetMdb & "）" _
                                  & vbCrLf & "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" _
                                  & vbCrLf & vbCrLf & "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。",
                                  MsgBoxStyle.OkCancel, gsAppTitle) = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                        Exit For
                    End If
                Next
            Loop While bLoop

            For j = 1 To 1
                sBaseName = ThatsNull(Choose(j, "LpCri"))

                sTargetMdb = sBaseName & ".mdb"

                If File.Exists(sSource & sTargetMdb) AndAlso File.Exists(sTarget & sTargetMdb) Then
                    sAppend = sBaseName & DateFormat & ".old"

                    'すでに存在している場合はファイルを変更する
                    If File.Exists(sTarget & sAppend) Then
                        ' A backup from the same stamp is moved to the first free name
                        ' LpCri<stamp>-1.old through -100.old. This keeps it from blocking the
                        ' rename of the current file.
                        For i = 1 To 100
                            sOldFileName = sBaseName & DateFormat & "-" & i.ToString & ".old"
                            If File.Exists(sTarget & sOldFileName) = False Then
                                Rename(sTarget & sAppend, sTarget & sOldFileName)
                                Exit For
                            End If
                        Next
                    End If

                    If File.Exists(sTarget & sTargetMdb) Then Rename(sTarget & sTargetMdb, sTarget & sAppend)
                    ' A file whose rename failed has no backup: it is kept, and without the marker
                    ' file a later run tries again.
                    If Err.Number Then Err.Clear() : Exit Sub
                    ' After a successful rename, the original name should no longer be in use.
                    ' This removal clears anything still there so File.Copy can create the file.
                    If File.Exists(sTarget & sTargetMdb) Then Kill(sTarget & sTargetMdb)
                    File.Copy(sSource & sTargetMdb, sTarget & sTargetMdb)
                    ' A failed copy puts the backup back, and without the marker file a later run
                    ' tries again.
                    If Err.Number Then
                        Err.Clear()
                        If File.Exists(sTarget & sTargetMdb) Then Kill(sTarget & sTargetMdb)
                        Rename(sTarget & sAppend, sTarget & sTargetMdb)
                        Exit Sub
                    End If

                    gclsHandleDao.ChangeMdb(sTarget & sTargetMdb)

                End If
            Next

            ' The tool and the marker copy run even when either LpCri.mdb was absent and nothing
            ' was replaced.
            ExecuteFile(gsTargetPath & "LpHikitugi.exe", DateFormat & " NoMessage", True, ProcessWindowStyle.Hidden)
            File.Copy(gsAppPath & "LpUpdatedR0510.ini", gsTargetPath & "LpUpdatedR0510.ini")
        Else
            '２個目
            '２月５日までは修正は存在しない

        End If


        If Err.Number Then Err.Clear()

    End Sub

    Friend Sub Update2023CriR0511()
        On Error Resume Next

        Dim clsSDB As New ClassHandleDatabase
        Dim clsTDB As New ClassHandleDatabase

        Dim sSource As String

        sSource = gsAppPath & "LpCri2023R0511.mdb"
        If File.Exists(sSource) = False Then
            Exit Sub
        End If

        clsSDB.ConnectionPath = sSource
        clsSDB.ConnectionOpen("")

        Dim sSaveMessage As String = DialogWait.Message2
        Dim sWkDirs() As String = Directory.GetDirectories(gsTargetPath & "File\")

        For i As Integer = 0 To sWkDirs.Length - 1
            ' Folders ending in 2022年度 are skipped. Every other folder's LpCri.mdb is brought to
            ' version 2024,1,1.
            If sWkDirs(i).EndsWith("2022年度") = False Then
                Dim sTargetMdb As String = AddYenMark(sWkDirs(i)) & "LpCri.mdb"
                If File.Exists(sTargetMdb) Then
                    clsTDB.ConnectionPath = sTargetMdb
                    clsTDB.ConnectionOpen("")

                    If CheckDBVersion(clsTDB, 2024, 1, 1) = False Then
                        clsTDB.ConnectionClose("")

                        ' When CheckFileAccessOnServer returns True, the whole scan stops. Folders
                        ' later in the list stay unchanged, and this file's connection is already
                        ' closed.
                        If CheckFileAccessOnServer(sTargetMdb) Then
                            Exit For
                        End If

                        'バックアップファイル作成
                        MakeBackupFile(sTargetMdb, False)

                        clsTDB.ConnectionPath = sTargetMdb
                        clsTDB.ConnectionOpen("")

                        Dim sWork As String = " / " & Path.GetFileName(sWkDirs(i)) & "フォルダ"
                        ' The saved text is captured once before the loop, so each folder replaces
                        ' the previous suffix instead of adding to it. For example, "X" becomes "X
                        ' / 2023年度フォルダ".
                        DialogWait.Message2 = sSaveMessage & sWork
                        CopyTable(clsSDB, clsTDB, "ChangeCode", "", "")
                        CopyTable(clsSDB, clsTDB, "Cri", "", "Code")
                        CopyCriPrice(clsSDB, clsTDB, "Cri")

                        ' Writing 2024,1,1 makes this the same version the check above is given
                        ' before the tables are copied.
                        LetDBVersionString(clsTDB, "2024,1,1", "")

                    End If

                    clsTDB.ConnectionClose("")
                    clsTDB.ConnectionDispose()
                End If
            End If
        Next

        clsSDB.ConnectionClose("")
        clsSDB.ConnectionDispose()
        If Err.Number Then Err.Clear()

    End Sub

End Module
