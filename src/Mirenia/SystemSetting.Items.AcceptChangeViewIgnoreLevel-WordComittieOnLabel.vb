' Loads and saves a run of SystemSetting values, each kept as one row of a general table picked
' out by [ID] = WKUn0 and a numeric [CodeI]. Each get method filters an already-loaded DataTable
' for its row and, when one exists, copies DataI (or DataS) into element 1 of the matching field;
' when the row is absent the field keeps its earlier value. Each set method builds an UPDATE text
' keyed by that same condition and an INSERT text with the same values. It passes both to
' ExecuteSql, along with the caller's command array and retry count, and returns ExecuteSql's
' result. The get and set of one code must agree on the encoding: most flags travel as "1"/"0",
' one code packs two flags as bits, one stores text, and the last pair goes through the shared
' helpers getFromGeneral and setToGeneral.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Namespace Mirenia
Partial Public Class SystemSetting
	Inherits SettingBasis
	
	'/* 選挙単位="0" startym=[1] class1=[2]
    '/* 選挙単位="0" startyM "5"=[1] class1="12" class2="3"
    Private Function setAcceptUseBackground(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' Writes the flag for CodeI 16 into DataI as "1" or "0". Cond is the WHERE part of the
        ' UPDATE text, so the UPDATE and the INSERT address the same ID and CodeI pair.
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=16"
        ' IIf returns Object, and placing it in a String array compiles only because Option Strict
        ' is Off. Both SQL texts are built up front and handed over together; ExecuteSql decides
        ' which one runs and how intRetryCount is used.
        setAcceptUseBackground = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "16", IIf(mAcceptUseBackground(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "16", IIf(mAcceptUseBackground(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 17. DataTable.Select returns every matching row, but only the first is used.
    ''' With no match the field is left untouched, so whatever it held before acts as the default.
    ''' </summary>
    Private Sub getAcceptChangeViewIgnoreLevel(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=17")
        If ary.Length > 0 Then
            ' Only a stored 1 gives True; 0, 2 or any other number gives False. This matches
            ' setAcceptChangeViewIgnoreLevel, which writes only "1" or "0".
            mAcceptChangeViewIgnoreLevel(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 17 with the same update-or-insert pair and the same "1"/"0" encoding that
    ''' getAcceptChangeViewIgnoreLevel reads back.
    ''' </summary>
    Private Function setAcceptChangeViewIgnoreLevel(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=17"
        setAcceptChangeViewIgnoreLevel = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "17", IIf(mAcceptChangeViewIgnoreLevel(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "17", IIf(mAcceptChangeViewIgnoreLevel(1), "1", "0")})), Nothing)
    End Function

    ''' <summary>
    ''' CodeI 18 packs two flags into one integer: bit &amp;H2 is the Tab focus flag and bit &amp;H4
    ''' is the Enter focus flag. For example, a stored 6 gives 6 And 2 = 2 and 6 And 4 = 4, so both
    ''' flags become True. A stored 4 sets only the Enter flag, and a stored 1 leaves both False.
    ''' </summary>
    Private Sub getAcceptUseKeyFocus(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=18")
        If ary.Length > 0 Then
            Dim lngVal As Integer = GetInteger(ary(0).Item("DataI"), 0)
            mAcceptUseTabFocus(1) = ((lngVal And &H2) = 2)
            mAcceptUseEnterFocus(1) = ((lngVal And &H4) = 4)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the packed value from 0, so bits other than &amp;H2 and &amp;H4 are not carried
    ''' over from the stored row. With Tab on and Enter off the value written is 2; with both on it
    ''' is 6.
    ''' </summary>
    Private Function setAcceptUseKeyFocus(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim lngGeneralVal As Integer = 0
        If mAcceptUseTabFocus(1) Then lngGeneralVal = lngGeneralVal Or &H2
        If mAcceptUseEnterFocus(1) Then lngGeneralVal = lngGeneralVal Or &H4
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=18"
        setAcceptUseKeyFocus = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "18", lngGeneralVal.ToString}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "18", lngGeneralVal.ToString})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 19 into the polling-place flag; only a stored 1 counts as True.
    ''' </summary>
    Private Sub getAcceptShowPollingPlace(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=19")
        If ary.Length > 0 Then
            mAcceptShowPollingPlace(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 19 as "1" or "0", the encoding getAcceptShowPollingPlace expects.
    ''' </summary>
    Private Function setAcceptShowPollingPlace(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=19"
        setAcceptShowPollingPlace = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "19", IIf(mAcceptShowPollingPlace(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "19", IIf(mAcceptShowPollingPlace(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 20; only a stored 1 counts as True, and a missing row keeps the earlier value.
    ''' </summary>
    Private Sub getAcceptShowTownName(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=20")
        If ary.Length > 0 Then
            mAcceptShowTownName(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 20 as "1" or "0".
    ''' </summary>
    Private Function setAcceptShowTownName(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=20"
        setAcceptShowTownName = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "20", IIf(mAcceptShowTownName(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "20", IIf(mAcceptShowTownName(1), "1", "0")})), Nothing)
    End Function

    ''' <summary>
    ''' Reads CodeI 21 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getAcceptAfterMsg(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=21")
        If ary.Length > 0 Then
            mAcceptAfterMsg(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 21 as "1" or "0".
    ''' </summary>
    Private Function setAcceptAfterMsg(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=21"
        setAcceptAfterMsg = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "21", IIf(mAcceptAfterMsg(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "21", IIf(mAcceptAfterMsg(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 22 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getUseExcelReport(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=22")
        If ary.Length > 0 Then
            mUseExcelReport(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 22 as "1" or "0".
    ''' </summary>
    Private Function setUseExcelReport(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=22"
        setUseExcelReport = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "22", IIf(mUseExcelReport(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "22", IIf(mUseExcelReport(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 23 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getXLSPrevToSave(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=23")
        If ary.Length > 0 Then
            mXLSPrevToSave(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 23 as "1" or "0".
    ''' </summary>
    Private Function setXLSPrevToSave(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=23"
        setXLSPrevToSave = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "23", IIf(mXLSPrevToSave(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "23", IIf(mXLSPrevToSave(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 24 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getUseFamilyBarcode(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=24")
        If ary.Length > 0 Then
            mUseFamilyBarcode(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 24 as "1" or "0".
    ''' </summary>
    Private Function setUseFamilyBarcode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=24"
        setUseFamilyBarcode = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "24", IIf(mUseFamilyBarcode(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "24", IIf(mUseFamilyBarcode(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 25 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getUseTerminalRestriction(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=25")
        If ary.Length > 0 Then
            mUseTerminalRestriction(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 25 as "1" or "0".
    ''' </summary>
    Private Function setUseTerminalRestriction(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=25"
        setUseTerminalRestriction = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "25", IIf(mUseTerminalRestriction(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "25", IIf(mUseTerminalRestriction(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' CodeI 26 is the only value in these methods kept as text. It lives in the DataS column
    ''' rather than DataI, and Nothing is the fallback given to GetString.
    ''' </summary>
    Private Sub getDefaultReturnCode(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=26")
        If ary.Length > 0 Then
            mDefaultReturnCode(1) = GetString(ary(0).Item("DataS"), Nothing)
        End If
    End Sub
    Private Function setDefaultReturnCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=26"
        ' The text goes through GetSqlStringValue before it is placed into both SQL texts. The
        ' integer codes need no such step, because their values are plain digits.
        setDefaultReturnCode = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataS"}, New String() {WKUn0, "26", GetSqlStringValue(mDefaultReturnCode(1))}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataS"}, New String() {WKUn0, "26", GetSqlStringValue(mDefaultReturnCode(1))})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 27 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getAcceptUseConditionKanjisimei(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=27")
        If ary.Length > 0 Then
            mAcceptUseConditionKanjisimei(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 27 as "1" or "0".
    ''' </summary>
    Private Function setAcceptUseConditionKanjisimei(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=27"
        setAcceptUseConditionKanjisimei = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "27", IIf(mAcceptUseConditionKanjisimei(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "27", IIf(mAcceptUseConditionKanjisimei(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 30 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getAcceptUseNameTextFit(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=30")
        If ary.Length > 0 Then
            mAcceptUseNameTextFit(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 30 as "1" or "0".
    ''' </summary>
    Private Function setAcceptUseNameTextFit(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=30"
        setAcceptUseNameTextFit = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "30", IIf(mAcceptUseNameTextFit(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "30", IIf(mAcceptUseNameTextFit(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 31 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getAcceptSearchAddress(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=31")
        If ary.Length > 0 Then
            mAcceptSearchAddress(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 31 as "1" or "0".
    ''' </summary>
    Private Function setAcceptSearchAddress(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=31"
        setAcceptSearchAddress = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "31", IIf(mAcceptSearchAddress(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "31", IIf(mAcceptSearchAddress(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 32 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getSearchForOnlyWard(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=32")
        If ary.Length > 0 Then
            mSearchForOnlyWard(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 32 as "1" or "0".
    ''' </summary>
    Private Function setSearchForOnlyWard(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=32"
        setSearchForOnlyWard = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "32", IIf(mSearchForOnlyWard(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "32", IIf(mSearchForOnlyWard(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 33 with the same first-row, equals-1 rule.
    ''' </summary>
    Private Sub getUseAbsenceVotingDay(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=33")
        If ary.Length > 0 Then
            mUseAbsenceVotingDay(1) = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 33 as "1" or "0".
    ''' </summary>
    Private Function setUseAbsenceVotingDay(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=33"
        setUseAbsenceVotingDay = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "33", IIf(mUseAbsenceVotingDay(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "33", IIf(mUseAbsenceVotingDay(1), "1", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' CodeI 34 holds a count of seconds. The field's current value is given to GetInteger as the
    ''' fallback, and the result is then raised to a floor of 3.
    ''' </summary>
    Private Sub getBA7nRemovalTime(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=34")
        If ary.Length > 0 Then
            '/*  秒数でセットする
            mBA7nRemovalTime(1) = GetInteger(ary(0).Item("DataI"), mBA7nRemovalTime(1))
            ' Keeps the time at no less than 3 seconds. A stored 1 becomes 3, a stored 3 stays 3,
            ' and a stored 10 stays 10.
            If mBA7nRemovalTime(1) < 3 Then mBA7nRemovalTime(1) = 3
        End If
    End Sub
    Private Function setBA7nRemovalTime(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        '/*************************************************************************************************
        '/*   BA7n除去時間                   //* 何秒後に除去するか
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=34"
        ' Writes the number unchanged, so a value below 3 can be stored in the table.
        ' getBA7nRemovalTime raises it to 3 when it is read back.
        setBA7nRemovalTime = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "34", mBA7nRemovalTime(1).ToString}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "34", mBA7nRemovalTime(1).ToString})), Nothing)
    End Function

    ''' <summary>
    ''' CodeI 35 is read as any non-zero value meaning True, not only 1. This difference matters
    ''' because setAbsenceLapseImmediately writes 3.
    ''' </summary>
    Private Sub getAbsenceLapseImmediately(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=35")
        If ary.Length > 0 Then
            ' With fallback 0, a value GetInteger cannot turn into a number reads as False. A
            ' stored 3 reads as True.
            mAbsenceLapseImmediately(1) = GetInteger(ary(0).Item("DataI"), 0) <> 0
        End If
    End Sub
    Private Function setAbsenceLapseImmediately(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=35"
        ' True is written as "3", not "1". The round trip still holds: True is stored as 3, 3 <> 0
        ' reads back as True, and False is stored and read as 0.
        setAbsenceLapseImmediately = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "35", IIf(mAbsenceLapseImmediately(1), "3", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "35", IIf(mAbsenceLapseImmediately(1), "3", "0")})), Nothing)
    End Function
	
    ''' <summary>
    ''' Reads CodeI 36 with the non-zero rule, so a stored 1 or any other non-zero number gives
    ''' True.
    ''' </summary>
    Private Sub getAcceptMovedNoneMessage(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=36")
        If ary.Length > 0 Then
            mAcceptMovedNoneMessage(1) = GetInteger(ary(0).Item("DataI"), 0) <> 0
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 36 as "1" or "0". Both satisfy the non-zero rule used by
    ''' getAcceptMovedNoneMessage.
    ''' </summary>
    Private Function setAcceptMovedNoneMessage(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=36"
        setAcceptMovedNoneMessage = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "36", IIf(mAcceptMovedNoneMessage(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "36", IIf(mAcceptMovedNoneMessage(1), "1", "0")})), Nothing)
    End Function

    ''' <summary>
    ''' Reads CodeI 37 with the non-zero rule.
    ''' </summary>
    Private Sub getAcceptConfirmDeputy(ByRef tblGeneral As DataTable)
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=37")
        If ary.Length > 0 Then
            mAcceptConfirmDeputy(1) = GetInteger(ary(0).Item("DataI"), 0) <> 0
        End If
    End Sub
    ''' <summary>
    ''' Saves CodeI 37 as "1" or "0".
    ''' </summary>
    Private Function setAcceptConfirmDeputy(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim Cond As String = "[ID]=" & WKUn0 & " AND [CodeI]=37"
        setAcceptConfirmDeputy = ExecuteSql(dbCommand, intRetryCount, (GetSqlTextForUpdateG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "37", IIf(mAcceptConfirmDeputy(1), "1", "0")}, Cond)), (GetSqlTextForInsertG(New String() {"ID", "CodeI", "DataI"}, New String() {WKUn0, "37", IIf(mAcceptConfirmDeputy(1), "1", "0")})), Nothing)
    End Function
	
	''' <summary>
	''' CodeI 135 goes through the generic helper rather than an inline Select. Its code is passed
	''' as the string "135" because getFromGeneral builds its filter text by concatenation.
	''' </summary>
	Private Sub getWordComittieOnLabel(ByRef tblGeneral As DataTable)
		' Element 1 is passed to a ByRef parameter, so the assignment inside getFromGeneral lands
		' in mWordCommitieOnLabel(1). If no row matches, the element keeps its earlier value.
		getFromGeneral(tblGeneral, WKUn0, "135", mWordCommitieOnLabel(1))
	End Sub
	
    ''' <summary>
    ''' Saves CodeI 135 through setToGeneral, passing along the same computer name, commands and
    ''' retry count the other set methods receive. It returns whatever setToGeneral returns.
    ''' </summary>
    Private Function setWordComittieOnLabel(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        setWordComittieOnLabel = setToGeneral(strComputerName, dbCommand, intRetryCount, WKUn0, "135", mWordCommitieOnLabel(1))
    End Function
    ''' <summary>
    ''' Generic form of the Boolean read pattern above: it filters on id and codeI, takes the first
    ''' match, and sets into to True only when DataI equals 1.
    ''' </summary>
    Private Sub getFromGeneral(ByRef tblGeneral As DataTable, ByVal id As String, ByVal codeI As String, ByRef into As Boolean)
        ' id and codeI are concatenated into the filter without quotes, so both must be numeric
        ' text. For example, WKUn0 with "135" gives "[ID]=" & WKUn0 & " AND [CodeI]=135".
        Dim ary() As DataRow = tblGeneral.Select("[ID]=" & id & " AND [CodeI]=" & codeI)
        If ary.Length > 0 Then
            ' This is the same equals-1 rule as the inline readers, so a stored 3 would read as
            ' False here. Codes 35 to 37 use the non-zero rule instead.
            into = GetInteger(ary(0).Item("DataI")) = 1
        End If
    End Sub
End Class
End Namespace
