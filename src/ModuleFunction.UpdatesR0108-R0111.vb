' Upgrades the application's Access .mdb data files in place from release databases shipped in
' gsAppPath, using the module-level paths gsAppPath and gsTargetPath. Each routine opens one
' source database, then visits each matching target, either the single file under
' gsTargetPath\File\ or the same-named file in every subfolder of it. For each target it checks
' the stored version, and if an update is needed it backs up the file, copies tables from the
' source and stamps the new version string. Update2019CopyCriValR0110 instead replaces whole files
' in the 2019年度 folder, runs LpHikitugi.exe and writes a marker file. Every routine runs under On
' Error Resume Next and clears Err before returning, so callers never see a failure.
Option Strict Off
Option Explicit On

Imports EldeBex.LpHandleDao

Partial Module ModuleFunction

    ''' <summary>
    ''' Brings each per-folder LpVal.mdb up to version 2019,1,1 from LpVal2019R0108.mdb. It first
    ''' picks the Val_IndExplain and Val810_Ind sources from the target's version comment. Then,
    ''' when a Hiroshima database is present and the folder's LpCri.mdb passes CheckIsHiroshima, it
    ''' lays a second set of tables over the result and rewrites the version comment.
    ''' </summary>
    Friend Sub Update2019ValR0108()

        ' From here on a failing statement is skipped and execution moves to the next one, so an
        ' open or copy that fails does not stop the loop over folders.
        On Error Resume Next

        Dim SourceFile As String
        Dim TargetFile As String
        Dim ValFile As String

        Dim clsSource As ClassHandleDatabase
        Dim clsTargetHiroshima As ClassHandleDatabase
        Dim clsTarget As ClassHandleDatabase

        Dim i As Integer
        Dim asDir() As String

        Dim sVersionComment As String

        ' clsTarget is one instance reused for every folder; only its ConnectionPath changes
        ' between opens.
        clsSource = New ClassHandleDatabase
        clsTargetHiroshima = New ClassHandleDatabase
        clsTarget = New ClassHandleDatabase

        SourceFile = gsAppPath & "LpVal2019R0108.mdb"

        ' Without the release database nothing is opened or changed, and no target is visited.
        If System.IO.File.Exists(SourceFile) = False Then
            Exit Sub
        End If

        With clsSource
            .ConnectionPath = SourceFile
            .ConnectionOpen()
        End With

        ValFile = gsAppPath & "LpVal2019R0108_Hiroshima.mdb"

        ' A missing Hiroshima file skips only the Hiroshima overlay below.
        If System.IO.File.Exists(ValFile) = True Then
            With clsTargetHiroshima
                .ConnectionPath = ValFile
                .ConnectionOpen()
            End With
        End If

        ' Each subfolder of File\ may hold its own LpVal.mdb; folders without one are passed over.
        asDir = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For i = 0 To asDir.Length - 1

            TargetFile = AddYenMark(asDir(i)) & "LpVal.mdb"

            If System.IO.File.Exists(TargetFile) = True Then

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                ' An empty Then branch means a target that CheckDBVersion accepts for 2019,1,1 is
                ' only closed and disposed below, with no backup and no copy.
                If CheckDBVersion(clsTarget, 2019, 1, 1) = True Then

                Else
                    ' The connection is closed before MakeBackupFile and reopened on the same path
                    ' after it, so this code holds no connection on the file while the backup is
                    ' taken.
                    clsTarget.ConnectionClose()

                    MakeBackupFile(TargetFile)

                    With clsTarget
                        .ConnectionPath = TargetFile
                        .ConnectionOpen()
                    End With

                    sVersionComment = clsTarget.ExecuteScalarString("SELECT Comment FROM Version")
                    ' The trailing comma makes each marker match only when the comment ends there
                    ' or a comma follows. For example, "201907_造園+被災熊本" becomes "201907_造園+被災熊本,".
                    ' The first test, "201907_造園+被災,", fails because 熊本 follows 被災 rather than a
                    ' comma, so the third branch is the one chosen.
                    sVersionComment = sVersionComment & ","

                    ' A comment that matches none of the four markers leaves Val_IndExplain as it
                    ' is.
                    If InStr(sVersionComment, "201907_造園+被災,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val_IndExplain_Hisai,Val_IndExplain")
                    ElseIf InStr(sVersionComment, "201907_土木+被災,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val_IndExplain_Hisai,Val_IndExplain")
                    ElseIf InStr(sVersionComment, "201907_造園+被災熊本,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val_IndExplain_HisaiK,Val_IndExplain")
                    ElseIf InStr(sVersionComment, "201907_土木+被災熊本,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val_IndExplain_HisaiK,Val_IndExplain")
                    End If

                    ' Each Val table is copied between a HikitugiUserDataBefore and a
                    ' HikitugiUserDataAfter call on the same table name. Keep all three in this
                    ' order when adding a table.
                    HikitugiUserDataBefore(clsSource, clsTarget, "Val710")
                    CopyTable(clsSource, clsTarget, "Val710", , "Code")
                    HikitugiUserDataAfter(clsSource, clsTarget, "Val710")

                    HikitugiUserDataBefore(clsSource, clsTarget, "Val720")
                    CopyTable(clsSource, clsTarget, "Val720", , "Code")
                    HikitugiUserDataAfter(clsSource, clsTarget, "Val720")

                    HikitugiUserDataBefore(clsSource, clsTarget, "Val740")
                    CopyTable(clsSource, clsTarget, "Val740", , "Code")
                    HikitugiUserDataAfter(clsSource, clsTarget, "Val740")

                    HikitugiUserDataBefore(clsSource, clsTarget, "Val750")
                    CopyTable(clsSource, clsTarget, "Val750", , "Code")
                    HikitugiUserDataAfter(clsSource, clsTarget, "Val750")

                    HikitugiUserDataBefore(clsSource, clsTarget, "Val760")
                    CopyTable(clsSource, clsTarget, "Val760", , "Code")
                    HikitugiUserDataAfter(clsSource, clsTarget, "Val760")

                    HikitugiUserDataBefore(clsSource, clsTarget, "Val870")
                    CopyTable(clsSource, clsTarget, "Val870", , "Code")
                    HikitugiUserDataAfter(clsSource, clsTarget, "Val870")

                    ' The same four markers as above choose the Val810_Ind source, again with no
                    ' copy when none matches.
                    If InStr(sVersionComment, "201907_造園+被災,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val810_Ind_Hisai,Val810_Ind")
                    ElseIf InStr(sVersionComment, "201907_土木+被災,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val810_Ind_Hisai,Val810_Ind")
                    ElseIf InStr(sVersionComment, "201907_造園+被災熊本,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val810_Ind_HisaiK,Val810_Ind")
                    ElseIf InStr(sVersionComment, "201907_土木+被災熊本,") > 0 = True Then
                        CopyTable(clsSource, clsTarget, "Val810_Ind_HisaiK,Val810_Ind")
                    End If

                    ' The version is stamped before the Hiroshima step, so a folder that skips or
                    ' fails that step still reads as 2019,1,1 and is not revisited.
                    LetDBVersionString(clsTarget, "2019,1,1")

                    ' Both conditions are needed. ValFile must exist, because clsTargetHiroshima
                    ' was opened only in that case, and the LpCri.mdb in the same folder must pass
                    ' CheckIsHiroshima.
                    If System.IO.File.Exists(ValFile) AndAlso CheckIsHiroshima(AddYenMark(asDir(i)) & "LpCri.mdb") = True Then

                        ' This set runs after the standard copies, so Val710, Val720, Val740,
                        ' Val750 and Val760 are copied a second time, this time from the Hiroshima
                        ' source. It also covers Val700, Val770 and Val790, which the standard set
                        ' does not, and leaves out Val870.
                        CopyTable(clsTargetHiroshima, clsTarget, "Val_IndExplain")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val700")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val700", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val700")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val710")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val710", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val710")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val720")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val720", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val720")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val740")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val740", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val740")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val750")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val750", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val750")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val760")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val760", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val760")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val770")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val770", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val770")

                        HikitugiUserDataBefore(clsTargetHiroshima, clsTarget, "Val790")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val790", , "Code")
                        HikitugiUserDataAfter(clsTargetHiroshima, clsTarget, "Val790")

                        CopyTable(clsTargetHiroshima, clsTarget, "Val700_Ind")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val710_Ind")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val720_Ind")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val800_Ind")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val810_Ind")
                        CopyTable(clsTargetHiroshima, clsTarget, "Val890_Ind")

                        ' The new comment depends only on CheckIsDoboku, not on the marker found
                        ' in sVersionComment earlier.
                        If CheckIsDoboku() = True Then
                            LetDBVersionComment(clsTarget, "201907_土木+被災広島")
                        Else
                            LetDBVersionComment(clsTarget, "201907_造園+被災広島")
                        End If

                    End If

                End If

                ' The connection is closed and disposed for every folder that has the file,
                ' whether or not it was updated. The next folder then assigns a new path to the
                ' same instance and opens it again.
                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If
        Next

