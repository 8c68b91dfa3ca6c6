' Loads and saves reception-window settings, each kept as one row of a general settings table
' keyed by the ID and CodeI columns. Each get routine filters the supplied DataTable by its key
' and converts the first matching row's DataI (and sometimes DataS or DataD) into element 1 of a
' member array; with no matching row the element keeps whatever it held before. Each set routine
' builds one field list and one value list, makes update text (with a filter on the same key) and
' insert text from them, and hands both to ExecuteSql with the caller's command array and retry
' count, returning ExecuteSql's Boolean. The keys used are the literal 'WKU00' with codes 26, 27,
' 30, 34 and 35, and WKUn0 with codes 0 to 16. Some pairs delegate this work to getFromGeneral and
' setToGeneral.
Option Strict Off
Option Explicit On

Imports System.Data.Common

Namespace Mirenia
Partial Public Class SystemSetting
	Inherits SettingBasis
	
	''' <summary>
	''' 異動・職員ウィンドウ「フリガナ半角・全角」
	''' </summary>

	''' <summary>
	''' 異動・職員ウィンドウ「届出内容を確認後に丁度読み込むファイル」
	''' </summary>

	''' <summary>
	''' 異動・職員ウィンドウ「IDログインOK」
	''' </summary>

	''' <summary>
	''' 異動・職員ウィンドウ「当日の届出案件があれば受付時に警告」
	''' </summary>

	''' <summary>
	''' 異動・職員ウィンドウ「背景(障害者のみ)」
	''' </summary>

	Private Function setFourMonthsByList(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		' The filter and the value list name the same key (WKU00, 26), so the update text and the
		' insert text both address the row this setting owns.
		Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=26"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' IIf returns Object, so CStr turns the chosen "1" or "0" into text; True is stored as 1
		' and False as 0.
		Dim strValues() As String = {"'WKU00'", "26", CStr(IIf(mFourMonthsByList(1), "1", "0"))}
		Dim blnResult As Boolean
		' ExecuteSql receives both statements, and its result is returned unchanged, so a False
		' from it reaches the caller as this setting's save result.
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptDeputySetCommon(ByRef tblGeneral As DataTable)
		' Select evaluates the filter against the in-memory table. Only the first matching row is
		' used, and with none the stored flag is left unchanged.
		Dim drs() As DataRow = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=27")
		If drs.Length > 0 Then
			' Only a DataI of exactly 1 reads as True, so a stored 2 or 0 both give False. This
			' matches the "1"/"0" written by setAcceptDeputySetCommon.
			mAcceptDeputySetCommon(1) = (GetInteger(drs(0)("DataI")) = 1)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptDeputySetCommon(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=27"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' The ID literal is quoted here because it is pasted into SQL text as a value, while the
		' code 27 goes in bare as a number.
		Dim strValues() As String = {"'WKU00'", "27", CStr(IIf(mAcceptDeputySetCommon(1), "1", "0"))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptShowOfficialAddress(ByRef tblGeneral As DataTable)
		' Code 30 under WKU00 is the same pair setAcceptShowOfficialAddress passes to
		' setToGeneral, so the two must be changed together.
		getFromGeneral(tblGeneral, "'WKU00'", "30", mAcceptShowOfficialAddress(1))
	End Sub

	Private Function setAcceptShowOfficialAddress(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		' The computer name is passed on here, whereas the hand-written set routines in this file
		' take it but do not use it.
		Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU00'", "30", mAcceptShowOfficialAddress(1))
	End Function

	Private Sub getExecuteDayMode(ByRef tblGeneral As DataTable)
		' Code 34 under WKU00 must stay equal to the code used in setExecuteDayMode.
		getFromGeneral(tblGeneral, "'WKU00'", "34", mExecuteDayMode(1))
	End Sub

	Private Function setExecuteDayMode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		' Uses the same quoted ID and code text as getExecuteDayMode.
		Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU00'", "34", mExecuteDayMode(1))
	End Function

	Private Sub getEndmessage(ByRef tblGeneral As DataTable)
		' Code 35 under WKU00 pairs with setEndmessage.
		getFromGeneral(tblGeneral, "'WKU00'", "35", mEndmessage(1))
	End Sub

	Private Function setEndmessage(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		' Uses the same quoted ID and code text as getEndmessage.
		Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU00'", "35", mEndmessage(1))
	End Function

	Private Sub getAcceptClear(ByRef tblGeneral As DataTable)
		' WKUn0 is concatenated as-is into the filter and also used as the ID value in the set
		' routines, so it must already carry any quoting the filter and SQL text need.
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=0")
		If drs.Length > 0 Then
			' Maps 1 to KANA and 2 to BIRTHDAY. Any other number, such as 0 or 3, falls back to
			' NONE.
			Select Case GetInteger(drs(0)("DataI"))
				Case 1
					mAcceptClear(1) = AcceptClearKind.KANA
				Case 2
					mAcceptClear(1) = AcceptClearKind.BIRTHDAY
				Case Else
					mAcceptClear(1) = AcceptClearKind.NONE
			End Select
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptClear(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=0"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' The enum is saved as its integer. The reader only turns 1 and 2 back into KANA and
		' BIRTHDAY, so those members must keep those numbers for a saved value to load back the
		' same.
		Dim strValues() As String = {WKUn0, "0", CInt(mAcceptClear(1)).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptSearchMax(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=1")
		If drs.Length > 0 Then
			mAcceptSearchMax(1) = GetInteger(drs(0)("DataI"))
			' Negative counts are raised to 0 on load, e.g. a stored -5 becomes 0.
			' setAcceptSearchMax writes the value back without this clamp.
			If mAcceptSearchMax(1) < 0 Then mAcceptSearchMax(1) = 0
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptSearchMax(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=1"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' Saved without a range check. Only the reader clamps negatives.
		Dim strValues() As String = {WKUn0, "1", mAcceptSearchMax(1).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptKanaText(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=2")
		If drs.Length > 0 Then
			Dim intData As Integer
			intData = GetInteger(drs(0)("DataI"))
			' Only 1 selects HIRAGANA. 0, 2 or any other value becomes KANAHALF.
			If intData = 1 Then
				mAcceptKanaText(1) = AcceptKanaTextKind.HIRAGANA
			Else
				mAcceptKanaText(1) = AcceptKanaTextKind.KANAHALF
			End If
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptKanaText(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=2"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' The enum integer is written directly, so HIRAGANA must equal 1 for it to load back as
		' HIRAGANA.
		Dim strValues() As String = {WKUn0, "2", CInt(mAcceptKanaText(1)).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptNeedDeputy(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=3")
		If drs.Length > 0 Then
			' True only for a stored 1. Any other value reads as False.
			mAcceptNeedDeputy(1) = (GetInteger(drs(0)("DataI")) = 1)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptNeedDeputy(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=3"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' Written as "1" or "0", which is the only pair getAcceptNeedDeputy tells apart.
		Dim strValues() As String = {WKUn0, "3", CStr(IIf(mAcceptNeedDeputy(1), "1", "0"))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptNeedWitness(ByRef tblGeneral As DataTable)
		' Code 9 is used for this setting, out of sequence between codes 3 and 4, so adding a new
		' setting must avoid reusing it.
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=9")
		If drs.Length > 0 Then
			mAcceptNeedWitness(1) = (GetInteger(drs(0)("DataI")) = 1)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptNeedWitness(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=9"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' Must use the same code 9 as the filter above, or the insert would create a row the
		' update and the loader never find.
		Dim strValues() As String = {WKUn0, "9", CStr(IIf(mAcceptNeedWitness(1), "1", "0"))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptHistoryCount(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=4")
		If drs.Length > 0 Then
			' Same clamp as the search maximum: -1 loads as 0, and larger values pass through
			' unchanged.
			mAcceptHistoryCount(1) = GetInteger(drs(0)("DataI"))
			If mAcceptHistoryCount(1) < 0 Then mAcceptHistoryCount(1) = 0
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptHistoryCount(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=4"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		' Saved without clamping. A negative value written here loads back as 0.
		Dim strValues() As String = {WKUn0, "4", mAcceptHistoryCount(1).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptSound(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=5")
		If drs.Length > 0 Then
			' The stored numbers are not contiguous: 1 is the console beep, 10 to 14 are the
			' system sounds, and 255 is CUSTOM. Anything else, e.g. 2 or 15, becomes NONE.
			Select Case GetInteger(drs(0)("DataI"))
				Case 1
					mAcceptSoundKind(1) = SoundKind.CONSOLE_BEEP
				Case 10
					mAcceptSoundKind(1) = SoundKind.SYSTEM_BEEP
				Case 11
					mAcceptSoundKind(1) = SoundKind.SYSTEM_EXCLAMATION
				Case 12
					mAcceptSoundKind(1) = SoundKind.SYSTEM_ASTERISK
				Case 13
					mAcceptSoundKind(1) = SoundKind.SYSTEM_HAND
				Case 14
					mAcceptSoundKind(1) = SoundKind.SYSTEM_QUESTION
				Case 255
					mAcceptSoundKind(1) = SoundKind.CUSTOM
				Case Else
					mAcceptSoundKind(1) = SoundKind.NONE
			End Select
			' The path is read from DataS in the same row whatever sound kind was chosen, so it is
			' kept even when the kind is not CUSTOM.
			mAcceptSoundPath(1) = GetString(drs(0)("DataS"))
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptSound(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=5"
		Dim strFields() As String = {"ID", "CodeI", "DataI", "DataS"}
		' The kind goes in as its enum integer, which must match the numbers the reader
		' recognises. The path goes through GetSqlStringValue before it is pasted into the SQL
		' text, unlike the bare numeric fields.
		Dim strValues() As String = {WKUn0, "5", CInt(mAcceptSoundKind(1)).ToString(), GetSqlStringValue(mAcceptSoundPath(1))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getSingleSignOn(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=6")
		If drs.Length > 0 Then
			' The on/off flag and the ID in DataS share the single row with code 6, so one save
			' always writes both.
			mSingleSignOn(1) = (GetInteger(drs(0)("DataI")) = 1)
			mSingleSignOnID(1) = GetString(drs(0)("DataS"))
		End If
		drs = Nothing
	End Sub

	Private Function setSingleSignOn(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=6"
		Dim strFields() As String = {"ID", "CodeI", "DataI", "DataS"}
		' The flag and ID are saved together, mirroring getSingleSignOn. Both columns are
		' rewritten even when only one changed.
		Dim strValues() As String = {WKUn0, "6", CStr(IIf(mSingleSignOn(1), "1", "0")), GetSqlStringValue(mSingleSignOnID(1))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptLevelDayChange(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=7")
		If drs.Length > 0 Then
			' Unlike the search maximum and history count, no range check is applied here, so
			' negative values load as stored.
			mAcceptLevelDayChange(1) = GetInteger(drs(0)("DataI"))
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptLevelDayChange(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=7"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "7", mAcceptLevelDayChange(1).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptLevelDoReject(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=8")
		If drs.Length > 0 Then
			' Loaded as a plain integer with no clamping, the same as the day-change level under
			' code 7.
			mAcceptLevelDoReject(1) = GetInteger(drs(0)("DataI"))
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptLevelDoReject(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=8"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "8", mAcceptLevelDoReject(1).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptAutoPrintTicket(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=10")
		If drs.Length > 0 Then
			' True only for a stored 1.
			mAcceptAutoPrintTicket(1) = (GetInteger(drs(0)("DataI")) = 1)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptAutoPrintTicket(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=10"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "10", CStr(IIf(mAcceptAutoPrintTicket(1), "1", "0"))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptClearAttention(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=11")
		If drs.Length > 0 Then
			' True only for a stored 1.
			mAcceptClearAttention(1) = (GetInteger(drs(0)("DataI")) = 1)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptClearAttention(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=11"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "11", CStr(IIf(mAcceptClearAttention(1), "1", "0"))}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptShowMessage(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=12")
		If drs.Length > 0 Then
			Dim intData As Integer
			' DataI is a bit set read with a second argument of 0. Bit 2 drives the day attention
			' flag and bit 4 the message flag, e.g. 6 sets both, 4 sets only the message, and bit
			' 1 is ignored.
			intData = GetInteger(drs(0)("DataI"), 0)
			mAcceptShowDayAttention(1) = ((intData And 2) = 2)
			mAcceptShowMessage(1) = ((intData And 4) = 4)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptShowMessage(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim intData As Integer = 0
		' The bits are rebuilt from the two flags alone, so both True gives 6. Bits other than 2
		' and 4 in the stored value are not kept, e.g. a stored 7 is rewritten as 6.
		If mAcceptShowDayAttention(1) Then intData = intData Or 2
		If mAcceptShowMessage(1) Then intData = intData Or 4
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=12"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "12", intData.ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptVotePrintEnabled(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=13")
		If drs.Length > 0 Then
			' Despite its name, this setting holds the raw integer from DataI rather than a
			' True/False value.
			mAcceptVotePrintEnabled(1) = GetInteger(drs(0)("DataI"))
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptVotePrintEnabled(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=13"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "13", mAcceptVotePrintEnabled(1).ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptWideButtonEnabled(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=14")
		If drs.Length > 0 Then
			' Any stored value below 90 counts as enabled, e.g. 0 or 50 gives True while 255 gives
			' False.
			mAcceptWideButtonEnabled(1) = (GetInteger(drs(0)("DataI")) < 90)
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptWideButtonEnabled(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim intData As Integer
		' Only 0 or 255 is ever written, values that fall clearly on either side of the reader's
		' 90 threshold.
		If mAcceptWideButtonEnabled(1) Then
			intData = 0
		Else
			intData = 255
		End If
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=14"
		Dim strFields() As String = {"ID", "CodeI", "DataI"}
		Dim strValues() As String = {WKUn0, "14", intData.ToString()}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptTransMessage(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=15")
		If drs.Length > 0 Then
			mAcceptTransMessage(1) = (GetInteger(drs(0)("DataI")) = 1)
			' The flag and the date from DataD share the row with code 15.
			mAcceptTransDate(1) = GetDate(drs(0)("DataD"))
		End If
		drs = Nothing
	End Sub

	Private Function setAcceptTransMessage(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=15"
		Dim strFields() As String = {"ID", "CodeI", "DataI", "DataD"}
		' The date goes through GetSqlDateValue before it enters the SQL text. The flag uses the
		' same "1"/"0" form as the other Boolean settings.
		Dim strValues() As String = {WKUn0, "15", CStr(IIf(mAcceptTransMessage(1), "1", "0")), GetSqlDateValue(mAcceptTransDate(1), False)}
		Dim blnResult As Boolean
		blnResult = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strFields, strValues, strWhere), GetSqlTextForInsertG(strFields, strValues), Nothing)
		strFields = Nothing
		strValues = Nothing
		Return blnResult
	End Function

	Private Sub getAcceptUseBackground(ByRef tblGeneral As DataTable)
		Dim drs() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=16")
		If drs.Length > 0 Then
			' Code 16 holds this flag, and only a stored 1 turns it on.
			mAcceptUseBackground(1) = (GetInteger(drs(0)("DataI")) = 1)
		End If
		drs = Nothing
	End Sub

End Class
End Namespace
