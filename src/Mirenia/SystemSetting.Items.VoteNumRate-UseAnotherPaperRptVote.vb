' Each setting here is one row of a general key/value table, found by an ID text and an integer
' CodeI, with its value in the integer column DataI, the string column DataS, or both. A get
' routine filters the already-loaded DataTable with DataTable.Select on that ID/CodeI pair. When a
' row exists, it converts the first row's value into element 1 of the matching member array; with
' no row, the element keeps whatever it held. The matching set routine rebuilds the same filter
' and lays out the ID, CodeI and value columns as SQL literal texts. It then passes ExecuteSql two
' statement texts built from them, one with the filter and one without, and returns its Boolean.
' Reads and writes must agree on how each value is encoded (1/0 flags, bit masks, thousands-based
' sections), so a change to one side needs the same change on the other.
Imports System.Data.Common

Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

    '投票者総数へ投票の状況を表示するか区分
    'ZIP圧縮する時
    'カスタムコードを使用する
    'ユーザーチェック　使用区分
    '世帯コードのチェック使用区分
    '一つのドアシンボルから複数世帯入力を許可する
    'データ削除時に投票を可する
    '異動者の追加を許可する
    'カウンタ使用するか
    '投票済転入者　追加区分
    '期日前日数許可

    'ログインパスワードを省略する
    'エラーログ出力パス
    '再交付後の投票を認める
    '不在者の設定属性の異なりを認める
    'システム名の種別
    '作業ログのフォーマット
    'バックグラウンドログ出力先

    '執行後リストを無視する(デフォルト無視を行わない)
    '返還を減算するか
    '他用紙リスト

    Private Sub getVoteNumRate(ByRef tblGeneral As DataTable)
        ' The ID part is WKUn0 spliced in as it stands, and setVoteNumRate reuses the same
        ' variable as the stored ID value, so the key read here and the key written on save are
        ' always identical.
        Dim strWhere As String = "[ID]=" & WKUn0 & " AND [CodeI]=38"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        ' When SystemBefore is False and the primary key has no row, the value is taken from the
        ' 'WKU20'/105 row instead. Only the read falls back: setVoteNumRate always writes under
        ' WKUn0/38, so a value loaded from the fallback row is saved under the primary key on the
        ' next save.
        If Not SystemBefore AndAlso dtRecords.Any = False Then dtRecords = tblGeneral.Select("[ID]='WKU20' AND [CodeI]=105")
        If dtRecords.Length > 0 Then
            ' Only 0 means 投票率; any other integer, e.g. 3, becomes 投票数. With no row at all the
            ' field is left as it was.
            Select Case GetInteger(dtRecords(0)("DataI"))
                Case 0
                    Me.mVoteNumRate(1) = VoteViewKind.投票率
                Case Else
                    Me.mVoteNumRate(1) = VoteViewKind.投票数
            End Select
        End If
        dtRecords = Nothing
    End Sub
    Private Function setVoteNumRate(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKUn0 & " AND " & _
            "[CodeI]=38"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        ' CType of the enum to String yields its numeric value as text, and that number is what
        ' goes into DataI.
        Dim strValue() As String = {WKUn0, "38", CType(Me.mVoteNumRate(1), String)}
        ' Both statement texts come from the same column and value arrays, one limited by strWhere
        ' and one without a filter; ExecuteSql decides how they are run, and its Boolean becomes
        ' this function's result.
        setVoteNumRate = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    'ZIP圧縮する時
    Private Sub getZipCompress(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKU20' AND " & _
            "[CodeI]=106"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Only DataI = 1 yields True; 0, 2 or any other value yields False, matching the 1/0
            ' that setZipCompress writes.
            Me.mZipCompress(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setZipCompress(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKU20' AND " & _
            "[CodeI]=106"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        ' The ID literal here carries its own quotes, the same quoted form used in the filter
        ' above, so the row written is the row the reader selects.
        Dim strValue() As String = {"'WKU20'", "106", IIf(Me.mZipCompress(1), "1", "0")}
        setZipCompress = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    'カスタムコードを使用する
    Private Sub getCustomCode(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=0"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' One row carries two settings, the code text in DataS and its on/off flag in DataI,
            ' so both are read from the same record.
            Me.mCustomCode(1) = GetString(dtRecords(0)("DataS"))
            Me.mCustomCodeUse(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setCustomCode(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=0"
        Dim strColumns() As String = {"ID", "CodeI", "DataS", "DataI"}
        ' The text is formatted for the DataS column by GetSqlStringValue while the flag becomes 1
        ' or 0 in DataI; both columns are written together so saving one does not drop the other.
        Dim strValue() As String = {"'WKZ00'", "0", GetSqlStringValue(Me.mCustomCode(1)), IIf(Me.mCustomCodeUse(1), "1", "0")}
        setCustomCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '世帯コードのチェック使用区分
    Private Sub getAcceptFamlyCodeUse(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=1"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Same 1-means-True rule as the other flags; under 'WKZ00', CodeI 1 to 4 each hold one
            ' such flag, 5 a bit mask, 6 a choice and 7 a packed day setting.
            Me.mAcceptFamlyCodeUse(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setAcceptFamlyCodeUse(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=1"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKZ00'", "1", IIf(Me.mAcceptFamlyCodeUse(1), "1", "0")}
        setAcceptFamlyCodeUse = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '一つのドアシンボルから複数世帯入力を許可する
    Private Sub getPluralWard(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=2"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            Me.mPluralWard(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setPluralWard(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' Unlike the other setters, the SQL texts come from GetToSaveSqlPluralWard; its elements 0
        ' and 1 are passed in the same positions the other setters fill with their filtered and
        ' unfiltered texts.
        Dim strSqls() As String = GetToSaveSqlPluralWard()
        setPluralWard = ExecuteSql(dbCommand, intRetryCount, strSqls(0), strSqls(1), Nothing)
    End Function

    'データ削除時に投票を可する
    Private Sub getErasedCanVote(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=3"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' A value of 1 turns the flag on; with no row the flag keeps its prior value.
            Me.mErasedCanVote(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setErasedCanVote(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=3"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKZ00'", "3", IIf(Me.mErasedCanVote(1), "1", "0")}
        setErasedCanVote = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '異動者の追加を許可する
    Private Sub getTransAddVoter(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=4"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            Me.mTransAddVoter(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setTransAddVoter(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=4"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKZ00'", "4", IIf(Me.mTransAddVoter(1), "1", "0")}
        setTransAddVoter = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    'カウンタ使用するか
    Private Sub getCounterUse(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=5"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' DataI is a bit mask: bit value 2 is the before-day counter flag and 4 the absent
            ' counter flag. E.g. 6 sets both, 2 only the first, 4 only the second; bit 1 and any
            ' higher bits are ignored.
            Dim intCounterUse As Integer = GetInteger(dtRecords(0)("DataI"), 0)
            Me.mCounterUseBefore(1) = (intCounterUse And 2) = 2
            Me.mCounterUseAbsent(1) = (intCounterUse And 4) = 4
        End If
        dtRecords = Nothing
    End Sub
    Private Function setCounterUse(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' The mask is rebuilt from zero, so bits other than 2 and 4 are not carried over: a stored
        ' 7 is read as both flags on and written back as 6.
        Dim intCounterUse As Integer = 0
        If Me.mCounterUseBefore(1) Then intCounterUse = intCounterUse Or 2
        If Me.mCounterUseAbsent(1) Then intCounterUse = intCounterUse Or 4

        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=5"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKZ00'", "5", intCounterUse.ToString}
        setCounterUse = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '投票済転入者　追加区分
    Private Sub getTransPrefAddVoter(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=6"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' 1 maps to ALWAYS_ADD and 2 to NONE; 0 and every other value fall to VOTED_ADD.
            Select Case GetInteger(dtRecords(0)("DataI"))
                Case 1
                    Me.mTransPrefAddVoter(1) = TransPrefAddVoterKind.ALWAYS_ADD
                Case 2
                    Me.mTransPrefAddVoter(1) = TransPrefAddVoterKind.NONE
                Case Else
                    Me.mTransPrefAddVoter(1) = TransPrefAddVoterKind.VOTED_ADD
            End Select
        End If
        dtRecords = Nothing
    End Sub
    Private Function setTransPrefAddVoter(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=6"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        ' Writes the enum's numeric value; the reader above gives back the same choice only when
        ' ALWAYS_ADD and NONE hold 1 and 2 and VOTED_ADD holds some other number.
        Dim strValue() As String = {"'WKZ00'", "6", CType(Me.mTransPrefAddVoter(1), String)}
        setTransPrefAddVoter = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '期日前日数許可
    Private Sub getAcceptExecuteDay(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=7"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Reads the DataS text, passing the current value as GetString's second argument; the
            ' text "0" is then treated as no setting at all.
            Me.mAcceptTextExecuteDay(1) = GetString(GetString(dtRecords(0)("DataS")), Me.mAcceptTextExecuteDay(1))
            If Me.mAcceptTextExecuteDay(1) IsNot Nothing AndAlso Me.mAcceptTextExecuteDay(1).Equals("0") Then Me.mAcceptTextExecuteDay(1) = Nothing
            If Me.mAcceptTextExecuteDay(1) IsNot Nothing Then
                ' DataI packs two values: the thousands part selects the kind and the remainder
                ' below 1000 is the place. E.g. 2015 gives bucket 2000 (JP) with place 15, and
                ' 1007 gives GG with place 7.
                Dim intSection As Integer = GetInteger(dtRecords(0)("DataI"))
                Dim intPlace As Integer = intSection Mod 1000
                ' A bucket of 0, e.g. DataI 15, forces NONE and place 0. Any other bucket, such as
                ' 3000, matches no Case and leaves both kind and place unchanged.
                Select Case (intSection \ 1000) * 1000
                    Case 1000
                        Me.mAcceptExecuteDay(1) = AcceptExecuteDayKind.GG
                        Me.mAcceptPlaceExecuteDay(1) = intPlace
                    Case 2000
                        Me.mAcceptExecuteDay(1) = AcceptExecuteDayKind.JP
                        Me.mAcceptPlaceExecuteDay(1) = intPlace
                    Case 0
                        Me.mAcceptExecuteDay(1) = AcceptExecuteDayKind.NONE
                        Me.mAcceptPlaceExecuteDay(1) = 0
                End Select
            Else
                ' With no usable text, kind and place are reset whatever DataI holds.
                Me.mAcceptExecuteDay(1) = AcceptExecuteDayKind.NONE
                Me.mAcceptPlaceExecuteDay(1) = 0
            End If
        End If
        dtRecords = Nothing
    End Sub
    Private Function setAcceptExecuteDay(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ00' AND " & _
            "[CodeI]=7"
        Dim strColumns() As String = {"ID", "CodeI", "DataI", "DataS"}
        ' DataI is the enum's integer plus the place, the inverse of the reader's split. To
        ' round-trip, the enum values must be the thousands buckets and the place must stay below
        ' 1000. DataS defaults to the literal '0', which the reader turns back into no text.
        Dim strValue() As String = {"'WKZ00'", "7", (CType(Me.mAcceptExecuteDay(1), Integer) + Me.mAcceptPlaceExecuteDay(1)).ToString, "'0'"}
        ' Non-empty text replaces the last element, which is the DataS slot given the column order
        ' above.
        If Not String.IsNullOrEmpty(Me.mAcceptTextExecuteDay(1)) Then strValue(strValue.Length - 1) = GetSqlStringValue(Me.mAcceptTextExecuteDay(1))
        setAcceptExecuteDay = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function

#Region "SystemBefore"
    'ログインパスワードを省略する
    Private Sub getLoginPasswordOmit(ByRef tblGeneral As DataTable)
        ' The settings in this region are keyed by WKZn0, used as it stands both in the filter and
        ' as the stored ID value, so reads and writes address the same row.
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=0"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            Me.mLoginPasswordOmit(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setLoginPasswordOmit(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=0"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {WKZn0, "0", IIf(Me.mLoginPasswordOmit(1), "1", "0")}
        setLoginPasswordOmit = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    'エラーログ出力パス
    Private Sub getErrorLogDirPath(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=1"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' The path text is copied from DataS; DataI plays no part in this setting.
            Me.mErrorLogDirPath(1) = GetString(dtRecords(0)("DataS"))
        End If
        dtRecords = Nothing
    End Sub
    Private Function setErrorLogDirPath(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=1"
        Dim strColumns() As String = {"ID", "CodeI", "DataS"}
        ' The path goes through GetSqlStringValue to become the DataS literal; only the ID, CodeI
        ' and DataS columns are written.
        Dim strValue() As String = {WKZn0, "1", GetSqlStringValue(Me.mErrorLogDirPath(1))}
        setErrorLogDirPath = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    'バックグラウンドログ出力先
    Private Sub getBackgroundLogDirPath(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=6"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Same handling as the error log path, under CodeI 6 instead of 1.
            Me.mBackgroundLogDirPath(1) = GetString(dtRecords(0)("DataS"))
        End If
        dtRecords = Nothing
    End Sub
    Private Function setBackgroundLogDirPath(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=6"
        Dim strColumns() As String = {"ID", "CodeI", "DataS"}
        Dim strValue() As String = {WKZn0, "6", GetSqlStringValue(Me.mBackgroundLogDirPath(1))}
        setBackgroundLogDirPath = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '再交付後の投票を認める
    Private Sub getAcceptReissueAndVote(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=2"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' 1 means allowed; any other number means not allowed.
            Me.mAcceptReissueAndVote(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setAcceptReissueAndVote(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=2"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {WKZn0, "2", IIf(Me.mAcceptReissueAndVote(1), "1", "0")}
        setAcceptReissueAndVote = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '不在者の設定属性の異なりを認める
    Private Sub getAcceptAbsentDifferentAttr(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=3"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Same 1-means-True rule as the other flags in this region.
            Me.mAcceptAbsentDifferentAttr(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setAcceptAbsentDifferentAttr(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=3"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {WKZn0, "3", IIf(Me.mAcceptAbsentDifferentAttr(1), "1", "0")}
        setAcceptAbsentDifferentAttr = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    'システム名の種別
    Private Sub getSystemNameKind(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=4"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Values 0 to 4 map to the five kinds; any other value matches no Case and leaves the
            ' field unchanged.
            Select Case GetInteger(dtRecords(0)("DataI"))
                Case 0
                    Me.mSystemNameKind(1) = SystemNameKindKind.COMPUTER
                Case 1
                    Me.mSystemNameKind(1) = SystemNameKindKind.LOGONUSER
                Case 2
                    Me.mSystemNameKind(1) = SystemNameKindKind.LOGONDOMAIN
                Case 3
                    Me.mSystemNameKind(1) = SystemNameKindKind.SYSTEMID
                Case 4
                    Me.mSystemNameKind(1) = SystemNameKindKind.RemoteApp
            End Select
        End If
        dtRecords = Nothing
    End Sub
    Private Function setSystemNameKind(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=4"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        ' Writes the enum's numeric value, so the reader's 0 to 4 mapping restores it only if the
        ' enum values line up with those cases.
        Dim strValue() As String = {WKZn0, "4", CType(Me.mSystemNameKind(1), String)}
        setSystemNameKind = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '作業ログのフォーマット
    Private Sub getActionLogFormat(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "[ID]=" & WKZn0 & " AND [CodeI]=5"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Stored as a plain integer with no range check; setActionLogFormat writes it back
            ' unchanged as text.
            Me.mActionLogFormat(1) = GetInteger(dtRecords(0)("DataI"))
        End If
        dtRecords = Nothing
    End Sub
    Private Function setActionLogFormat(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]=" & WKZn0 & " AND " & _
            "[CodeI]=5"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {WKZn0, "5", CType(Me.mActionLogFormat(1), String)}
        setActionLogFormat = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
#End Region

    '執行後リストを無視する(デフォルト無視を行わない)
    Private Sub getDisregardAfterExecution(ByRef tblGeneral As DataTable)
        ' Flags under 'WKZ10' follow the same 1-means-True rule; with no row the field keeps its
        ' prior value.
        Dim strWhere As String = "" & _
            "[ID]='WKZ10' AND " & _
            "[CodeI]=100"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            Me.mDisregardAfterExecution(1) = GetInteger(dtRecords(0)("DataI")) = 1
        End If
        dtRecords = Nothing
    End Sub
    Private Function setDisregardAfterExecution(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ10' AND " & _
            "[CodeI]=100"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKZ10'", "100", IIf(Me.mDisregardAfterExecution(1), "1", "0")}
        setDisregardAfterExecution = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '返還を減算するか
    Private Sub getSubtractCountRetuen(ByRef tblGeneral As DataTable)
        Dim strWhere As String = "" & _
            "[ID]='WKZ10' AND " & _
            "[CodeI]=101"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            ' Kept as a raw integer rather than a flag, so any stored number reaches the field as
            ' is and is written back as its text.
            Me.mSubtractCountRetuen(1) = GetInteger(dtRecords(0)("DataI"))
        End If
        dtRecords = Nothing
    End Sub
    Private Function setSubtractCountRetuen(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "" & _
            "[ID]='WKZ10' AND " & _
            "[CodeI]=101"
        Dim strColumns() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKZ10'", "101", CType(Me.mSubtractCountRetuen(1), String)}
        setSubtractCountRetuen = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strColumns, strValue, strWhere), GetSqlTextForInsertG(strColumns, strValue), Nothing)
        strColumns = Nothing
        strValue = Nothing
    End Function
    '他用紙リストを含める
    Private Sub getUseAnotherPaperRptVote(ByRef tblGeneral As DataTable)
        ' CodeI 201 under 'WKZ10' is read as a raw integer with no mapping applied; with no row
        ' the field is left unchanged.
        Dim strWhere As String = "" & _
            "[ID]='WKZ10' AND " & _
            "[CodeI]=201"
        Dim dtRecords() As DataRow = tblGeneral.Select(strWhere)
        If dtRecords.Length > 0 Then
            Me.mUseAnotherPaperRptVote(1) = GetInteger(dtRecords(0)("DataI"))
        End If
        dtRecords = Nothing
    End Sub

End Class
End Namespace
