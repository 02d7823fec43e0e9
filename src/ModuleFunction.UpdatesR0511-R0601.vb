' Updates installed .mdb databases to the 2024,1,1 version stamp by copying tables from source
' databases in gsAppPath, and fills two missing LandSetting.xml entries. Each copy routine opens
' its source DB and a target. It skips the target when CheckDBVersion already reports 2024,1,1.
' Otherwise it closes the target, checks server access, backs it up, reopens it, runs CopyTable
' calls (and DeleteTable calls for Val), and stamps it with LetDBVersionString. The Val and Exp
' routines repeat this for every subfolder of File except one ending in 2022年度, and the Package
' and Cover routines handle one file each. The Set routine runs one UPDATE on LpSet.mdb instead.
Partial Module ModuleFunction

    ''' <summary>
    ''' Brings each subfolder's LpVal.mdb up to 2024,1,1 from LpVal2023R0511.mdb in the application
    ''' folder. Tables are copied in a fixed order, and the edition read from the same folder's
    ''' LpCri.mdb picks which variant table feeds each edition-specific copy.
    ''' </summary>
    Friend Sub Update2023ValR0511()
        ' Every failing statement below is skipped and the next one runs, so one failed open or
        ' copy does not stop the rest of the folder or the loop.
        On Error Resume Next

        ' cnOld stays open across all folders, while the single cnNew instance is pointed at each
        ' folder's file in turn by setting ConnectionPath before every open.
        Dim cnOld As ClassHandleDatabase = New ClassHandleDatabase
        Dim cnNew As ClassHandleDatabase = New ClassHandleDatabase

        Dim strBasePath As String
        Dim i As Integer

        strBasePath = gsAppPath & "LpVal2023R0511.mdb"   '旧DB名
        ' Without the source DB there is nothing to copy from, so no folder is touched.
        If Not System.IO.File.Exists(strBasePath) Then Exit Sub

        cnOld.ConnectionPath = strBasePath
        ' Opened once for the whole loop and closed only after the loop ends.
        cnOld.ConnectionOpen("")

        ' Captured once before the loop so each progress update rebuilds the text from the
        ' original message instead of appending to the previous update.
        Dim oldMsg2 As String = DialogWait.Message2

        ' Only direct subfolders of File are visited, in the order GetDirectories returns them.
        Dim DirInfo As String() = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To DirInfo.Length - 1

            ' A folder whose full path ends in 2022年度 is skipped, so ...\File\2022年度 is left alone
            ' while ...\File\2023年度 is processed.
            If Not DirInfo(i).EndsWith("2022年度") Then
                strBasePath = AddYenMark(DirInfo(i)) & "LpVal.mdb"

                ' A folder without an LpVal.mdb is passed over before cnNew is touched.
                If Not System.IO.File.Exists(strBasePath) Then Continue For

                cnNew.ConnectionPath = strBasePath
                ' Opened only to read the version, then closed again before any change is made.
                cnNew.ConnectionOpen("")

                '新DBがすでに更新されている場合は抜ける
                If CheckDBVersion(cnNew, 2024, 1, 1) Then
                    ' The folder already carries the stamp written at the end of this loop body,
                    ' so its connection is released and the folder is left as it is; a rerun
                    ' therefore skips folders finished earlier.
                    cnNew.ConnectionClose("")
                    cnNew.ConnectionDispose()
                    Continue For
                End If

                ' Closed before the server-access check and the backup, and reopened below at the
                ' same path, so this connection does not hold the file during those two steps.
                cnNew.ConnectionClose("")

                'サーバー上のファイルが開かれていれば中断
                If CheckFileAccessOnServer(strBasePath) Then
                    ' Exit For ends the whole folder loop, not only this folder, so later folders
                    ' stay unstamped until a later run; cnOld is still closed after the loop.
                    Exit For
                End If

                ' The backup is taken only after the version check, so a folder already at
                ' 2024,1,1 gets no new backup.
                MakeBackupFile(strBasePath, False)      'バックアップファイル作成

                cnNew.ConnectionPath = strBasePath
                cnNew.ConnectionOpen("")

                ' Suffix for the progress text: with oldMsg2 as X and the folder 2023年度, the 10
                ' percent update reads X / 2023年度フォルダ 10%.
                Dim strFolderText As String = " / " & System.IO.Path.GetFileName(DirInfo(i)) & "フォルダ"

                ' The percentages are fixed milestones rising from 10 to 90 as table groups
                ' finish, and the & operator turns each integer into text.
                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 10 & "%"

                ' The edition comes from the folder's LpCri.mdb, not from LpVal.mdb, and it
                ' chooses the branch in every Select Case below. A value outside the four listed
                ' cases matches no branch, so all edition-specific copies are skipped for that
                ' folder.
                Dim eHisai As ENumHisai = GetHisaiType(AddYenMark(DirInfo(i)) & "LpCri.mdb")

                ' Every CopyTable and DeleteTable call in this routine receives gNullString as
                ' strWhere, so only the table list and the key differ between calls.
                Dim strTargetTable As String
                Dim strWhere As String
                Dim strKey As String

                ' LpCriに陸部(Book_D)が含まれているかチェックし、含まれている場合は名称統一している
                If CheckIsDoboku() = False Then
                    ' CheckIsDoboku takes no argument here, so this choice is not made from the
                    ' current folder's path.
                    strTargetTable = "Book"
                    strWhere = gNullString
                    strKey = gNullString
                    CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                Else

                    ' Two names joined by a comma, the variant first and the base name second;
                    ' every edition-specific copy below uses the same pattern.
                    strTargetTable = "Book_D,Book"
                    strWhere = gNullString
                    strKey = gNullString
                    CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                End If

                'SpeDBは特殊コードを参照している
                'ただ、特殊パッケージを参照しているのはコンバート用の明細だけなので無視
                strTargetTable = "Special_Package"
                strWhere = gNullString
                ' Special_Package is keyed by SpecialCode, whereas the SpeExe calls below use
                ' Special.
                strKey = "SpecialCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 20 & "%"

                ' SpeExe is copied before its delete pass, and both calls use the same Special
                ' key.
                strTargetTable = "SpeExe"
                strWhere = gNullString
                strKey = "Special"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                ' The delete pass pairs SpeExe_Delete with SpeExe in the same comma form that the
                ' copies use.
                strTargetTable = "SpeExe_Delete,SpeExe"
                strWhere = gNullString
                strKey = "Special"
                DeleteTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 30 & "%"

                '費目・新規は様式が異なる
                Select Case eHisai
                    ' The standard edition copies the base table alone, while each other edition
                    ' pairs its own variant (_Hisai, _HisaiK, _HisaiH) with the same base name.
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val_IndExplain"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val_IndExplain_Hisai,Val_IndExplain"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val_IndExplain_HisaiK,Val_IndExplain"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val_IndExplain_HisaiH,Val_IndExplain"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                ' Each HikitugiUserDataBefore and HikitugiUserDataAfter pair brackets the copies
                ' of the table it names, using the same cnOld and cnNew, so any new copy of that
                ' table belongs between the two calls.
                HikitugiUserDataBefore(cnOld, cnNew, "Val120")
                strTargetTable = "Val120"
                strWhere = gNullString
                ' Val120 and Val150 are copied with Code as the key, whereas the Val4xx to Val8xx
                ' body tables pass an empty key.
                strKey = "Code"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val120")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 35 & "%"

                HikitugiUserDataBefore(cnOld, cnNew, "Val150")
                strTargetTable = "Val150"
                strWhere = gNullString
                strKey = "Code"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val150")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 40 & "%"

                HikitugiUserDataBefore(cnOld, cnNew, "Val450")
                strTargetTable = "Val450"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val450")

                HikitugiUserDataBefore(cnOld, cnNew, "Val620")
                strTargetTable = "Val620"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val620")

                'Val620_Indはユーザー付加データ用なので内容は空っぽ
                strTargetTable = "Val620_Ind"
                strWhere = gNullString
                strKey = gNullString
                ' Val620_Ind is copied after the After call for Val620, so it lies outside that
                ' pair.
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                '定額計上
                HikitugiUserDataBefore(cnOld, cnNew, "Val620s")
                ' Each s table (Val620s, Val710s and the rest) is keyed by ValCode and has its own
                ' Before and After pair, separate from the pair of its base table.
                strTargetTable = "Val620s"
                strWhere = gNullString
                strKey = "ValCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val620s")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 50 & "%"

                ' This pair encloses both the body copy and the Ind copy of whichever edition
                ' branch runs; the After call comes only after End Select.
                HikitugiUserDataBefore(cnOld, cnNew, "Val710")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val710"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        ' In the standard edition the Ind table is a separate plain copy, while
                        ' the other editions pair Val710_Ind with their own Ind variant.
                        strTargetTable = "Val710_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val710_Hisai,Val710"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val710_Ind_Hisai,Val710_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val710_HisaiK,Val710"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val710_Ind_HisaiK,Val710_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val710_HisaiH,Val710"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val710_Ind_HisaiH,Val710_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                HikitugiUserDataAfter(cnOld, cnNew, "Val710")

                '定額計上
                HikitugiUserDataBefore(cnOld, cnNew, "Val710s")
                strTargetTable = "Val710s"
                strWhere = gNullString
                strKey = "ValCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val710s")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 55 & "%"

                HikitugiUserDataBefore(cnOld, cnNew, "Val720")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val720"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val720_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val720_Hisai,Val720"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val720_Ind_Hisai,Val720_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val720_HisaiK,Val720"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val720_Ind_HisaiK,Val720_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val720_HisaiH,Val720"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val720_Ind_HisaiH,Val720_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                HikitugiUserDataAfter(cnOld, cnNew, "Val720")

                '定額計上
                HikitugiUserDataBefore(cnOld, cnNew, "Val720s")
                strTargetTable = "Val720s"
                strWhere = gNullString
                strKey = "ValCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val720s")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 60 & "%"

                ' Val740 has only a body table, so no edition makes an Ind copy here.
                HikitugiUserDataBefore(cnOld, cnNew, "Val740")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val740"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val740_Hisai,Val740"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val740_HisaiK,Val740"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val740_HisaiH,Val740"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                End Select

                HikitugiUserDataAfter(cnOld, cnNew, "Val740")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 65 & "%"

                ' Same bracket shape as Val710 and Val720: the body and Ind copies sit inside one
                ' Before and After pair.
                HikitugiUserDataBefore(cnOld, cnNew, "Val750")
                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val750"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val750_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val750_Hisai,Val750"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val750_Ind_Hisai,Val750_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val750_HisaiK,Val750"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val750_Ind_HisaiK,Val750_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val750_HisaiH,Val750"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val750_Ind_HisaiH,Val750_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                HikitugiUserDataAfter(cnOld, cnNew, "Val750")

                '定額計上
                HikitugiUserDataBefore(cnOld, cnNew, "Val750s")
                strTargetTable = "Val750s"
                strWhere = gNullString
                strKey = "ValCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val750s")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 70 & "%"

                HikitugiUserDataBefore(cnOld, cnNew, "Val760")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val760"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val760_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val760_Hisai,Val760"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val760_Ind_Hisai,Val760_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val760_HisaiK,Val760"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val760_Ind_HisaiK,Val760_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val760_HisaiH,Val760"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                        strTargetTable = "Val760_Ind_HisaiH,Val760_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                HikitugiUserDataAfter(cnOld, cnNew, "Val760")

                '定額計上
                HikitugiUserDataBefore(cnOld, cnNew, "Val760s")
                strTargetTable = "Val760s"
                strWhere = gNullString
                strKey = "ValCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val760s")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 80 & "%"

                ' Unlike Val710 to Val760, the Val800 body is copied once for all editions inside
                ' its pair, and only Val800_Ind varies by edition, after the pair has closed.
                HikitugiUserDataBefore(cnOld, cnNew, "Val800")
                strTargetTable = "Val800"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val800")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val800_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val800_Ind_Hisai,Val800_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val800_Ind_HisaiK,Val800_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val800_Ind_HisaiH,Val800_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 85 & "%"

                ' Val810 follows the Val800 shape, with a common body inside the pair and an
                ' edition-specific Ind copy after it.
                HikitugiUserDataBefore(cnOld, cnNew, "Val810")

                strTargetTable = "Val810"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                HikitugiUserDataAfter(cnOld, cnNew, "Val810")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val810_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val810_Ind_Hisai,Val810_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val810_Ind_HisaiK,Val810_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val810_Ind_HisaiH,Val810_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                '定額計上
                HikitugiUserDataBefore(cnOld, cnNew, "Val810s")
                strTargetTable = "Val810s"
                strWhere = gNullString
                strKey = "ValCode"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val810s")

                DialogWait.Message2 = oldMsg2 & strFolderText & " " & 90 & "%"

                ' Val850, Val860 and Val870 have no edition variants, and each is copied inside
                ' its own pair.
                HikitugiUserDataBefore(cnOld, cnNew, "Val850")

                strTargetTable = "Val850"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                HikitugiUserDataAfter(cnOld, cnNew, "Val850")

                HikitugiUserDataBefore(cnOld, cnNew, "Val860")

                strTargetTable = "Val860"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                HikitugiUserDataAfter(cnOld, cnNew, "Val860")

                HikitugiUserDataBefore(cnOld, cnNew, "Val870")

                strTargetTable = "Val870"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                HikitugiUserDataAfter(cnOld, cnNew, "Val870")

                '費目本体はすべて同じ
                '三県と新規は様式が異なる
                Select Case eHisai
                    ' Val890 gets only an Ind copy, with no body table and no Before and After
                    ' pair.
                    Case ENumHisai.Normal       '標準版
                        strTargetTable = "Val890_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Sanken       '三県版
                        strTargetTable = "Val890_Ind_Hisai,Val890_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Kumamoto     '熊本版
                        strTargetTable = "Val890_Ind_HisaiK,Val890_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                    Case ENumHisai.Hiroshima    '広島版
                        strTargetTable = "Val890_Ind_HisaiH,Val890_Ind"
                        strWhere = gNullString
                        strKey = gNullString
                        CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                End Select

                ' Groups Vals_Delete in the source DB by the first three characters of ValCode,
                ' giving one row per prefix; a ValCode that starts with 750 yields 750.
                Using dt As DataTable = cnOld.DataTable("SELECT LEFT([ValCode],3) AS ValTable FROM Vals_Delete GROUP BY LEFT([ValCode],3);")
                    ' An empty Vals_Delete returns no rows, so no delete is attempted for the
                    ' folder.
                    For j As Integer = 0 To dt.Rows.Count - 1
                        ' Builds the s-table name from the prefix, so 750 becomes Val750s,
                        ' matching the s tables copied above.
                        Dim ValTable As String = "Val" & ThatsNull(dt.Rows(j).Item(0)) & "s"
                        ' A prefix with no matching table in the target DB is skipped, so only
                        ' existing s tables get a delete call.
                        If cnNew.IsExistTable(ValTable) Then
                            strTargetTable = "Vals_Delete," & ValTable
                            strWhere = gNullString
                            strKey = "ValCode"
                            ' Runs after every s-table copy above and uses the same ValCode key.
                            DeleteTable(cnOld, cnNew, strTargetTable, strWhere, strKey)
                        End If
                    Next j
                End Using

                ' The stamp is written last, after every copy and delete for the folder, and it is
                ' what the version check at the top of the loop reads on later runs.
                LetDBVersionString(cnNew, "2024,1,1", "")

                ' Disposed per folder; the next iteration sets a new ConnectionPath on the same
                ' object before opening it.
                cnNew.ConnectionClose("")
                cnNew.ConnectionDispose()

            End If
        Next i

        ' Reached both when the loop finishes and after Exit For.
        cnOld.ConnectionClose("")
        cnOld.ConnectionDispose()

        '値が残らないように初期化
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Updates the single shared LpPackage.mdb under File from LpPackage2023R0511.mdb, with no
    ''' folder loop and no edition choice.
    ''' </summary>
    Friend Sub Update2023PackageR0511()
        On Error Resume Next

        Dim cnOld As ClassHandleDatabase = New ClassHandleDatabase
        Dim cnNew As ClassHandleDatabase = New ClassHandleDatabase

        Dim strBasePath As String

        strBasePath = gsAppPath & "LpPackage2023R0511.mdb" '旧DB名
        ' Returns when the source file is missing, before any connection is opened.
        If Not System.IO.File.Exists(strBasePath) Then Exit Sub

        cnOld.ConnectionPath = strBasePath
        cnOld.ConnectionOpen("")

        ' There is one file for the whole installation, so a server-side lock ends the routine
        ' instead of moving on to another file.
        strBasePath = gsTargetPath & "File\LpPackage.mdb"
        ' A missing LpPackage.mdb only skips the update; cnOld is still closed at the end.
        If System.IO.File.Exists(strBasePath) Then
            cnNew.ConnectionPath = strBasePath
            cnNew.ConnectionOpen("")

            '新DBがすでに更新されている場合は何もしない
            If Not CheckDBVersion(cnNew, 2024, 1, 1) Then

                ' Closed before the access check and the backup and reopened after them, in the
                ' same order as the Val routine.
                cnNew.ConnectionClose("")

                'サーバー上のファイルが開かれていれば中断
                If CheckFileAccessOnServer(strBasePath) Then
                    ' This early exit closes cnOld itself because the usual close at the end of
                    ' the routine is not reached.
                    cnOld.ConnectionClose("")
                    cnOld.ConnectionDispose()
                    Exit Sub
                End If

                MakeBackupFile(strBasePath, False)      'バックアップファイル作成

                cnNew.ConnectionPath = strBasePath
                cnNew.ConnectionOpen("")

                Dim strTargetTable As String
                Dim strWhere As String
                Dim strKey As String

                ' ConvertBookPackageVal is copied with no key, and ConvertBookSpecialVal follows
                ' in the same shape.
                strTargetTable = "ConvertBookPackageVal"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                '特殊パッケージは変更なし
                strKey = "ConvertBookSpecialVal"
                strWhere = gNullString
                strTargetTable = gNullString
                ' The variable names are swapped in this call. strKey carries the table
                ' name ConvertBookSpecialVal into the table position, and the empty strTargetTable
                ' is passed last, so the call has the same shape as the one above.
                CopyTable(cnOld, cnNew, strKey, strWhere, strTargetTable)

                ' Stamped only inside the not-yet-updated branch, so an already updated file is
                ' opened and closed without changes.
                LetDBVersionString(cnNew, "2024,1,1", "")
            End If

            ' Covers both branches: after the stamp, or right after the version check found
            ' 2024,1,1.
            cnNew.ConnectionClose("")
            cnNew.ConnectionDispose()
        End If

        cnOld.ConnectionClose("")
        cnOld.ConnectionDispose()

        '値が残らないように初期化
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Applies the same per-folder loop as the Val routine to each folder's LpExp.mdb, copying from
    ''' LpExp2023R0511.mdb, without progress messages or edition branches.
    ''' </summary>
    Friend Sub Update2023ExpR0511()
        On Error Resume Next

        Dim cnOld As ClassHandleDatabase = New ClassHandleDatabase
        Dim cnNew As ClassHandleDatabase = New ClassHandleDatabase

        Dim strBasePath_Old As String = gsAppPath & "LpExp2023R0511.mdb"            '旧DB
        Dim strBasePath_New As String             '新DB

        Dim i As Integer

        If Not System.IO.File.Exists(strBasePath_Old) Then Exit Sub

        cnOld.ConnectionPath = strBasePath_Old
        ' Held open across the whole folder loop, as in the Val routine.
        cnOld.ConnectionOpen("")

        Dim DirInfo As String() = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To DirInfo.Length - 1

            ' The folder ending in 2022年度 is excluded here as well.
            If Not DirInfo(i).EndsWith("2022年度") Then

                strBasePath_New = AddYenMark(DirInfo(i)) & "LpExp.mdb"

                If Not System.IO.File.Exists(strBasePath_New) Then Continue For

                cnNew.ConnectionPath = strBasePath_New
                cnNew.ConnectionOpen("")

                '新DBがすでに更新されている場合は抜ける
                If CheckDBVersion(cnNew, 2024, 1, 1) Then
                    cnNew.ConnectionClose("")
                    cnNew.ConnectionDispose()
                    Continue For
                End If

                ' Closed before the access check and the backup, then reopened at the same path
                ' below.
                cnNew.ConnectionClose("")

                'サーバー上のファイルが開かれていれば中断
                If CheckFileAccessOnServer(strBasePath_New) Then
                    ' As in the Val routine, a busy file ends the loop for every remaining folder.
                    Exit For
                End If

                MakeBackupFile(strBasePath_New, False)      'バックアップファイル作成

                cnNew.ConnectionPath = strBasePath_New
                cnNew.ConnectionOpen("")

                Dim strTargetTable As String
                Dim strWhere As String
                Dim strKey As String

                ' Exp_Ind is copied with no key.
                strTargetTable = "Exp_Ind"
                strWhere = gNullString
                strKey = gNullString
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                'そのまま
                strKey = "Expenses"
                strWhere = gNullString
                strTargetTable = "Big,Mdl,Sml"
                ' Passes the table name Expenses in the table position and Big,Mdl,Sml as the key,
                ' so this copy is keyed on three columns given as one comma-separated string.
                CopyTable(cnOld, cnNew, strKey, strWhere, strTargetTable)

                strTargetTable = "ExpOption"
                strWhere = gNullString
                ' ExpOption is keyed by two columns, Big and Mdl, while HouteiFukuri below uses
                ' all three.
                strKey = "Big,Mdl"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                strTargetTable = "HouteiFukuri"
                strWhere = gNullString
                strKey = "Big,Mdl,Sml"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                ' Marks this folder as done, so the version check at the top of the loop skips it
                ' on a rerun.
                LetDBVersionString(cnNew, "2024,1,1", "")

                ' Disposed per folder; the same object is given a new path on the next iteration.
                cnNew.ConnectionClose("")
                cnNew.ConnectionDispose()

            End If
        Next i

        cnOld.ConnectionClose("")
        cnOld.ConnectionDispose()

        '値が残らないように初期化
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Adds two 表紙 display settings to LandSetting.xml when they are missing. It writes no version
    ''' stamp, so only the empty-value checks keep a rerun from overwriting anything.
    ''' </summary>
    Friend Sub Update2023LandSettingR0511()
        On Error Resume Next    '必須

        Dim strFilePath As String = gsTargetPath & "LandSetting.xml"
        Dim strSection As String
        Dim strKey As String

        ' Without the settings file there is nothing to fill, so the routine returns.
        If Not System.IO.File.Exists(strFilePath) Then Exit Sub

        strSection = "表紙"
        strKey = "税抜金額表示"

        ' Writes the default only when the key reads back as NULLSTR, so a value the user has
        ' already set is kept; the format text is stored exactly as written.
        If GetXmlSettingStr(strFilePath, strSection, strKey) = NULLSTR Then
            PutXmlSetting(strFilePath, strSection, strKey, "\ ; -")
        End If

        ' Second key in the same section, with the same rule of writing only when the key is
        ' empty.
        strKey = "消費税率表示"

        If GetXmlSettingStr(strFilePath, strSection, strKey) = NULLSTR Then
            PutXmlSetting(strFilePath, strSection, strKey, ";％")
        End If

        '値が残らないように初期化
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Updates the single LpCover.mdb from LpCover2023R0511.mdb, copying only the CoverItem table
    ''' keyed by CoverID.
    ''' </summary>
    Friend Sub Update2023CoverR0511()
        On Error Resume Next

        Dim cnOld As ClassHandleDatabase = New ClassHandleDatabase
        Dim cnNew As ClassHandleDatabase = New ClassHandleDatabase

        Dim strBasePath As String

        strBasePath = gsAppPath & "LpCover2023R0511.mdb"   '旧DB名
        If Not System.IO.File.Exists(strBasePath) Then Exit Sub

        cnOld.ConnectionPath = strBasePath
        cnOld.ConnectionOpen("")

        ' This database lives in the Cover folder, not under File like the others.
        strBasePath = gsTargetPath & "Cover\LpCover.mdb"
        If System.IO.File.Exists(strBasePath) Then
            cnNew.ConnectionPath = strBasePath
            cnNew.ConnectionOpen("")

            '新DBがすでに更新されている場合は何もしない
            If Not CheckDBVersion(cnNew, 2024, 1, 1) Then

                ' Closed before the access check and the backup and reopened after them, as in the
                ' other single-file routine.
                cnNew.ConnectionClose("")

                'サーバー上のファイルが開かれていれば中断
                If CheckFileAccessOnServer(strBasePath) Then
                    ' This early exit closes cnOld here because the normal close at the end is
                    ' skipped.
                    cnOld.ConnectionClose("")
                    cnOld.ConnectionDispose()
                    Exit Sub
                End If

                MakeBackupFile(strBasePath, False)      'バックアップファイル作成

                cnNew.ConnectionPath = strBasePath
                cnNew.ConnectionOpen("")

                Dim strTargetTable As String
                Dim strWhere As String
                Dim strKey As String

                '標準にあわせて変更確定
                strTargetTable = "CoverItem"
                strWhere = gNullString
                strKey = "CoverID"
                CopyTable(cnOld, cnNew, strTargetTable, strWhere, strKey)

                ' Stamped only when the CoverItem copy has run, so a second run leaves the file
                ' untouched.
                LetDBVersionString(cnNew, "2024,1,1", "")
            End If

            cnNew.ConnectionClose("")
            cnNew.ConnectionDispose()
        End If

        cnOld.ConnectionClose("")
        cnOld.ConnectionDispose()

        '値が残らないように初期化
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    '工期情報更新
    Friend Sub Update2023SetR0601()
        ' Edits LpSet.mdb in place with one SQL statement rather than copying from a source DB,
        ' and checks and writes the same 2024,1,1 stamp as the R0511 routines.
        On Error Resume Next

        Dim strFilePath As String                   'ファイルパス

        '■LpSet

        Dim cnSet As ClassHandleDatabase = New ClassHandleDatabase

        ' Only LpSet.mdb under File is edited, and a missing file leaves the routine with nothing
        ' done.
        strFilePath = gsTargetPath & "File\LpSet.mdb"

        '設定DB
        If System.IO.File.Exists(strFilePath) = True Then
            cnSet.ConnectionPath = strFilePath
            cnSet.ConnectionOpen("")

            '新DBがすでに更新されている場合は何もしない
            If Not CheckDBVersion(cnSet, 2024, 1, 1) Then
                ' Closed before the backup and reopened after it at the same path.
                cnSet.ConnectionClose("")
                MakeBackupFile(strFilePath, False)          'バックアップファイル作成

                cnSet.ConnectionPath = strFilePath
                cnSet.ConnectionOpen("")

                ' Sets Num to 0 only on the SetEditCover row whose ID is 1002; if no such row
                ' exists, the statement changes nothing.
                cnSet.Execute("UPDATE SetEditCover SET [Num]=0 WHERE [ID]=1002;")

                ' With this stamp written, the version check above skips the UPDATE on any later
                ' run.
                LetDBVersionString(cnSet, "2024,1,1", "")
            End If

            ' Closes in both cases, whether the update ran or the version check skipped it.
            cnSet.ConnectionClose("")
            cnSet.ConnectionDispose()
        End If

        '値が残らないように初期化
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

End Module
