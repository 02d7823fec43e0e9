' Applies one-time data updates to the program's Access databases and XML settings files. Most
' routines follow one pattern. They open a shipped source .mdb from gsAppPath and find each target
' .mdb under the File folder of gsTargetPath. A target is skipped when a version check or version
' comment rules it out; otherwise it is closed, backed up with MakeBackupFile, reopened, given
' tables copied across with CopyTable and stamped with a new version. Every routine runs under On
' Error Resume Next, so a failing statement is skipped rather than aborting, and each clears Err
' before returning. Option Strict Off lets the integer Err.Number serve directly as an If
' condition.
Option Strict Off
Option Explicit On

Partial Module ModuleFunction
	
	'Update2024PackageR0704
	'Jan. 23, 2025
	Friend Sub Update2024PackageR0704()
		
		On Error Resume Next
		
		' Clears any error already pending on entry, so a stale error from the caller does not
		' linger through this routine.
		If Err.Number Then Err.Clear()
		
		On Error Resume Next
		
		Dim NewHdb As ClassHandleDatabase = New ClassHandleDatabase
		
		Dim HoldHdb As ClassHandleDatabase = New ClassHandleDatabase
		
		Dim NewMdbFile As String = gsAppPath & "LpPackage2024R0704.mdb"
		
		' Without the shipped source database there is nothing to copy, so the routine returns
		' before opening anything.
		If System.IO.File.Exists(NewMdbFile) = False Then Exit Sub
		NewHdb.ConnectionPath = NewMdbFile
		NewHdb.ConnectionOpen("")
		
		Dim HoldFileName As String = gsTargetPath & "File\LpPackage.mdb"
		
		' A missing target file is not created; the routine just closes the source connection and
		' returns.
		If System.IO.File.Exists(HoldFileName) Then
			HoldHdb.ConnectionPath = HoldFileName
			HoldHdb.ConnectionOpen("")
			
			' The triple 2024,1,1 tested here is the same one stamped by LetDBVersionString at the
			' end of this block.
			If CheckDBVersion(HoldHdb, 2024, 1, 1) = False Then
				
				' The connection is closed before MakeBackupFile and reopened after it, so the
				' backup works on a file this routine does not hold open.
				HoldHdb.ConnectionClose("")
				Call MakeBackupFile(HoldFileName, False)
				HoldHdb.ConnectionPath = HoldFileName
				HoldHdb.ConnectionOpen("")
				
				' Only ConvertBookPackageVal is refreshed from the source; the last argument is a
				' comma-separated list, here just Pref.
				Call CopyTable(NewHdb, HoldHdb, "ConvertBookPackageVal", "", "Pref")
				
				Call LetDBVersionString(HoldHdb, "2024,1,1", "")
			End If
			
			' Close and dispose run whether or not the update block ran.
			HoldHdb.ConnectionClose("")
			HoldHdb.ConnectionDispose()
		End If
		
		NewHdb.ConnectionClose("")
		NewHdb.ConnectionDispose()
		
		If Err.Number Then Err.Clear()
	End Sub
	
	'Update 2024 Expense R0704 zenkoku
	'Sep 30, 2025
	Friend Sub Update2024ExpMaintR0704_2()

        ' Walks every subfolder of File and considers each LpExp.mdb, except the one in a folder
        ' whose name ends with 2023年度.
        On Error Resume Next
		Dim NewDbFile, HoldDbFile As String
		Dim NewHdb, HoldHdb As ClassHandleDatabase
		
		NewHdb = New ClassHandleDatabase
		HoldHdb = New ClassHandleDatabase
		
		NewDbFile = gsAppPath & "LpExp2024R0704_2.mdb"
		If System.IO.File.Exists(NewDbFile) = False Then Exit Sub
		NewHdb.ConnectionPath = NewDbFile
		NewHdb.ConnectionOpen("")
		
		Dim i As Integer
		' Each entry is a full folder path; the same index i selects both the LpExp.mdb and the
		' LpCri.mdb in that folder.
		Dim sHoldFolder() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
		For i = 0 To sHoldFolder.Length - 1
			
			If sHoldFolder(i).EndsWith("2023年度") = False Then
				
				HoldDbFile = AddYenMark(sHoldFolder(i)) & "LpExp.mdb"
				
				If System.IO.File.Exists(HoldDbFile) Then
					
					HoldHdb.ConnectionPath = HoldDbFile
					HoldHdb.ConnectionOpen("")
					
					Dim bFlg As Boolean
					
					' Two version comments decide the case: a folder needs this pass only when it
					' carries the first R0704 maintenance comment and not yet the second-pass
					' comment. Example: with both comments, bFlg goes True and then False, so the
					' folder is skipped; with neither, it stays False.
					bFlg = FindDBVersionComment(HoldHdb, ",メンテナンスR0704")
					
					If bFlg = True Then bFlg = Not FindDBVersionComment(HoldHdb, ",メンテR0704_2回目")
					
					If bFlg = True Then
						
						HoldHdb.ConnectionClose("")
						
						' When CheckFileAccessOnServer returns True, Exit For ends the whole
						' folder loop, so later folders are left for another run; the source
						' connection is still closed below.
						If CheckFileAccessOnServer(HoldDbFile) = True Then Exit For
						
						Call MakeBackupFile(HoldDbFile, False)
						HoldHdb.ConnectionPath = HoldDbFile
						HoldHdb.ConnectionOpen("")
						
						' The LpCri.mdb beside this LpExp.mdb decides whether Expenses_HisaiK is
						' copied together with Expenses.
						If CheckIsKumamoto(AddYenMark(sHoldFolder(i)) & "LpCri.mdb") = True Then
							Call CopyTable(NewHdb, HoldHdb, "Expenses_HisaiK,Expenses", "", "Big,Mdl")
						Else
							Call CopyTable(NewHdb, HoldHdb, "Expenses", "", "Big,Mdl")
						End If
						Call CopyTable(NewHdb, HoldHdb, "ExpOption", "", "Big,Mdl")
						
						' Writes the same comment text that the second FindDBVersionComment call
						' looks for.
						Call LetDBVersionComment(HoldHdb, ",メンテR0704_2回目", True)
						
					End If
					
					HoldHdb.ConnectionClose("")
					HoldHdb.ConnectionDispose()
					
				End If
			End If
		Next 
		
		NewHdb.ConnectionClose("")
		NewHdb.ConnectionDispose()
		
		If Err.Number Then Err.Clear()
	End Sub
	
	
	'Update 2024 Package R0705
	'Jan. 23, 2025
	Friend Sub Update2024PackageR0705()

        On Error Resume Next
		
		If Err.Number Then Err.Clear()
		
		On Error Resume Next
		
		Dim NewHdb As ClassHandleDatabase = New ClassHandleDatabase
		
		Dim HoldHdb As ClassHandleDatabase = New ClassHandleDatabase
		
		Dim NewMdbFile As String = gsAppPath & "LpPackage2024R0705.mdb"
		
		If System.IO.File.Exists(NewMdbFile) = False Then Exit Sub
		NewHdb.ConnectionPath = NewMdbFile
		NewHdb.ConnectionOpen("")
		
		Dim HoldFileName As String = gsTargetPath & "File\LpPackage.mdb"
		
		If System.IO.File.Exists(HoldFileName) Then
			HoldHdb.ConnectionPath = HoldFileName
			HoldHdb.ConnectionOpen("")
			
			' Same flow as the R0704 package update, but tested against 2024,1,2, and it copies
			' ConvertBookSpecialVal as well as ConvertBookPackageVal.
			If CheckDBVersion(HoldHdb, 2024, 1, 2) = False Then
				
				HoldHdb.ConnectionClose("")
				Call MakeBackupFile(HoldFileName, False)
				HoldHdb.ConnectionPath = HoldFileName
				HoldHdb.ConnectionOpen("")
				
				Call CopyTable(NewHdb, HoldHdb, "ConvertBookPackageVal", "", "Pref")
                Call CopyTable(NewHdb, HoldHdb, "ConvertBookSpecialVal", "", "Pref")
                Call LetDBVersionString(HoldHdb, "2024,1,2", "")
			End If
			
			HoldHdb.ConnectionClose("")
			HoldHdb.ConnectionDispose()
		End If
		
		NewHdb.ConnectionClose("")
		NewHdb.ConnectionDispose()
		
		If Err.Number Then Err.Clear()
	End Sub


    'Update2025ExpR0708
    'Aug. 18, 2025
    Friend Sub Update2025ExpR0708()
        ' Follows the per-folder LpExp.mdb pattern above, but it is gated by the version triple
        ' 2025,1,1 instead of by comments, and it skips the folder ending with 2024年度.
        On Error Resume Next
        Dim NewDbFile, HoldDbFile As String
        Dim NewHdb, HoldHdb As ClassHandleDatabase
        NewHdb = New ClassHandleDatabase
        HoldHdb = New ClassHandleDatabase
        NewDbFile = gsAppPath & "LpExp2025R0708.mdb"
        If System.IO.File.Exists(NewDbFile) = False Then Exit Sub
        NewHdb.ConnectionPath = NewDbFile
        NewHdb.ConnectionOpen("")

        Dim i As Integer
        Dim sHoldFolder() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To sHoldFolder.Length - 1

            If sHoldFolder(i).EndsWith("2024年度") = False Then

                HoldDbFile = AddYenMark(sHoldFolder(i)) & "LpExp.mdb"

                If System.IO.File.Exists(HoldDbFile) Then

                    HoldHdb.ConnectionPath = HoldDbFile
                    HoldHdb.ConnectionOpen("")

                    If CheckDBVersion(HoldHdb, 2025, 1, 1) = False Then

                        HoldHdb.ConnectionClose("")

                        ' As in the maintenance pass, a True result ends the folder loop rather
                        ' than skipping just this folder.
                        If CheckFileAccessOnServer(HoldDbFile) = True Then Exit For

                        Call MakeBackupFile(HoldDbFile, False)
                        HoldHdb.ConnectionPath = HoldDbFile
                        HoldHdb.ConnectionOpen("")

                        If CheckIsKumamoto(AddYenMark(sHoldFolder(i)) & "LpCri.mdb") = True Then
                            ' Here the Expenses tables get only Big as the list, while ExpOption
                            ' keeps Big,Mdl.
                            Call CopyTable(NewHdb, HoldHdb, "Expenses_HisaiK,Expenses", "", "Big")
                        Else
                            Call CopyTable(NewHdb, HoldHdb, "Expenses", "", "Big")
                        End If
                        Call CopyTable(NewHdb, HoldHdb, "ExpOption", "", "Big,Mdl")

                        Call LetDBVersionString(HoldHdb, "2025,1,1", "")

                    End If

                    HoldHdb.ConnectionClose("")
                    HoldHdb.ConnectionDispose()

                End If
            End If
        Next

        NewHdb.ConnectionClose("")
        NewHdb.ConnectionDispose()

        If Err.Number Then Err.Clear()
    End Sub

    'Update 2025 Set R0708
    'Aug. 18, 2025
    Friend Sub Update2025SetR0708()
        On Error Resume Next
        Dim NewHdb, HoldHdb As ClassHandleDatabase
        NewHdb = New ClassHandleDatabase
        HoldHdb = New ClassHandleDatabase
        Dim NewMdbFile As String = gsAppPath & "LpSet2025R0708.mdb"
        If System.IO.File.Exists(NewMdbFile) = False Then Exit Sub
        NewHdb.ConnectionPath = NewMdbFile
        NewHdb.ConnectionOpen("")
        Dim HoldFileName As String = gsTargetPath & "File\LpSet.mdb"
        If System.IO.File.Exists(HoldFileName) Then
            HoldHdb.ConnectionPath = HoldFileName
            HoldHdb.ConnectionOpen("")
            If CheckDBVersion(HoldHdb, 2025, 1, 1) = False Then
                HoldHdb.ConnectionClose("")
                ' With a single target file, a True result ends the whole routine. Both
                ' connections are therefore closed and disposed here before Exit Sub, instead of
                ' falling through to the cleanup at the end.
                If CheckFileAccessOnServer(HoldFileName) = True Then
                    HoldHdb.ConnectionDispose()
                    NewHdb.ConnectionClose("")
                    NewHdb.ConnectionDispose()
                    Exit Sub
                End If
                Call MakeBackupFile(HoldFileName, False)
                HoldHdb.ConnectionPath = HoldFileName
                HoldHdb.ConnectionOpen("")
                ' Setting is copied with Type,Name as the list.
                Call CopyTable(NewHdb, HoldHdb, "Setting", "", "Type,Name")
                Call LetDBVersionString(HoldHdb, "2025,1,1", "")
            End If
            HoldHdb.ConnectionClose("")
            HoldHdb.ConnectionDispose()
        End If
        NewHdb.ConnectionClose("")
        NewHdb.ConnectionDispose()
        If Err.Number Then Err.Clear()
    End Sub

    'Update 2025 xml ml cl 
    'Aug. 18, 2025
    Friend Sub Update2025LpMlXmlR0708()
        On Error Resume Next
        ' Two locations are checked, the common application data folder and the temp folder, each
        ' with a LandPlan subfolder. The file name is built from gsAppType, e.g. Lp + ML +
        ' 2000.xml gives LpML2000.xml.
        Dim paths As String() = New String() {AddYenMark(System.Environment.GetFolderPath(
            System.Environment.SpecialFolder.CommonApplicationData)), AddYenMark(System.IO.Path.GetTempPath)}
        Dim i As Integer
        For i = 0 To paths.Length - 1
            Dim strLpMlXmlFile As String = ""
            If System.IO.File.Exists(paths(i) & "LandPlan\Lp" & gsAppType & "2000.xml") = True Then
                strLpMlXmlFile = paths(i) & "LandPlan\Lp" & gsAppType & "2000.xml"
            End If

            If strLpMlXmlFile <> "" Then
                ' Only ML and CL get changes; any other gsAppType leaves an existing file
                ' untouched.
                Select Case gsAppType
                    Case "ML"
                        ' The file is read and written back as Shift_JIS, which keeps its
                        ' encoding; a write happens only in the repair case below.
                        Dim myStreamReader As New System.IO.StreamReader(strLpMlXmlFile, System.Text.Encoding.GetEncoding("shift_jis"))
                        Dim sBuf As String = myStreamReader.ReadToEnd()
                        myStreamReader.Close()

                        Dim iStart As Integer = sBuf.IndexOf("<ML2025>")
                        Dim iStop As Integer = sBuf.IndexOf("</ML2025>")

                        Dim iStart2 As Integer = sBuf.IndexOf("<ML2026>")
                        Dim iStop2 As Integer = sBuf.IndexOf("</ML2026>")

                        ' Repairs a file whose ML2025 section was opened but closed with an ML2026
                        ' tag. This needs the opening tag found past index 0, its own closing tag
                        ' absent, no ML2026 opening tag, and an ML2026 closing tag present.
                        ' Example: '...<ML2025>a</ML2026>' becomes '...<ML2025>a</ML2025>'; only
                        ' that closing tag is replaced and the text after it is kept.
                        If iStart > 0 Then
                            If iStop = -1 AndAlso iStart2 = -1 AndAlso iStop2 > 0 Then
                                sBuf = sBuf.Substring(0, iStop2) & "</ML2025>" & sBuf.Substring(iStop2 + "</ML2026>".Length)
                                Dim myStreamWriter As New System.IO.StreamWriter(strLpMlXmlFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                                myStreamWriter.Write(sBuf)
                                myStreamWriter.Close()
                            End If
                        End If
                    Case "CL"

                        Dim sHoldString As String
                        ' Each CL2025 key is filled only when its current value reads empty, so
                        ' values already set are preserved; InstPath gets gsTargetPath and
                        ' InstModel gets 375.
                        sHoldString = GetXmlSettingStr(strLpMlXmlFile, "CL2025", "InstPath")
                        If sHoldString = "" Then
                            Call PutXmlSetting(strLpMlXmlFile, "CL2025", "InstPath", gsTargetPath)
                        End If
                        sHoldString = GetXmlSettingStr(strLpMlXmlFile, "CL2025", "InstModel")
                        If sHoldString = "" Then
                            Call PutXmlSetting(strLpMlXmlFile, "CL2025", "InstModel", "375")
                        End If
                End Select

            End If
        Next

        If Err.Number Then Err.Clear()
    End Sub

    'Update 2025 Land Setting R0710
    'Oct. 05, 2025
    Friend Sub Update2025LandSettingR0710()
        On Error Resume Next

        Dim strNewFile As String = gsTargetPath & "LandSetting.xml"

        ' The XML file sits in gsTargetPath; when it is absent nothing is created.
        If System.IO.File.Exists(strNewFile) = False Then Exit Sub

        Dim strSection As String = "単価摘要"
        Dim strKey As String = "ゼロ円単価"
        Dim sHoldString As String = GetXmlSettingStr(strNewFile, strSection, strKey)

        ' An existing non-empty value for the key is left as it is.
        If sHoldString = "" Then
            Call PutXmlSetting(strNewFile, strSection, strKey, "0円単価")
        End If
        If Err.Number Then Err.Clear()
    End Sub

    'Update 2025 CriSys CopyCri
    'Aug. 18, 2025
    Friend Sub Update2025CopyCriValR0710(ByVal sValue As String)
        On Error Resume Next
        ' The argument must pass CheckNumberB; otherwise the user is told and no file is changed.
        If CheckNumberB(sValue) = False Then
            MsgBox("登録されている情報が違います。処理を中止します。", MsgBoxStyle.OkOnly, "確認メッセージ")

            Exit Sub
        End If
        ' Without LpHikitugi.exe in gsTargetPath the final step could not run, so the routine
        ' stops before touching any file.
        If System.IO.File.Exists(gsTargetPath & "LpHikitugi.exe") = False Then
            Exit Sub
        End If

        ' LpUpdatedR0710.ini in gsTargetPath gates this whole block, and it is copied in only at
        ' the very end, so an early exit leaves the block to run again.
        If System.IO.File.Exists(gsTargetPath & "LpUpdatedR0710.ini") = False Then

            ' The backup suffix is the current date as yyyyMMdd followed by 9999, so a date string
            ' D gives LpCriD9999.old. The same value is later passed to LpHikitugi.exe.
            Dim sBackupDate As String = FormatDate(Now, "yyyyMMdd") & "9999"


            Dim spath As String = gsAppPath
            Dim dpath As String = gsTargetPath & "File\2025年度\"
            Dim bFlg As Boolean
            Dim scriFileName, dcriFileName As String
            ' Repeats until the target file can be opened: OK loops back to test again, and Cancel
            ' aborts the update. The For 1 To 1 with Choose yields only LpCri, so one file is
            ' checked.
            Do
                bFlg = False
                For i As Integer = 1 To 1
                    scriFileName = ThatsNull(Choose(i, "LpCri")) & ".mdb"
                    dcriFileName = dpath & scriFileName

                    'file開けるかどうか調べる

                    If CheckFileAccess(dcriFileName) = False Then
                        bFlg = True
                        ' On a server update, only the name shown to the user gets the server
                        ' marker; dcriFileName was already built without it.
                        If gbUpdateServer = True Then
                            scriFileName = scriFileName & "（サーバー）"
                        End If

                        If (MsgBox("更新対象のファイルが使用中です。（" & scriFileName & "）" & vbCrLf & "関連ソフトを終了してから「OK」ボタンをクリックして再実行してください。" & vbCrLf & vbCrLf & "アップデート処理を中止する場合は「キャンセル」ボタンをクリックします。", MsgBoxStyle.OkCancel, gsAppTitle)) = MsgBoxResult.Cancel Then
                            Exit Sub
                        End If
                        Exit For
                    End If
                Next
            Loop While bFlg
            'copy open
            Dim sMdbName As String

            For i As Integer = 1 To 1
                sMdbName = ThatsNull(Choose(i, "LpCri"))
                Dim scriFile, dcriFile As String
                scriFile = sMdbName & ".mdb"

                ' Replacement happens only when both the shipped copy in gsAppPath and the
                ' existing one in the 2025年度 folder exist.
                If System.IO.File.Exists(spath & scriFile) AndAlso System.IO.File.Exists(dpath & scriFile) Then
                    dcriFile = sMdbName & sBackupDate & ".old"
                    ' An older backup with the same name is first moved to the first free suffix
                    ' from -1 to -100, e.g. LpCriD9999.old becomes LpCriD9999-1.old, so the fresh
                    ' backup can take the plain name.
                    If System.IO.File.Exists(dpath & dcriFile) Then
                        For j As Integer = 1 To 100
                            dcriFileName = sMdbName & sBackupDate & "-" & j.ToString & ".old"
                            If System.IO.File.Exists(dpath & dcriFileName) = False Then
                                Rename(dpath & dcriFile, dpath & dcriFileName)
                                Exit For
                            End If
                        Next
                    End If
                    If System.IO.File.Exists(dpath & scriFile) Then

                        Rename(dpath & scriFile, dpath & dcriFile)

                    End If
                    ' A file whose rename failed has no backup: it is kept, and without the marker
                    ' file a later run tries again.
                    If Err.Number Then Err.Clear() : Exit Sub

                    ' After a successful rename this file is normally gone already; the Kill
                    ' covers a target that is still present.
                    If System.IO.File.Exists(dpath & scriFile) Then
                        Kill(dpath & scriFile)
                    End If

                    System.IO.File.Copy(spath & scriFile, dpath & scriFile)
                    ' A failed copy puts the backup back, and without the marker file a later run
                    ' tries again.
                    If Err.Number Then
                        Err.Clear()
                        If System.IO.File.Exists(dpath & scriFile) Then Kill(dpath & scriFile)
                        Rename(dpath & dcriFile, dpath & scriFile)
                        Exit Sub
                    End If
                    ' The new copy is handed to gclsHandleDao.ChangeMdb only after the copy
                    ' succeeded.
                    gclsHandleDao.ChangeMdb(dpath & scriFile)
                End If

            Next
            ' LpHikitugi.exe runs hidden with the backup suffix and NoMessage as arguments; the
            ' marker file is copied only after it returns.
            Call ExecuteFile(gsTargetPath & "LpHikitugi.exe", sBackupDate & " NoMessage", True, ProcessWindowStyle.Hidden)
            System.IO.File.Copy(gsAppPath & "LpUpdatedR0710.ini", gsTargetPath & "LpUpdatedR0710.ini")
        End If

        If Err.Number Then Err.Clear()
    End Sub

    'Update2025CriR0711
    'Oct 20. 2025
    Friend Sub Update2025CriR0711()

        On Error Resume Next

        Dim NewHdb, HoldHdb As ClassHandleDatabase
        NewHdb = New ClassHandleDatabase
        HoldHdb = New ClassHandleDatabase

        Dim NewMdbFile As String = gsAppPath & "LpCri2025R0711.mdb"
        If System.IO.File.Exists(NewMdbFile) = False Then Exit Sub
        NewHdb.ConnectionPath = NewMdbFile
        NewHdb.ConnectionOpen("")

        ' The wait dialog's second message is saved once, so each folder's text is this base plus
        ' a single folder suffix rather than suffixes piling up.
        Dim sMessage2 As String = DialogWait.Message2

        Dim i As Integer
        Dim sHoldFolder() As String = System.IO.Directory.GetDirectories(gsTargetPath & "File\")
        For i = 0 To sHoldFolder.Length - 1
            ' Every folder except the one ending with 2024年度 gets its LpCri.mdb updated, gated by
            ' the version triple 2025,1,1.
            If sHoldFolder(i).EndsWith("2024年度") = False Then

                Dim HoldMdbFile As String = AddYenMark(sHoldFolder(i)) & "LpCri.mdb"
                If System.IO.File.Exists(HoldMdbFile) Then
                    HoldHdb.ConnectionPath = HoldMdbFile
                    HoldHdb.ConnectionOpen("")

                    If CheckDBVersion(HoldHdb, 2025, 1, 1) = False Then

                        HoldHdb.ConnectionClose("")
                        ' A True result ends the whole folder loop.
                        If CheckFileAccessOnServer(HoldMdbFile) = True Then Exit For
                        Call MakeBackupFile(HoldMdbFile, False)
                        HoldHdb.ConnectionPath = HoldMdbFile
                        HoldHdb.ConnectionOpen("")

                        Dim sHoldString As String

                        ' Example: a folder path ending in X adds ' / Xフォルダ' to the message.
                        sHoldString = " / " & System.IO.Path.GetFileName(sHoldFolder(i)) & "フォルダ"
                        DialogWait.Message2 = sMessage2 & sHoldString

                        ' The steps run in a fixed order. ChangeCode is copied first, and
                        ' HikitugiCriPriceBefore runs while the old Cri rows are still present.
                        ' Cri and its prices are then copied, and HikitugiCriPriceAfter runs on
                        ' the target once the new rows are in place.
                        Call CopyTable(NewHdb, HoldHdb, "ChangeCode", "", "")

                        Call HikitugiCriPriceBefore(NewHdb, HoldHdb, "Cri")

                        Call CopyTable(NewHdb, HoldHdb, "Cri", "", "Code")
                        Call CopyCriPrice(NewHdb, HoldHdb, "Cri")

                        Call HikitugiCriPriceAfter(HoldHdb, "Cri")

                        Call CopyTable(NewHdb, HoldHdb, "WoodySub", "", "Code")

                        Call LetDBVersionString(HoldHdb, "2025,1,1", "")

                    End If

                    HoldHdb.ConnectionClose("")
                    HoldHdb.ConnectionDispose()
                End If
            End If
        Next

        ' The source connection is closed once after all folders, including when the loop ended
        ' early through Exit For.
        NewHdb.ConnectionClose("")
        NewHdb.ConnectionDispose()

        If Err.Number Then Err.Clear()
    End Sub
End Module
