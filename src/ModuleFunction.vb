Imports System.IO
Imports System.Text
Imports EldeBex.LpHandleDao

Partial Module ModuleFunction

    ''' <summary>土木判定</summary>
    Friend Function CheckIsDoboku() As Boolean
        ' Each routine in this module uses On Error Resume Next, so a failing statement is skipped
        ' and the function returns whatever its result variable held at that point. A Boolean that
        ' was never set is False. The trailing Err.Clear leaves no error for the caller.
        On Error Resume Next

        Dim blnIsDoboku As Boolean
        Dim sSetPath As String
        Dim dbSet As ClassHandleDatabase

        ' The settings database is always looked for in the File folder under gsTargetPath. A
        ' missing file returns False before any connection is created.
        sSetPath = gsTargetPath & "File\LpSet.mdb"
        If File.Exists(sSetPath) = False Then Return False

        dbSet = New ClassHandleDatabase
        dbSet.ConnectionPath = sSetPath
        dbSet.ConnectionOpen()
        Using dt As DataTable = dbSet.DataTable("SELECT SetName FROM Environ WHERE [ID]=60;")
            If dt.Rows.Count > 0 Then
                ' Only row ID 60 of Environ matters here. Its SetName is converted to a number by
                ' ThatsNullNum, and only the value 1 counts as true. If the row is missing, the
                ' result stays False.
                blnIsDoboku = ThatsNullNum(dt.Rows(0).Item("SetName")) = 1
            End If
        End Using
        ' Close and dispose still run after a failed query, because errors are resumed rather than
        ' thrown.
        Call dbSet.ConnectionClose()
        Call dbSet.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnIsDoboku
    End Function

    ''' <summary> 神戸マスタ判定 </summary>
    Friend Function CheckIsKoube(ByRef dbTarget As ClassHandleDatabase) As Boolean
        On Error Resume Next

        ' The test is true when at least one Val_Ind row has Code '200'. Code is compared as text.
        Dim blnRtn As Boolean = dbTarget.ExecuteScalarInteger("SELECT COUNT(Code) FROM Val_Ind WHERE Code='200'") > 0

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary> 神戸マスタ判定 </summary>
    Friend Function CheckIsKoube(ByVal sTargetVal As String) As Boolean
        On Error Resume Next

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetVal
        dbA.ConnectionOpen()
        ' The path overload opens its own connection, delegates to the handle overload and then
        ' releases the connection. If the open fails, the inner query fails too and its own
        ' handler returns False.
        Dim blnRtn As Boolean = CheckIsKoube(dbA)
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>静岡マスタチェック</summary>
    ''' <param name="dbTarget">ターゲットDBハンドル</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsSizuoka(ByRef dbTarget As ClassHandleDatabase) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        ' The test is true when any Val120_Ind row has the half-width katakana marker anywhere
        ' inside MdlIndex. INSTR returns 0 when the text is absent.
        blnRtn = dbTarget.ExecuteScalarInteger("SELECT COUNT(StrtCode) FROM Val120_Ind WHERE INSTR(MdlIndex,'ｸﾞﾘｰﾝﾊﾞﾝｸ')>0;") > 0

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>静岡マスタチェック</summary>
    ''' <param name="sTargetVal">ターゲットパス</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsSizuoka(ByVal sTargetVal As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        ' The file is checked first, so a missing database never reaches ConnectionOpen.
        If File.Exists(sTargetVal) = False Then Return False

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetVal
        dbA.ConnectionOpen()
        blnRtn = CheckIsSizuoka(dbA)
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>災害復旧マスタチェック</summary>
    ''' <param name="sTargetCri">検索パス</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsHisai3Ken(ByVal sTargetCri As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean, sName As String

        If File.Exists(sTargetCri) = False Then Return False

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetCri
        dbA.ConnectionOpen()
        Using dt As DataTable = dbA.DataTable("SELECT * FROM 地区名")
            For i As Integer = 0 To dt.Rows.Count - 1
                sName = ThatsNull(dt.Rows(i).Item("コメント"))
                ' The loop scans 地区名 comments in row order and stops at the first one naming 岩手,
                ' 宮城 or 福島. Empty or null comments become "" through ThatsNull and never match.
                If sName.IndexOf("岩手") > -1 Or sName.IndexOf("宮城") > -1 Then
                    blnRtn = True : Exit For
                ElseIf sName.IndexOf("福島") > -1 Then
                    blnRtn = True : Exit For
                End If
            Next i
        End Using
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>熊本マスタチェック</summary>
    ''' <param name="sTargetCri">検索パス</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsKumamoto(ByVal sTargetCri As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean, sName As String

        If File.Exists(sTargetCri) = False Then Return False

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetCri
        dbA.ConnectionOpen()
        Using dt As DataTable = dbA.DataTable("SELECT * FROM 地区名")
            For i As Integer = 0 To dt.Rows.Count - 1
                sName = ThatsNull(dt.Rows(i).Item("コメント"))
                ' The loop stops at the first comment containing 熊本. With no rows, the result
                ' stays False.
                If sName.IndexOf("熊本") > -1 Then
                    blnRtn = True : Exit For
                End If
            Next i
        End Using
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>広島マスタチェック</summary>
    ''' <param name="sTargetCri">検索パス</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsHiroshima(ByVal sTargetCri As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        If File.Exists(sTargetCri) = False Then Return False

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetCri
        dbA.ConnectionOpen()
        ' Here the substring test runs as a COUNT in SQL rather than as a loop over the rows.
        blnRtn = dbA.ExecuteScalarInteger("SELECT COUNT(コメント) FROM 地区名 WHERE INSTR(コメント,'広島')>0") > 0
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>能登マスタチェック</summary>
    ''' <param name="sTargetCri">検索パス</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsNoto(ByVal sTargetCri As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        If File.Exists(sTargetCri) = False Then Return False

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetCri
        dbA.ConnectionOpen()
        blnRtn = dbA.ExecuteScalarInteger("SELECT COUNT(コメント) FROM 地区名 WHERE INSTR(コメント,'石川')>0") > 0
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>特定の県が存在するか？</summary>
    Friend Function CheckIsTargetPref(ByVal dbTarget As ClassHandleDatabase, ByVal sTargetPrefName As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        ' Single quotes in the prefecture name are doubled so the name stays inside the SQL string
        ' literal. For example, O'X becomes 'O''X'. The caller's connection is used and left open.
        blnRtn = dbTarget.ExecuteScalarInteger("SELECT COUNT(コメント) FROM 地区名 WHERE INSTR(コメント,'" & Replace(sTargetPrefName, "'", "''") & "')>0") > 0

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>建設物価物なのか判定</summary>
    ''' <param name="sTargetCri">検索パス</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsKensetsubukka(ByVal sTargetCri As String) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        If File.Exists(sTargetCri) = False Then Return False

        Dim dbA As New ClassHandleDatabase
        dbA.ConnectionPath = sTargetCri
        dbA.ConnectionOpen()
        blnRtn = CheckIsKensetsubukka(dbA)
        dbA.ConnectionClose()
        dbA.ConnectionDispose()

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>建設物価物なのか判定</summary>
    ''' <param name="dbTarget">検索DB</param>
    ''' <returns>判定結果</returns>
    Friend Function CheckIsKensetsubukka(ByVal dbTarget As ClassHandleDatabase) As Boolean
        On Error Resume Next

        Dim blnRtn As Boolean

        ' Any row at all in Cri_KB marks the master as the 建設物価 kind.
        blnRtn = dbTarget.ExecuteScalarInteger("SELECT COUNT(Code) FROM Cri_KB") > 0

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>災害マスタの種類を取得する</summary>
    Private Function GetHisaiType(ByVal sCriPath As String) As ENumHisai
        On Error Resume Next

        Dim enmRtn As ENumHisai = ENumHisai.Normal

        ' The checks run in a fixed priority, and each one opens the file separately. A master
        ' whose comments mention both 宮城 and 熊本 is classed as Sanken, because the first match
        ' wins.
        If CheckIsHisai3Ken(sCriPath) = True Then
            enmRtn = ENumHisai.Sanken
        ElseIf CheckIsKumamoto(sCriPath) = True Then
            enmRtn = ENumHisai.Kumamoto
        ElseIf CheckIsHiroshima(sCriPath) = True Then
            enmRtn = ENumHisai.Hiroshima
        End If

        If Err.Number Then Err.Clear()
        Return enmRtn
    End Function

    ''' <summary>Criがnullの場合の対応、0にする(岩手県用)</summary>
    Private Sub CheckCriNullPrice(ByRef db As ClassHandleDatabase)
        On Error Resume Next

        ' Ten separate UPDATEs cover Price1 to Price10. If one column is missing, only that
        ' statement is skipped and the rest still run.
        For i As Integer = 1 To 10
            db.Execute("UPDATE Cri SET Price" & i & "=0 WHERE IsNull(Price" & i & ");")
        Next i

        If Err.Number Then Err.Clear()
    End Sub

    ''' <summary>データー削除</summary>
    Private Sub DeleteData(ByRef dbTarget As ClassHandleDatabase, ByVal sTargetTable As String, _
                           ByVal sTargetField As String, ByRef dtSource As DataTable)
        On Error Resume Next

        Dim sVal As String

        ' For each source row, target rows whose field equals that row's value are deleted. Table
        ' and field names are concatenated unquoted, so they must be plain identifiers.
        For i As Integer = 0 To dtSource.Rows.Count - 1
            sVal = ThatsNull(dtSource.Rows(i).Item(sTargetField))
            ' Null or blank values are skipped, so they never produce a DELETE with an empty key.
            If sVal <> "" Then
                dbTarget.Execute("DELETE FROM " & sTargetTable & " WHERE " & sTargetField & "='" & Replace(sVal, "'", "''") & "';")
            End If
        Next i

        If Err.Number Then Err.Clear()
    End Sub

    ''' <summary>指定の都道府県があるのか</summary>
    Private Function CheckCriExistPref(ByRef dbTarget As ClassHandleDatabase, ByVal sPrefName As String) As Boolean
        On Error Resume Next

        ' This query is the same as the one in CheckIsTargetPref. The caller's connection is used
        ' and left open.
        Dim blnRtn As Boolean = dbTarget.ExecuteScalarInteger("SELECT COUNT(コメント) FROM 地区名 WHERE INSTR(コメント,'" & Replace(sPrefName, "'", "''") & "')>0") > 0

        If Err.Number Then Err.Clear()
        Return blnRtn
    End Function

    ''' <summary>Criデータをコピーする。（実際は地区名からデーターコピー）</summary>
    Private Sub CopyCriPrice(ByRef dbSource As ClassHandleDatabase, ByRef dbTarget As ClassHandleDatabase, ByVal sTable As String)
        On Error Resume Next

        Dim sIndTable As String, sCommentField As String

        ' The table name picks the index table and the 地区名 column that describes price slots. Any
        ' other name leaves both empty, and the later lookups then fail silently.
        Select Case UCase(sTable)
            Case "CRI" : sIndTable = "Cri_Ind" : sCommentField = "コメント"
            Case "CRI_KB" : sIndTable = "Cri_IndKB" : sCommentField = "コメント_建設物価"
            Case Else : sIndTable = "" : sCommentField = ""
        End Select

        ' All the UPDATEs below join on LinkHikitugi by Code and read its columns as the source
        ' table's prefecture columns. The object is dropped at the end.
        Call MakeLinkTable(dbSource, dbTarget, sTable, "LinkHikitugi")

        Using dt As DataTable = dbTarget.DataTable("SELECT * FROM 地区名")
            Dim sLinkUpdate As String = ""
            If dt.Rows.Count > 0 Then
                Dim blnIsExist(9) As Boolean
                Dim blnIsMultiPrice(9) As Boolean
                Dim decMultiPer(9) As Decimal
                Dim lngMultiNum(9) As Integer
                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim lngID As Integer = ThatsNullInt(dt.Rows(i).Item("ID"))
                    ' A 地区名 comment is split on commas into three parts. An example is "単価3,×,80",
                    ' where the second part is either × or a prefecture short name.
                    Dim sArr As String() = Split(ThatsNull(dt.Rows(i).Item(sCommentField)), ",")
                    ' ReDim Preserve pads short comments to three elements, so missing parts read
                    ' as Nothing instead of raising an index error.
                    ReDim Preserve sArr(2)
                    ' With the example "単価3,×,80", slot ID gets the factor 80/100 = 0.8 and the
                    ' base slot 3 once 単価 is stripped. ID must be 1–10, because it indexes the
                    ' ten-element arrays.
                    If Trim(sArr(1)) = "×" Then
                        decMultiPer(lngID - 1) = ThatsNullNum(sArr(2)) / 100
                        lngMultiNum(lngID - 1) = ThatsNullInt(Replace(sArr(0), "単価", ""))
                    Else
                        ' The short name is widened by GetPrefFullName. A slot is copied only when
                        ' the source table has a column with that full name, and blnIsExist
                        ' records this so the multiplier pass will not overwrite it.
                        Dim sPrefName As String = GetPrefFullName(Trim(sArr(1)))
                        If dbSource.IsExistDbField(sTable, sPrefName) = True Then
                            blnIsExist(lngID - 1) = True
                            sLinkUpdate &= "," & sTable & ".Price" & ThatsNull(lngID) & "=LinkHikitugi." & sPrefName
                        End If
                    End If
                Next i
                ''     4_4V2,4_4V2N,5V2,5V2N
                If sLinkUpdate <> "" Then
                    sLinkUpdate = Mid(sLinkUpdate, 2)
                    ' Mid drops the leading comma. One UPDATE then copies every matched prefecture
                    ' column into its Price slot for rows whose Code exists in both tables.
                    dbTarget.Execute("UPDATE " & sTable & " INNER JOIN LinkHikitugi ON " & sTable & ".Code=LinkHikitugi.Code " & _
                       "SET " & sLinkUpdate)
                End If
                ''     3_5V2
                sLinkUpdate = ""
                ' This pass runs after the copy, so the derived prices read the freshly copied
                ' base slots. With the example, Price ID = INT(Price3 * 0.8), so a base of 1250
                ' gives 1000.
                For i As Integer = 1 To 10
                    If blnIsExist(i - 1) = False Then
                        ' A slot needs both a nonzero factor and a nonzero base number. Comments
                        ' whose × entry failed to parse leave the slot untouched.
                        If decMultiPer(i - 1) <> 0 And lngMultiNum(i - 1) <> 0 Then
                            sLinkUpdate &= "," & sTable & ".Price" & ThatsNull(i) & "=INT(" & sTable & ".Price" & ThatsNull(lngMultiNum(i - 1)) & _
                                "*" & ThatsNull(decMultiPer(i - 1)) & ")"
                        End If
                    End If
                Next i
                If sLinkUpdate <> "" Then
                    sLinkUpdate = Mid(sLinkUpdate, 2)
                    dbTarget.Execute("UPDATE " & sTable & " INNER JOIN LinkHikitugi ON " & sTable & ".Code=LinkHikitugi.Code " & _
                       "SET " & sLinkUpdate)
                End If
                ' Any slot still null after both passes, whether it was unmatched or based on a
                ' null value, is set to 0 for the joined rows.
                For i As Integer = 1 To 10
                    dbTarget.Execute("UPDATE " & sTable & " INNER JOIN LinkHikitugi ON " & sTable & ".Code=LinkHikitugi.Code " & _
                       "SET " & sTable & ".Price" & ThatsNull(i) & "=0 WHERE ISNULL(" & sTable & ".Price" & ThatsNull(i) & ")")
                Next i

                ''     Indexの編集を行う。
                Using dt2 As DataTable = dbTarget.DataTable("SELECT * FROM " & sTable & " WHERE [Index]=0 ORDER BY Code;")
                    ' New rows still have [Index]=0. Each one gets the next number within its code
                    ' range, in Code order.
                    For j As Integer = 0 To dt2.Rows.Count - 1
                        Dim sCode As String = ThatsNull(dt2.Rows(j).Item("Code"))
                        ' The range row is the one where StrtCode <= code < EndCode. The
                        ' comparison is on text, and only the first matching row is used.
                        Using dt3 As DataTable = dbTarget.DataTable("SELECT * FROM " & sIndTable & " WHERE [StrtCode]<='" & Replace(sCode, "'", "''") & "' AND [EndCode]>'" & Replace(sCode, "'", "''") & "';")
                            If dt3.Rows.Count > 0 Then
                                ' The maximum is re-read on every pass, so it includes rows
                                ' already numbered in this loop. If the maximum is 7, two new
                                ' codes in the same range get 8 and then 9.
                                Dim lngNum As Integer = dbTarget.ExecuteScalarInteger("SELECT MAX([Index]) FROM " & sTable & _
                                  " WHERE Code>='" & Replace(ThatsNull(dt3.Rows(0).Item("StrtCode")), "'", "''") & "' AND Code<'" & Replace(ThatsNull(dt3.Rows(0).Item("EndCode")), "'", "''") & "';")
                                ' A range with no nonzero Index gives 0 or a null maximum, and its
                                ' new rows keep Index 0.
                                If lngNum > 0 Then
                                    dbTarget.Execute("UPDATE " & sTable & " SET [Index]=" & (lngNum + 1).ToString & " WHERE Code='" & Replace(sCode, "'", "''") & "';")
                                End If
                            End If
                        End Using
                    Next j
                End Using
            End If
        End Using

        ' LinkHikitugi is dropped even when 地区名 is empty, so the target keeps no leftover link.
        If dbTarget.IsExistTable("LinkHikitugi") = True Then
            dbTarget.Execute("DROP Table LinkHikitugi;")
        End If

        If Err.Number Then Err.Clear()
    End Sub

    ''' <summary>ネット用の処理を行うか判定する</summary>
    ''' <returns>判定結果</returns>
    Friend Function CheckNumber(ByVal lValue As Integer) As Boolean
        On Error Resume Next

        Dim sCdNo As String = "", sKey As String = "", lCd As Integer, lKy As Integer, lK As Integer, lC As Integer, lSum As Integer

        ' If the ini file is missing, or either the CdNo or the KeyCode entry is absent, the
        ' result is False with no arithmetic done.
        If GetCdNo(sCdNo, sKey) = False Then Return False
        If sCdNo = "" Or sKey = "" Then Return False

        ' Fixed substrings of the CdNo and KeyCode strings are read with Val and combined into
        ' four terms. For example, Mid("12345678",5,2) is "56". Non-numeric text reads as 0.
        lCd = Val(Mid(sCdNo, 6, 2)) * 10000 + Val(Mid(sCdNo, 5, 2) * 27) - Val(Mid(sCdNo, 6, 3) * 17)
        lKy = Val(Mid(sKey, 1, 4)) * 5 + Val(Mid(sKey, 5, 2)) + Val(Mid(sKey, 6, 3) * 23)
        lK = Val(Mid(sKey, 2, 1)) * Val(Mid(sCdNo, 4, 1)) * Val(Mid(sKey, 3, 2)) + Val(Mid(sKey, 8, 1))
        lC = Val(Mid(sCdNo, 1, 4)) + Val(Mid(sCdNo, 5, 4)) + Val(Mid(sKey, 1, 4)) + Val(Mid(sKey, 5, 4))
        lSum = lCd + lKy + lK + lC

        ' The function is true only when the sum of the four terms equals the supplied value
        ' exactly.
        CheckNumber = (lSum = lValue)

        If Err.Number Then Err.Clear()
    End Function

    ''' <summary>ネット用の処理を行うか判定する</summary>
    ''' <returns>判定結果</returns>
    Friend Function CheckNumberB(ByVal sValue As String) As Boolean
        On Error Resume Next

        Dim sCdNo As String = "", sKey As String = "", lCd As Integer, lKy As Integer, lK As Integer, lC As Integer, lSum As Integer

        ' The same ini lookup is used as in CheckNumber, but the term weights and offset differ.
        If GetCdNo(sCdNo, sKey) = False Then Return False
        If sCdNo = "" Or sKey = "" Then Return False

        lCd = Val(Mid(sCdNo, 6, 2)) * 123123 + Val(Mid(sCdNo, 5, 2) * 28) - Val(Mid(sCdNo, 6, 3) * 9) + 123456789
        lKy = Val(Mid(sKey, 1, 4)) * 5697 + Val(Mid(sKey, 5, 2)) + Val(Mid(sKey, 6, 3) * 1123)
        lK = Val(Mid(sKey, 2, 1)) * Val(Mid(sCdNo, 4, 1)) * Val(Mid(sKey, 3, 2)) + Val(Mid(sKey, 8, 1))
        lC = Val(Mid(sCdNo, 1, 4)) + Val(Mid(sCdNo, 5, 4)) + Val(Mid(sKey, 1, 4)) + Val(Mid(sKey, 5, 4))
        lSum = lCd + lKy + lK + lC
        ' The sum is zero-padded and cut to its last 8 digits. For example, 1234 becomes
        ' "00001234".
        Dim sSum As String = Right("0000000000" & lSum, 8)

        ' sValue is passed ByVal, so it is rewritten locally. The decrypted list is wrapped in
        ' commas, so every entry, including the first and last, can be matched as a whole
        ' ",nnnnnnnn," token.
        sValue = "," & DecryptString(sValue, GetShortP() & "_" & GetLongP()) & ","
        ' A list with more than 1000 commas is rejected outright, before any search.
        If Len(sValue) - Len(Replace(sValue, ",", "")) > 1000 Then
            CheckNumberB = False
        Else
            ' InStr is 1-based, so any match returns a value above 0.
            CheckNumberB = InStr(sValue, "," & sSum & ",") > 0
        End If

        If Err.Number Then Err.Clear()
    End Function
    ''' <summary>ネットCODEの取得</summary>
    Private Function GetCdNo(ByRef sCdNo As String, ByRef sKey As String) As Boolean
        On Error Resume Next

        ' The file number is fixed at 1, unlike the FreeFile calls used further down.
        If File.Exists(gsTargetPath & "InstList.ini") = False Then Return False

        Dim sLine As String
        FileOpen(1, gsTargetPath & "InstList.ini", OpenMode.Input)
        While EOF(1) = False
            sLine = LineInput(1)
            ' Each matching line overwrites the earlier value, so the last CdNo, and the last
            ' KeyCode line, in the file wins. For example, "CdNo,ABC" yields "ABC".
            If Left(sLine, 5) = "CdNo," Then
                sCdNo = Right(sLine, Len(sLine) - 5)
            End If
            If Left(sLine, 8) = "KeyCode," Then
                sKey = Right(sLine, Len(sLine) - 8)
            End If
        End While
        FileClose(1)

        ' True only means the file was read. Callers must still check for empty strings.
        GetCdNo = True
        If Err.Number Then Err.Clear()
    End Function

    ''' <summary>文字列を複号化</summary>
    ''' <param name="Text">対象の文字列</param>
    ''' <param name="Key">使用する秘密鍵</param>
    ''' <returns>複号化した文字列</returns>
    Private Function DecryptString(ByRef Text As String, ByRef Key As String) As String
        Dim byteText() As Byte
        ' The input is a run of three-digit decimal groups, one byte each. For example, "072105"
        ' becomes bytes 72 and 105. DecryptString has no error handler, so a group above 255
        ' throws to its caller.
        ReDim byteText(CInt(Len(Text) / 3) - 1)
        Dim h As Integer = 0
        For i As Integer = 1 To Len(Text) Step 3
            byteText(h) = Convert.ToByte(ThatsNullNum(Mid(Text, i, 3)))
            h = h + 1
        Next i
        'byteTextを複号化
        Dim byteResult() As Byte
        ReDim byteResult(0)
        ' The keystream XOR in EncryptByte undoes itself, so the same routine decrypts. The bytes
        ' are then read as code page 932 (Shift_JIS) text.
        EncryptByte(byteText, Key, byteResult)
        '複号化されたデータをStringに変換
        Return Encoding.GetEncoding(932).GetString(byteResult)
    End Function

    ''' <summary>データを複号化</summary>
    ''' <param name="byteArray">対象のバイト列</param>
    ''' <param name="Password">復号化に使用する秘密鍵</param>
    ''' <param name="byteResult">複号化されたデータを返す</param>
    Private Sub EncryptByte(ByVal byteArray() As Byte, ByVal Password As String, ByRef byteResult() As Byte)
        On Error Resume Next

        Dim S_Box(255) As Integer
        ' An empty password returns a one-byte zero array instead of running the cipher.
        If Len(Password) = 0 Then
            ReDim byteResult(0) : Exit Sub
        End If
        If UBound(byteArray) = 0 Then
            ReDim byteResult(0) : Exit Sub
        End If

        Dim k() As Byte
        ' The key is used as its Shift_JIS bytes in the key schedule below.
        k = System.Text.Encoding.GetEncoding(932).GetBytes(Password)

        Dim i%, j%, y%, tmp%
        For i = 0 To 255
            S_Box(i) = i
        Next i
        i = 0 : j = 0 : y = 0
        ' This is the RC4 key schedule. Each step adds the next key byte to j modulo 256 and swaps
        ' two entries of the 256-entry table.
        For i = 0 To 255
            j = (j + S_Box(i) + k(i Mod Len(Password))) Mod 256
            tmp = S_Box(i) : S_Box(i) = S_Box(j) : S_Box(j) = tmp
        Next i

        i = 0 : j = 0 : y = 0
        ' Arrays are reference types, so byteResult refers to the same array as byteArray, and the
        ' XOR below overwrites the caller's input bytes in place.
        byteResult = byteArray
        For i = 0 To UBound(byteArray)
            j = (j + 1) Mod 256
            y = (y + S_Box(j)) Mod 256
            tmp = S_Box(j) : S_Box(j) = S_Box(y) : S_Box(y) = tmp
            ' Each byte is XORed with the next RC4 keystream byte. The table keeps being permuted,
            ' so byte order must be preserved for decryption to match.
            byteResult(i) = byteResult(i) Xor S_Box((S_Box(j) + S_Box(y)) Mod 256)
        Next i
    End Sub

    ''' <summary>ネットの場合の処理</summary>
    ''' <param name="sTargetPath">対象のパス</param>
    ''' <param name="lstFolder">格納する、集約リスト</param>
    Private Sub AddNetworkTarget(ByVal sTargetPath As String, ByRef lstFolder As List(Of String))
        On Error Resume Next

        ' Extra folders are added only when GetNetCnt reports more than one unit and the
        ' Checker\LpNet.ini file exists.
        If GetNetCnt(sTargetPath) <= 1 Then Exit Sub
        If File.Exists(sTargetPath & "Checker\LpNet.ini") = False Then Exit Sub

        Dim sPath As String = ""
        Dim iFileNo As Integer = FreeFile()
        FileOpen(iFileNo, sTargetPath & "Checker\LpNet.ini", OpenMode.Input)
        ' Only the first comma- or line-delimited field of LpNet.ini is read, and it is taken as a
        ' folder path.
        Input(iFileNo, sPath)
        FileClose(iFileNo)
        ' Read errors are cleared here. A failed read leaves sPath empty, and the Directory.Exists
        ' test then exits.
        Err.Clear()
        If Directory.Exists(sPath) = False Then Exit Sub
        ' Each immediate subfolder is added once. Folders already in lstFolder are skipped, so
        ' repeated calls do not duplicate entries.
        For Each sTarget As String In Directory.GetDirectories(sPath)
            If lstFolder.Contains(sTarget) = False Then
                lstFolder.Add(sTarget)
            End If
        Next sTarget

        If Err.Number Then Err.Clear()
    End Sub
    ''' <summary>最大台数を取得する</summary>
    ''' <param name="sTargetPath">指定のパス</param>
    ''' <returns>上限台数</returns>
    Friend Function GetNetCnt(ByVal sTargetPath As String) As Integer
        On Error Resume Next

        ' The result defaults to 1, so a missing file, a failed read or any error yields a single
        ' unit.
        GetNetCnt = 1
        If File.Exists(sTargetPath & "LpNecil.ini") = False Then Exit Function

        Dim sKardia As String = ""
        Dim iknFile As Integer
        iknFile = FreeFile()
        FileOpen(iknFile, sTargetPath & "LpNecil.ini", OpenMode.Input)
        Input(iknFile, sKardia)
        FileClose(iknFile)
        ' One specific stored value keeps the count at 1. Any other value is passed to
        ' GetNecilCount.
        If sKardia <> "658919336873230154669311053578" Then
            GetNetCnt = GetNecilCount(sKardia)
        End If

        ' An error anywhere, including inside GetNecilCount, resets the result to 1 rather than
        ' keeping a partial value.
        If Err.Number Then
            GetNetCnt = 1
            Err.Clear()
        End If
    End Function

End Module
