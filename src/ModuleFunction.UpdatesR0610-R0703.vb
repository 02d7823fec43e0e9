' Brings company Access databases up to date from database files shipped in gsAppPath, writing
' into the folders under gsTargetPath & "File\". Most routines follow one sequence: open the
' bundled file and loop over the year subfolders. For each folder they open the company file and
' skip it when CheckDBVersion passes; otherwise they close it, leave the folder loop if
' CheckFileAccessOnServer returns True, back it up with MakeBackupFile, reopen it, run the table
' routines in a fixed order and write a version stamp with the same numbers the check used. Every
' routine runs under On Error Resume Next, so a failing statement is skipped and execution moves
' to the next one, and each ends by clearing any remaining error. One routine instead swaps
' LpCri.mdb on disk and starts LpHikitugi.exe, and the last builds a new year folder and points
' the settings databases at it.
Imports System.IO

Partial Module ModuleFunction
    ''' <summary>
    ''' Updates LpVal.mdb in each subfolder of File\ except one ending in "2023年度", taking data from
    ''' LpVal2024R0611.mdb in gsAppPath. cnSelf stays open on the bundled file for the whole loop,
    ''' while cnVal is reopened per folder; every CopyTable and DeleteTable call passes cnSelf first
    ''' and cnVal second. Folders are handled in the order GetDirectories returns them, and the
    ''' first one for which CheckFileAccessOnServer returns True ends the loop, leaving later
    ''' folders for a later run.
    ''' </summary>
    Friend Sub Update2024ValR0611()
        On Error Resume Next

        Dim cnSelf As New ClassHandleDatabase
        Dim cnVal As New ClassHandleDatabase
        Dim sBookPath As String
        sBookPath = gsAppPath & "LpVal2024R0611.mdb"
        ' Without the bundled file there is nothing to copy from, so the routine ends before
        ' opening any connection.
        If Not System.IO.File.Exists(sBookPath) Then Exit Sub
        cnSelf.ConnectionPath = sBookPath
        cnSelf.ConnectionOpen("") '自己自身のDBとコネクションを確立する。

        ' The label is saved once, so each progress step below rebuilds it from the original text
        ' plus folder name and percentage instead of appending to the previous step.
        Dim sWork As String = DialogWait.Message2
        Dim asDir() As String
        Dim sValPath As String 'Val.mdbのパスを代入する文字列変数
        Dim sTable As String, sSameTable As String, sKey As String
        Dim i As Integer

        asDir = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To asDir.Length - 1
            ' Only a folder whose path ends with this suffix is skipped; every other year folder,
            ' older or newer, is processed.
            If asDir(i).EndsWith("2023年度") = False Then
                sValPath = AddYenMark(asDir(i)) & "LpVal.mdb"
                If System.IO.File.Exists(sValPath) Then
                    cnVal.ConnectionPath = sValPath
                    cnVal.ConnectionOpen("")
                    ' Only a file that fails this check is rewritten, and the stamp written at the
                    ' end of this branch uses the same numbers, 2024,1,2.
                    If CheckDBVersion(cnVal, 2024, 1, 2) = False Then
                        cnVal.ConnectionClose("")
                        ' Exit For leaves the whole folder loop, not just this folder; cnVal is
                        ' already closed at this point, so skipping the close at the end of the
                        ' loop leaves nothing open on it.
                        If CheckFileAccessOnServer(sValPath) Then Exit For

                        '***************************************************
                        '****  以下は、会社のフォルダのLpVal.mdbを更新  ****
                        '***************************************************
                        MakeBackupFile(sValPath, False)
                        cnVal.ConnectionPath = sValPath
                        cnVal.ConnectionOpen("") 'これから更新しようとする（社内常用の）Val.mdbのコネクションを確立する。

                        Dim str会社名 As String
                        ' For a folder path ending in "\2024年度" this gives " / 2024年度フォルダ", and
                        ' each progress line becomes the saved label followed by that text and a
                        ' percentage such as " 10%".
                        str会社名 = " / " & System.IO.Path.GetFileName(asDir(i)) & "フォルダ"

                        DialogWait.Message2 = sWork & str会社名 & " 10%"
                        'Book_Dは、ひさい見積書のデータがEditor登録かExe登録か等により、テーブル名が異なるところ
                        Dim nHisaiType As ENumHisai
                        ' The type is read from LpCri.mdb in the same folder and decides, in each
                        ' Select Case below, which table names are passed; a value matching none
                        ' of the four cases passes nothing for that group.
                        nHisaiType = GetHisaiType(AddYenMark(asDir(i)) & "LpCri.mdb")
                        ' In the Else branch two names go in one comma-separated string, a variant
                        ' table first and the base "Book" second; the Select Case blocks below use
                        ' the same "variant,base" form, with the base name alone in the Normal
                        ' case.
                        If CheckIsDoboku() = False Then
                            sTable = "Book"
                            sSameTable = ""
                            sKey = ""
                            CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        Else
                            sTable = "Book_D,Book"
                            sSameTable = ""
                            sKey = ""
                            CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        End If

                        '特殊見積り移動
                        DialogWait.Message2 = sWork & str会社名 & " 20%"
                        ' The SpeExe copy runs before the SpeExe_Delete pass, both keyed on
                        ' "Special", so the delete pass sees the table as CopyTable left it.
                        sTable = "SpeExe"
                        sSameTable = ""
                        sKey = "Special"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        sTable = "SpeExe_Delete,SpeExe"
                        sSameTable = ""
                        sKey = "Special"
                        DeleteTable(cnSelf, cnVal, sTable, sSameTable, sKey)

                        DialogWait.Message2 = sWork & str会社名 & " 30%"
                        Select Case nHisaiType
                            Case ENumHisai.Normal
                                sTable = "Val_IndExplain"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Sanken
                                sTable = "Val_IndExplain_Hisai,Val_IndExplain"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Kumamoto
                                sTable = "Val_IndExplain_HisaiK,Val_IndExplain"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Hiroshima
                                sTable = "Val_IndExplain_HisaiH,Val_IndExplain"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        End Select

                        ' Each Val table is bracketed by HikitugiUserDataBefore and
                        ' HikitugiUserDataAfter with the same name around its CopyTable; when
                        ' adding a table, keep all three calls together and in this order. Names
                        ' ending in "s" are passed "ValCode" as key, the others "Code" or an empty
                        ' key.
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val120")
                        sTable = "Val120"
                        sSameTable = ""
                        sKey = "Code"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val120")

                        DialogWait.Message2 = sWork & str会社名 & " 35%"
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val150")
                        sTable = "Val150"
                        sSameTable = ""
                        sKey = "Code"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val150")
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val150s")
                        sTable = "Val150s"
                        sSameTable = ""
                        sKey = "ValCode"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val150s")

                        DialogWait.Message2 = sWork & str会社名 & " 40%"
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val450")
                        sTable = "Val450"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val450")

                        HikitugiUserDataBefore(cnSelf, cnVal, "Val620")
                        sTable = "Val620"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val620")
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val620s")
                        sTable = "Val620s"
                        sSameTable = ""
                        sKey = "ValCode"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val620s")

                        DialogWait.Message2 = sWork & str会社名 & " 50%"
                        ' The After call for Val700 comes only after the Select Case, so the
                        ' matching _Ind table is copied while the Val700 bracket is still open;
                        ' Val710 and Val720 follow the same layout.
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val700")
                        sTable = "Val700"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        Select Case nHisaiType
                            Case ENumHisai.Normal
                                sTable = "Val700_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Sanken
                                sTable = "Val700_Ind_Hisai,Val700_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Kumamoto
                                sTable = "Val700_Ind_HisaiK,Val700_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Hiroshima
                                sTable = "Val700_Ind_HisaiH,Val700_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        End Select
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val700")
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val700s")
                        sTable = "Val700s"
                        sSameTable = ""
                        sKey = "ValCode"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val700s")
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val710")
                        sTable = "Val710"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        Select Case nHisaiType
                            Case ENumHisai.Normal
                                sTable = "Val710_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Sanken
                                sTable = "Val710_Ind_Hisai,Val710_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Kumamoto
                                sTable = "Val710_Ind_HisaiK,Val710_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Hiroshima
                                sTable = "Val710_Ind_HisaiH,Val710_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        End Select
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val710")
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val710s")
                        sTable = "Val710s"
                        sSameTable = ""
                        sKey = "ValCode"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val710s")

                        DialogWait.Message2 = sWork & str会社名 & " 55%"
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val720")
                        sTable = "Val720"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        Select Case nHisaiType
                            Case ENumHisai.Normal
                                sTable = "Val720_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Sanken
                                sTable = "Val720_Ind_Hisai,Val720_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Kumamoto
                                sTable = "Val720_Ind_HisaiK,Val720_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Hiroshima
                                sTable = "Val720_Ind_HisaiH,Val720_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        End Select

                        HikitugiUserDataAfter(cnSelf, cnVal, "Val720")
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val720s")
                        sTable = "Val720s"
                        sSameTable = ""
                        sKey = "ValCode"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val720s")

                        ' No table work runs between these updates, so the label moves through 60,
                        ' 65 and 70 straight to 80.
                        DialogWait.Message2 = sWork & str会社名 & " 60%"

                        DialogWait.Message2 = sWork & str会社名 & " 65%"

                        DialogWait.Message2 = sWork & str会社名 & " 70%"

                        DialogWait.Message2 = sWork & str会社名 & " 80%"
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val800")
                        sTable = "Val800"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val800")

                        DialogWait.Message2 = sWork & str会社名 & " 85%"
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val810")
                        sTable = "Val810"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val810")

                        HikitugiUserDataBefore(cnSelf, cnVal, "Val810s")
                        sTable = "Val810s"
                        sSameTable = ""
                        sKey = "ValCode"
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val810s")

                        DialogWait.Message2 = sWork & str会社名 & " 90%"
                        HikitugiUserDataBefore(cnSelf, cnVal, "Val870")
                        sTable = "Val870"
                        sSameTable = ""
                        sKey = ""
                        CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        HikitugiUserDataAfter(cnSelf, cnVal, "Val870")

                        ' Unlike the tables above, the Val890 group has no HikitugiUserDataBefore
                        ' or HikitugiUserDataAfter call around it.
                        Select Case nHisaiType
                            Case ENumHisai.Normal
                                sTable = "Val890_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Sanken
                                sTable = "Val890_Ind_Hisai,Val890_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Kumamoto
                                sTable = "Val890_Ind_HisaiK,Val890_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                            Case ENumHisai.Hiroshima
                                sTable = "Val890_Ind_HisaiH,Val890_Ind"
                                sSameTable = ""
                                sKey = ""
                                CopyTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                        End Select

                        ' The bundled Vals_Delete table is grouped by the first three characters
                        ' of ValCode; a prefix such as "810" becomes the table name "Val810s", and
                        ' a delete pass keyed on ValCode runs only when the company file has that
                        ' table.
                        Using rtb As Data.DataTable = cnSelf.DataTable("SELECT LEFT([ValCode],3) AS ValTable FROM Vals_Delete GROUP BY LEFT([ValCode],3);")
                            For nRow As Integer = 0 To rtb.Rows.Count - 1
                                Dim sS As String = "Val" & ThatsNull(rtb.Rows(nRow).Item(0)) & "s"
                                If (cnVal.IsExistTable(sS)) Then
                                    sTable = "Vals_Delete," & sS
                                    sSameTable = ""
                                    sKey = "ValCode"
                                    DeleteTable(cnSelf, cnVal, sTable, sSameTable, sKey)
                                End If
                            Next
                        End Using

                        ' Written last, after every copy and delete step of this folder.
                        LetDBVersionString(cnVal, "2024,1,2", "")
                    End If

                    ' Runs for every folder whose LpVal.mdb exists, updated or not, so the same
                    ' cnVal object can be pointed at the next folder's file.
                    cnVal.ConnectionClose("") 'LpVal.mdb（会社フォルダ下の社内常用）とのコネクションを解放。
                    cnVal.ConnectionDispose() 'これだけでは解けない場合がある。
                End If
            End If
        Next

        cnSelf.ConnectionClose("") '自己自身のDBとのコネクションを解放。
        cnSelf.ConnectionDispose() 'これだけでは解けない場合がある。

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    ''' <summary>
    ''' Replaces LpCri.mdb in the 2024年度 folder with the copy from gsAppPath, keeps the old one as a
    ''' stamped .old file, then starts LpHikitugi.exe and copies a marker file. It runs only when
    ''' sValue passes CheckNumberB, LpHikitugi.exe is present in gsTargetPath and the marker
    ''' LpUpdatedR0610.ini is not, so once the marker is in place a later call stops at the marker
    ''' check. The exits after a failed rename or copy come before the marker is written, so the
    ''' next call tries again.
    ''' </summary>
    Friend Sub Update2024CopyCriValR0610(ByVal sValue As String)
        On Error Resume Next

        If CheckNumberB(sValue) = False Then
            MsgBox("登録されている情報が違います。処理を中止します。",, "確認メッセージ")
            Exit Sub
        End If

        If Not IO.File.Exists(gsTargetPath & "LpHikitugi.exe") Then
            Exit Sub
        Else
            If IO.File.Exists(gsTargetPath & "LpUpdatedR0610.ini") Then
                Exit Sub
            End If
        End If

        ' The stamp is the date as yyyyMMdd followed by "9999", twelve characters; it names the
        ' backup and is also passed to LpHikitugi.exe, so both carry the same value.
        Dim sToday As String = FormatDate(Now, "yyyyMMdd") & "9999"
        Const sYear As String = "2024"

        Dim sSourceDirectory As String = gsAppPath
        Dim sTargetDirectory As String
        sTargetDirectory = gsTargetPath & "File\" & sYear & "年度" & "\"
        Dim bExit As Boolean
        Dim nCount As Integer
        Dim sStatic As String, sName As String, sFilePath As String
        Do
            bExit = False
            ' The loop and Choose hold a list of base names with one entry; Choose(1, "LpCri")
            ' returns "LpCri", and more files are added by raising the upper bound and adding
            ' names to both Choose calls.
            For nCount = 1 To 1
                sStatic = ThatsNull(Choose(nCount, "LpCri"))
                sName = sStatic & ".mdb"
                sFilePath = sTargetDirectory & sName
                ' A busy file sets bExit, so the Do loop checks the whole list again after the
                ' user clicks OK; Cancel ends the routine with nothing renamed or copied.
                If CheckFileAccess(sFilePath) = False Then
                    bExit = True
                    If gbUpdateServer Then sName = sName & "（サーバー）"
                    If MsgBox("更新対象のファイルが使用中です。（" & sName & "）" & vbCrLf & _
                              "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" & vbCrLf & vbCrLf & _
                              "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。",
                              MsgBoxStyle.OkCancel, gsAppTitle) = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                    Exit For
                End If
            Next
        Loop While bExit

        For nCount = 1 To 1
            sStatic = ThatsNull(Choose(nCount, "LpCri"))
            sName = sStatic & ".mdb"

            ' A name missing from gsAppPath is skipped without touching the target.
            If IO.File.Exists(sSourceDirectory & sName) = False Then
                Continue For
            End If

            Dim sOldPath As String
            ' The replacement happens only when a target file already exists; with no LpCri.mdb in
            ' the 2024年度 folder nothing is copied, yet LpHikitugi.exe still runs and the marker is
            ' still copied.
            If IO.File.Exists(sTargetDirectory & sName) = True Then
                sOldPath = sStatic & sToday & ".old"
                ' An earlier backup with the same stamp is moved to the first free name from
                ' LpCri<stamp>-1.old to LpCri<stamp>-100.old, freeing the plain backup name; if
                ' all 100 are taken, the next rename meets an existing file and the routine exits
                ' at the error check.
                If IO.File.Exists(sTargetDirectory & sOldPath) = True Then
                    Dim nCount2 As Integer
                    Dim sOldPath2 As String
                    For nCount2 = 1 To 100
                        sOldPath2 = sStatic & sToday & "-" & nCount2.ToString & ".old"
                        If IO.File.Exists(sTargetDirectory & sOldPath2) = False Then
                            Rename(sTargetDirectory & sOldPath, sTargetDirectory & sOldPath2)
                            Exit For
                        End If
                    Next
                End If

                If IO.File.Exists(sTargetDirectory & sName) = True Then
                    Rename(sTargetDirectory & sName, sTargetDirectory & sOldPath)
                End If
                ' A file whose rename failed has no backup: it is kept, and without the marker file
                ' a later run tries again.
                If Err.Number Then Err.Clear() : Exit Sub

                ' File.Copy with two arguments throws when the target exists, so a file still there
                ' is deleted here.
                If IO.File.Exists(sTargetDirectory & sName) = True Then
                    Kill(sTargetDirectory & sName)
                End If

                ' Runs only after the old file has been renamed away or deleted, so the
                ' two-argument copy finds a free name.
                IO.File.Copy(sSourceDirectory & sName, sTargetDirectory & sName)
                ' A failed copy puts the backup back, and without the marker file a later run tries
                ' again.
                If Err.Number Then
                    Err.Clear()
                    ' The partial target is removed first so the backup can be renamed back to its
                    ' own name, restoring the earlier file.
                    If IO.File.Exists(sTargetDirectory & sName) = True Then Kill(sTargetDirectory & sName)
                    Rename(sTargetDirectory & sOldPath, sTargetDirectory & sName)
                    Exit Sub
                End If

                ' Reached only after a copy with no error, and given the path of the new file.
                gclsHandleDao.ChangeMdb(sTargetDirectory & sName)
            End If
        Next

        ' LpHikitugi.exe gets the same stamp used in the backup name, followed by "NoMessage", and
        ' its window is hidden.
        ExecuteFile(gsTargetPath & "LpHikitugi.exe", sToday & " NoMessage", True, ProcessWindowStyle.Hidden)
        ' The marker comes from gsAppPath; if it is missing there the copy fails, the error is
        ' cleared, and the next call goes through the whole sequence again.
        IO.File.Copy(gsAppPath & "LpUpdatedR0610.ini", gsTargetPath & "LpUpdatedR0610.ini")

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    ''' <summary>
    ''' Updates LpCri.mdb in each subfolder of File\ except one ending in "2023年度", taking data from
    ''' LpData2024R0701.mdb. It follows the same check, backup, reopen and stamp sequence as the
    ''' LpVal routines, with cnSelf on the bundled file and cn on the company file. Folders without
    ''' LpCri.mdb are skipped before any connection opens for them.
    ''' </summary>
    Friend Sub Update2024CriR0701()
        On Error Resume Next

        Dim cnSelf As New ClassHandleDatabase
        Dim cn As New ClassHandleDatabase

        Dim sBookPath As String
        sBookPath = gsAppPath & "LpData2024R0701.mdb"
        If Not IO.File.Exists(sBookPath) Then Exit Sub

        cnSelf.ConnectionPath = sBookPath
        cnSelf.ConnectionOpen("") '自己自身のDBとコネクションを確立する。

        Dim sWork As String = DialogWait.Message2
        Dim asDir() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i As Integer = 0 To asDir.Length - 1
            If asDir(i).EndsWith("2023年度") = False Then

                Dim sCriPath As String 'Cri.mdbのパスを代入する文字列変数
                sCriPath = AddYenMark(asDir(i)) & "LpCri.mdb"

                If Not System.IO.File.Exists(sCriPath) Then
                    Continue For
                End If

                Dim sTable As String, sSameTable As String, sKey As String

                cn.ConnectionPath = sCriPath
                cn.ConnectionOpen("")

                ' Only a file failing the 2024,1,2 check is rewritten, and the same numbers are
                ' stamped at the end of the branch.
                If CheckDBVersion(cn, 2024, 1, 2) = False Then
                    cn.ConnectionClose("")
                    ' Returning True ends the whole folder loop, so folders after this one wait
                    ' for a later run.
                    If CheckFileAccessOnServer(sCriPath) Then
                        Exit For
                    End If
                    '***************************************************
                    '****  以下は、会社のフォルダのLpCri.mdbを更新  ****
                    '***************************************************
                    MakeBackupFile(sCriPath, False)
                    cn.ConnectionPath = sCriPath
                    cn.ConnectionOpen("")
                    Dim str会社名 As String
                    str会社名 = " / " & System.IO.Path.GetFileName(asDir(i)) & "フォルダ"

                    '処理単価
                    DialogWait.Message2 = sWork & str会社名
                    ' The four price calls run in this order on "Cri": HikitugiCriPriceBefore gets
                    ' both connections, CopyTable is given key "Code", CopyCriPrice gets both
                    ' connections again, and HikitugiCriPriceAfter gets only the company
                    ' connection; keep them in sequence when changing any of them.
                    HikitugiCriPriceBefore(cnSelf, cn, "Cri")
                    sTable = "Cri"
                    sSameTable = ""
                    sKey = "Code"
                    CopyTable(cnSelf, cn, sTable, sSameTable, sKey)
                    CopyCriPrice(cnSelf, cn, "Cri")
                    HikitugiCriPriceAfter(cn, "Cri")

                    LetDBVersionString(cn, "2024,1,2", "")
                End If

                ' Runs for every folder that has LpCri.mdb, updated or not, so cn can be pointed
                ' at the next folder's file.
                cn.ConnectionClose("") 'LpCri.mdb（会社フォルダ下の社内常用）とのコネクションを解放。
                cn.ConnectionDispose() 'これだけでは解けない場合がある。
            End If
        Next

        cnSelf.ConnectionClose("") '自己自身のDBとのコネクションを解放。
        cnSelf.ConnectionDispose() 'これだけでは解けない場合がある。

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    ''' <summary>
    ''' Updates LpVal.mdb in each subfolder of File\ except one ending in "2023年度", using the same
    ''' bundled LpData2024R0701.mdb as the LpCri routine. Only SpeExe and Val700 are passed to
    ''' CopyTable, the second wrapped by the HikitugiUserData calls. The check and the stamp both
    ''' use 2024,1,3.
    ''' </summary>
    Friend Sub Update2024ValR0701()
        On Error Resume Next

        Dim cnSelf As New ClassHandleDatabase
        Dim cn As New ClassHandleDatabase
        Dim sBookPath As String
        sBookPath = gsAppPath & "LpData2024R0701.mdb"
        If Not IO.File.Exists(sBookPath) Then
            Exit Sub
        End If
        cnSelf.ConnectionPath = sBookPath
        cnSelf.ConnectionOpen("") '自己自身のDBとコネクションを確立する。

        Dim sWork As String = DialogWait.Message2
        Dim asDir() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i As Integer = 0 To asDir.Length - 1
            If Not asDir(i).EndsWith("2023年度") Then

                Dim sValPath As String 'Val.mdbのパスを代入する文字列変数
                sValPath = AddYenMark(asDir(i)) & "LpVal.mdb"

                If Not IO.File.Exists(sValPath) Then
                    Continue For
                End If

                Dim sTable As String, sSameTable As String, sKey As String

                cn.ConnectionPath = sValPath
                cn.ConnectionOpen("")

                ' A file is rewritten only when this check fails; the stamp written after the
                ' copies uses the same numbers.
                If CheckDBVersion(cn, 2024, 1, 3) = False Then
                    cn.ConnectionClose("")

                    If CheckFileAccessOnServer(sValPath) Then
                        Exit For
                    End If
                    '***************************************************
                    '****  以下は、会社のフォルダのLpVal.mdbを更新  ****
                    '***************************************************
                    MakeBackupFile(sValPath, False)
                    cn.ConnectionPath = sValPath
                    cn.ConnectionOpen("") 'これから更新しようとする（社内常用の）Val.mdbのコネクションを確立する。

                    Dim str会社名 As String
                    str会社名 = " / " & System.IO.Path.GetFileName(asDir(i)) & "フォルダ"
                    DialogWait.Message2 = sWork & str会社名

                    '特殊見積比率
                    sTable = "SpeExe"
                    sSameTable = ""
                    ' No SpeExe_Delete pass follows here, unlike in the first LpVal routine.
                    sKey = "Special"
                    CopyTable(cnSelf, cn, sTable, sSameTable, sKey)

                    '諸経費よりコピー
                    '700
                    HikitugiUserDataBefore(cnSelf, cn, "Val700")
                    sTable = "Val700"
                    sSameTable = ""
                    ' Val700 is given key "Code" here, while the first LpVal routine passes an
                    ' empty key for the same table.
                    sKey = "Code"
                    CopyTable(cnSelf, cn, sTable, sSameTable, sKey)
                    HikitugiUserDataAfter(cnSelf, cn, "Val700")

                    LetDBVersionString(cn, "2024,1,3", "")
                End If

                ' Closed and disposed for every folder that had LpVal.mdb, so cn can be pointed at
                ' the next one.
                cn.ConnectionClose("") 'Val.mdbとのコネクションを解放。
                cn.ConnectionDispose() 'これだけでは解けない場合がある。
            End If
        Next

        cnSelf.ConnectionClose("") '自己自身のDBとのコネクションを解放。
        cnSelf.ConnectionDispose() 'これだけでは解けない場合がある。

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    ''' <summary>
    ''' Overwrites three rate settings in File\LpSet.mdb with values from the bundled
    ''' LpSet2024R0701.mdb, but only when the company file still holds the values the bundled file
    ''' lists under the matching "前" names. cnCopy is the bundled file and cnPaste the company file.
    ''' When the guard fails, no version is stamped, so the same comparison runs again on the next
    ''' call.
    ''' </summary>
    Friend Sub Update2024SetR0701()
        On Error Resume Next
        If Err.Number <> 0 Then Err.Clear()
        On Error Resume Next

        Dim cnCopy As New ClassHandleDatabase, cnPaste As New ClassHandleDatabase
        Dim sTargetPath As String

        '登録されている情報を取得
        sTargetPath = gsAppPath & "LpSet2024R0701.mdb"
        If IO.File.Exists(sTargetPath) = False Then
            Exit Sub
        Else
            cnCopy.ConnectionPath = sTargetPath
            cnCopy.ConnectionOpen("")
        End If

        Dim bExecute As Boolean
        sTargetPath = gsTargetPath & "File\" & "LpSet.mdb"
        If IO.File.Exists(sTargetPath) Then
            cnPaste.ConnectionPath = sTargetPath
            cnPaste.ConnectionOpen("")
            ' Only a file failing the 2024,1,1 check is considered; the stamp at the end of this
            ' branch uses the same numbers.
            If CheckDBVersion(cnPaste, 2024, 1, 1) = False Then
                Dim asTarget() As String = _
                    {"金額訂正_基準率0", "金額訂正_基準率1", "金額訂正_基準率名称1"}
                Dim i As Integer

                bExecute = True
                ' The prefix literal is eight characters, matching LEFT(...,8); the company file
                ' must have three such rows, or no update is made.
                If cnPaste.ExecuteScalarInteger("SELECT COUNT([Name]) FROM [Setting] WHERE LEFT([Name],8)='金額訂正_基準率'") <> 3 Then
                    bExecute = False
                Else
                    Dim sCopyValue As String, sPasteValue As String
                    For i = 0 To asTarget.Length - 1
                        ' For 金額訂正_基準率0, the bundled file is read under 金額訂正_基準率0前 and compared
                        ' with 金額訂正_基準率0 in the company file; the first mismatch stops the update.
                        sCopyValue = cnCopy.ExecuteScalarString("SELECT [StrValue] FROM [Setting] WHERE [Name]='" & asTarget(i) & "前'")
                        sPasteValue = cnPaste.ExecuteScalarString("SELECT [StrValue] FROM [Setting] WHERE [Name]='" & asTarget(i) & "'")
                        If sCopyValue <> sPasteValue Then
                            bExecute = False
                            Exit For
                        End If
                    Next
                End If
                ' Closed before the server access check and the backup, then reopened only if the
                ' update goes ahead.
                cnPaste.ConnectionClose("")

                If bExecute = False OrElse CheckFileAccessOnServer(sTargetPath) Then
                    cnPaste.ConnectionDispose()

                    cnCopy.ConnectionClose("")
                    cnCopy.ConnectionDispose()
                    Exit Sub
                End If

                MakeBackupFile(sTargetPath, False)
                cnPaste.ConnectionPath = sTargetPath
                cnPaste.ConnectionOpen("")

                Dim sNewValue As String
                For i = 0 To asTarget.Length - 1
                    sNewValue = cnCopy.ExecuteScalarString("SELECT [StrValue] FROM [Setting] WHERE [Name]='" & asTarget(i) & "'")
                    ' Single quotes in the new value are doubled so it fits inside the SQL
                    ' literal; the names come from the fixed array.
                    cnPaste.Execute("UPDATE [Setting] SET [StrValue] ='" & Replace(sNewValue, "'", "''") & "' WHERE [Name]='" & asTarget(i) & "'")
                Next

                ' Stamped only after all three updates, and only on this path.
                LetDBVersionString(cnPaste, "2024,1,1", "")
            End If
            cnPaste.ConnectionClose("")
            cnPaste.ConnectionDispose()
        End If

        ' Reached when LpSet.mdb is missing, when it already passes the check, and after a
        ' completed update.
        cnCopy.ConnectionClose("")
        cnCopy.ConnectionDispose()

        If Err.Number <> 0 Then Err.Clear()
    End Sub

    ''' <summary>
    ''' Creates the 2025年度(令和7年3月労務更新) folder from the 2024年度 folder when it is missing, updates its
    ''' LpCri.mdb from the bundled LpData2024R0703.mdb through UpdateRoumuPrice and CopyTable, and
    ''' writes the new folder name into LpSet.mdb and LpSetMinPrice.mdb. nVersion decides whether an
    ''' existing folder is processed again and which comment tags are written. Unlike the other
    ''' routines, cn is the bundled file and cnSelf the company file here.
    ''' </summary>
    Friend Sub Update2024CriR0703(ByVal nVersion As Integer)
        On Error Resume Next

        ' The R0703R file is used when present in gsAppPath; otherwise the name falls back to the
        ' R0704 file, and CheckMenteNumberUpdate decides from that file whether to go on.
        Dim sUpdateIni As String = "ml2024updateR0703R.ini"

        If IO.File.Exists(gsAppPath & sUpdateIni) = False Then
            sUpdateIni = "ml2024updateR0704.ini"
        End If

        If CheckMenteNumberUpdate(sUpdateIni) = False Then
            ' The message box appears only when gbExecAuto is False; an automatic run exits
            ' silently.
            If gbExecAuto = False Then MsgBox("登録されている情報が違います。処理を中止します。",, "確認メッセージ")
            Exit Sub
        End If

        Dim cn As New ClassHandleDatabase
        Dim cnSelf As New ClassHandleDatabase
        Dim sOld As String, sNew As String

        sOld = gsTargetPath & "File\2024年度\" 'ルートパス
        sNew = gsTargetPath & "File\2025年度(令和7年3月労務更新)\" 'ルートパス
        '項目を設定
        Dim sBookPath As String = sNew & "\LpCri.mdb"
        Dim bExec As Boolean = True
        '★master更新前
        ' Checked before the folder copy, so without it no folder is made.
        Dim sNewBookPath As String = gsAppPath & "LpData2024R0703.mdb"
        If Not IO.File.Exists(sNewBookPath) Then
            Exit Sub
        End If
        ' With the new folder already present, nVersion 0 ends the routine and any other value
        ' goes on to the tag check; when the folder is missing it is copied from the 2024年度 folder
        ' and the update proceeds whatever nVersion is.
        If (IO.Directory.Exists(sNew)) Then

            '★★バージョンチェック(引数が0以外にデータがある場合は実行)
            If (nVersion = 0) Then
                Exit Sub
            Else
                cnSelf.ConnectionPath = sBookPath
                cnSelf.ConnectionOpen("")
                Dim sComment As String
                sComment = cnSelf.ExecuteScalarString("SELECT Comment FROM Version")
                ' The trailing comma makes each tag match whole: a comment ",労務更新R0703" becomes
                ' ",労務更新R0703," and contains the first tag but not ",労務更新R0703B,", so the update
                ' runs again; only a comment carrying both tags ends the routine.
                sComment = sComment & ","
                cnSelf.ConnectionClose("")
                cnSelf.ConnectionDispose()
                If sComment.IndexOf(",労務更新R0703,") > -1 Then
                    If sComment.IndexOf(",労務更新R0703B,") > -1 Then
                        Exit Sub
                    End If
                End If
            End If
        Else
            'フォルダをコピーする処理
            MultiFileCopy(sOld & "*.*", sNew, True, False, ".old")
        End If


        cn.ConnectionPath = sNewBookPath
        cn.ConnectionOpen("")

        'master更新開始
        Dim sTable2 As String, sSameTable2 As String, sKey2 As String

        ' Without LpCri.mdb in the new folder, the price update and tags are skipped, yet
        ' LpSet.mdb and LpSetMinPrice.mdb below are still given the new folder name.
        If IO.File.Exists(sBookPath) Then
            MakeBackupFile(sBookPath, False)
            cnSelf.ConnectionPath = sBookPath
            cnSelf.ConnectionOpen("")

            '2025年度図面労務単価を更新する処理
            UpdateRoumuPrice(cn, cnSelf)

            ' Like UpdateRoumuPrice above, this call takes the bundled connection first and the
            ' company file second.
            sTable2 = "RoumuHosei"
            sSameTable2 = ""
            sKey2 = ""
            CopyTable(cn, cnSelf, sTable2, sSameTable2, sKey2)

            ' The first tag is always added and the second only when nVersion is 1, so a run with
            ' any other value leaves the file eligible for a later run with 1, since the check
            ' above needs both tags to stop.
            LetDBVersionComment(cnSelf, ",労務更新R0703", True)
            If nVersion = 1 Then
                LetDBVersionComment(cnSelf, ",労務更新R0703B", True)
            End If
            cnSelf.ConnectionClose("")
            cnSelf.ConnectionDispose()
        End If

        cn.ConnectionClose("")
        cn.ConnectionDispose()

        ' cnSelf is reused for the settings files after being disposed; only ConnectionPath is
        ' changed before it is reopened.
        cnSelf.ConnectionPath = gsTargetPath & "File\LpSet.mdb"

        cnSelf.ConnectionOpen("")
        ' The Environ row with ID 110 gets the new folder name as SetName.
        cnSelf.Execute("UPDATE Environ Set SetName='2025年度(令和7年3月労務更新)' WHERE [ID]=110;")
        cnSelf.ConnectionClose("")
        cnSelf.ConnectionDispose()


        cnSelf.ConnectionPath = gsTargetPath & "File\LpSetMinPrice.mdb"

        cnSelf.ConnectionOpen("")
        Dim nCnt As Integer '制限価格の設定が登録されているかチェック
        ' The count decides between insert and update, so a repeated run finds the row and updates
        ' it instead of inserting it again.
        nCnt = cnSelf.ExecuteScalarInteger("SELECT COUNT(Type) FROM Setting WHERE [Type]=1 AND [Name]='制限価格DbPath2';")

        Dim sSql As String
        If nCnt = 0 Then
            sSql = "INSERT INTO Setting (Type,Name,StrValue) VALUES (1,'制限価格DbPath2','2025年度(令和7年3月労務更新)')"
            cnSelf.Execute(sSql)
        Else
            sSql = "UPDATE Setting SET StrValue='2025年度(令和7年3月労務更新)' WHERE [Type]=1 AND [Name]='制限価格DbPath2';"
            cnSelf.Execute(sSql)
        End If
        cnSelf.ConnectionClose("")
        cnSelf.ConnectionDispose()

        'iniファイルをコピー
        If (nVersion = 1) Then
            ' The R0703R2 marker is copied only for nVersion 1, only when it exists in gsAppPath,
            ' and only when it is not yet in gsTargetPath.
            If (IO.File.Exists(gsAppPath & "LpUpdatedR0703R2.ini") = True) Then
                If (IO.File.Exists(gsTargetPath & "LpUpdatedR0703R2.ini") = False) Then
                    IO.File.Copy(gsAppPath & "LpUpdatedR0703R2.ini", gsTargetPath & "LpUpdatedR0703R2.ini")
                End If
            End If
        End If

        If Err.Number <> 0 Then Err.Clear()
    End Sub

End Module
