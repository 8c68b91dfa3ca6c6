' Reads and writes single general settings stored as rows keyed by an ID group and a CodeI number,
' with the value in DataI (integer) or DataS (text). Each get routine filters an already loaded
' settings DataTable for its key and copies the first matching row into element 1 of a member
' array. When no row matches, that element keeps whatever value it held before. Each set routine
' turns element 1 back into SQL value text, builds matching UPDATE and INSERT statements for the
' same key, and passes both to ExecuteSql with the shared command array and retry count. It
' returns ExecuteSql's success flag. Most flags are stored as 1 or 0 in DataI.
Namespace Mirenia
Partial Public Class SystemSetting
	Inherits SettingBasis
	'システム設定（一般）
	'再雇用対応 START 2015.10.15
	'再雇用対応 E N D 2015.10.15
	Private Function setUseAnotherPaperRptVote(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
		'副票(右カラムがダミー（常に吹出なし）)（2010.8.20）
		Dim blnRet As Boolean
		Dim strWhere As String
		' The WHERE key must agree with the ID and CodeI entries in strVal below, so that the
		' UPDATE and the INSERT address the same row.
		strWhere = "[ID]='WKZ10' AND [CodeI]=201"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		' The values are raw SQL fragments: the ID is supplied already quoted as 'WKZ10', while
		' CodeI and DataI go in unquoted as numbers.
		Dim strVal() As String = {"'WKZ10'", "201", mUseAnotherPaperRptVote(1).ToString}
		' Both statements are built up front from the same field and value lists, and ExecuteSql
		' receives them together.
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	''' <summary>
	''' Only DataI = 1 turns the flag on; 0 or any other number reads as False.
	''' </summary>
	Private Sub getUseReportReasonTotal(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		drRow = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=211")
		' Select can return several rows if the key is duplicated, and only the first one is used.
		' With no row for code 211, the flag keeps its earlier value, so a default set before this
		' call survives.
		If (drRow.Length > 0) Then
			mUseReportReasonTotal(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setUseReportReasonTotal(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ10' AND [CodeI]=211"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		' IIf returns Object, hence the CStr. The flag is written as "1" or "0", which the getter
		' reads back with its = 1 test.
		Dim strVal() As String = {"'WKZ10'", "211", CStr(IIf(mUseReportReasonTotal(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getUseQualifiedRptVote(ByRef tblGeneral As DataTable)
		'副票(右カラムが有資格)（2012.1.17）
		Dim drRow() As DataRow
		' Code 213 here must match the code written by setUseQualifiedRptVote, or the saved flag
		' will not reload.
		drRow = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=213")
		If (drRow.Length > 0) Then
			mUseQualifiedRptVote(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setUseQualifiedRptVote(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
		'副票(右カラムが有資格)（2012.1.17）
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ10' AND [CodeI]=213"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		Dim strVal() As String = {"'WKZ10'", "213", CStr(IIf(mUseQualifiedRptVote(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getBeforeShiftAbsence(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		' Same 1-means-True rule as the other flags, under code 214 of group WKZ10.
		drRow = tblGeneral.Select("[ID]='WKZ10' AND [CodeI]=214")
		If (drRow.Length > 0) Then
			mBeforeShiftAbsence(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setBeforeShiftAbsence(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ10' AND [CodeI]=214"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		Dim strVal() As String = {"'WKZ10'", "214", CStr(IIf(mBeforeShiftAbsence(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getRateShow(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		Dim setValue As Integer
		' Group WKZ20 reuses CodeI numbers also found under WKZ10 (201 appears in both), so a key
		' is unique only as the ID and CodeI pair.
		drRow = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=100")
		If (drRow.Length > 0) Then
			setValue = GetInteger(drRow(0)!DataI)
			' Example: DataI 2 gives EXCLUSION, while 0, 3 or a negative number all fall to NONE,
			' so a row that is present always sets one of these three members.
			Select Case setValue
				Case 1
					mRateShow(1) = RateShowKind.INDIVIDUAL
				Case 2
					mRateShow(1) = RateShowKind.EXCLUSION
				Case Else
					mRateShow(1) = RateShowKind.NONE
			End Select
		End If
		drRow = Nothing
	End Sub
	Private Function setRateShow(ByRef strComputerName As String,
								ByRef dbCommand() As Common.DbCommand,
								ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ20' AND [CodeI]=100"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		' CStr of the enum writes its underlying number. It reloads to the same member only if
		' INDIVIDUAL and EXCLUSION carry the values 1 and 2 that getRateShow tests for.
		Dim strVal() As String = {"'WKZ20'", "100", CStr(mRateShow(1))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	'再雇用対応 START 2015.10.15
	Private Sub getReplaceRetuen(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		drRow = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=101")
		If (drRow.Length > 0) Then
			' One row holds both the text (DataS) and the flag (DataI). Here GetString gets the
			' current text as a second argument, unlike the label-name readers below, which pass
			' none.
			mReplaceRetuenText(1) = GetString(drRow(0)!DataS, mReplaceRetuenText(1))
			mReplaceRetuen(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setReplaceRetuen(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ20' AND [CodeI]=101"
		Dim strFldName() As String = {"ID", "CodeI", "DataS", "DataI"}
		' The text is passed through GetSqlStringValue rather than being quoted by hand like the
		' ID. Both columns are written in the same statement, so saving the flag also rewrites the
		' text.
		Dim strVal() As String = {"'WKZ20'", "101", GetSqlStringValue(mReplaceRetuenText(1)), CStr(IIf(mReplaceRetuen(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getReactivationCount(ByRef tblGeneral As DataTable)								'再雇用対応	2015.10.29	入力可能なカラム数
		Dim drRow() As DataRow
		drRow = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=102")
		If (drRow.Length > 0) Then
			mReactivationCount(1) = GetInteger(drRow(0)!DataI)
			' Negative stored counts are clamped, so DataI -3 yields 0. There is no upper bound,
			' and the clamped value is what setReactivationCount later writes back.
			If (mReactivationCount(1) < 0) Then
				mReactivationCount(1) = 0
			End If
		End If
		drRow = Nothing
	End Sub
	Private Function setReactivationCount(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean		'再雇用対応	2015.10.29	入力可能なカラム数
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ20' AND [CodeI]=102"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		' The count is written as held in memory, with no range check on this side.
		Dim strVal() As String = {"'WKZ20'", "102", CStr(mReactivationCount(1))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	'再雇用対応 E N D 2015.10.15
	Private Sub getUseReportTempVote(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		' Code 201 of group WKZ20 is a different row from code 201 of WKZ10 used by
		' setUseAnotherPaperRptVote.
		drRow = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=201")
		If (drRow.Length > 0) Then
			mUseReportTempVote(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setUseReportTempVote(ByRef strComputerName As String,
										ByRef dbCommand() As Common.DbCommand,
										ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ20' AND [CodeI]=201"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		' The flag is stored as 1 or 0 so that getUseReportTempVote's = 1 test restores it.
		Dim strVal() As String = {"'WKZ20'", "201", CStr(IIf(mUseReportTempVote(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getUseReportRevised(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		' Same flag pattern under code 202, and any DataI other than 1 reads as False.
		drRow = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=202")
		If (drRow.Length > 0) Then
			mUseReportRevised(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setUseReportRevised(ByRef strComputerName As String,
										ByRef dbCommand() As Common.DbCommand,
										ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ20' AND [CodeI]=202"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		Dim strVal() As String = {"'WKZ20'", "202", CStr(IIf(mUseReportRevised(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getOptimizeDB(ByRef tblGeneral As DataTable)
		Dim drRow() As DataRow
		' Same flag pattern under code 203, with the earlier value kept when the row is absent.
		drRow = tblGeneral.Select("[ID]='WKZ20' AND [CodeI]=203")
		If (drRow.Length > 0) Then
			mOptimizeDB(1) = (GetInteger(drRow(0)!DataI) = 1)
		End If
		drRow = Nothing
	End Sub
	Private Function setOptimizeDB(ByRef strComputerName As String,
										ByRef dbCommand() As Common.DbCommand,
										ByRef intRetryCount As Integer) As Boolean
		Dim blnRet As Boolean
		Dim strWhere As String
		strWhere = "[ID]='WKZ20' AND [CodeI]=203"
		Dim strFldName() As String = {"ID", "CodeI", "DataI"}
		' The flag is written as "1" or "0" for the = 1 test in getOptimizeDB.
		Dim strVal() As String = {"'WKZ20'", "203", CStr(IIf(mOptimizeDB(1), "1", "0"))}
		Dim strSQLUpd As String = GetSqlTextForUpdateG(strFldName, strVal, strWhere)
		Dim strSQLIns As String = GetSqlTextForInsertG(strFldName, strVal)
		blnRet = ExecuteSql(dbCommand, intRetryCount, strSQLUpd, strSQLIns, Nothing)
		strFldName = Nothing
		strVal = Nothing
		Return blnRet
	End Function
	Private Sub getBarLabelRptName(ByRef tblGeneral As DataTable)
		' Group PLY00 holds report names in DataS. Code 110 fills the bar label name, and with no
		' row the name keeps its prior value.
		Dim drRow() As DataRow = tblGeneral.Select("[ID]='PLY00' AND [CodeI]=110")
		If (drRow.Length > 0) Then
			mBarLabelRptName(1) = GetString(drRow(0)!DataS)
		End If
		drRow = Nothing
	End Sub

	Private Sub getAtenaLabelRptName(ByRef tblGeneral As DataTable)
		' Code 121 of PLY00 supplies this name, read the same way as the bar label name.
		Dim drRow() As DataRow = tblGeneral.Select("[ID]='PLY00' AND [CodeI]=121")
		If (drRow.Length > 0) Then
			mAtenaLabelRptName(1) = GetString(drRow(0)!DataS)
		End If
		drRow = Nothing
	End Sub

	Private Sub getKSenseiLabelRptName(ByRef tblGeneral As DataTable)
		' Code 122 of PLY00 supplies this name. The codes 110, 121 and 122 must stay distinct, or
		' two names would come from the same row.
		Dim drRow() As DataRow = tblGeneral.Select("[ID]='PLY00' AND [CodeI]=122")
		If (drRow.Length > 0) Then
			mKSenseiLabelRptName(1) = GetString(drRow(0)!DataS)
		End If
		drRow = Nothing
	End Sub
End Class
End Namespace
