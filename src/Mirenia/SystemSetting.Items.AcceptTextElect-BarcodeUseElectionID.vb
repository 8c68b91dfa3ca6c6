' Each setting in this region set is handled by a pair of routines. The get routine reads one row
' from an already loaded DataTable into element 1 of an m-prefixed array field. tblSencom rows are
' keyed by c_id and c_key; tblGeneral rows are keyed by ID and CodeI. The matching set routine
' builds column and value arrays in the same order, turns them into an UPDATE limited by the same
' key filter and an INSERT, and hands both texts to ExecuteSql with the shared command array and
' retry count. When no row matches, a get routine leaves its field as it was. Most numeric reads
' clamp negative results to zero.
Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

#Region "受理印の文字列（選挙全域）"
    Private Sub getAcceptTextElect(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        ' Never assigned, so it stays 0. Every buf(i) in the get routines of this file therefore
        ' reads only the first matching row, whatever the number of matches.
        Dim i As Integer

        ' The key literals here must equal those in setAcceptTextElect's strWhere and strVal, or a
        ' saved value would not be read back.
        buf = tblSencom.Select("[c_id]='80' AND [c_key]='9'")
        If (buf.Length > 0) Then
            mAcceptTextElect(1) = GetString(buf(i)("c_data"), mAcceptTextElect(1))
            If (mAcceptTextElect(1) IsNot Nothing) Then
                ' A stored "0" is the marker for no text and becomes Nothing. This mirrors the
                ' setter, which writes '0' whenever the text is Nothing or empty.
                If (mAcceptTextElect(1).Equals("0")) Then
                    mAcceptTextElect(1) = Nothing
                End If
            End If
        End If
        buf = Nothing
    End Sub
    ''' <summary>
    ''' Both SQL texts come from the same strCol/strVal pair, so the n-th column always receives the
    ''' n-th literal. The Boolean from ExecuteSql becomes the result.
    ''' </summary>
    Private Function setAcceptTextElect(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='80' AND [c_key]='9'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        ' Values are already SQL literals with quotes. c_skey is always '0', and the last slot
        ' (c_data) defaults to '0', the empty marker that getAcceptTextElect maps back to Nothing.
        Dim strVal() As String = {"'80'", "'9'", "'0'", "'0'"}

        If (Not String.IsNullOrEmpty(mAcceptTextElect(1))) Then
            ' strVal.Length - 1 is index 3, the c_data slot. It is replaced only for non-empty
            ' text, so "" and Nothing both save as '0'.
            strVal(strVal.Length - 1) = GetSqlStringValue(mAcceptTextElect(1))
        End If

        setAcceptTextElect = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "代替承諾書の用紙サイズ・用紙名称"
    Private Sub getPaperTextName(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Only c_id is filtered, so a c_id '94' row with any c_key qualifies, and the first one is
        ' used.
        buf = tblSencom.Select("[c_id]='94'")
        If (buf.Length > 0) Then
            mPaperTextName(1) = GetString(buf(i)("c_data"), mPaperTextName(1))
        End If
        buf = Nothing
    End Sub
    Private Function setPaperTextName(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' The WHERE also omits c_key, so the UPDATE applies to every c_id '94' row. A new row is
        ' written with c_key '01'.
        Dim strWhere As String = "[c_id]='94'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        ' Unlike the accept text, no '0' marker is substituted here; the field goes straight
        ' through GetSqlStringValue.
        Dim strVal() As String = {"'94'", "'01'", "'0'", GetSqlStringValue(mPaperTextName(1))}

        setPaperTextName = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "使用フォント名"
    Private Sub getFontName(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' The key '9B'/'03' is the same pair the setter's strWhere and strVal use, keeping read
        ' and write on one row.
        buf = tblSencom.Select("[c_id]='9B' AND [c_key]='03'")
        If (buf.Length > 0) Then
            mFontName(1) = GetString(buf(i)("c_data"), mFontName(1))
        End If
        buf = Nothing
    End Sub
    Private Function setFontName(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='9B' AND [c_key]='03'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strVal() As String = {"'9B'", "'03'", "'0'", GetSqlStringValue(mFontName(1))}

        setFontName = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "被選挙人名簿に印字する項目数"
    Private Sub getPlacePersonNumber(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' As with '94', the read filters on c_id alone, while the setter inserts with c_key '1'.
        buf = tblSencom.Select("[c_id]='35'")
        If (buf.Length > 0) Then
            mPlacePersonNumber(1) = GetInteger(buf(i)("c_data"), mPlacePersonNumber(1))
            ' Negative stored counts are clamped, e.g. a c_data that GetInteger yields as -3
            ' leaves the field at 0.
            If (mPlacePersonNumber(1) < 0) Then
                mPlacePersonNumber(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setPlacePersonNumber(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='35'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        ' The integer is saved as text, quoted by GetSqlStringValue, and parsed back by GetInteger
        ' on the next read.
        Dim strVal() As String = {"'35'", "'1'", "'0'", GetSqlStringValue(mPlacePersonNumber(1).ToString())}

        setPlacePersonNumber = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "追加人名機能：自動採番"
    Private Sub getPlaceAddCode(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' c_data holds up to four integers joined by "+", in the order town, Num1, Num2, Num3. For
        ' example, "12+3+0+5" gives 12, 3, 0 and 5.
        buf = tblSencom.Select("[c_id]='9C' AND [c_key]='01'")
        If (buf.Length > 0) Then
            Dim strText As String = GetString(buf(i)("c_data"))

            ' An empty string leaves all four fields unchanged.
            If (strText.Length > 0) Then
                Dim strValue() As String = strText.Split("+"c)

                ' String.Split returns at least one element, so the town part is always parsed
                ' once this point is reached.
                If (strValue.Length > 0) Then
                    mPlaceAddCodeTown(1) = GetInteger(strValue(0), mPlaceAddCodeTown(1))
                    If (mPlaceAddCodeTown(1) < 0) Then
                        mPlaceAddCodeTown(1) = 0
                    End If
                End If
                ' Each later part is read only if present. For "7+2", only town and Num1 change,
                ' Num2 and Num3 keep their prior values, and parts past the fourth are ignored.
                If (strValue.Length > 1) Then
                    mPlaceAddCodeNum1(1) = GetInteger(strValue(1), mPlaceAddCodeNum1(1))
                    If (mPlaceAddCodeNum1(1) < 0) Then
                        mPlaceAddCodeNum1(1) = 0
                    End If
                End If
                If (strValue.Length > 2) Then
                    mPlaceAddCodeNum2(1) = GetInteger(strValue(2), mPlaceAddCodeNum2(1))
                    If (mPlaceAddCodeNum2(1) < 0) Then
                        mPlaceAddCodeNum2(1) = 0
                    End If
                End If
                If (strValue.Length > 3) Then
                    mPlaceAddCodeNum3(1) = GetInteger(strValue(3), mPlaceAddCodeNum3(1))
                    If (mPlaceAddCodeNum3(1) < 0) Then
                        mPlaceAddCodeNum3(1) = 0
                    End If
                End If
            End If
        End If
        buf = Nothing
    End Sub
    ''' <summary>
    ''' Always writes all four parts. Any value of zero or below is written as "0", so town 12, Num1
    ''' 0, Num2 -1 and Num3 5 save as "12+0+0+5".
    ''' </summary>
    Private Function setPlaceAddCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='9C' AND [c_key]='01'"
        Dim strValue As String

        If (mPlaceAddCodeTown(1) > 0) Then
            strValue = mPlaceAddCodeTown(1).ToString()
        Else
            strValue = "0"
        End If
        If (mPlaceAddCodeNum1(1) > 0) Then
            strValue += "+" + mPlaceAddCodeNum1(1).ToString()
        Else
            strValue += "+0"
        End If
        If (mPlaceAddCodeNum2(1) > 0) Then
            strValue += "+" + mPlaceAddCodeNum2(1).ToString()
        Else
            strValue += "+0"
        End If
        If (mPlaceAddCodeNum3(1) > 0) Then
            strValue += "+" + mPlaceAddCodeNum3(1).ToString()
        Else
            strValue += "+0"
        End If

        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        ' The whole joined string becomes a single quoted c_data literal under key '9C'/'01'.
        Dim strVal() As String = {"'9C'", "'01'", "'0'", GetSqlStringValue(strValue)}

        setPlaceAddCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "関連人名機能：人名自動採番"
    Private Sub getPlaceRelationCode(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Shares c_id '9C' with the add-code and family-code rows; only c_key ('01', '02', '04')
        ' tells them apart, so these keys must stay distinct.
        buf = tblSencom.Select("[c_id]='9C' AND [c_key]='02'")
        If (buf.Length > 0) Then
            mPlaceRelationCode(1) = GetInteger(buf(i)("c_data"), mPlaceRelationCode(1))
            If (mPlaceRelationCode(1) < 0) Then
                mPlaceRelationCode(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setPlaceRelationCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='9C' AND [c_key]='02'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strVal() As String = {"'9C'", "'02'", "'0'", GetSqlStringValue(mPlaceRelationCode(1).ToString())}

        setPlaceRelationCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "世帯通し番号機能：人名自動採番"
    Private Sub getPlaceFamilyCode(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Same single-integer pattern as the relation code, under c_key '04'.
        buf = tblSencom.Select("[c_id]='9C' AND [c_key]='04'")
        If (buf.Length > 0) Then
            mPlaceFamilyCode(1) = GetInteger(buf(i)("c_data"), mPlaceFamilyCode(1))
            If (mPlaceFamilyCode(1) < 0) Then
                mPlaceFamilyCode(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setPlaceFamilyCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='9C' AND [c_key]='04'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strVal() As String = {"'9C'", "'04'", "'0'", GetSqlStringValue(mPlaceFamilyCode(1).ToString())}

        setPlaceFamilyCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "投票区数"
    Private Sub getPlacePollsCode(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Rows under c_id '00' carry their value in c_ad rather than c_data, so both this read and
        ' the setter's column list use c_ad.
        buf = tblSencom.Select("[c_id]='00' AND [c_key]='02'")
        If (buf.Length > 0) Then
            mPlacePollsCode(1) = GetInteger(buf(i)("c_ad"), mPlacePollsCode(1))
            If (mPlacePollsCode(1) < 0) Then
                mPlacePollsCode(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setPlacePollsCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='02'"
        ' c_data is left out of the column list, so the INSERT supplies only the four named
        ' columns.
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'02'", "'0'", GetSqlStringValue(mPlacePollsCode(1).ToString())}

        setPlacePollsCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "投票用紙の受付番号の登録数"
    Private Sub getCodeLenAccept(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Same c_ad pattern under key '00'/'06', clamped at zero.
        buf = tblSencom.Select("[c_id]='00' AND [c_key]='06'")
        If (buf.Length > 0) Then
            mCodeLenAccept(1) = GetInteger(buf(i)("c_ad"), mCodeLenAccept(1))
            If (mCodeLenAccept(1) < 0) Then
                mCodeLenAccept(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setCodeLenAccept(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='06'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'06'", "'0'", GetSqlStringValue(mCodeLenAccept(1).ToString())}

        setCodeLenAccept = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "区割り番号の登録桁数"
    Private Sub getCodeLenConstituency(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Same pattern under key '00'/'91'.
        buf = tblSencom.Select("[c_id]='00' AND [c_key]='91'")
        If (buf.Length > 0) Then
            mCodeLenConstituency(1) = GetInteger(buf(i)("c_ad"), mCodeLenConstituency(1))
            If (mCodeLenConstituency(1) < 0) Then
                mCodeLenConstituency(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setCodeLenConstituency(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='91'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'91'", "'0'", GetSqlStringValue(mCodeLenConstituency(1).ToString())}

        setCodeLenConstituency = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "開票区の登録桁数"
    Private Sub getCodeLenCounting(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Same pattern under key '00'/'92'.
        buf = tblSencom.Select("[c_id]='00' AND [c_key]='92'")
        If (buf.Length > 0) Then
            mCodeLenCounting(1) = GetInteger(buf(i)("c_ad"), mCodeLenCounting(1))
            If (mCodeLenCounting(1) < 0) Then
                mCodeLenCounting(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setCodeLenCounting(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='92'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'92'", "'0'", GetSqlStringValue(mCodeLenCounting(1).ToString())}

        setCodeLenCounting = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "共通人名抽出設定での投票区番号の登録桁数"
    Private Sub getCodeLenCommonPolls(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Same c_ad pattern under key '00'/'W8'.
        buf = tblSencom.Select("[c_id]='00' AND [c_key]='W8'")
        If (buf.Length > 0) Then
            mCodeLenCommonPolls(1) = GetInteger(buf(i)("c_ad"), mCodeLenAccept(1))
            If (mCodeLenCommonPolls(1) < 0) Then
                mCodeLenCommonPolls(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setCodeLenCommonPolls(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='W8'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'W8'", "'0'", GetSqlStringValue(mCodeLenCommonPolls(1).ToString())}

        setCodeLenCommonPolls = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "自宅通し番号機能：人名自動採番から除外する桁数offset1,2"
    ''' <summary>
    ''' Two rows make up this setting. Key '07' gives mPlaceHomeCode1, key '08' gives
    ''' mPlaceHomeCode2, and mPlaceHomeCode holds their sum. For example, 2 and 3 give 2, 3 and 5.
    ''' </summary>
    Private Sub getPlaceHomeCode(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        buf = tblSencom.Select("[c_id]='00' AND [c_key]='07'")
        If (buf.Length > 0) Then
            ' No second argument is passed here; a stored value of zero or below leaves all three
            ' fields unchanged and skips the '08' row entirely.
            Dim intCodeLen1 As Integer = GetInteger(buf(i)("c_ad"))

            If (intCodeLen1 > 0) Then
                mPlaceHomeCode1(1) = intCodeLen1

                ' buf is reused for the second lookup; the '07' rows are no longer needed.
                buf = tblSencom.Select("[c_id]='00' AND [c_key]='08'")
                If (buf.Length > 0) Then
                    ' The second argument is the old total minus the first length. If GetInteger
                    ' returns that argument, adding intCodeLen1 back restores the old total;
                    ' otherwise the total is first length plus the '08' value.
                    mPlaceHomeCode(1) = GetInteger(buf(i)("c_ad"), mPlaceHomeCode(1) - intCodeLen1) + intCodeLen1
                    mPlaceHomeCode2(1) = GetInteger(buf(i)("c_ad"))

                    'フォロー
                    If (mPlaceHomeCode(1) < 0) Then
                        ' A negative total arises when the '08' value is below minus the first
                        ' length, e.g. 2 and -5 give -3, and then all three fields reset together
                        ' to 0.
                        mPlaceHomeCode(1) = 0
                        mPlaceHomeCode1(1) = 0
                        mPlaceHomeCode2(1) = 0
                    End If
                End If
            End If
        End If
        buf = Nothing
    End Sub
    ''' <summary>
    ''' Only the two parts are stored; the total is rebuilt by getPlaceHomeCode on each read. The
    ''' '08' row is written only if the '07' write returned True. Otherwise the result is False and
    ''' '08' is untouched.
    ''' </summary>
    Private Function setPlaceHomeCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='07'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'07'", "'0'", GetSqlStringValue(mPlaceHomeCode1(1).ToString())}

        setPlaceHomeCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        If (setPlaceHomeCode) Then
            strWhere = "[c_id]='00' AND [c_key]='08'"
            ' Fresh arrays replace the ones used for '07', keeping column/value order paired for
            ' the '08' row.
            strCol = {"c_id", "c_key", "c_skey", "c_ad"}
            strVal = {"'00'", "'08'", "'0'", GetSqlStringValue(mPlaceHomeCode2(1).ToString())}
            setPlaceHomeCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        End If
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "連合会番号の登録桁数"
    Private Sub getCodeLenAssociation(ByRef tblSencom As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' Same c_ad pattern under key '00'/'AB', clamped at zero.
        buf = tblSencom.Select("[c_id]='00' AND [c_key]='AB'")
        If (buf.Length > 0) Then
            mCodeLenAssociation(1) = GetInteger(buf(i)("c_ad"), mCodeLenAssociation(1))
            If (mCodeLenAssociation(1) < 0) Then
                mCodeLenAssociation(1) = 0
            End If
        End If
        buf = Nothing
    End Sub
    Private Function setCodeLenAssociation(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[c_id]='00' AND [c_key]='AB'"
        Dim strCol() As String = {"c_id", "c_key", "c_skey", "c_ad"}
        Dim strVal() As String = {"'00'", "'AB'", "'0'", GetSqlStringValue(mCodeLenAssociation(1).ToString())}

        setCodeLenAssociation = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateS(strCol, strVal, strWhere), GetSqlTextForInsertS(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "システム区分"
    Private Sub getSystemData(ByRef tblGeneral As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' This and the routines below read tblGeneral, whose key is ID plus a numeric CodeI. CodeI
        ' is compared unquoted, unlike the string keys of tblSencom.
        buf = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=0")
        If (buf.Length > 0) Then
            Dim intID As Integer

            intID = GetInteger(buf(i)("DataI"))

            ' DataI values 2, 3, 4, 5 and 8 select named kinds. Every other value, including 0, 1,
            ' 6 and 7, selects 一般.
            Select Case (intID)
                Case 2                                          '農業委員会
                    mSystemData(1) = SystemDataKind.農業委員会

                Case 3                                          '海区
                    mSystemData(1) = SystemDataKind.海区

                Case 4                                          '財産区
                    mSystemData(1) = SystemDataKind.財産区

                Case 5                                          '土地改良区
                    mSystemData(1) = SystemDataKind.土地改良区

                Case 8                                          '署名簿
                    mSystemData(1) = SystemDataKind.署名簿

                Case Else                                       '一般
                    mSystemData(1) = SystemDataKind.一般

            End Select
        End If
        buf = Nothing
    End Sub
    Private Function setSystemData(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=0"
        Dim strCol() As String = {"ID", "CodeI", "DataI"}
        ' The kind is stored as its enum integer; the getter recognises only 2, 3, 4, 5 and 8 as
        ' kinds other than 一般.
        Dim strVal() As String = {"'WKU00'", "0", CInt(mSystemData(1)).ToString()}

        ' The G builders are used in place of the S builders because this row lives in the general
        ' table's ID/CodeI/DataI layout.
        setSystemData = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strCol, strVal, strWhere), GetSqlTextForInsertG(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "プリンタ障害時の代客投函済み証明の使用"
    Private Sub getReplacePenalty(ByRef tblGeneral As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' One CodeI 1 row carries both the text in DataS and the on/off flag in DataI.
        buf = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=1")
        If (buf.Length > 0) Then
            mReplacePenaltyText(1) = GetString(buf(i)("DataS"))

            ' The flag is True only when DataI is exactly 1; 0, 2 or any other value means False.
            mReplacePenalty(1) = (GetInteger(buf(i)("DataI")) = 1)
        End If
        buf = Nothing
    End Sub
    Private Function setReplacePenalty(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=1"
        Dim strCol() As String = {"ID", "CodeI", "DataS", "DataI"}
        ' The flag is written back as "1" or "0", the two values the getter distinguishes.
        Dim strVal() As String = {"'WKU00'", "1", GetSqlStringValue(mReplacePenaltyText(1)), IIf(mReplacePenalty(1), "1", "0")}

        setReplacePenalty = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strCol, strVal, strWhere), GetSqlTextForInsertG(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "候補者得票入力の画面遷移制御テキストフレーム"
    Private Sub getDefaultVoteCode(ByRef tblGeneral As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' CodeI 2 stores only a string in DataS; DataI is neither read here nor written by the
        ' setter.
        buf = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=2")
        If (buf.Length > 0) Then
            mDefaultVoteCode(1) = GetString(buf(i)("DataS"), Nothing)
        End If
        buf = Nothing
    End Sub
    Private Function setDefaultVoteCode(ByRef strComputerName As String, ByRef dbCommand() As Common.DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=2"
        Dim strCol() As String = {"ID", "CodeI", "DataS"}
        Dim strVal() As String = {"'WKU00'", "2", GetSqlStringValue(mDefaultVoteCode(1))}

        setDefaultVoteCode = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strCol, strVal, strWhere), GetSqlTextForInsertG(strCol, strVal), Nothing)
        strCol = Nothing
        strVal = Nothing
    End Function
#End Region

#Region "投票用紙の選挙会ID使用制御"
    Private Sub getBarcodeUseElectionID(ByRef tblGeneral As DataTable)
        Dim buf() As DataRow
        Dim i As Integer

        ' CodeI 3 holds the choice as an integer in DataI.
        buf = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=3")
        If (buf.Length > 0) Then
            Dim enumData As UseIDKind

            ' Assigning the Integer from GetInteger straight to an enum variable compiles only
            ' with Option Strict off. The second argument passed is 1.
            enumData = GetInteger(buf(i)("DataI"), 1)

            ' NONE and SELECTALL are kept as read. Any other stored integer is normalised to
            ' ALWAYS, so out-of-range values never reach mBarcodeUseElectionID.
            Select Case (enumData)
                Case (UseIDKind.NONE)           '無し
                    mBarcodeUseElectionID(1) = UseIDKind.NONE

                Case (UseIDKind.SELECTALL)      'セレクトオールのみ
                    mBarcodeUseElectionID(1) = UseIDKind.SELECTALL

                Case Else                       '常時
                    mBarcodeUseElectionID(1) = UseIDKind.ALWAYS

            End Select
        End If
        buf = Nothing
    End Sub
#End Region

End Class
End Namespace
