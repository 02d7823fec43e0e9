' Sets up shared startup state for an update program. Main finds the base folder, reads bootstrap
' settings from LpInst.xml, looks up the installed target folder and the update day in a per-type
' XML file, and creates the dialogs. The other code reads the Friend globals set here, so Main
' must run first. DisposeApp closes the dialogs once and ends the process, and CheckNetwork and
' GetNetCnt validate ini files beside a given folder.
Option Explicit On

Imports EldeBex.LpHandleDao
Imports System.IO

Module ModuleMain

	Friend gclsHandleDao As ClassHandleDao = New ClassHandleDao

	Friend gsAppTitle As String
	Friend gsAppPath As String		'実行ファイルのフォルダ
	Friend gsTargetPath As String	'アップデート対象のフォルダ
	Friend gsAppType As String
	Friend gnYear As Integer

	Friend gsDbPath As String
	Friend glInstModel As Integer

	Friend gsToday As String

	Friend gsCommonAppDataPath As String
	Friend gbExecAuto As Boolean

	Friend gsXmlPath As String

	'[ ダイアログ ]
	Friend DialogAgree As FormAgree
	Friend DialogCri As FormCri
	Friend DialogPath As FormPath
	Friend DialogWait As FormWait

	Friend gbUpdateServer As Boolean

	Friend Const gNullString As String = ""
	Friend Const NULLSTR As String = ""


	''' <summary>
	''' Guard flag, so a second DisposeApp call returns at once.
	''' </summary>
	Private DoneDisposeApp As Boolean

	Friend Sub Main()

		' Failing steps are skipped, so a missing setting leaves its global at its default (empty
		' string, 0 or False) and startup does not stop.
		On Error Resume Next

		Dim sTempPath As String
		Dim sXmlPath As String
		Dim sTempXmlPath As String

		Dim sCommonXmlPath As String
		Dim sUpdateDay As String

		Dim stArr() As String

		Dim sInstPath As String

		If (Len(Command()) > 0) Then
			stArr = GetCommandArray(Command())
			' The first element of the parsed command line replaces the executable folder as the
			' base path.
			gsAppPath = stArr(0)
			stArr = Nothing
		Else
			gsAppPath = My.Application.Info.DirectoryPath
		End If

		gsAppPath = AddYenMark(gsAppPath)

		' When a file named "_Test" is present, every later path, including LpInst.xml, comes from
		' the TEST subfolder.
		If (File.Exists(gsAppPath & "_Test")) Then
			'ディレクトリでなくて、ファイルの存在で調べる

			gsAppPath &= "TEST\"
		End If

		gsXmlPath = gsAppPath & "LpInst.xml"

		gnYear = GetXmlSettingInteger(gsXmlPath, "Bootstrap", "ExeYear")
		glInstModel = GetXmlSettingInteger(gsXmlPath, "Bootstrap", "InstModel")
		gsAppTitle = GetXmlSettingStr(gsXmlPath, "Bootstrap", "DispDlgCaption")

		' The model ranges pick the type code used in file and section names. For example, 150
		' gives "KL" and LpKL2000.xml, while 200–299 or 400 and up give "GA".
		Select Case glInstModel
			Case 0 To 99
				gsAppType = "ML"
			Case 100 To 199
				gsAppType = "KL"
			Case 300 To 399
				gsAppType = "CL"
			Case Else
				gsAppType = "GA"
		End Select


		gsCommonAppDataPath = AddYenMark(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) & "LandPlan" & "\"


		sTempPath = AddYenMark(System.IO.Path.GetTempPath()) & "LandPlan\"

		sUpdateDay = ""
		sInstPath = ""
		gsTargetPath = ""

		' The copy in the temp folder is used first, and the common application data copy is read
		' only when no temp copy exists.
		If (System.IO.File.Exists(sTempPath & "Lp" & gsAppType & "2000.xml") = True) Then
			sTempXmlPath = sTempPath & "Lp" & gsAppType & "2000.xml"

		Else
			If (System.IO.File.Exists(gsCommonAppDataPath & "Lp" & gsAppType & "2000.xml") = True) Then
				sCommonXmlPath = gsCommonAppDataPath & "Lp" & gsAppType & "2000.xml"

			End If


		End If

		If (sTempXmlPath <> "") Then

			sXmlPath = sTempXmlPath

		ElseIf (sCommonXmlPath <> "") Then

			sXmlPath = sCommonXmlPath

		End If



		If (sXmlPath <> "") Then

			' The section name joins the type code and the year, so "ML" with ExeYear 12 reads
			' section "ML12".
			sInstPath = GetXmlSettingStr(sXmlPath, gsAppType & gnYear, "InstPath")


			' The target folder stays empty unless the stored install path exists as a directory.
			If (System.IO.Directory.Exists(sInstPath) = True) Then
				gsTargetPath = AddYenMark(sInstPath)
			End If

			sUpdateDay = GetXmlSettingStr(sXmlPath, gsAppType & gnYear, "UpdateDay")

		End If


		gsToday = FormatDate(Now, "yyyyMMddHHmm")

		gbExecAuto = False

		If (gsTargetPath <> "" AndAlso sUpdateDay <> "") Then

			Dim sExeName As String
			sExeName = GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeName")

			If (System.IO.File.Exists(gsTargetPath & sExeName) = True) Then

				' A day difference of zero means the same calendar date, so the time of the stored
				' day does not matter.
				If (DateDiff(DateInterval.Day, Today, CDate(sUpdateDay).Date) = 0) Then
					gbExecAuto = True
				End If


			End If

		End If

		DialogAgree = New FormAgree
		DialogCri = New FormCri
		DialogPath = New FormPath
		DialogWait = New FormWait

		' Clears any error left by the skipped steps so it does not reach the caller.
		If (Err.Number <> 0) Then
			Err.Clear()
		End If

	End Sub

	''' <summary>
	''' Closes and disposes each dialog that exists, including FormHello, then ends the process with
	''' End.
	''' </summary>
	Friend Sub DisposeApp()

		On Error Resume Next

		If (DoneDisposeApp = True) Then
			Return
		End If

		DoneDisposeApp = True

		If (Not DialogAgree Is Nothing) Then
			DialogAgree.Close()
			DialogAgree.Dispose()
			DialogAgree = Nothing
		End If

		If (Not DialogPath Is Nothing) Then
			DialogPath.Close()
			DialogPath.Dispose()
			DialogPath = Nothing
		End If

		If (Not DialogCri Is Nothing) Then
			DialogCri.Close()
			DialogCri.Dispose()
			DialogCri = Nothing
		End If

		If (Not DialogWait Is Nothing) Then
			DialogWait.Close()
			DialogWait.Dispose()
			DialogWait = Nothing
		End If

		If (Not FormHello Is Nothing) Then
			FormHello.Close()
			FormHello.Dispose()
			FormHello = Nothing
		End If

		If (Err.Number <> 0) Then
			Err.Clear()
		End If

		End

	End Sub

	''' <summary>
	''' Returns the folder named in Checker\LpNet.ini, without its surrounding quotes, only when
	''' LpNecil.ini exists, its count is 2 to 5, and LpSet.mdb exists in that folder. In every other
	''' case it returns an empty string. sAppPath needs a trailing backslash.
	''' </summary>
	Friend Function CheckNetwork(ByVal sAppPath As String) As String
		On Error Resume Next

		Dim sText As String
		Dim stOut As String

		Dim iNetCnt As Integer

		Dim sNetPath As String
		Dim sDbPath As String

		sText = ""
		stOut = ""

		If (System.IO.File.Exists(sAppPath & "LpNecil.ini") = True) Then
			'実行ファイルと同じフォルダにLpNecil.iniがあるか？

			iNetCnt = GetNetCnt(sAppPath)

			If (iNetCnt >= 2 AndAlso iNetCnt <= 5) Then
				'iniが作成されている 2～5=ライセンスが取れたときだけ作成される

				sNetPath = sAppPath & "Checker\LpNet.ini"

				If (System.IO.File.Exists(sNetPath) = True) Then

					'LpNet.iniの中身は"E:\CADLP\LpSet\"

					Using reader As New StreamReader(sNetPath, System.Text.Encoding.GetEncoding("shift_jis"))

						' Only the first line is used, read as Shift_JIS.
						sText = reader.ReadLine()

					End Using

					If (sText.StartsWith(Chr(34))) Then
						sText = sText.Substring(1)
					End If

					If (sText.EndsWith(Chr(34))) Then
						sText = sText.Substring(0, sText.Length - 1)
					End If

					' Cleared so the check below reflects only the file-existence test.
					Err.Clear()
					sDbPath = sText & "LpSet.mdb"

					If (System.IO.File.Exists(sDbPath) = True) Then

						If (Err.Number = 0) Then

							stOut = sText

						End If


					End If

					Err.Clear()
				End If

			Else

				'iniが作成されていない = 自分が最後に実行した

			End If

		Else

			'自分が最後に実行した

		End If

		If (Err.Number <> 0) Then
			Err.Clear()
		End If

		Return stOut
	End Function

	''' <summary>
	''' Reads the first field of LpNecil.ini. If the read fails, the string stays empty, and
	''' GetNecilCount returns 1 for it.
	''' </summary>
	Friend Function GetNetCnt(ByVal sAppPath As String) As Integer
		On Error Resume Next

		Dim iFile As Integer

		Dim sNetCnt As String

		Dim iNetCount As Integer

		sNetCnt = ""

		iFile = FreeFile()

		FileOpen(iFile, sAppPath & "LpNecil.ini", OpenMode.Input)
		Input(iFile, sNetCnt)
		FileClose(iFile)

		' This exact value gives 1 without the digit checks.
		If (sNetCnt = "658919336873230154669311053578") Then
			iNetCount = 1
		Else
			iNetCount = GetNecilCount(sNetCnt)
		End If


		If (Err.Number <> 0) Then
			Err.Clear()
		End If

		Return iNetCount

	End Function


	''' <summary>
	''' Treats a 30-character string as six 5-digit groups, where the fifth digit of each group is
	''' its check digit. The result is the sum of check digits 0 to 2, minus digits 3 and 4, plus
	''' digit 5. A wrong length, a failed group check or an error gives 1.
	''' </summary>
	Private Function GetNecilCount(ByVal s As String) As Integer
		On Error Resume Next

		Dim i As Integer

		Dim iCheck As Integer
		Dim iArr(5) As Integer

		Dim iLicence As Integer
		Dim j As Integer

		Dim bFlag As Boolean

		Dim iArr1() As Integer

		If (Len(s) <> 30) Then
			Return 1
		End If

		For i = 0 To 5

			iArr(i) = ThatsNullInt(s.Substring(5 * i + 4, 1))

		Next i

		iCheck = 0

		iCheck = iCheck + iArr(0)
		iCheck = iCheck + iArr(1)
		iCheck = iCheck + iArr(2)
		iCheck = iCheck - iArr(3)
		iCheck = iCheck - iArr(4)
		iCheck = iCheck + iArr(5)

		For i = 0 To 5

			ReDim iArr1(3)

			For j = 0 To 3

				iArr1(j) = ThatsNullInt(s.Substring(5 * i + j, 1))


			Next j

			Select Case i

				Case 0, 2, 3
					' The first four digits of each group are weighted and must equal the group's
					' fifth digit. For example, in group 0 the digits 1,1,1,5 give 7+3-5-5=0, so
					' the fifth digit must be 0.
					iLicence = iArr1(0) * 7 + iArr1(1) * 3 - iArr1(2) * 5 - iArr1(3)
				Case 1
					iLicence = iArr1(0) * 3 + iArr1(1) * 3 - iArr1(2) * 7 - iArr1(3)
				Case Else
					iLicence = iArr1(0) * 2 + iArr1(1) * 1 - iArr1(2) * 3 - iArr1(3)
			End Select

			bFlag = (iLicence = iArr(i))

			If (bFlag = False) Then

				iCheck = 1

			End If

		Next


		If (Err.Number <> 0) Then
			iCheck = 1
			Err.Clear()
		End If

		Return iCheck

	End Function


	''' <summary>
	''' When no target folder was found, it tries ExeInitDir on the Windows drive, then on C:\ if
	''' that folder is missing. It returns CheckMenteNumber for the folder it chose.
	''' </summary>
	Private Function CheckFirst() As Boolean

		On Error Resume Next

		If (ThatsNull(gsTargetPath).Length = 0) Then
			gsTargetPath = Left(GetWindowsDir(), 1) & ":\" & GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeInitDir")
		End If

		If (System.IO.Directory.Exists(gsTargetPath) = False) Then
			gsTargetPath = "C:\" & GetXmlSettingStr(gsXmlPath, "Bootstrap", "ExeInitDir")
		End If

		CheckFirst = CheckMenteNumber(gsTargetPath)

		If (Err.Number <> 0) Then
			Err.Clear()
		End If

	End Function


End Module