' Reached by falling through after the loop. Both shared connections are released here, including
' clsTargetHiroshima when no Hiroshima file was opened.
EndProcess:

        clsSource.ConnectionClose()
        clsSource.ConnectionDispose()

        clsTargetHiroshima.ConnectionClose()
        clsTargetHiroshima.ConnectionDispose()

        ' Clearing Err keeps an error skipped inside this routine from remaining visible in Err to
        ' the caller.
        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Updates the single LpSet.mdb under File\ to 2019,1,1 by copying the Setting table from
    ''' LpSet2019R0108.mdb. The CopyTable call passes "Name" as its fifth argument.
    ''' </summary>
    Friend Sub Update2019SetR0108()

        On Error Resume Next

        Dim SourceFile As String
        Dim TargetFile As String

        Dim clsSource As ClassHandleDatabase
        Dim clsTarget As ClassHandleDatabase

        clsSource = New ClassHandleDatabase
        clsTarget = New ClassHandleDatabase

        SourceFile = gsAppPath & "LpSet2019R0108.mdb"

        If System.IO.File.Exists(SourceFile) = False Then
            Exit Sub
        End If

        With clsSource
            .ConnectionPath = SourceFile
            .ConnectionOpen()
        End With

        ' Unlike the LpVal routines, this target is one file directly under File\, not one per
        ' subfolder.
        TargetFile = gsTargetPath & "File\LpSet.mdb"

        If System.IO.File.Exists(TargetFile) = True Then

            With clsTarget
                .ConnectionPath = TargetFile
                .ConnectionOpen()
            End With

            ' A file that CheckDBVersion accepts for 2019,1,1 is left without a backup or a copy.
            If CheckDBVersion(clsTarget, 2019, 1, 1) = True Then

            Else
                clsTarget.ConnectionClose()

                MakeBackupFile(TargetFile)

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                CopyTable(clsSource, clsTarget, "Setting", , "Name")

                LetDBVersionString(clsTarget, "2019,1,1")

            End If

            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        End If

        clsSource.ConnectionClose()
        clsSource.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Updates two settings files from the same LpSet2019R0109.mdb, copying its SetOption table
    ''' into both. LpSet.mdb is stamped 2019,1,2 and LpSetMinPrice.mdb is stamped 2019,1,1, so each
    ''' file is checked against its own version.
    ''' </summary>
    Friend Sub Update2019SetR0109()

        On Error Resume Next

        Dim SourceFile As String
        Dim TargetFile As String

        Dim clsSource As ClassHandleDatabase
        Dim clsTarget As ClassHandleDatabase

        clsSource = New ClassHandleDatabase
        clsTarget = New ClassHandleDatabase

        SourceFile = gsAppPath & "LpSet2019R0109.mdb"

        If System.IO.File.Exists(SourceFile) = False Then
            Exit Sub
        End If

        With clsSource
            .ConnectionPath = SourceFile
            .ConnectionOpen()
        End With

        TargetFile = gsTargetPath & "File\LpSet.mdb"

        If System.IO.File.Exists(TargetFile) = True Then

            With clsTarget
                .ConnectionPath = TargetFile
                .ConnectionOpen()
            End With

            If CheckDBVersion(clsTarget, 2019, 1, 2) = True Then

            Else
                clsTarget.ConnectionClose()

                MakeBackupFile(TargetFile)

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                CopyTable(clsSource, clsTarget, "SetOption", , "ID")

                LetDBVersionString(clsTarget, "2019,1,2")

            End If

            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        End If

        ' clsTarget was closed and disposed above and is reused here with a new path. The check
        ' and the update of this file do not depend on whether LpSet.mdb existed or was updated.
        TargetFile = gsTargetPath & "File\LpSetMinPrice.mdb"

        If System.IO.File.Exists(TargetFile) = True Then

            With clsTarget
                .ConnectionPath = TargetFile
                .ConnectionOpen()
            End With

            If CheckDBVersion(clsTarget, 2019, 1, 1) = True Then

            Else
                clsTarget.ConnectionClose()

                MakeBackupFile(TargetFile)

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                CopyTable(clsSource, clsTarget, "SetOption", , "ID")

                LetDBVersionString(clsTarget, "2019,1,1")

            End If

            clsTarget.ConnectionClose()
            clsTarget.ConnectionDispose()

        End If

        clsSource.ConnectionClose()
        clsSource.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Copies Special_Package from LpVal2019R0109.mdb into each per-folder LpVal.mdb and stamps it
    ''' 2019,1,2. It follows the same close, back up and reopen sequence as Update2019ValR0108.
    ''' </summary>
    Friend Sub Update2019ValR0109()

        On Error Resume Next

        Dim SourceFile As String
        Dim TargetFile As String

        Dim clsSource As ClassHandleDatabase
        Dim clsTarget As ClassHandleDatabase

        Dim i As Integer
        Dim asDir() As String

        clsSource = New ClassHandleDatabase
        clsTarget = New ClassHandleDatabase

        SourceFile = gsAppPath & "LpVal2019R0109.mdb"

        If System.IO.File.Exists(SourceFile) = False Then
            Exit Sub
        End If

        With clsSource
            .ConnectionPath = SourceFile
            .ConnectionOpen()
        End With

        asDir = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For i = 0 To asDir.Length - 1

            TargetFile = AddYenMark(asDir(i)) & "LpVal.mdb"

            If System.IO.File.Exists(TargetFile) = True Then

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                ' Only files that CheckDBVersion does not accept for 2019,1,2 are backed up and
                ' changed.
                If CheckDBVersion(clsTarget, 2019, 1, 2) = True Then

                Else
                    clsTarget.ConnectionClose()

                    MakeBackupFile(TargetFile)

                    With clsTarget
                        .ConnectionPath = TargetFile
                        .ConnectionOpen()
                    End With

                    CopyTable(clsSource, clsTarget, "Special_Package")

                    LetDBVersionString(clsTarget, "2019,1,2")

                End If

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If
        Next

        clsSource.ConnectionClose()
        clsSource.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Replaces LpCri.mdb, LpExp.mdb and LpVal.mdb in File\2019年度\ with the copies in gsAppPath,
    ''' keeping each old file under a dated .old name. It then runs LpHikitugi.exe with that same
    ''' date suffix and copies LpUpdatedR0110.ini into gsTargetPath, so the routine runs at most
    ''' once per target.
    ''' </summary>
    Friend Sub Update2019CopyCriValR0110(ByVal sValue As String)

        On Error Resume Next

        Dim sYear As String
        Dim sFile As String
        Dim sTempFile As String
        Dim sBackFileName As String

        Dim i As Integer

        Dim sFolderSTD As String
        Dim sFolderCurrent As String

        ' A value that fails CheckNumberB stops the routine at once with a message, before the
        ' marker check and before any file is touched.
        If CheckNumberB(sValue) = False Then
            MsgBox("登録されている情報が違います。処理を中止します。", MsgBoxStyle.OkOnly, "確認メッセージ")
            Exit Sub
        End If

        ' The marker file copied at the end shows that this update has already run; jumping to
        ' EndProcess skips every file operation.
        If System.IO.File.Exists(gsTargetPath & "LpUpdatedR0110.ini") = True Then
            MsgBox("すでに2019年10月版で更新されています。", MsgBoxStyle.OkOnly, "確認メッセージ")
            GoTo EndProcess
        End If

        ' The suffix is the current date as yyyyMMdd followed by 9999, twelve characters in all.
        ' For example, LpCri.mdb is kept as LpCri followed by those twelve characters and .old.
        ' The same suffix is passed to LpHikitugi.exe below.
        sYear = FormatDate(Now(), "yyyyMMdd") & "9999"

        For i = 1 To 3

            ' Choose picks a base name by position: 1 gives LpCri, 2 gives LpExp and 3 gives
            ' LpVal.
            sTempFile = ThatsNull(Choose(i, "LpCri", "LpExp", "LpVal"))

            sFile = sTempFile & ".mdb"

            sFolderSTD = gsAppPath

            sFolderCurrent = gsTargetPath & "File\2019年度\"

            ' A file is replaced only when both the gsAppPath copy and the 2019年度 copy exist. If
            ' either is missing, the current file stays as it is and gets no backup.
            If System.IO.File.Exists(sFolderSTD & sFile) = True _
                    AndAlso System.IO.File.Exists(sFolderCurrent & sFile) = True Then

                sBackFileName = sTempFile & sYear & ".old"

                ' A backup with the same name, for example from an earlier run on the same day, is
                ' deleted first because Rename fails when its destination already exists.
                If System.IO.File.Exists(sFolderCurrent & sBackFileName) = True Then
                    Kill(sFolderCurrent & sBackFileName)
                End If

                If System.IO.File.Exists(sFolderCurrent & sFile) = True Then
                    Rename(sFolderCurrent & sFile, sFolderCurrent & sBackFileName)
                End If
                ' After a successful rename this finds nothing. A file whose rename failed has no
                ' backup, so it is kept; the copy below then fails and leaves it as it was.
                If Err.Number = 0 AndAlso System.IO.File.Exists(sFolderCurrent & sFile) = True Then
                    Kill(sFolderCurrent & sFile)
                End If

                System.IO.File.Copy(sFolderSTD & sFile, sFolderCurrent & sFile)
                ' A failed copy puts the backup back.
                If System.IO.File.Exists(sFolderCurrent & sFile) = False Then Rename(sFolderCurrent & sBackFileName, sFolderCurrent & sFile)

                ' ChangeMdb is called with the path of each newly copied file.
                gclsHandleDao.ChangeMdb(sFolderCurrent & sFile)

            End If
        Next

        ' Runs once after the loop, whether or not any of the three files were replaced. The third
        ' argument is passed as True.
        ExecuteFile(gsTargetPath & "LpHikitugi.exe", sYear & " NoMessage", True)

        ' The marker is written last, so it appears only after the file replacement and the
        ' LpHikitugi.exe run have been attempted.
        System.IO.File.Copy(gsAppPath & "LpUpdatedR0110.ini", gsTargetPath & "LpUpdatedR0110.ini")

EndProcess:

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Updates each per-folder LpCri.mdb to 2019,1,2 from LpCri2019R0111.mdb. It copies ChangeCode
    ''' and Cri, runs CopyCriPrice on Cri, then calls DeleteTable with the Cri_Delete,Cri pair.
    ''' Targets that pass the 山梨 check also get Cri_Base and Cri_Base_Ind.
    ''' </summary>
    Friend Sub Update2019CriR0111()

        On Error Resume Next

        Dim SourceFile As String
        Dim TargetFile As String

        Dim clsSource As ClassHandleDatabase
        Dim clsTarget As ClassHandleDatabase

        Dim i As Integer
        Dim asDir() As String

        clsSource = New ClassHandleDatabase
        clsTarget = New ClassHandleDatabase

        SourceFile = gsAppPath & "LpCri2019R0111.mdb"

        If System.IO.File.Exists(SourceFile) = False Then
            Exit Sub
        End If

        With clsSource
            .ConnectionPath = SourceFile
            .ConnectionOpen()
        End With

        asDir = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For i = 0 To asDir.Length - 1

            TargetFile = AddYenMark(asDir(i)) & "LpCri.mdb"

            If System.IO.File.Exists(TargetFile) = True Then

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                If CheckDBVersion(clsTarget, 2019, 1, 2) = True Then

                Else
                    clsTarget.ConnectionClose()

                    MakeBackupFile(TargetFile)

                    With clsTarget
                        .ConnectionPath = TargetFile
                        .ConnectionOpen()
                    End With

                    ' The order is ChangeCode, then Cri, then CopyCriPrice, then DeleteTable, each
                    ' on the same target connection. A change to the sequence alters which step
                    ' sees Cri first.
                    CopyTable(clsSource, clsTarget, "ChangeCode")
                    CopyTable(clsSource, clsTarget, "Cri", , "Code")

                    CopyCriPrice(clsSource, clsTarget, "Cri")

                    DeleteTable(clsSource, clsTarget, "Cri_Delete,Cri", , "Code")

                    ' CheckIsTargetPref is asked about the target database, not the source, so the
                    ' two Cri_Base tables are copied only into matching folders.
                    If CheckIsTargetPref(clsTarget, "山梨") = True Then
                        CopyTable(clsSource, clsTarget, "Cri_Base")
                        CopyTable(clsSource, clsTarget, "Cri_Base_Ind")
                    End If

                    LetDBVersionString(clsTarget, "2019,1,2")

                End If

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If
        Next

        clsSource.ConnectionClose()
        clsSource.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Copies Expenses from LpExp2019R0111.mdb into each per-folder LpExp.mdb and stamps it
    ''' 2019,1,2, using the same version check and backup sequence as the other per-folder routines.
    ''' </summary>
    Friend Sub Update2019ExpR0111()

        On Error Resume Next

        Dim SourceFile As String
        Dim TargetFile As String

        Dim clsSource As ClassHandleDatabase
        Dim clsTarget As ClassHandleDatabase

        Dim i As Integer
        Dim asDir() As String

        clsSource = New ClassHandleDatabase
        clsTarget = New ClassHandleDatabase

        SourceFile = gsAppPath & "LpExp2019R0111.mdb"

        If System.IO.File.Exists(SourceFile) = False Then
            Exit Sub
        End If

        With clsSource
            .ConnectionPath = SourceFile
            .ConnectionOpen()
        End With

        asDir = System.IO.Directory.GetDirectories(gsTargetPath & "File\")

        For i = 0 To asDir.Length - 1

            TargetFile = AddYenMark(asDir(i)) & "LpExp.mdb"

            If System.IO.File.Exists(TargetFile) = True Then

                With clsTarget
                    .ConnectionPath = TargetFile
                    .ConnectionOpen()
                End With

                If CheckDBVersion(clsTarget, 2019, 1, 2) = True Then

                Else
                    clsTarget.ConnectionClose()

                    MakeBackupFile(TargetFile)

                    With clsTarget
                        .ConnectionPath = TargetFile
                        .ConnectionOpen()
                    End With

                    ' The fifth argument names three columns, Big, Mdl and Sml, as one
                    ' comma-separated string, where the other tables pass a single column such as
                    ' Code, ID or Name.
                    CopyTable(clsSource, clsTarget, "Expenses", , "Big,Mdl,Sml")

                    LetDBVersionString(clsTarget, "2019,1,2")

                End If

                clsTarget.ConnectionClose()
                clsTarget.ConnectionDispose()

            End If
        Next

        clsSource.ConnectionClose()
        clsSource.ConnectionDispose()

        If Err.Number <> 0 Then
            Err.Clear()
        End If

    End Sub

End Module
