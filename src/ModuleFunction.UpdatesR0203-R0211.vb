' Applies a series of numbered data updates to the program's Access databases under the target
' path, one Friend Sub per update. Most subs open a bundled source .mdb from the application path
' and walk every subfolder of File\. For each LpVal, LpCri or LpExp database found there, they
' test a version string or comment marker, back the file up, call the shared copy and delete
' helpers, then write the version or marker their own test reads. Update2020SetR0210 works on the
' single LpSet.mdb instead, and Update2020CopyCriValR0210 swaps whole database files in the 2020年度
' folder. Each Friend sub runs under On Error Resume Next and clears the error before returning.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module ModuleFunction
    ''' <summary>
    ''' Brings each folder's LpVal.mdb to 2019,1,5 from LpVal2019R0203.mdb, choosing variant price
    ''' tables by which checks the neighbouring LpCri.mdb passes.
    ''' </summary>
    Friend Sub Update2019ValR0203()
        ' A failing statement is skipped and the next one runs, so one bad folder does not stop
        ' the loop; the last error is cleared before returning.
        On Error Resume Next

        Dim dbSource As New ClassHandleDatabase
        Dim dbTarget As New ClassHandleDatabase
        Dim buf0 As String

        buf0 = gsAppPath & "LpVal2019R0203.mdb"
        ' Without the bundled source file the whole step is skipped and no target is opened.
        If Not File.Exists(buf0) Then Return
        dbSource.ConnectionPath = buf0
        dbSource.ConnectionOpen("")

        Dim i As Integer
        Dim dirs() As String
        Dim nKenId As Integer
        ' The base text is captured once so each progress update replaces the suffix: with a base
        ' of "X" the label reads "X 10%" then "X 20%", never "X 10% 20%".
        Dim szBaseMsg2 As String = DialogWait.Message2

        'すべての県で処理する
        dirs = Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To dirs.Length - 1

            buf0 = AddYenMark(dirs(i)) & "LpVal.mdb"
            If Not File.Exists(buf0) Then Continue For

            dbTarget.ConnectionPath = buf0
            dbTarget.ConnectionOpen("")

            ' A True result for 2019,1,5 skips the folder; the same numbers are written by
            ' LetDBVersionString at the end, so a folder finished on an earlier run is left alone.
            If CheckDBVersion(dbTarget, 2019, 1, 5) Then
                dbTarget.ConnectionClose("")
                dbTarget.ConnectionDispose()
                Continue For
            End If

            ' The connection is closed while MakeBackupFile runs and then reopened on the same
            ' path, so the backup is taken before any table is changed.
            dbTarget.ConnectionClose("")
            Call MakeBackupFile(buf0, False)

            dbTarget.ConnectionPath = buf0
            dbTarget.ConnectionOpen("")

            DialogWait.Message2 = szBaseMsg2 & " 10%"

            ' The checks run in order and the first match wins, so a folder passing both the
            ' Hisai3Ken and Kumamoto checks gets 1; nKenId then picks the Val700 and Val800 table
            ' lists below.
            If CheckIsHisai3Ken(AddYenMark(dirs(i)) & "LpCri.mdb") Then
                nKenId = 1
            Else
                If CheckIsKumamoto(AddYenMark(dirs(i)) & "LpCri.mdb") Then
                    nKenId = 2
                Else
                    If CheckIsHiroshima(AddYenMark(dirs(i)) & "LpCri.mdb") Then
                        nKenId = 3
                    Else
                        nKenId = 0
                    End If
                End If
            End If

            DialogWait.Message2 = szBaseMsg2 & " 20%"

            '種別（特殊）
            Call CopyTable(dbSource, dbTarget, "SpeExe", "", "Special")
            Call DeleteTable(dbSource, dbTarget, "SpeExe_Delete,SpeExe", "", "Special")

            '公表単価(701)
            Call DeleteTable(dbSource, dbTarget, "Val700_Delete,Val700", "", "Code")
            ' nKenId 0 copies Val700_Ind alone; 1, 2 and 3 pair Val700_Ind with the _Hisai,
            ' _HisaiK or _HisaiH table, e.g. 2 passes "Val700_Ind_HisaiK,Val700_Ind".
            Select Case nKenId
                Case 0
                    Call CopyTable(dbSource, dbTarget, "Val700_Ind", "", "")
                Case 1
                    Call CopyTable(dbSource, dbTarget, "Val700_Ind_Hisai,Val700_Ind", "", "")
                Case 2
                    Call CopyTable(dbSource, dbTarget, "Val700_Ind_HisaiK,Val700_Ind", "", "")
                Case 3
                    Call CopyTable(dbSource, dbTarget, "Val700_Ind_HisaiH,Val700_Ind", "", "")
            End Select
            Call DeleteTable(dbSource, dbTarget, "Val700s_Delete,Val700s", "", "ValCode")
            DialogWait.Message2 = szBaseMsg2 & " 40%"

            '公表単価(801)
            Select Case nKenId
                Case 0
                    Call CopyTable(dbSource, dbTarget, "Val800_Ind", "", "")
                Case 1
                    Call CopyTable(dbSource, dbTarget, "Val800_Ind_Hisai,Val800_Ind", "", "")
                Case 2
                    Call CopyTable(dbSource, dbTarget, "Val800_Ind_HisaiK,Val800_Ind", "", "")
                Case 3
                    Call CopyTable(dbSource, dbTarget, "Val800_Ind_HisaiH,Val800_Ind", "", "")
            End Select
            DialogWait.Message2 = szBaseMsg2 & " 60%"

            '解説単価(850)
            Call DeleteTable(dbSource, dbTarget, "Val850_Delete,Val850", "", "Code")
            Call CopyTable(dbSource, dbTarget, "Val850_Ind", "", "")
            Call DeleteTable(dbSource, dbTarget, "Val850s_Delete,Val850s", "", "ValCode")
            DialogWait.Message2 = szBaseMsg2 & " 80%"

            '積算内訳書(870)
            Call HikitugiUserDataBefore(dbSource, dbTarget, "Val870")
            ' The Val870 copy keyed on Code is bracketed by HikitugiUserDataBefore and
            ' HikitugiUserDataAfter, both called with the same databases and table name.
            Call CopyTable(dbSource, dbTarget, "Val870", "", "Code")
            Call HikitugiUserDataAfter(dbSource, dbTarget, "Val870")
            DialogWait.Message2 = szBaseMsg2 & " 90%"

            ' Because errors are skipped, this stamp is written even when an earlier step for this
            ' folder failed.
            Call LetDBVersionString(dbTarget, "2019,1,5", "")

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()

        Next i

        dbSource.ConnectionClose("")
        dbSource.ConnectionDispose()

        If Err().Number Then Err().Clear()
    End Sub
    ''' <summary>
    ''' Applies the labour price update from LpCri2019R0204.mdb to each folder's LpCri.mdb, gated by
    ''' comment markers rather than a version number.
    ''' </summary>
    Friend Sub Update2019CriR0204()
        On Error Resume Next

        Dim dbSource As New ClassHandleDatabase
        Dim dbTarget As New ClassHandleDatabase
        Dim buf0 As String

        buf0 = gsAppPath & "LpCri2019R0204.mdb"
        If Not File.Exists(buf0) Then Return
        dbSource.ConnectionPath = buf0
        dbSource.ConnectionOpen("")

        Dim i As Integer
        Dim dirs() As String

        'すべての県で処理する
        dirs = Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To dirs.Length - 1

            buf0 = AddYenMark(dirs(i)) & "LpCri.mdb"
            If Not File.Exists(buf0) Then Continue For

            dbTarget.ConnectionPath = buf0
            dbTarget.ConnectionOpen("")

            ' Runs only where ",労務更新R0203" is already present and ",労務更新R0204" is not, so the
            ' R0203 step must have marked the file first, and the marker added below stops a
            ' second run.
            If FindDBVersionComment(dbTarget, ",労務更新R0203") Then
                If Not FindDBVersionComment(dbTarget, ",労務更新R0204") Then
                    dbTarget.ConnectionClose("")
                    Call MakeBackupFile(buf0, False)
                    dbTarget.ConnectionPath = buf0
                    dbTarget.ConnectionOpen("")
                    'master関連処理
                    Call UpdateRoumuPrice(dbSource, dbTarget)
                    Call LetDBVersionComment(dbTarget, ",労務更新R0204", True)
                End If
            End If

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()

        Next i

        dbSource.ConnectionClose("")
        dbSource.ConnectionDispose()

        If Err().Number Then Err().Clear()
    End Sub
    ''' <summary>
    ''' Brings each folder's LpCri.mdb to 2020,1,1 from LpCri2020R0208.mdb: Cri is copied by Code,
    ''' passed through CopyCriPrice, DeleteTable runs with "Cri_Delete,Cri", and Cri_PackageStand is
    ''' copied by PStandCode.
    ''' </summary>
    Friend Sub Update2020CriR0208()
        On Error Resume Next

        'File
        Dim dbSource As New ClassHandleDatabase
        Dim dbTarget As New ClassHandleDatabase
        Dim buf0, buf1 As String

        buf0 = gsAppPath & "LpCri2020R0208.mdb"
        If Not File.Exists(buf0) Then Return
        dbSource.ConnectionPath = buf0
        dbSource.ConnectionOpen("")

        Dim i As Integer
        Dim dirs() As String

        'すべての県で処理する
        dirs = Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To dirs.Length - 1

            buf1 = AddYenMark(dirs(i)) & "LpCri.mdb"
            If Not File.Exists(buf1) Then Continue For

            dbTarget.ConnectionPath = buf1
            dbTarget.ConnectionOpen("")

            If CheckDBVersion(dbTarget, 2020, 1, 1) Then
                dbTarget.ConnectionClose("")
                dbTarget.ConnectionDispose()
                Continue For
            End If

            dbTarget.ConnectionClose("")
            Call MakeBackupFile(buf1, False)

            dbTarget.ConnectionPath = buf1
            dbTarget.ConnectionOpen("")

            ' Update2020CriR0211 repeats these three Cri calls in the same order against its own
            ' source.
            Call CopyTable(dbSource, dbTarget, "Cri", "", "Code")

            Call CopyCriPrice(dbSource, dbTarget, "Cri")
            Call DeleteTable(dbSource, dbTarget, "Cri_Delete,Cri", "", "Code")

            Call CopyTable(dbSource, dbTarget, "Cri_PackageStand", "", "PStandCode")

            Call LetDBVersionString(dbTarget, "2020,1,1", "")

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()

        Next i

        dbSource.ConnectionClose("")
        dbSource.ConnectionDispose()

        If Err().Number Then Err().Clear()
    End Sub

    ''' <summary>
    ''' Rewrites one tooltip text in the single LpSet.mdb at the root of File\ and stamps 2020,1,1;
    ''' it does not loop over subfolders and has no source database.
    ''' </summary>
    Friend Sub Update2020SetR0210()
        On Error Resume Next

        Dim dbTarget As New ClassHandleDatabase
        Dim buf0 As String

        buf0 = gsTargetPath & "File\LpSet.mdb"
        If File.Exists(buf0) Then
            dbTarget.ConnectionPath = buf0
            dbTarget.ConnectionOpen("")

            ' Only a file not yet at 2020,1,1 is backed up and changed; either way the connection
            ' is closed below.
            If Not CheckDBVersion(dbTarget, 2020, 1, 1) Then
                dbTarget.ConnectionClose("")
                Call MakeBackupFile(buf0, False)

                dbTarget.ConnectionPath = buf0
                dbTarget.ConnectionOpen("")

                'master関連処理
                buf0 = "工場製作原価（鋼橋門扉等工場原価）" & vbCrLf & vbCrLf & _
                       "単価の中に製作に要する経費が含まれているので、" & vbCrLf & _
                       "共通仮設費率と現場管理費率の対象外となります。" & vbCrLf & _
                       "" & vbCrLf & _
                       "＜経費対象＞" & vbCrLf & _
                       "　共通仮設費　×" & vbCrLf & _
                       "　現場管理費　×" & vbCrLf & _
                       "　一般管理費　○" & vbCrLf & _
                       "" & vbCrLf & _
                       "＜選択する単価の種類＞" & vbCrLf & _
                       "　鋼桁、門扉等の工場製作に係る費用のうちの工場原価" & vbCrLf & _
                       "　大型標識柱〔オーバーハング式（Ｆ型、Ｔ型、逆Ｌ型、ＷＦ型）、オーバーヘッド式〕、しゃ音壁支柱、鋼製砂防堰堤（鋼管フレーム型、バットレス型）、鋼橋製作工の支承や排水装置等の材料費（製作費を含む。）"

                ' buf0 held the path until the connection opened and now holds the tooltip text,
                ' spliced straight into the SQL literal with its CRLFs, so the text must contain
                ' no single quote. Only the Setting row with Type 1 and this Name changes.
                dbTarget.Execute("UPDATE Setting SET StrValue='" & buf0 & "' WHERE [Type]=1 AND [Name]='単価検査.経費控除Tip.14'")

                Call LetDBVersionString(dbTarget, "2020,1,1", "")
            End If

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()
        End If

        If Err().Number Then Err().Clear()
    End Sub
    ''' <summary>
    ''' Sets one expense tooltip in each folder's LpExp.mdb and stamps 2020,1,1, without any source
    ''' database.
    ''' </summary>
    Friend Sub Update2020ExpR0210()
        On Error Resume Next

        Dim dbTarget As New ClassHandleDatabase
        Dim buf0, buf1 As String

        Dim i As Integer
        Dim dirs() As String

        'すべての県で処理する
        dirs = Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To dirs.Length - 1

            buf0 = AddYenMark(dirs(i)) & "LpExp.mdb"
            If Not File.Exists(buf0) Then Continue For

            dbTarget.ConnectionPath = buf0
            dbTarget.ConnectionOpen("")

            If CheckDBVersion(dbTarget, 2020, 1, 1) Then
                dbTarget.ConnectionClose("")
                dbTarget.ConnectionDispose()
                Continue For
            End If

            dbTarget.ConnectionClose("")
            Call MakeBackupFile(buf0, False)

            dbTarget.ConnectionPath = buf0
            dbTarget.ConnectionOpen("")

            buf1 = "トンネルに関する工事にあって、次に掲げる工事" & vbCrLf & _
                   "1．トンネル工事" & vbCrLf & _
                   "2．施工方法がシールド工法又は作業員が内部で作業する推進工法による工事" & vbCrLf & _
                   "ただし、本体工を完成後別件で照明設備、舗装、側溝等を発注する場合、又は供用開始後の照明設備、吹付け、舗装、修繕工事等は除く"

            ' The text goes into the SQL literal as is, so it must hold no single quote; only rows
            ' with Big 1, Mdl 2 and Sml 15 change.
            dbTarget.Execute("UPDATE Expenses SET [経費ToolTip]='" & buf1 & "' WHERE Big=1 AND Mdl=2 AND Sml=15")

            Call LetDBVersionString(dbTarget, "2020,1,1", "")

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()

        Next i

        If Err().Number Then Err().Clear()
    End Sub
    ''' <summary>
    ''' Swaps LpCri.mdb and LpVal.mdb in the 2020年度 folder for the copies in the application path,
    ''' runs LpHikitugi.exe with the backup key, then writes a marker ini that stops the swap from
    ''' running again.
    ''' </summary>
    Friend Sub Update2020CopyCriValR0210(ByVal sValue As String)
        On Error Resume Next

        ' A value failing CheckNumberB stops the update with a message before any file is touched.
        If Not CheckNumberB(sValue) Then
            MsgBox("登録されている情報が違います。処理を中止します。", MsgBoxStyle.OkOnly, "確認メッセージ")
            Return
        End If

        ' The marker ini is copied here only at the end of this branch, so a Cancel in the
        ' busy-file loop leaves the swap to be offered again next time.
        If Not File.Exists(gsTargetPath & "LpUpdatedR0210.ini") Then
            Dim sFileName, sBaseName, sOldName, sSrcDir, sDstDir As String
            ' The key is the date as yyyyMMdd followed by 9999, twelve characters; it names the
            ' .old backups and is passed to LpHikitugi.exe.
            Dim sKey As String = FormatDate(Now, "yyyyMMdd") & "9999"
            sSrcDir = gsAppPath
            sDstDir = gsTargetPath & "File\2020年度\"

            Dim j As Integer
            Dim bRetry As Boolean

            '更新対象のファイルが使用中でないか確認する
            Do
                bRetry = False
                ' Choose picks by 1-based index, so j=1 is LpCri and j=2 is LpVal.
                For j = 1 To 2
                    sFileName = ThatsNull(Choose(j, "LpCri", "LpVal")) & ".mdb"
                    If Not CheckFileAccess(sDstDir & sFileName) Then
                        bRetry = True
                        If MsgBox("更新対象のファイルが使用中です。（" & sFileName & "）" & vbCrLf & _
                                  "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" & vbCrLf & vbCrLf & _
                                  "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。", MsgBoxStyle.OkCancel, gsAppTitle) = MsgBoxResult.Cancel Then
                            Return
                        End If
                        ' Leaving the For after the first busy file makes the Do loop recheck both
                        ' files from the start after OK; only Cancel or both files being free ends
                        ' it.
                        Exit For
                    End If
                Next j
            Loop While bRetry

            'ファイルを差し替える
            For j = 1 To 2
                sBaseName = ThatsNull(Choose(j, "LpCri", "LpVal"))
                sFileName = sBaseName & ".mdb"
                ' A file is replaced only when it exists in both the application path and the
                ' 2020年度 folder; otherwise it is left as is and no backup is made.
                If File.Exists(sSrcDir & sFileName) AndAlso File.Exists(sDstDir & sFileName) Then
                    sOldName = sBaseName & sKey & ".old"
                    ' An existing .old with the same key is deleted first so Rename can use that
                    ' name.
                    If File.Exists(sDstDir & sOldName) Then
                        Kill(sDstDir & sOldName)
                    End If
                    If File.Exists(sDstDir & sFileName) Then
                        Rename(sDstDir & sFileName, sDstDir & sOldName)
                    End If
                    ' A file whose rename failed has no backup, so it is kept and the copy fails.
                    If Err.Number = 0 AndAlso File.Exists(sDstDir & sFileName) Then
                        Kill(sDstDir & sFileName)
                    End If
                    File.Copy(sSrcDir & sFileName, sDstDir & sFileName)
                    ' A failed copy puts the backup back.
                    If Not File.Exists(sDstDir & sFileName) Then Rename(sDstDir & sOldName, sDstDir & sFileName)
                    gclsHandleDao.ChangeMdb(sDstDir & sFileName)
                End If
            Next j

            ' Runs after both files are swapped, hidden, passing the same key that named the .old
            ' backups followed by NoMessage.
            Call ExecuteFile(gsTargetPath & "LpHikitugi.exe", sKey & " NoMessage", True, ProcessWindowStyle.Hidden)

            File.Copy(gsAppPath & "LpUpdatedR0210.ini", gsTargetPath & "LpUpdatedR0210.ini")
        Else
            MsgBox("すでに2020年10月版は適用されています。", MsgBoxStyle.OkOnly, "確認メッセージ")
        End If

        If Err().Number Then Err().Clear()

    End Sub
    ''' <summary>
    ''' Brings each folder's LpCri.mdb to 2020,1,2 from LpCri2020R0211.mdb, adding the Cri_Ind
    ''' rebuild and, where CheckIsKensetsubukka accepts the target, the relation tables.
    ''' </summary>
    Friend Sub Update2020CriR0211()
        On Error Resume Next

        'File
        Dim dbSource As New ClassHandleDatabase
        Dim dbTarget As New ClassHandleDatabase
        Dim buf0, buf1 As String

        buf0 = gsAppPath & "LpCri2020R0211.mdb"
        If Not File.Exists(buf0) Then Return
        dbSource.ConnectionPath = buf0
        dbSource.ConnectionOpen("")

        Dim i As Integer
        Dim dirs() As String

        'すべての県で処理する
        dirs = Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To dirs.Length - 1

            buf1 = AddYenMark(dirs(i)) & "LpCri.mdb"
            If Not File.Exists(buf1) Then Continue For

            dbTarget.ConnectionPath = buf1
            dbTarget.ConnectionOpen("")

            If CheckDBVersion(dbTarget, 2020, 1, 2) Then
                dbTarget.ConnectionClose("")
                dbTarget.ConnectionDispose()
                Continue For
            End If

            dbTarget.ConnectionClose("")
            Call MakeBackupFile(buf1, False)

            dbTarget.ConnectionPath = buf1
            dbTarget.ConnectionOpen("")

            Call CopyTable(dbSource, dbTarget, "Cri", "", "Code")
            Call CopyCriPrice(dbSource, dbTarget, "Cri")
            Call DeleteTable(dbSource, dbTarget, "Cri_Delete,Cri", "", "Code")

            ' The callee has no handler of its own, so an error inside it returns here under this
            ' sub's On Error Resume Next and any rows not yet written are skipped.
            Update2020CriR0211CopyCriInd(dbSource, dbTarget)

            If CheckIsKensetsubukka(dbTarget) Then
                ' Both relation tables are copied keyed on the composite CodeS,CodeK.
                Call CopyTable(dbSource, dbTarget, "Cri_IndRelation", "", "CodeS,CodeK")
                Call CopyTable(dbSource, dbTarget, "Cri_Relation", "", "CodeS,CodeK")
            End If

            Call LetDBVersionString(dbTarget, "2020,1,2", "")

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()

        Next i

        dbSource.ConnectionClose("")
        dbSource.ConnectionDispose()

        If Err().Number Then Err().Clear()
    End Sub
    ''' <summary>
    ''' Rebuilds a block of Cri_Ind rows starting at the ID of the row whose MdlIndex is 仮設資材賃貸料金,
    ''' renumbering every source row into that block.
    ''' </summary>
    Private Sub Update2020CriR0211CopyCriInd(ByVal dbSource As ClassHandleDatabase, ByVal dbTarget As ClassHandleDatabase)
        Dim nId As Integer

        nId = dbTarget.ExecuteScalarInteger("SELECT [ID] FROM Cri_Ind WHERE MdlIndex='仮設資材賃貸料金'")
        ' An ID of zero or less leaves Cri_Ind unchanged.
        If nId > 0 Then
            ' Clears the 99 IDs nId to nId+98; with nId 500 that is 500 to 598. The anchor row is
            ' included, and ID nId is rewritten by the first source row.
            Call dbTarget.Execute("DELETE FROM Cri_Ind WHERE [ID]>=" & nId.ToString & " AND [ID]<" & (nId + 99).ToString & ";")
            ' Source rows are read in ID order and given nId, nId+1 and so on, so their own IDs
            ' are dropped; three rows become 500, 501 and 502. More than 99 source rows would
            ' reach IDs past the cleared block.
            Using dt As DataTable = dbSource.DataTable("SELECT * FROM Cri_Ind ORDER BY [ID];")
                For nRow As Integer = 0 To dt.Rows.Count - 1
                    dbTarget.AddNew("Cri_Ind")
                    dbTarget.AddData("Id", nId + nRow)
                    dbTarget.AddData("StrtCode", dt.Rows(nRow)("StrtCode"))
                    dbTarget.AddData("EndCode", dt.Rows(nRow)("EndCode"))
                    ' MdlIndex is set only when non-empty after ThatsNull, so a null or empty
                    ' value leaves the column unassigned on the new row.
                    If ThatsNull(dt.Rows(nRow)("MdlIndex")) <> "" Then dbTarget.AddData("MdlIndex", dt.Rows(nRow)("MdlIndex"))
                    dbTarget.AddData("SmlIndex", dt.Rows(nRow)("SmlIndex"))
                    dbTarget.AddUpdate()
                Next nRow
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Copies the Expenses table, keyed on Big,Mdl,Sml, from LpExp2020R0211.mdb into each folder's
    ''' LpExp.mdb not yet at 2020,1,2, then stamps 2020,1,2.
    ''' </summary>
    Friend Sub Update2020ExpR0211()
        On Error Resume Next

        'File Exp
        Dim dbSource As New ClassHandleDatabase
        Dim dbTarget As New ClassHandleDatabase
        Dim buf0, buf1 As String

        buf0 = gsAppPath & "LpExp2020R0211.mdb"
        If Not File.Exists(buf0) Then Return
        dbSource.ConnectionPath = buf0
        dbSource.ConnectionOpen("")

        Dim i As Integer
        Dim dirs() As String

        'すべての県で処理する
        dirs = Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To dirs.Length - 1

            buf1 = AddYenMark(dirs(i)) & "LpExp.mdb"
            If Not File.Exists(buf1) Then Continue For

            dbTarget.ConnectionPath = buf1
            dbTarget.ConnectionOpen("")

            If CheckDBVersion(dbTarget, 2020, 1, 2) Then
                dbTarget.ConnectionClose("")
                dbTarget.ConnectionDispose()
                Continue For
            End If

            dbTarget.ConnectionClose("")
            Call MakeBackupFile(buf1, False)

            dbTarget.ConnectionPath = buf1
            dbTarget.ConnectionOpen("")

            Call CopyTable(dbSource, dbTarget, "Expenses", "", "Big,Mdl,Sml")
            Call LetDBVersionString(dbTarget, "2020,1,2", "")

            dbTarget.ConnectionClose("")
            dbTarget.ConnectionDispose()

        Next i

        dbSource.ConnectionClose("")
        dbSource.ConnectionDispose()

        If Err().Number Then Err().Clear()
    End Sub

End Module
