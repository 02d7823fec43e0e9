' Applies yearly data updates to the estimating databases in the year folders under the target
' path's File folder. It copies tables from update .mdb files in the application folder into each
' folder's LpVal, LpCri or LpExp database. Most routines follow one pattern: open the source once
' and walk every subfolder of File, skipping folders without the target file. For each target
' still needing the update, they close it, back it up, reopen it, copy tables and stamp a version
' or comment. The labour-price routines first check GetCdNo and a marker ini; R0303 clones the
' 2020 folder into a new one and points LpSet and LpSetMinPrice at it, and R0303B later finishes
' folders that R0303 tagged.
Option Strict Off
Option Explicit On

Imports System.IO
Imports EldeBex.LpHandleDao

Partial Module ModuleFunction

    '2020年度 積算ソフトのメインデータをアップデートする
    Friend Sub Update2020ValR0211()

        ' With On Error Resume Next, a failing call such as a missing source table skips only that
        ' statement, and the loop carries on to the next table and folder.
        On Error Resume Next

        Dim strConnectPath1 As String      '元になるDBの pathを保持
        Dim strConnectPath2 As String      '対象のDBの pathを保持

        Dim db1 As New ClassHandleDatabase '元になるDB操作用のクラス
        Dim db2 As New ClassHandleDatabase '対象のDB操作用のクラス

        ' Captured once so each progress update adds its percentage to the original text; with a
        ' base of "更新中" the dialog reads "更新中 30%" rather than piling suffixes onto each other.
        Dim strBaseMessage As String = ModuleMain.DialogWait.Message2

        Dim returnDirs() As String
        Dim i As Integer
        Dim Kbn As Integer

        strConnectPath1 = gsAppPath & "LpVal2020R0211.mdb"

        ' When the update source is absent the routine returns before any year folder is opened,
        ' so no target is touched.
        If Not File.Exists(strConnectPath1) Then
            Exit Sub
        End If

        db1.ConnectionPath = strConnectPath1   'DBの接続パスを設定
        db1.ConnectionOpen("")                 'DBをオープン

        'C:\LPWIN2019\File にある年度のディレクトリから
        '該当のファイルをひとつずつチェック
        returnDirs = Directory.GetDirectories(gsTargetPath & "File\")
        ' Each direct subfolder of File is treated as one year folder; only its LpVal.mdb is
        ' updated, and folders without one are skipped by the check below.
        For i = 0 To returnDirs.Length - 1

            'DB名を作成
            strConnectPath2 = AddYenMark(returnDirs(i)) & "LpVal.mdb"

            If Not File.Exists(strConnectPath2) Then
                Continue For
            End If

            ' One ClassHandleDatabase object serves every folder: its path is reset and reopened
            ' here, and it is closed and disposed at the end of each pass.
            db2.ConnectionPath = strConnectPath2   'DBの接続パスを設定
            db2.ConnectionOpen("")                 'DBをオープン

            ' Only folders that fail the 2020,1,2 check are updated; the version string written at
            ' the end of this block carries the same three numbers.
            If Not CheckDBVersion(db2, 2020, 1, 2) Then      'バージョンの確認

                'DBのClose
                db2.ConnectionClose("")

                'バックアップファイルを作成
                MakeBackupFile(strConnectPath2, False)

                'DBのオープン
                db2.ConnectionPath = strConnectPath2
                ' The connection is closed around MakeBackupFile so this process does not hold the
                ' .mdb open while the backup is taken, then reopened on the same path for the
                ' table work.
                db2.ConnectionOpen("")

                ModuleMain.DialogWait.Message2 = strBaseMessage & " 10%"
                '震災逸脱間接版なんですか？

                If CheckIsHisai3Ken(AddYenMark(returnDirs(i)) & "LpCri.mdb") Then
                    Kbn = 1 '震災版
                ElseIf CheckIsKumamoto(AddYenMark(returnDirs(i)) & "LpCri.mdb") Then
                    Kbn = 2 '熊本市逸脱版
                ElseIf CheckIsHiroshima(AddYenMark(returnDirs(i)) & "LpCri.mdb") Then
                    Kbn = 3 '広島逸脱版
                Else
                    Kbn = 0 '通常版
                End If

                '土木工事モードですか？
                If Not CheckIsDoboku Then
                    Call CopyTable(db1, db2, "Book", "", "")  '本·注釈の説明
                Else
                    Call CopyTable(db1, db2, "Book_D,Book", "", "")  '本·注釈の説明
                End If

                Call CopyTable(db1, db2, "Special_Package", "", "SpecialCode")  'パッケージ特殊測点

                ModuleMain.DialogWait.Message2 = strBaseMessage & " 20%"

                '特殊設定テーブルのSpeExe項目だけをコピー
                Call CopyTable(db1, db2, "SpeExe", "", "Special")

                '指定したテーブルのレコードを削除
                Call DeleteTable(db1, db2, "SpeExe_Delete,SpeExe", "", "Special")

                ' Kbn is set from the LpCri.mdb in the same folder, tested in the order shown so
                ' the first match wins. Each variant case passes a comma-separated pair: the
                ' variant table name first, then the base name. Case 0 passes the base name alone.
                Select Case Kbn
                    Case 0
                        Call CopyTable(db1, db2, "Val_IndExplain", "", "")  '指定価格表示
                    Case 1
                        Call CopyTable(db1, db2, "Val_IndExplain_Hisai,Val_IndExplain", "", "")  '指定価格表示
                    Case 2
                        Call CopyTable(db1, db2, "Val_IndExplain_HisaiK,Val_IndExplain", "", "")  '指定価格表示
                    Case 3
                        Call CopyTable(db1, db2, "Val_IndExplain_HisaiH,Val_IndExplain", "", "")  '指定価格表示
                End Select

                ModuleMain.DialogWait.Message2 = strBaseMessage & " 30%"

                ' Each HikitugiUserDataBefore/After pair brackets the CopyTable calls for the same
                ' table name. Keep new copies of that table between the two calls so Before runs
                ' on the target ahead of the copy and After runs once it is done.
                Call HikitugiUserDataBefore(db1, db2, "Val120")
                Call CopyTable(db1, db2, "Val120", "", "Code")       'パッケージ単価
                Call HikitugiUserDataAfter(db1, db2, "Val120")

                'パッケージは静岡逸脱値！
                If CheckIsSizuoka(db2) Then
                    ' CheckIsSizuoka inspects the target LpVal database, not LpCri.mdb, so it is
                    ' decided separately from Kbn.
                    Call CopyTable(db1, db2, "Val120s_Shizuoka,Val120s", "", "ValCode") 'パッケージ名称(静岡逸脱値)
                End If

                '明細書に神戸逸脱値が含まれているモードで起動されていましたか？
                If CheckIsKoube(db2) Then
                    ' Also independent of Kbn, so one folder can receive both a Kbn variant table
                    ' and this Kobe table.
                    Call CopyTable(db1, db2, "Val140_Ind_Kobe,Val140_Ind", "", "")  '間接工事費 調整費·現場経費率分
                End If

                Call CopyTable(db1, db2, "Val150", "", "Code") '諸雑費
                Call CopyTable(db1, db2, "Val150s", "", "ValCode") '諸雑費設定内容

                '''''''''''''''''''''''''''''''''''
                ModuleMain.DialogWait.Message2 = strBaseMessage & " 40%"

                Call HikitugiUserDataBefore(db1, db2, "Val200")
                Call CopyTable(db1, db2, "Val200", "", "")  '鉄筋コンクリート部材単価入力(新)
                Call CopyTable(db1, db2, "Val200_Ind", "", "")  '新設工事鉄筋コンクリート部材単価入力(新)
                Call HikitugiUserDataAfter(db1, db2, "Val200")


                Call HikitugiUserDataBefore(db1, db2, "Val450")
                Call CopyTable(db1, db2, "Val450", "", "")  '鉄筋コンクリート橋脚・橋台橋桁本体価格メンテナンス
                Call HikitugiUserDataAfter(db1, db2, "Val450")

                '''''''''''''''''''''''''''''''''''
                ModuleMain.DialogWait.Message2 = strBaseMessage & " 50%"

                ' Both Before calls run ahead of all three copies and both After calls follow
                ' them, so Val600_Ind is copied while the Val600 and Val600s pairs are still open.
                Call HikitugiUserDataBefore(db1, db2, "Val600")
                Call HikitugiUserDataBefore(db1, db2, "Val600s")
                Call CopyTable(db1, db2, "Val600", "", "")  '港湾 施設みつもり項目入力
                Call CopyTable(db1, db2, "Val600_Ind", "", "")  '港湾 新設工事施設み積り項目入力
                Call CopyTable(db1, db2, "Val600s", "", "")  '港湾施設単価入力

                Call HikitugiUserDataAfter(db1, db2, "Val600")
                Call HikitugiUserDataAfter(db1, db2, "Val600s")

                '''''''''''''''''''''''''''''''''''
                ModuleMain.DialogWait.Message2 = strBaseMessage & " 60%"
                ' Val710 and Val720 follow the same Kbn switch as Val_IndExplain, while the shared
                ' Val710s and Val720s tables come from one source table for every variant.
                Call HikitugiUserDataBefore(db1, db2, "Val710")
                Call HikitugiUserDataBefore(db1, db2, "Val710s")
                Select Case Kbn
                    Case 0
                        Call CopyTable(db1, db2, "Val710", "", "")  'トンネル掘削 ずり運搬工(ずり運搬)バックホウ
                        Call CopyTable(db1, db2, "Val710_Ind", "", "")  'ずり運搬工(ずり運搬)バックホウ
                    Case 1
                        Call CopyTable(db1, db2, "Val710_Hisai,Val710", "", "")  'トンネル掘削 ずり運搬工(ずり運搬)バックホウ
                        Call CopyTable(db1, db2, "Val710_Ind_Hisai,Val710_Ind", "", "")  'ずり運搬工(ずり運搬)バックホウ
                    Case 2
                        Call CopyTable(db1, db2, "Val710_HisaiK,Val710", "", "")  'トンネル掘削 ずり運搬工(ずり運搬)バックホウ
                        Call CopyTable(db1, db2, "Val710_Ind_HisaiK,Val710_Ind", "", "")  'ずり運搬工(ずり運搬)バックホウ
                    Case 3
                        Call CopyTable(db1, db2, "Val710_HisaiH,Val710", "", "")  'トンネル掘削 ずり運搬工(ずり運搬)バックホウ
                        Call CopyTable(db1, db2, "Val710_Ind_HisaiH,Val710_Ind", "", "")  'ずり運搬工(ずり運搬)バックホウ
                End Select
                Call CopyTable(db1, db2, "Val710s", "", "")
                Call HikitugiUserDataAfter(db1, db2, "Val710")
                Call HikitugiUserDataAfter(db1, db2, "Val710s")

                '''''''''''''''''''''''''''''''''''
                ModuleMain.DialogWait.Message2 = strBaseMessage & " 70%"
                Call HikitugiUserDataBefore(db1, db2, "Val720")
                Call HikitugiUserDataBefore(db1, db2, "Val720s")
                Select Case Kbn
                    Case 0
                        Call CopyTable(db1, db2, "Val720", "", "")  'トンネル掘削 ずり運搬工(レール方式)
                        Call CopyTable(db1, db2, "Val720_Ind", "", "")  'ずり運搬工(レール方式)
                    Case 1
                        Call CopyTable(db1, db2, "Val720_Hisai,Val720", "", "")  'トンネル掘削 ずり運搬工(レール方式)
                        Call CopyTable(db1, db2, "Val720_Ind_Hisai,Val720_Ind", "", "")  'ずり運搬工(レール方式)
                    Case 2
                        Call CopyTable(db1, db2, "Val720_HisaiK,Val720", "", "")  'トンネル掘削 ずり運搬工(レール方式)
                        Call CopyTable(db1, db2, "Val720_Ind_HisaiK,Val720_Ind", "", "")  'ずり運搬工(レール方式)
                    Case 3
                        Call CopyTable(db1, db2, "Val720_HisaiH,Val720", "", "")  'トンネル掘削 ずり運搬工(レール方式)
                        Call CopyTable(db1, db2, "Val720_Ind_HisaiH,Val720_Ind", "", "")  'ずり運搬工(レール方式)
                End Select
                Call CopyTable(db1, db2, "Val720s", "", "")  'レール方式の内容
                Call HikitugiUserDataAfter(db1, db2, "Val720")
                Call HikitugiUserDataAfter(db1, db2, "Val720s")


                Call HikitugiUserDataBefore(db1, db2, "Val790")
                Select Case Kbn
                    Case 0
                        Call CopyTable(db1, db2, "Val790", "", "")  '鉄筋コンクリート工(一般床堀り)
                    Case 1
                        Call CopyTable(db1, db2, "Val790_Hisai,Val790", "", "")  '鉄筋コンクリート工(一般床堀り)
                    Case 2
                        Call CopyTable(db1, db2, "Val790_HisaiK,Val790", "", "")  '鉄筋コンクリート工(一般床堀り)
                    Case 3
                        Call CopyTable(db1, db2, "Val790_HisaiH,Val790", "", "")  '鉄筋コンクリート工(一般床堀り)
                End Select
                ' Only Val790 depends on Kbn here; Val790_Ind comes from a single table for all
                ' variants.
                Call CopyTable(db1, db2, "Val790_Ind", "", "")  '解体工(一般床堀り)
                Call HikitugiUserDataAfter(db1, db2, "Val790")


                '''''''''''''''''''''''''''''''''''
                ModuleMain.DialogWait.Message2 = strBaseMessage & " 80%"
                Call HikitugiUserDataBefore(db1, db2, "Val800")
                Call CopyTable(db1, db2, "Val800", "", "")  '山留め方式積算メンテナンス(新)
                Call HikitugiUserDataAfter(db1, db2, "Val800")

                Call HikitugiUserDataBefore(db1, db2, "Val810")
                Call HikitugiUserDataBefore(db1, db2, "Val810s")
                Call CopyTable(db1, db2, "Val810", "", "")  'かんがい排水 支柱入力
                ' The reverse of Val790: Val810 is shared, and only Val810_Ind follows Kbn.
                Select Case Kbn
                    Case 0
                        Call CopyTable(db1, db2, "Val810_Ind", "", "")  '支柱入力
                    Case 1
                        Call CopyTable(db1, db2, "Val810_Ind_Hisai,Val810_Ind", "", "")  '支柱入力
                    Case 2
                        Call CopyTable(db1, db2, "Val810_Ind_HisaiK,Val810_Ind", "", "")  '支柱入力
                    Case 3
                        Call CopyTable(db1, db2, "Val810_Ind_HisaiH,Val810_Ind", "", "")  '支柱入力
                End Select
                Call CopyTable(db1, db2, "Val810s", "", "")
                Call HikitugiUserDataAfter(db1, db2, "Val810")
                Call HikitugiUserDataAfter(db1, db2, "Val810s")

                Call HikitugiUserDataBefore(db1, db2, "Val820")
                Call CopyTable(db1, db2, "Val820", "", "")  '下水・管路 鉄筋コンクリート製堀管設計諸元
                Call CopyTable(db1, db2, "Val820_Ind", "", "")  '下水・管路 新設管渠 鉄筋コンクリート製堀管設計諸元
                Call HikitugiUserDataAfter(db1, db2, "Val820")

                '''''''''''''''''''''''''''''''''''
                ModuleMain.DialogWait.Message2 = strBaseMessage & " 90%"
                ' Val890_Ind has no Hikitugi pair around it, unlike most tables copied above.
                Select Case Kbn
                    Case 0
                        Call CopyTable(db1, db2, "Val890_Ind", "", "")  '除草工(伐採・除根等も含む)一式
                    Case 1
                        Call CopyTable(db1, db2, "Val890_Ind_Hisai,Val890_Ind", "", "")  '除草工(伐採・除根等も含む)一式
                    Case 2
                        Call CopyTable(db1, db2, "Val890_Ind_HisaiK,Val890_Ind", "", "")  '除草工(伐採・除根等も含む)一式
                    Case 3
                        Call CopyTable(db1, db2, "Val890_Ind_HisaiH,Val890_Ind", "", "")  '除草工(伐採・除根等も含む)一式
                End Select

                'アプリケーションバージョンの記録
                Call LetDBVersionString(db2, "2020,1,2", "")

            End If

            ' Runs for every folder that had an LpVal.mdb, updated or not, so each opened
            ' connection is released before the path is reused.
            db2.ConnectionClose("")  'DBのクローズ
            db2.ConnectionDispose()

        Next

        ' The source stays open across all folders and is released once, after the loop.
        db1.ConnectionClose("")  'DBのクローズ
        db1.ConnectionDispose()

        ' Clearing Err stops an error skipped under Resume Next from reaching the caller through
        ' the Err object.
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub


    '2020年度 積算ソフトのメインデータをアップデートする
    Friend Sub Update2020ValR0301()

        On Error Resume Next

        Dim strConnectPath1 As String      '元になるDBの pathを保持
        Dim strConnectPath2 As String      '対象のDBの pathを保持

        Dim db1 As New ClassHandleDatabase '元になるDB操作用のクラス
        Dim db2 As New ClassHandleDatabase '対象のDB操作用のクラス

        Dim strBaseMessage As String = ModuleMain.DialogWait.Message2

        Dim returnDirs() As String
        Dim i As Integer
        ' Counts updated folders only, so skipped or already current folders do not advance the
        ' progress text.
        Dim j As Integer = 0

        strConnectPath1 = gsAppPath & "LpVal2020R0301.mdb"

        If Not File.Exists(strConnectPath1) Then
            Exit Sub
        End If

        db1.ConnectionPath = strConnectPath1    'DBの接続パスを設定
        db1.ConnectionOpen("")                  'DBをオープン

        'C:\LPWIN2019\File にある年度のディレクトリから
        '該当のファイルをひとつずつチェック
        returnDirs = Directory.GetDirectories(gsTargetPath & "File\")

        For i = 0 To returnDirs.Length - 1

            'DB名を作成
            strConnectPath2 = AddYenMark(returnDirs(i)) & "LpVal.mdb"
            If Not File.Exists(strConnectPath2) Then
                Continue For
            End If

            db2.ConnectionPath = strConnectPath2   'DBの接続パスを設定
            db2.ConnectionOpen("")                 'DBをオープン

            ' Checks 2020,1,3, the number stamped at the end of this block; this step reloads only
            ' Val710 and Val720.
            If Not CheckDBVersion(db2, 2020, 1, 3) Then '←バージョンの確認

                'DBのClose
                db2.ConnectionClose("")

                'バックアップファイルを作成
                MakeBackupFile(strConnectPath2, False)

                'DBのオープン
                db2.ConnectionPath = strConnectPath2
                db2.ConnectionOpen("")

                j = j + 1

                ' The first updated folder leaves the base message unchanged; the second shows
                ' base & " 2ファイル目", the third " 3ファイル目", and so on.
                If j > 1 Then
                    ModuleMain.DialogWait.Message2 = strBaseMessage & " " & j.ToString & "ファイル目"
                End If

                Call HikitugiUserDataBefore(db1, db2, "Val710")
                ' No Kbn variants are chosen here: every folder gets the same Val710 and Val720
                ' source tables, with Code as the last argument.
                Call CopyTable(db1, db2, "Val710", "", "Code")
                Call HikitugiUserDataAfter(db1, db2, "Val710")

                Call HikitugiUserDataBefore(db1, db2, "Val720")
                Call CopyTable(db1, db2, "Val720", "", "Code")
                Call HikitugiUserDataAfter(db1, db2, "Val720")

                'アプリケーションバージョンの記録
                Call LetDBVersionString(db2, "2020,1,3", "")

            End If

            db2.ConnectionClose("")  'DBのクローズ
            db2.ConnectionDispose()

        Next

        db1.ConnectionClose("")  'DBのクローズ
        db1.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    '2020年度 積算ソフトのメインデータをアップデートする
    Friend Sub Update2020CriR0302()

        On Error Resume Next

        Dim strConnectPath1 As String      '元になるDBの pathを保持
        Dim strConnectPath2 As String      '対象のDBの pathを保持

        Dim db1 As New ClassHandleDatabase '元になるDB操作用のクラス
        Dim db2 As New ClassHandleDatabase '対象のDB操作用のクラス

        Dim returnDirs() As String
        Dim i As Integer

        strConnectPath1 = gsAppPath & "LpCri2020R0302.mdb"

        If Not File.Exists(strConnectPath1) Then
            Exit Sub
        End If

        db1.ConnectionPath = strConnectPath1    'DBの接続パスを設定
        db1.ConnectionOpen("")                  'DBをオープン

        'C:\LPWIN2019\File にある年度のディレクトリから
        '該当のファイルをひとつずつチェック
        returnDirs = Directory.GetDirectories(gsTargetPath & "File\")

        ' Walks the same year folders but targets LpCri.mdb, and checks and stamps 2020,1,3, the
        ' same numbers Update2020ValR0301 uses for LpVal.mdb.
        For i = 0 To returnDirs.Length - 1

            'DB名を作成
            strConnectPath2 = AddYenMark(returnDirs(i)) & "LpCri.mdb"
            If Not File.Exists(strConnectPath2) Then
                Continue For
            End If

            db2.ConnectionPath = strConnectPath2   'DBの接続パスを設定
            db2.ConnectionOpen("")                 'DBをオープン

            If Not CheckDBVersion(db2, 2020, 1, 3) Then '←バージョンの確認

                'DBのClose
                db2.ConnectionClose("")

                'バックアップファイルを作成
                MakeBackupFile(strConnectPath2, False)

                'DBのオープン
                db2.ConnectionPath = strConnectPath2
                db2.ConnectionOpen("")

                'スタンダードは再度読みなおさないとダメ
                '2020年度のフォルダのスタンダードを読み替える
                Call UpdateCriCopyStandOnly(db1, db2)

                'アプリケーションバージョンの記録
                Call LetDBVersionString(db2, "2020,1,3", "")

            End If

            db2.ConnectionClose("")  'DBのクローズ
            db2.ConnectionDispose()

        Next

        db1.ConnectionClose("")  'DBのクローズ
        db1.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub


    'スタンダードの内容だけをコピーする
    Friend Sub UpdateCriCopyStandOnly(dbSource As ClassHandleDatabase, dbTarget As ClassHandleDatabase)

        On Error Resume Next
        Dim i As Integer
        Dim strPres As String
        Dim strStand1 As String

        ' Reads every Cri_cStand row from the source and sets cStand on target Cri rows with the
        ' same Code. Target rows with no matching source row keep their value, and source codes
        ' absent from the target change nothing. Using disposes the table even if the loop stops
        ' early.
        Using dt As DataTable = dbSource.DataTable("SELECT * FROM Cri_cStand;")

            For i = 0 To dt.Rows.Count - 1
                strPres = ThatsNull(dt.Rows(i)("Code"))
                strStand1 = ThatsNull(dt.Rows(i)("cStand"))
                ' Rows whose Code comes back empty are skipped, so no UPDATE is issued for a blank
                ' key.
                If strPres.Length > 0 Then
                    ' Single quotes are doubled before embedding, so ab'c becomes 'ab''c' in the
                    ' SQL text; under Resume Next a failing UPDATE is skipped and the loop goes on
                    ' to the next row.
                    dbTarget.Execute("UPDATE Cri SET cStand='" & Replace(strStand1, "'", "''") & "' WHERE Code='" & Replace(strPres, "'", "''") & "';")
                End If
            Next

        End Using

        If Err.Number <> 0 Then
            Err.Clear()
        End If


    End Sub



    '2020年度 労務単価のデータをアップデートする
    Friend Sub Update2020CriR0303(nVersion As Integer)

        On Error Resume Next

        Dim strConnectPath1 As String      '元になるDBの pathを保持
        Dim strConnectPath2 As String      '対象のDBの pathを保持

        Dim db1 As New ClassHandleDatabase '元になるDB操作用のクラス
        Dim db2 As New ClassHandleDatabase '対象のDB操作用のクラス

        Dim strTargetOrg As String
        Dim strTargetNew As String
        Dim bFind As Boolean

        Dim strCdNo As String = ""
        Dim strLoginId As String = ""
        ' The list starts and ends with a comma so the search below matches only whole entries: a
        ' code 0120000 searches for ",0120000," and finds nothing, even though it is a prefix of
        ' listed codes.
        Dim strCdList = ",01200004,01200005,01200008,01200011,01200018,01200030,01200031,01200044,01200055,01200057,01200058,01200063,01200064,01200066,01200073,01200081,01200084,01200089,01200090,01200091,01200093,01200100,01200101,01200103,01200105,01200109," &
                                  "02200001,02200002,02200006,02200010,02200017,02200021,02200023,02200028,"

        ' GetCdNo fills both strings by reference; the routine stops if it returns False or either
        ' value is empty.
        If Not GetCdNo(strCdNo, strLoginId) Then
            Exit Sub
        End If

        If strCdNo = "" Or strLoginId = "" Then
            Exit Sub
        End If

        ' Listed codes also need LpUpdatedR0210.ini in the target folder; without it the user gets
        ' a message and nothing is changed.
        If strCdList.IndexOf("," & strCdNo & ",") > -1 Then
            If Not File.Exists(gsTargetPath & "LpUpdatedR0210.ini") Then
                MsgBox("労務単価を更新するための条件が整っていません。" & vbCrLf & "メンテナンス10月分の反映を先に行う必要があります。" & vbCrLf & vbCrLf & "このアップデート処理が終了した後に、もう一度アップデートを行ってください。", vbOKOnly, "確認メッセージ")
                Exit Sub
            End If
        End If

        ' The LpCri.mdb written below is the one in the new folder, which is filled from the
        ' 2020年度 folder, so the prices land in the copy under the new name.
        strTargetOrg = gsTargetPath & "File\2020年度\"
        strTargetNew = gsTargetPath & "File\2020年度(令和3年3月労務更新)\"
        strConnectPath2 = strTargetNew & "\LpCri.mdb"

        bFind = True

        ' This check comes before the folder copy, so without LpData2020R0303.mdb no folder is
        ' made and the settings below are not switched.
        strConnectPath1 = gsAppPath & "LpData2020R0303.mdb"

        If Not File.Exists(strConnectPath1) Then
            Exit Sub
        End If

        ' If the new folder exists, nVersion 0 stops here. Any other value reads the Version
        ' comment and stops only when both tags are present, so a folder with just the first tag
        ' is repriced again.
        If Directory.Exists(strTargetNew) Then
            If nVersion = 0 Then
                Exit Sub
            Else
                db2.ConnectionPath = strConnectPath2    'DBの接続パスを設定
                db2.ConnectionOpen("")                  'DBをオープン
                ' A comma is appended so a tag at the very end still matches: ",労務更新R0303" becomes
                ' ",労務更新R0303," and is found. ",労務更新R0303B," never matches the shorter tag,
                ' because B follows instead of a comma.
                Dim Comment As String = db2.ExecuteScalarString("SELECT Comment FROM Version") & ","

                db2.ConnectionClose("")
                db2.ConnectionDispose()

                'すでに更新済みかを調べる
                If Comment.IndexOf(",労務更新R0303,") > -1 Then
                    If Comment.IndexOf(",労務更新R0303B,") > -1 Then
                        Exit Sub
                    End If
                End If
            End If

        Else
            ' The 2020年度 files are copied only when the new folder is missing; an existing folder
            ' is not refreshed from the original.
            MultiFileCopy(strTargetOrg & "*.*", strTargetNew, True, False, ".old")
        End If

        db1.ConnectionPath = strConnectPath1   'DBの接続パスを設定
        db1.ConnectionOpen("")                 'DBをオープン

        ' If no LpCri.mdb is in the new folder the price update is skipped, but the LpSet and
        ' LpSetMinPrice switches below still run.
        If File.Exists(strConnectPath2) Then
            'バックアップファイルを作成
            MakeBackupFile(strConnectPath2, False)

            'DBのオープン
            db2.ConnectionPath = strConnectPath2
            db2.ConnectionOpen("")

            Call UpdateRoumuPrice(db1, db2)

            Call CopyTable(db1, db2, "RoumuHosei", "", "")
            ' The tag starts with a comma so the comma-wrapped searches in this routine and in
            ' Update2020CriR0303B can find it.
            Call LetDBVersionComment(db2, ",労務更新R0303", True)

            'メリハリの有無
            If nVersion = 1 Then
                Call LetDBVersionComment(db2, ",労務更新R0303B", True)
            End If

            db2.ConnectionClose("")  'DBのクローズ
            db2.ConnectionDispose()

        End If
        db1.ConnectionClose("")  'DBのクローズ
        db1.ConnectionDispose()

        'LpSet.mdb は当初のバージョンですので、一律で返還します。
        strConnectPath2 = gsTargetPath & "File\LpSet.mdb"
        db2.ConnectionPath = strConnectPath2
        db2.ConnectionOpen("")

        ' Renames Environ row ID 110 to the new folder name on every run that gets this far,
        ' whether or not LpCri.mdb was repriced.
        db2.Execute("UPDATE Environ Set SetName='2020年度(令和3年3月労務更新)' WHERE [ID]=110;")

        db2.ConnectionClose("")  'DBのクローズ
        db2.ConnectionDispose()

        '制限価格取得DBの切り替え
        strConnectPath2 = gsTargetPath & "File\LpSetMinPrice.mdb"
        db2.ConnectionPath = strConnectPath2
        db2.ConnectionOpen("")
        ' Counting first and then inserting or updating means a repeated run changes the existing
        ' 制限価格DbPath2 row instead of adding another.
        If db2.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';") = 0 Then
            db2.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2020年度(令和3年3月労務更新)');")
        Else
            db2.Execute("UPDATE Setting SET StrValue='2020年度(令和3年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
        End If

        db2.ConnectionClose("")  'DBのクローズ
        db2.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

    '2020年度 労務単価のデータをアップデートする
    Friend Sub Update2020CriR0303B()

        On Error Resume Next

        Dim strConnectPath1 As String      '元になるDBの pathを保持
        Dim strConnectPath2 As String      '対象のDBの pathを保持

        Dim db1 As New ClassHandleDatabase '元になるDB操作用のクラス
        Dim db2 As New ClassHandleDatabase '対象のDB操作用のクラス

        Dim returnDirs() As String
        Dim i As Integer

        Dim strCdNo As String = ""
        Dim strLoginId As String = ""
        Dim strCdList = ",01200004,01200005,01200008,01200011,01200018,01200030,01200031,01200044,01200055,01200057,01200058,01200063,01200064,01200066,01200073,01200081,01200084,01200089,01200090,01200091,01200093,01200100,01200101,01200103,01200105,01200109," &
                                  "02200001,02200002,02200006,02200010,02200017,02200021,02200023,02200028,"

        If Not GetCdNo(strCdNo, strLoginId) Then
            Exit Sub
        End If

        If strCdNo = "" Or strLoginId = "" Then
            Exit Sub
        End If

        ' Same gate as Update2020CriR0303, but here listed codes without LpUpdatedR0210.ini stop
        ' silently, with no message.
        If strCdList.IndexOf("," & strCdNo & ",") > -1 Then
            If Not File.Exists(gsTargetPath & "LpUpdatedR0210.ini") Then
                Exit Sub
            End If
        End If


        strConnectPath1 = gsAppPath & "LpCri2020R0303B.mdb"

        If Not File.Exists(strConnectPath1) Then
            Exit Sub
        End If

        db1.ConnectionPath = strConnectPath1   'DBの接続パスを設定
        db1.ConnectionOpen("")                 'DBをオープン

        'C:\LPWIN2019\File にある年度のディレクトリから
        '該当のファイルをひとつずつチェック
        returnDirs = Directory.GetDirectories(gsTargetPath & "File\")

        ' Visits every year folder without a CheckDBVersion call; the Version comment alone
        ' decides which folders change.
        For i = 0 To returnDirs.Length - 1
            'DB名を作成
            strConnectPath2 = AddYenMark(returnDirs(i)) & "LpCri.mdb"

            If File.Exists(strConnectPath2) Then

                db2.ConnectionPath = strConnectPath2    'DBの接続パスを設定
                db2.ConnectionOpen("")                  'DBをオープン

                'すでに更新済みかを調べる
                Dim Comment As String = db2.ExecuteScalarString("SELECT Comment FROM Version") & ","

                ' Only folders with the R0303 tag but not yet R0303B are backed up and repriced.
                ' Folders Update2020CriR0303 never touched and ones already finished are left
                ' alone, and RoumuHosei is not copied again.
                If Comment.IndexOf(",労務更新R0303,") > -1 Then
                    If Comment.IndexOf(",労務更新R0303B,") = -1 Then

                        'DBのClose、バックアップファイルの作成
                        db2.ConnectionClose("")
                        MakeBackupFile(strConnectPath2, False)
                        db2.ConnectionPath = strConnectPath2    'DBの接続パスを設定
                        db2.ConnectionOpen("")                  'DBをオープン

                        Call UpdateRoumuPrice(db1, db2)
                        Call LetDBVersionComment(db2, ",労務更新R0303B", True)
                    End If
                End If

                db2.ConnectionClose("")  'DBのクローズ
                db2.ConnectionDispose()
            End If
        Next
        db1.ConnectionClose("")  'DBのクローズ
        db1.ConnectionDispose()

        '更新済みを示す定義体を配置
        File.Copy(gsAppPath & "LpUpdatedR0303R2.ini", gsTargetPath & "LpUpdatedR0303R2.ini")

        If Err.Number <> 0 Then
            Err.Clear()
        End If
    End Sub

    '2021年度 経費のメインデータをアップデートする
    Friend Sub Update2021ExpR0307()

        On Error Resume Next

        Dim strConnectPath1 As String      '元になるDBの pathを保持
        Dim strConnectPath2 As String      '対象のDBの pathを保持

        Dim db1 As New ClassHandleDatabase '元になるDB操作用のクラス
        Dim db2 As New ClassHandleDatabase '対象のDB操作用のクラス

        ' A List rather than an array so it can be handed to AddNetworkTarget with gsTargetPath
        ' before the loop; each entry afterwards goes through the same checks.
        Dim returnDirs As New List(Of String) 'C:\LPWIN2019\File にある年度のディレクトリを保持
        Dim i As Integer

        strConnectPath1 = gsAppPath & "LpExp2021R0307.mdb"

        If Not File.Exists(strConnectPath1) Then
            Exit Sub
        End If

        db1.ConnectionPath = strConnectPath1    'DBの接続パスを設定
        db1.ConnectionOpen("")                  'DBをオープン

        'C:\LPWIN2019\File にある年度のディレクトリから
        '該当のファイルをひとつずつチェック
        returnDirs.AddRange(Directory.GetDirectories(gsTargetPath & "File\"))

        Call AddNetworkTarget(gsTargetPath, returnDirs)

        For i = 0 To returnDirs.Count - 1
            ' EndsWith skips only a path ending exactly in 2020年度; 2020年度(令和3年3月労務更新) ends with a
            ' parenthesis and is still processed.
            If Not returnDirs(i).EndsWith("2020年度") Then

                'DB名を作成
                strConnectPath2 = AddYenMark(returnDirs(i)) & "LpExp.mdb"

                If File.Exists(strConnectPath2) Then

                    db2.ConnectionPath = strConnectPath2    'DBの接続パスを設定
                    db2.ConnectionOpen("")                  'DBをオープン

                    ' A folder is changed only when the 2021,1,1 check fails and
                    ' FindDBVersionCommentYear also finds 2021 in the database's own year
                    ' information.
                    If Not CheckDBVersion(db2, 2021, 1, 1) Then     'バージョンの確認

                        'データベース年度情報の内容から、元のフォルダが作成されていなくても、あとから作られた
                        '2020次年度用のフォルダに作成されてしまうため、以下の条件をつけます。
                        If FindDBVersionCommentYear(db2, "2021") Then

                            'DBのClose
                            db2.ConnectionClose("")

                            'バックアップファイルを作成
                            MakeBackupFile(strConnectPath2, False)

                            'DBのオープン
                            db2.ConnectionPath = strConnectPath2
                            db2.ConnectionOpen("")

                            'アプリケーションバージョンの記録
                            Call LetDBVersionString(db2, "2021,1,1", "")

                            '共通 経費値入力テーブルの内容を更新する
                            Call CopyTable(db1, db2, "Expenses", "", "Big,Mdl")  '共通 経費値入力
                            ' Both tables pass Big,Mdl as the last argument; unlike the 2020
                            ' routines, the version string is written before these copies rather
                            ' than after them.
                            Call CopyTable(db1, db2, "ExpOption", "", "Big,Mdl")  '共通 経費値入力

                        End If
                    End If

                    ' Runs for every folder that had an LpExp.mdb, whether or not the version and
                    ' year checks let it be updated.
                    db2.ConnectionClose("")  'DBのクローズ
                    db2.ConnectionDispose()

                End If
            End If
        Next

        ' The source is held open through every folder, including the added ones, and released
        ' once after the loop.
        db1.ConnectionClose("")  'DBのクローズ
        db1.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

End Module
