' Applies one-off data updates to the per-year databases in the File folder under gsTargetPath,
' taking source .mdb files from gsAppPath. Most routines follow one pattern: open the source
' database and visit each subfolder of File. For each LpCri.mdb or LpExp.mdb found, they test
' version marks with FindDBVersionComment or CheckDBVersion. If the update is still due, they
' close the file, back it up with MakeBackupFile, reopen it, copy tables or prices, and write a
' mark so a later run skips it. Every routine runs under On Error Resume Next and clears any
' leftover error at the end. One routine instead writes cover-page XML settings chosen by the
' registered construction code.
Partial Module ModuleFunction
    '**********************************************************************
    '*　労務更新(H31年3月分)
    '**********************************************************************
    Friend Sub Update2018CriH3103()
        ' With On Error Resume Next, a failing call does not stop the routine; execution moves to
        ' the next statement, so later steps can run even when an earlier open or copy did not
        ' succeed.
        On Error Resume Next
        Dim objFromDB As ClassHandleDatabase
        Dim objToDB As ClassHandleDatabase
        Dim strTargetPath As String
        Dim strSourcePath As String

        objFromDB = New ClassHandleDatabase
        objToDB = New ClassHandleDatabase

        ' The new folder is a copy of the 平成30年度 folder with the (H31年3月労務更新) suffix. The routine
        ' only works when that folder does not exist yet, so it acts at most once while the folder
        ' remains.
        strSourcePath = gsTargetPath & "File\平成30年度\"
        strTargetPath = gsTargetPath & "File\平成30年度(H31年3月労務更新)\"

        If System.IO.Directory.Exists(strTargetPath) Then Exit Sub
        '労務更新するデータベースが存在するか
        ' Checked before the folder copy, so without it no folder is made.
        If System.IO.File.Exists(gsAppPath & "LpData2018H3103.mdb") = False Then Exit Sub
        ' Every file of the source year folder is copied into the new folder; the flags and the
        ' empty string are passed to MultiFileCopy as they stand.
        MultiFileCopy(strSourcePath & "*.*", strTargetPath, True, False, "")

        strSourcePath = gsAppPath & "LpData2018H3103.mdb"
        objFromDB.ConnectionPath = strSourcePath
        objFromDB.ConnectionOpen("")

        ' Only the LpCri.mdb inside the freshly copied folder is updated; the database in the
        ' original year folder is left as it was.
        strTargetPath = strTargetPath & "LpCri.mdb"

        ' If the copy produced no LpCri.mdb, the price update is skipped, but the LpSet and
        ' LpSetMinPrice settings below are still written.
        If System.IO.File.Exists(strTargetPath) = True Then
            'バックアップ
            MakeBackupFile(strTargetPath, False)

            objToDB.ConnectionPath = strTargetPath
            objToDB.ConnectionOpen("")

            ' Labor prices come from LpData2018H3103.mdb through UpdateRoumuPrice. The RoumuHosei
            ' table is then copied across whole with CopyTable.
            UpdateRoumuPrice(objFromDB, objToDB)

            CopyTable(objFromDB, objToDB, "RoumuHosei", "", "")

            ' Two marks are written in order. ",労務更新" alone would make Update2018CriH3104 treat
            ' this database as eligible. ",労務更新H3104" written afterwards makes that routine skip
            ' it, so the copied folder is not price-updated a second time.
            LetDBVersionComment(objToDB, ",労務更新", True)

            '最後にフラグ書込み
            LetDBVersionComment(objToDB, ",労務更新H3104", True)

            objToDB.ConnectionClose("")
            objToDB.ConnectionDispose()
        End If

        objFromDB.ConnectionClose("")
        objFromDB.ConnectionDispose()

        'LpSet Setting set
        strTargetPath = gsTargetPath & "File\LpSet.mdb"
        ' The same ClassHandleDatabase object is pointed at LpSet.mdb next; this step runs whether
        ' or not an LpCri.mdb was found above.
        objToDB.ConnectionPath = strTargetPath
        objToDB.ConnectionOpen("")
        ' The Environ row with ID 110 gets the new folder's name as SetName, matching the folder
        ' created by the copy.
        objToDB.Execute("UPDATE Environ SET SetName='平成30年度(H31年3月労務更新)' WHERE [ID]=110;")
        objToDB.ConnectionClose("")
        objToDB.ConnectionDispose()

        strTargetPath = gsTargetPath & "File\LpSetMinPrice.mdb"
        objToDB.ConnectionPath = strTargetPath
        objToDB.ConnectionOpen("")
        ' The count of Setting rows with Type 1 and Name 制限価格DbPath2 chooses between INSERT and
        ' UPDATE, so a run finding an existing row overwrites its StrValue instead of adding
        ' another.
        If objToDB.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';") = 0 Then
            objToDB.Execute("INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','平成30年度(H31年3月労務更新)')")
        Else
            objToDB.Execute("UPDATE Setting SET StrValue='平成30年度(H31年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';")
        End If
        objToDB.ConnectionClose("")
        objToDB.ConnectionDispose()

        ' Any error left over from the steps above is cleared so it does not reach the caller
        ' through Err.
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '**********************************************************************
    '*　ＫＢ技研連携単価の実装
    '*　　※メンテナンス4.2以降用
    '**********************************************************************
    Friend Sub Update2018CriInsertKB(lValue As Integer)
        On Error Resume Next
        Dim objKumaDB As ClassHandleDatabase    '工種データベース
        Dim objTargetDB As ClassHandleDatabase  '変換対象データベース
        Dim strSourcePath As String             '変換元のパス
        Dim strFolder() As String               '保存ディレクトリの検索用
        Dim cnt As Integer                      'カウント

        objKumaDB = New ClassHandleDatabase
        objTargetDB = New ClassHandleDatabase

        ' lValue must pass CheckNumber before any database is opened; on failure the user sees a
        ' message and nothing is changed.
        If CheckNumber(lValue) = False Then
            MsgBox("登録されている情報が違います。処理を中止します。")
            Exit Sub
        End If

        '変換元データベースの存在確認
        strSourcePath = gsAppPath & "LpCri2018KB.mdb"
        ' A missing LpCri2018KB.mdb ends the routine with a message, while the other routines here
        ' exit silently when their source is absent.
        If Not System.IO.File.Exists(strSourcePath) Then
            MsgBox("変換元のデータベースが存在しません。")
            Exit Sub
        End If
        objKumaDB.ConnectionPath = strSourcePath
        objKumaDB.ConnectionOpen("")

        'ファイル内の工種データベースを変換

        '保存ディレクトリの検索
        strFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        ' Every subfolder of File is visited; folders without an LpCri.mdb are passed over.
        For cnt = 0 To strFolder.Length - 1
            '工種データベースの存在確認
            strSourcePath = AddYenMark(strFolder(cnt)) & "LpCri.mdb"
            If System.IO.File.Exists(strSourcePath) = True Then

                '変換対象データベースオープン
                objTargetDB.ConnectionPath = strSourcePath
                objTargetDB.ConnectionOpen("")

                'すでに登録されていないか確認する
                If objTargetDB.ExecuteScalarInteger("SELECT COUNT([ID]) FROM Cri_IndKB") = 0 Then

                    ' Only databases whose Cri_IndKB table is empty reach this point; a nonzero
                    ' count means the KB tables are already present and the file is left alone.
                    ' The connection is closed before the backup and reopened after it, so
                    ' MakeBackupFile copies the file while this object does not hold it open.
                    objTargetDB.ConnectionClose("")

                    'データベース自体のバックアップ
                    MakeBackupFile(strSourcePath, False)

                    'データベースオープン
                    objTargetDB.ConnectionPath = strSourcePath
                    objTargetDB.ConnectionOpen("")

                    ' The seven tables are copied from LpCri2018KB.mdb in this order; 地区名 alone
                    ' passes ID as the last CopyTable argument.
                    CopyTable(objKumaDB, objTargetDB, "Cri_IndKB", "", "")
                    CopyTable(objKumaDB, objTargetDB, "Cri_IndRelation", "", "")
                    CopyTable(objKumaDB, objTargetDB, "Cri_KB", "", "")
                    CopyTable(objKumaDB, objTargetDB, "Cri_Relation", "", "")
                    CopyTable(objKumaDB, objTargetDB, "Woody", "", "")
                    CopyTable(objKumaDB, objTargetDB, "Woody_KB", "", "")
                    CopyTable(objKumaDB, objTargetDB, "地区名", "", "ID")
                End If

                '変換対象データベースクローズ
                objTargetDB.ConnectionClose("")
                ' The object is disposed inside the loop and reused for the next folder by giving
                ' it a new ConnectionPath and reopening it.
                objTargetDB.ConnectionDispose()
            End If
        Next

        objKumaDB.ConnectionClose("")
        objKumaDB.ConnectionDispose()
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '**********************************************************************
    '*　単価ファイル(H31年3月)
    '**********************************************************************
    Friend Sub Update2018CriH3104()
        On Error Resume Next
        Dim objFromDC As ClassHandleDatabase
        Dim objToDC As ClassHandleDatabase
        Dim strSourcePath As String
        Dim strTargetPath As String
        Dim strFolder() As String
        Dim cnt As Integer
        Dim bOK As Boolean

        objFromDC = New ClassHandleDatabase
        objToDC = New ClassHandleDatabase

        '労務更新、または、メンテナンスしたデータベースが存在するか
        strSourcePath = gsAppPath & "LpCri2018H3104.mdb"
        ' Without LpCri2018H3104.mdb the routine exits silently and no folder is touched.
        If System.IO.File.Exists(strSourcePath) = False Then Exit Sub

        objFromDC.ConnectionPath = strSourcePath
        objFromDC.ConnectionOpen("")

        strFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For cnt = 0 To strFolder.Length - 1
            strTargetPath = AddYenMark(strFolder(cnt)) & "LpCri.mdb"

            If System.IO.File.Exists(strTargetPath) = True Then

                objToDC.ConnectionPath = strTargetPath
                objToDC.ConnectionOpen("")

                'すでに更新されていないか調べる
                bOK = FindDBVersionComment(objToDC, ",労務更新")
                ' A database qualifies only if it carries ",労務更新" or ",メンテナンス" and does not yet
                ' carry ",労務更新H3104". For example, a file with only ",メンテナンス" gives True, then
                ' False for the H3104 check, so it is updated. A folder made by Update2018CriH3103
                ' has both marks and is skipped.
                If bOK = False Then
                    bOK = FindDBVersionComment(objToDC, ",メンテナンス")
                End If

                If bOK = True Then
                    ' The result is inverted so an already present H3104 mark turns bOK to False.
                    bOK = (FindDBVersionComment(objToDC, ",労務更新H3104") = False)
                End If

                If bOK = True Then
                    '現在のデータベースを閉じる
                    objToDC.ConnectionClose("")

                    'データベース自体のバックアップ
                    MakeBackupFile(strTargetPath, False)

                    'データベースオープン
                    objToDC.ConnectionPath = strTargetPath
                    objToDC.ConnectionOpen("")

                    ' Prices are taken from LpCri2018H3104.mdb. The ",労務更新H3104" mark is written
                    ' only after this call, so the file is flagged after its update.
                    UpdateRoumuPrice(objFromDC, objToDC)

                    '最後にフラグ書込み
                    LetDBVersionComment(objToDC, ",労務更新H3104", True)
                End If

                ' The connection is closed and disposed for every LpCri.mdb found, whether or not
                ' it was updated.
                objToDC.ConnectionClose("")
                objToDC.ConnectionDispose()
            End If
        Next

        objFromDC.ConnectionClose("")
        objFromDC.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '**********************************************************************
    '*　経費
    '**********************************************************************
    Friend Sub Update2018ExpH3104A()
        On Error Resume Next
        Dim objFromDE As ClassHandleDatabase
        Dim objToDE As ClassHandleDatabase
        Dim strSourcePath As String
        Dim strTargetPath As String
        Dim strFolder() As String
        Dim cnt As Integer

        objFromDE = New ClassHandleDatabase
        objToDE = New ClassHandleDatabase

        strSourcePath = gsAppPath & "LpExp2018H3104A.mdb"
        If System.IO.File.Exists(strSourcePath) = False Then Exit Sub
        objFromDE.ConnectionPath = strSourcePath
        objFromDE.ConnectionOpen("")

        strFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For cnt = 0 To strFolder.Length - 1
            ' InStr returns 0 when "29年" is absent, so any folder whose full path contains that
            ' text is skipped entirely.
            If InStr(strFolder(cnt), "29年") = 0 Then
                strTargetPath = AddYenMark(strFolder(cnt)) & "LpExp.mdb"
                If System.IO.File.Exists(strTargetPath) = True Then

                    objToDE.ConnectionPath = strTargetPath
                    objToDE.ConnectionOpen("")

                    ' Only the ",メンテナンスH3104A" mark is tested here. Any LpExp.mdb lacking it is
                    ' updated, whatever other marks it has.
                    If FindDBVersionComment(objToDE, ",メンテナンスH3104A") = False Then
                        objToDE.ConnectionClose("")

                        MakeBackupFile(strTargetPath, False)

                        objToDE.ConnectionPath = strTargetPath
                        objToDE.ConnectionOpen("")

                        ' Expenses is copied with Big,Mdl,Sml as the last CopyTable argument;
                        ' ExpOption is not touched by this variant.
                        CopyTable(objFromDE, objToDE, "Expenses", "", "Big,Mdl,Sml")

                        ' The version string is set to "2018,1,4" before the mark is written, so
                        ' the mark is the last change made.
                        LetDBVersionString(objToDE, "2018,1,4", "")

                        LetDBVersionComment(objToDE, ",メンテナンスH3104A", True)
                    End If

                    objToDE.ConnectionClose("")
                    objToDE.ConnectionDispose()
                End If

            End If
        Next

        objFromDE.ConnectionClose("")
        objFromDE.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '**********************************************************************
    '*　経費2
    '**********************************************************************
    Friend Sub Update2018ExpH3104B()
        On Error Resume Next
        Dim objFromDE As ClassHandleDatabase
        Dim objToDE As ClassHandleDatabase
        Dim strSourcePath As String
        Dim strTargetPath As String
        Dim strFolder() As String
        Dim bOK As Boolean
        Dim cnt As Integer

        objFromDE = New ClassHandleDatabase
        objToDE = New ClassHandleDatabase

        strSourcePath = gsAppPath & "LpExp2018H3104B.mdb"
        If System.IO.File.Exists(strSourcePath) = False Then Exit Sub
        objFromDE.ConnectionPath = strSourcePath
        objFromDE.ConnectionOpen("")

        strFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For cnt = 0 To strFolder.Length - 1
            strTargetPath = AddYenMark(strFolder(cnt)) & "LpExp.mdb"
            If System.IO.File.Exists(strTargetPath) = True Then
                objToDE.ConnectionPath = strTargetPath
                objToDE.ConnectionOpen("")

                ' Unlike variant A, a ",メンテナンス" mark is required first, and ",メンテナンスH3104B" must
                ' still be absent. A file with neither mark is left unchanged.
                bOK = FindDBVersionComment(objToDE, ",メンテナンス")

                If bOK = True Then
                    bOK = (FindDBVersionComment(objToDE, ",メンテナンスH3104B") = False)
                End If

                If bOK = True Then
                    objToDE.ConnectionClose("")

                    MakeBackupFile(strTargetPath, False)

                    objToDE.ConnectionPath = strTargetPath
                    objToDE.ConnectionOpen("")

                    ' Both Expenses and ExpOption are copied; ExpOption passes Big,Mdl instead of
                    ' Big,Mdl,Sml. This variant leaves the version string as it is.
                    CopyTable(objFromDE, objToDE, "Expenses", "", "Big,Mdl,Sml")
                    CopyTable(objFromDE, objToDE, "ExpOption", "", "Big,Mdl")

                    LetDBVersionComment(objToDE, ",メンテナンスH3104B", True)
                End If

                objToDE.ConnectionClose("")
                objToDE.ConnectionDispose()
            End If
        Next

        objFromDE.ConnectionClose("")
        objFromDE.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '**********************************************************************
    '*　表紙設定
    '**********************************************************************
    Friend Sub Update2018LandSettingH3104()
        On Error Resume Next
        Dim strCode As String = ""   '工事コード入力
        Dim strNo As String = ""   '工事コード入力

        ' GetCdNo fills strCode by reference; when it returns False no setting is written.
        If Not GetCdNo(strCode, strNo) Then Exit Sub

        ' Each listed code maps to a fixed set of PutXmlSettingCustomizeData writes, given as
        ' section, key and value; a code not listed writes nothing.
        Select Case strCode
            Case "01180030"
                '表紙の日付を西暦表示
                PutXmlSettingCustomizeData("表紙", "日付元号表示", "西暦")
            Case "01180012", "01181004"
                '消費税を表示
                PutXmlSettingCustomizeData("表紙", "消費税表示", "True")
                '消費税は、含まれておりません。
                PutXmlSettingCustomizeData("表紙", "消費税表示含まず", "消費税は、含まれておりません。")
                '平成へ変更
                PutXmlSettingCustomizeData("表紙", "日付元号表示", "平　成")
            ' Besides the tax-included flag, all six numbered 金額表示 keys receive the same "金 ;円也"
            ' pattern.
            Case "01180086"
                '単価の表示を税込に
                PutXmlSettingCustomizeData("表紙", "税込表示", "True")

                PutXmlSettingCustomizeData("表紙", "金額表示", "True")
                PutXmlSettingCustomizeData("表紙", "金額表示1", "金 ;円也")
                PutXmlSettingCustomizeData("表紙", "金額表示2", "金 ;円也")
                PutXmlSettingCustomizeData("表紙", "金額表示3", "金 ;円也")
                PutXmlSettingCustomizeData("表紙", "金額表示4", "金 ;円也")
                PutXmlSettingCustomizeData("表紙", "金額表示5", "金 ;円也")
                PutXmlSettingCustomizeData("表紙", "金額表示6", "金 ;円也")
            Case "01180051", "01181010"
                '内消費税
                PutXmlSettingCustomizeData("表紙", "消費税表示", "True")
                ' The six numbered 消費税表示 keys all receive the same pattern text.
                PutXmlSettingCustomizeData("表紙", "消費税表示1", "(消費税額 \ ; - )")
                PutXmlSettingCustomizeData("表紙", "消費税表示2", "(消費税額 \ ; - )")
                PutXmlSettingCustomizeData("表紙", "消費税表示3", "(消費税額 \ ; - )")
                PutXmlSettingCustomizeData("表紙", "消費税表示4", "(消費税額 \ ; - )")
                PutXmlSettingCustomizeData("表紙", "消費税表示5", "(消費税額 \ ; - )")
                PutXmlSettingCustomizeData("表紙", "消費税表示6", "(消費税額 \ ; - )")
            ' Two groups are written for these codes: the six 金額表示 keys with "\ ; －", then the six
            ' 消費税表示 keys with the inner-tax text.
            Case "02180010", "02181004"
                '高知庁体
                PutXmlSettingCustomizeData("表紙", "金額表示", "True")
                PutXmlSettingCustomizeData("表紙", "金額表示1", "\ ; －")
                PutXmlSettingCustomizeData("表紙", "金額表示2", "\ ; －")
                PutXmlSettingCustomizeData("表紙", "金額表示3", "\ ; －")
                PutXmlSettingCustomizeData("表紙", "金額表示4", "\ ; －")
                PutXmlSettingCustomizeData("表紙", "金額表示5", "\ ; －")
                PutXmlSettingCustomizeData("表紙", "金額表示6", "\ ; －")
                '内消費税
                PutXmlSettingCustomizeData("表紙", "消費税表示", True)
                PutXmlSettingCustomizeData("表紙", "消費税表示1", "(内消費税額 \ ; －)")
                PutXmlSettingCustomizeData("表紙", "消費税表示2", "(内消費税額 \ ; －)")
                PutXmlSettingCustomizeData("表紙", "消費税表示3", "(内消費税額 \ ; －)")
                PutXmlSettingCustomizeData("表紙", "消費税表示4", "(内消費税額 \ ; －)")
                PutXmlSettingCustomizeData("表紙", "消費税表示5", "(内消費税額 \ ; －)")
                PutXmlSettingCustomizeData("表紙", "消費税表示6", "(内消費税額 \ ; －)")
            ' This code writes to the Other section rather than to 表紙.
            Case "01180125"
                'PowerPointとExcelの符号表
                PutXmlSettingCustomizeData("Other", "NotUseXlsFilePath", "True")
            Case "02180004"
                '内消費税
                PutXmlSettingCustomizeData("表紙", "税込表示", "True")
            Case "01180074"
                '表紙の日付を西暦表示
                PutXmlSettingCustomizeData("表紙", "日付元号表示", "西暦")
            Case "02181007"
                '明細書券務単価合計欄
                PutXmlSettingCustomizeData("表紙", "金額表示", "True")
                ' Each of the six 金額表示 keys is set to a lone ";".
                PutXmlSettingCustomizeData("表紙", "金額表示1", ";")
                PutXmlSettingCustomizeData("表紙", "金額表示2", ";")
                PutXmlSettingCustomizeData("表紙", "金額表示3", ";")
                PutXmlSettingCustomizeData("表紙", "金額表示4", ";")
                PutXmlSettingCustomizeData("表紙", "金額表示5", ";")
                PutXmlSettingCustomizeData("表紙", "金額表示6", ";")
            Case "01181030"
                '円也をつけた金額表示
                PutXmlSettingCustomizeData("表紙", "金額表示", "True")

                PutXmlSettingCustomizeData("表紙", "金額表示1", ";円也")
                PutXmlSettingCustomizeData("表紙", "金額表示2", ";円也")
                PutXmlSettingCustomizeData("表紙", "金額表示3", ";円也")
                PutXmlSettingCustomizeData("表紙", "金額表示4", ";円也")
                PutXmlSettingCustomizeData("表紙", "金額表示5", ";円也")
                PutXmlSettingCustomizeData("表紙", "金額表示6", ";円也")
                '消費税別途
                PutXmlSettingCustomizeData("表紙", "消費税表示", "True")
                PutXmlSettingCustomizeData("表紙", "消費税表示含まず", "( 消費税別途 )")
            ' This code writes to the 代価表 and 明細書 sections instead of 表紙.
            Case "02181008"
                '明細書１１の単価
                PutXmlSettingCustomizeData("代価表", "名称規格の下線不要", "True")
                PutXmlSettingCustomizeData("明細書", "名称規格の下線不要", "True")
            Case "01181018", "01180084"
                'LPJV AF 5 三重
                PutXmlSettingCustomizeData("表紙", "印刷物補正XY", "1.044")
                PutXmlSettingCustomizeData("表紙", "印刷物補正FONT", "1.02")
        End Select

        ' Errors from any of the writes above are cleared here so the caller sees none.
        If Err.Number <> 0 Then Err.Clear()
    End Sub

    '**********************************************************************
    '*　2019年１月分大本改訂
    '**********************************************************************
    Friend Sub Update2019ExpR0108()
        On Error Resume Next
        Dim objFromDE As ClassHandleDatabase
        Dim objToDE As ClassHandleDatabase
        Dim strSourcePath As String
        Dim strTargetPath As String
        Dim strFolder() As String
        Dim cnt As Integer
        Dim bOK As Boolean

        objFromDE = New ClassHandleDatabase
        objToDE = New ClassHandleDatabase

        strSourcePath = gsAppPath & "LpExp2019R0108.mdb"
        If System.IO.File.Exists(strSourcePath) = False Then Exit Sub
        objFromDE.ConnectionPath = strSourcePath
        objFromDE.ConnectionOpen("")

        strFolder = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For cnt = 0 To strFolder.Length - 1
            strTargetPath = AddYenMark(strFolder(cnt)) & "LpExp.mdb"
            If System.IO.File.Exists(strTargetPath) = True Then
                objToDE.ConnectionPath = strTargetPath
                objToDE.ConnectionOpen("")

                ' CheckDBVersion returning False means the update is still due. The routine writes
                ' the version string "2019,1,1" at its end, which is the value tested here.
                bOK = CheckDBVersion(objToDE, 2019, 1, 1)
                If bOK = False Then
                    objToDE.ConnectionClose("")

                    MakeBackupFile(strTargetPath, False)

                    objToDE.ConnectionPath = strTargetPath
                    objToDE.ConnectionOpen("")

                    ' The region is decided from the sibling LpCri.mdb in the same folder.
                    ' Kumamoto is tested first, so a folder matching both checks takes the
                    ' Kumamoto branch.
                    If CheckIsKumamoto(AddYenMark(strFolder(cnt)) & "LpCri.mdb") = True Then
                        '熊本対応
                        objToDE.Execute("DELETE FROM Expenses WHERE Big=1")
                        CopyTable(objFromDE, objToDE, "Expenses_HisaiK,Expenses", "", "Big,Mdl,Sml")
                        ' This call passes False as the last argument, where the other routines
                        ' pass True.
                        LetDBVersionComment(objToDE, "201907_標準+被災熊本", False)
                    Else
                        If CheckIsHiroshima(AddYenMark(strFolder(cnt)) & "LpCri.mdb") = True Then
                            '広島対応
                            CopyTable(objFromDE, objToDE, "Expenses_HisaiH,Expenses", "", "Big,Mdl,Sml")
                            LetDBVersionComment(objToDE, "201907_標準+被災広島", False)
                        Else
                            LetDBVersionComment(objToDE, "201907_標準", False)
                        End If
                    End If

                    ' All three branches then copy the standard Expenses and ExpOption tables
                    ' after any region-specific copy. The version string is written last.
                    CopyTable(objFromDE, objToDE, "Expenses", "", "Big,Mdl,Sml")
                    CopyTable(objFromDE, objToDE, "ExpOption", "", "Big,Mdl")
                    LetDBVersionString(objToDE, "2019,1,1", "")
                End If

                objToDE.ConnectionClose("")
                objToDE.ConnectionDispose()
            End If
        Next

        ' The source connection is closed only after every folder has been visited, since each
        ' iteration reads from it.
        objFromDE.ConnectionClose("")
        objFromDE.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()
    End Sub

End Module
