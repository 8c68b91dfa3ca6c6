' Loads and saves a run of flag and small numeric settings. Each setting is one row of a general
' settings table, identified by an ID text and a numeric CodeI, with its value in DataI. Each get
' method filters an already loaded DataTable for its row and, only when such a row exists, copies
' DataI into element 1 of its field; with no row the field keeps whatever it held. Each set method
' turns element 1 of the same field back into a DataI literal. It then hands ExecuteSql an update
' statement filtered on that key together with an insert statement for the full row. Some pairs do
' this inline and others pass the same key to getFromGeneral and setToGeneral, so a get and its
' set must name the same ID and CodeI for a value to round-trip.
Imports System.Data.Common

Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

    ''' <summary>
    ''' All setters share this signature. The inline versions never read strComputerName, while
    ''' dbCommand and intRetryCount go straight to ExecuteSql, whose Boolean becomes the result.
    ''' </summary>
    Private Function setAcceptHomeReadBarcode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' This filter must name the same ID and CodeI that colData carries below; otherwise the
        ' update statement would target one row while the insert statement describes another.
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=122"
        ' colName and colData are positional pairs: element n of colData is the SQL literal for
        ' column n, so reordering one array without the other mismatches columns and values.
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' Values are already in SQL literal form: the ID keeps its single quotes, while CodeI and
        ' DataI are bare numbers. IIf gives "1" for True and "0" for False, which the CBool reads
        ' map back, so a flag round-trips as 1/0.
        Dim colData() As String = {"'WKU10'", "122", IIf(mAcceptHomeReadBarcode(1), "1", "0")}
        ' Both statements are built before the call and passed together; which one takes effect is
        ' left to ExecuteSql, and its outcome is returned unchanged.
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        ' Clearing the arrays only drops the local references after ExecuteSql has consumed the
        ' SQL text built from them.
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getAbridListTitle(ByRef tblGeneral As DataTable)
        ' Select returns every matching row, but only the first is used, so if the key were
        ' duplicated the later rows would be ignored.
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=123")
        If rows.Length > 0 Then
            ' CBool treats any nonzero DataI as True: 1 or 2 both read as True, and 0 reads as
            ' False. With no matching row nothing is assigned, so any default must already be in
            ' the field.
            mAbridListTitle(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    ''' <summary>
    ''' Writes code 123, the same row getAbridListTitle reads, so saving and reloading gives back
    ''' the same Boolean.
    ''' </summary>
    Private Function setAbridListTitle(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=123"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "123", IIf(mAbridListTitle(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getAcceptPrintEnvelope(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=125")
        If rows.Length > 0 Then
            ' Same pattern as the other flags, keyed on code 125.
            mAcceptPrintEnvelope(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptPrintEnvelope(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=125"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "125", IIf(mAcceptPrintEnvelope(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getFacilitiesVoteList(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=127")
        If rows.Length > 0 Then
            ' Same pattern as the other flags, keyed on code 127.
            mFacilitiesVoteList(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setFacilitiesVoteList(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=127"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "127", IIf(mFacilitiesVoteList(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getSendInstitutionBDay(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=128")
        If rows.Length > 0 Then
            ' Same pattern as the other flags, keyed on code 128.
            mSendInstitutionBDay(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setSendInstitutionBDay(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=128"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "128", IIf(mSendInstitutionBDay(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getPrintCounter(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=129")
        If rows.Length > 0 Then
            ' mPrintCounter(1) is handled as a Boolean, so any stored number collapses to True or
            ' False. For example, a DataI of 5 reads as True and is later saved back as 1.
            mPrintCounter(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setPrintCounter(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=129"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' Only "1" or "0" ever reaches DataI for code 129, because the field is a flag here.
        Dim colData() As String = {"'WKU10'", "129", IIf(mPrintCounter(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getAutoPrintOathBefore(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=130")
        If rows.Length > 0 Then
            ' Reads code 130 into the Before variant; the Absent variant uses the next code, 131.
            mAutoPrintOathBefore(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setAutoPrintOathBefore(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=130"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "130", IIf(mAutoPrintOathBefore(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getAutoPrintOathAbsent(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=131")
        If rows.Length > 0 Then
            ' Code 131 is kept apart from 130, so the two flags load independently.
            mAutoPrintOathAbsent(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setAutoPrintOathAbsent(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=131"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "131", IIf(mAutoPrintOathAbsent(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getCheckRegisteredDate(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=132")
        If rows.Length > 0 Then
            ' Same pattern as the other flags, keyed on code 132.
            mCheckRegisteredDate(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setCheckRegisteredDate(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=132"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "132", IIf(mCheckRegisteredDate(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getExpandWitness(ByRef tblGeneral As DataTable)
        ' Passes the ID already quoted and CodeI as text, the same literal forms the inline
        ' setters put into colData, along with the field element to fill.
        getFromGeneral(tblGeneral, "'WKU10'", "133", mExpandWitness(1))
    End Sub

    Private Function setExpandWitness(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' setToGeneral gets the same key as getExpandWitness, so the pair stays on code 133.
        ' Unlike the inline setters, this one forwards strComputerName.
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "133", mExpandWitness(1))
    End Function

    Private Sub getEnablePrintJiyuSisetsu(ByRef tblGeneral As DataTable)
        ' Keyed on code 134 through the shared helper, in the same way as the code 133 pair.
        getFromGeneral(tblGeneral, "'WKU10'", "134", mEnablePrintJiyuSisetsu(1))
    End Sub

    Private Function setEnablePrintJiyuSisetsu(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "134", mEnablePrintJiyuSisetsu(1))
    End Function

    Private Sub getUseRemoteApp(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=136")
        If rows.Length > 0 Then
            ' Inline read for code 136 with the usual CBool mapping.
            mUseRemoteApp(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setUseRemoteApp(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=136"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        Dim colData() As String = {"'WKU10'", "136", IIf(mUseRemoteApp(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    '一定期間の滞在期間を表す2次元コードのサポート
    Private Sub getAcceptStayCustommerBarCode(ByRef tblGeneral As DataTable)
        ' Codes 137, 138 and 139 each feed a separate field, so the three barcode kinds are
        ' switched on and off independently.
        getFromGeneral(tblGeneral, "'WKU10'", "137", mAcceptStayCustommerBarCD(1))
    End Sub

    Private Function setAcceptStayCustommerBarCode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "137", mAcceptStayCustommerBarCD(1))
    End Function

    '有権者証2次元バーコードのサポート
    Private Sub getAcceptHomeCustommerBarCode(ByRef tblGeneral As DataTable)
        ' Code 138 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "138", mAcceptHomeCustommerBarCD(1))
    End Sub

    Private Function setAcceptHomeCustommerBarCode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "138", mAcceptHomeCustommerBarCD(1))
    End Function

    '郵便投票関係の２次元コード（有権者情報2次元コードB形式）のサポート
    Private Sub getAcceptPostCustommerBarCode(ByRef tblGeneral As DataTable)
        ' Code 139 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "139", mAcceptPostCustommerBarCD(1))
    End Sub

    Private Function setAcceptPostCustommerBarCode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "139", mAcceptPostCustommerBarCD(1))
    End Function

    '有権者状況帳票を縦にするかどうか
    Private Sub getYukenReportVertical(ByRef tblGeneral As DataTable)
        ' Code 140 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "140", mYukenReportVertical(1))
    End Sub

    Private Function setYukenReportVertical(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "140", mYukenReportVertical(1))
    End Function

    '有権者状況帳票のタイトルベース
    Private Sub getYukenReportBaseTitleL(ByRef tblGeneral As DataTable)
        ' The left title uses code 141, but the right title below uses 143.
        getFromGeneral(tblGeneral, "'WKU10'", "141", mYukenReportBaseTitleL(1))
    End Sub

    Private Function setYukenReportBaseTitleL(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "141", mYukenReportBaseTitleL(1))
    End Function

    '有権者状況帳票のタイトルベース
    Private Sub getYukenReportBaseTitleR(ByRef tblGeneral As DataTable)
        ' Codes are not in member order here: the right-hand title is on 143 and the host caption
        ' on 142, so check the number before changing either pair.
        getFromGeneral(tblGeneral, "'WKU10'", "143", mYukenReportBaseTitleR(1))
    End Sub

    Private Function setYukenReportBaseTitleR(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "143", mYukenReportBaseTitleR(1))
    End Function

    Private Sub getYukenReportHostCaption(ByRef tblGeneral As DataTable)
        ' Code 142 belongs to the host caption.
        getFromGeneral(tblGeneral, "'WKU10'", "142", mYukenReportHostCaption(1))
    End Sub

    Private Function setYukenReportHostCaption(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "142", mYukenReportHostCaption(1))
    End Function

    Private Sub getAbsenceSailorNotUseDoc(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=144")
        If rows.Length > 0 Then
            ' Code 144 is read as a flag; its setter comes after the official seal reader below.
            mAbsenceSailorNotUseDoc(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub
    Private Sub getUseOfficialSeal(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=145")
        If rows.Length > 0 Then
            ' Code 145 holds a number rather than a flag, so it is narrowed with CShort instead of
            ' CBool. CShort raises an OverflowException for a stored value outside the Short
            ' range, for example 40000.
            mOfficialSealTypeCount(1) = CShort(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setAbsenceSailorNotUseDoc(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=144"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' The inline flag pattern for code 144, the row getAbsenceSailorNotUseDoc reads.
        Dim colData() As String = {"'WKU10'", "144", IIf(mAbsenceSailorNotUseDoc(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function
    Private Function setUseOfficialSeal(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU10' AND [CodeI]=145"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' The count is stored as a plain decimal, so 3 is written as "3"; any Short value read by
        ' getUseOfficialSeal therefore round-trips unchanged.
        Dim colData() As String = {"'WKU10'", "145", mOfficialSealTypeCount(1).ToString}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getYukenReportPartForVoted(ByRef tblGeneral As DataTable)
        ' Code 146 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "146", mYukenReportPartForVoted(1))
    End Sub
    Private Function setYukenReportPartForVoted(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "146", mYukenReportPartForVoted(1))
    End Function

    Private Sub getPrintCountByPoll(ByRef tblGeneral As DataTable)
        ' Code 147 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "147", mPrintCountByPoll(1))
    End Sub
    Private Function setPrintCountByPoll(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "147", mPrintCountByPoll(1))
    End Function

    Private Sub getHideSex(ByRef tblGeneral As DataTable)
        ' Code 148 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "148", mHideSex(1))
    End Sub

    Private Function setHideSex(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "148", mHideSex(1))
    End Function

    Private Sub getAcceptVoteReason45Message(ByRef tblGeneral As DataTable)
        ' Code 150 through the shared helper.
        getFromGeneral(tblGeneral, "'WKU10'", "150", mAcceptVoteReason45Message(1))
    End Sub

    Private Function setAcceptVoteReason45Message(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "150", mAcceptVoteReason45Message(1))
    End Function

    Private Sub getYukenRekei(ByRef tblGeneral As DataTable)
        ' Reads code 151 into mYukenRenkei(1), the same element and code that setYukenRenkei
        ' writes, even though the two method names differ.
        getFromGeneral(tblGeneral, "'WKU10'", "151", mYukenRenkei(1))
    End Sub
    Private Function setYukenRenkei(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "151", mYukenRenkei(1))
    End Function

    Private Sub getSumVoterAdd(ByRef tblGeneral As DataTable)
        ' Switches to the WKU20 key group; its codes start at 100 and are separate from the WKU10
        ' rows above.
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=100")
        If rows.Length > 0 Then
            Dim intData As Integer = GetInteger(rows(0)("DataI"), 0)
            ' DataI is a bit mask: the bit worth 2 holds the Before flag and the bit worth 4 holds
            ' the Absent flag. For example, 6 sets both, 4 sets only Absent, and 1 sets neither
            ' because that bit is never examined.
            mSumVoterAddBefore(1) = ((intData And 2) = 2)
            mSumVoterAddAbsent(1) = ((intData And 4) = 4)
        End If
        rows = Nothing
    End Sub

    Private Function setSumVoterAdd(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' Starting from 0 means the mask is rebuilt from these two flags alone, so any other bit
        ' previously stored in DataI is not carried over when saving.
        Dim intData As Integer = 0
        If mSumVoterAddBefore(1) Then
            ' Before alone gives 2, Absent alone gives 4, and both together give 6, matching what
            ' getSumVoterAdd decodes.
            intData = intData Or 2
        End If

        If mSumVoterAddAbsent(1) Then
            intData = intData Or 4
        End If

        Dim whereText As String = "[ID]='WKU20' AND [CodeI]=100"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' The combined mask goes in as a bare number literal, unlike the 1/0 produced by IIf in
        ' the flag setters.
        Dim colData() As String = {"'WKU20'", "100", intData.ToString}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getAcceptExecuteUseDefault(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=101")
        If rows.Length > 0 Then
            ' Plain flag read for WKU20 code 101 with the CBool mapping.
            mAcceptExecuteUseDefault(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptExecuteUseDefault(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU20' AND [CodeI]=101"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' Writes the flag as 1/0 under WKU20 code 101.
        Dim colData() As String = {"'WKU20'", "101", IIf(mAcceptExecuteUseDefault(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

    Private Sub getAcceptDateNoCheck(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=102")
        If rows.Length > 0 Then
            ' Plain flag read for WKU20 code 102, so any nonzero value reads as True.
            mAcceptDateNoCheck(1) = CBool(GetInteger(rows(0)("DataI")))
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptDateNoCheck(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU20' AND [CodeI]=102"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' Writes the flag as 1/0 under WKU20 code 102.
        Dim colData() As String = {"'WKU20'", "102", IIf(mAcceptDateNoCheck(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function
    Private Sub getAcceptUseVoteSum(ByRef tblGeneral As DataTable)
        Dim rows() As DataRow = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=103")
        If rows.Length > 0 Then
            ' Unlike the CBool reads, only exactly 1 counts as True here: a stored 2 reads as
            ' False, while getAcceptDateNoCheck would read 2 as True. Values written by
            ' setAcceptUseVoteSum are always 1 or 0, so they round-trip either way.
            mAcceptUseVoteSum(1) = (GetInteger(rows(0)("DataI")) = 1)
        End If
        rows = Nothing
    End Sub

    Private Function setAcceptUseVoteSum(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim whereText As String = "[ID]='WKU20' AND [CodeI]=103"
        Dim colName() As String = {"ID", "CodeI", "DataI"}
        ' Writes code 103 as 1/0, which the strict equality check in getAcceptUseVoteSum reads
        ' back correctly.
        Dim colData() As String = {"'WKU20'", "103", IIf(mAcceptUseVoteSum(1), "1", "0")}
        Dim result As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colName, colData, whereText), GetSqlTextForInsertG(colName, colData), Nothing)
        colName = Nothing
        colData = Nothing
        Return result
    End Function

End Class
End Namespace
