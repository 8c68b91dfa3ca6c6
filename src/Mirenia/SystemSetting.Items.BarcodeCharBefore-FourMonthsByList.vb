' Loads and saves one group of system settings. Each setting is a row in a general settings table,
' keyed by ID 'WKU00' and a numeric CodeI. Each get method filters a DataTable the caller has
' already loaded for its key. If a row matches, it copies DataI or DataS into element 1 of the
' matching member array; if none matches, the current value stays. Each set method builds parallel
' field and value arrays from that same element. It hands ExecuteSql both an UPDATE text and an
' INSERT text built from those arrays and returns ExecuteSql's result. A get and its set must use
' the same CodeI, column and encoding, or a saved value will not read back.
Option Strict On
Option Explicit On

Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

    ''' <summary>
    ''' Saves mBarcodeUseElectionID(1) under CodeI 3 as a CInt value in DataI. No get method for
    ''' CodeI 3 appears in this file.
    ''' </summary>
    Private Function setBarcodeUseElectionID(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        ' The WHERE text and the first two field values name the same key. This lets the INSERT
        ' text create exactly the row the UPDATE text targets.
        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=3"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        ' Entries in strValue are SQL literal text, not raw values. The ID therefore carries its
        ' own quotes, while numbers go in bare.
        Dim strValue() As String = {"'WKU00'", "3", CInt(mBarcodeUseElectionID(1)).ToString}
        Dim blnRet As Boolean

        ' The command array and retry count pass straight through from the caller. The Boolean
        ' returned here is the method's whole result.
        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        ' Clearing the local arrays only drops their references. It has no effect on the value
        ' returned.
        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the text stored before a barcode from DataS of the CodeI 4 row.
    ''' </summary>
    Private Sub getBarcodeCharBefore(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        ' DataTable.Select returns an empty array, not Nothing, when no row matches. The Length
        ' check is therefore the only guard needed. If duplicate rows exist, only the first one is
        ' used.
        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=4")
        If drwGeneral.Length > 0 Then
            mBarcodeCharBefore(1) = GetString(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes mBarcodeCharBefore(1) into DataS of CodeI 4. The text goes through GetSqlStringValue
    ''' so it lands in the statement as a literal.
    ''' </summary>
    Private Function setBarcodeCharBefore(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=4"
        Dim strField() As String = {"ID", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU00'", "4", GetSqlStringValue(mBarcodeCharBefore(1))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Same pattern as the "before" text, using CodeI 5 and DataS.
    ''' </summary>
    Private Sub getBarcodeCharAfter(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=5")
        If drwGeneral.Length > 0 Then
            mBarcodeCharAfter(1) = GetString(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Saves the "after" text to DataS of CodeI 5. The key must stay 5 to match
    ''' getBarcodeCharAfter.
    ''' </summary>
    Private Function setBarcodeCharAfter(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=5"
        Dim strField() As String = {"ID", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU00'", "5", GetSqlStringValue(mBarcodeCharAfter(1))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Booleans are stored as integers. Only a DataI of exactly 1 reads as True; 0, 2, -1 or any
    ''' other integer reads as False.
    ''' </summary>
    Private Sub getForMnthErsn(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=6")
        If drwGeneral.Length > 0 Then
            mForMnthErsn(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes the CodeI 6 flag as DataI 1 or 0, the only two values its reader distinguishes.
    ''' </summary>
    Private Function setForMnthErsn(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=6"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        ' IIf returns Object, and Option Strict On forbids an implicit narrowing to String, so
        ' CStr is required. True becomes "1" and False becomes "0".
        Dim strValue() As String = {"'WKU00'", "6", CStr(IIf(mForMnthErsn(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 7 flag, which is True only when DataI is 1.
    ''' </summary>
    Private Sub getAcceptTicket(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=7")
        If drwGeneral.Length > 0 Then
            mAcceptTicket(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Stores mAcceptTicket(1) as DataI 1 or 0 under CodeI 7.
    ''' </summary>
    Private Function setAcceptTicket(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=7"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "7", CStr(IIf(mAcceptTicket(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the text in DataS of CodeI 8 unchanged into mPrtDateFormat(1). Its content is not
    ''' checked here.
    ''' </summary>
    Private Sub getPrtDateFormat(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=8")
        If drwGeneral.Length > 0 Then
            mPrtDateFormat(1) = GetString(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Saves mPrtDateFormat(1) to DataS of CodeI 8 through GetSqlStringValue.
    ''' </summary>
    Private Function setPrtDateFormat(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=8"
        Dim strField() As String = {"ID", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU00'", "8", GetSqlStringValue(mPrtDateFormat(1))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Same as the CodeI 8 reader, but for the second format text under CodeI 9.
    ''' </summary>
    Private Sub getPrtDateFormatS(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=9")
        If drwGeneral.Length > 0 Then
            mPrtDateFormatS(1) = GetString(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes mPrtDateFormatS(1) to DataS of CodeI 9.
    ''' </summary>
    Private Function setPrtDateFormatS(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=9"
        Dim strField() As String = {"ID", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU00'", "9", GetSqlStringValue(mPrtDateFormatS(1))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 10 flag. Only DataI = 1 gives True.
    ''' </summary>
    Private Sub getRevision(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=10")
        If drwGeneral.Length > 0 Then
            mRevision(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Stores mRevision(1) as 1 or 0 in DataI of CodeI 10.
    ''' </summary>
    Private Function setRevision(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=10"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "10", CStr(IIf(mRevision(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' One row holds two integers: DataI for the system code and DataS for the host code, which is
    ''' stored as text and parsed here.
    ''' </summary>
    Private Sub getRelationCode(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=11")
        If drwGeneral.Length > 0 Then
            ' The current value goes to GetInteger as its second argument. Any negative result is
            ' then forced to 0, so a stored -3 reads as 0.
            mRelationSystemCode(1) = GetInteger(drwGeneral(0)("DataI"), mRelationSystemCode(1))
            If mRelationSystemCode(1) < 0 Then mRelationSystemCode(1) = 0
            ' The host code is read from the text column DataS. A stored '15' becomes 15, and a
            ' negative result is clamped to 0 like the system code.
            mRelationHostCode(1) = GetInteger(drwGeneral(0)("DataS"), mRelationHostCode(1))
            If mRelationHostCode(1) < 0 Then mRelationHostCode(1) = 0
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes both codes into a single CodeI 11 row. For example, system code 2 and host code 15
    ''' are saved as DataI 2 and DataS '15'.
    ''' </summary>
    Private Function setRelationCode(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=11"
        Dim strField() As String = {"ID", "CodeI", "DataI", "DataS"}
        ' The host code is turned into text before GetSqlStringValue, because it lives in the
        ' string column DataS.
        Dim strValue() As String = {"'WKU00'", "11", mRelationSystemCode(1).ToString, GetSqlStringValue(mRelationHostCode(1).ToString)}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 12 flag; DataI 1 means True.
    ''' </summary>
    Private Sub getInvalidProcess(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=12")
        If drwGeneral.Length > 0 Then
            mInvalidProcess(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Stores mInvalidProcess(1) as DataI 1 or 0 under CodeI 12.
    ''' </summary>
    Private Function setInvalidProcess(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=12"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "12", CStr(IIf(mInvalidProcess(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Maps DataI of CodeI 15 to an enum value. The Case Else means any value other than 0 or 1,
    ''' such as 7, becomes NONE.
    ''' </summary>
    Private Sub getWayOfNoElection(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=15")
        If drwGeneral.Length > 0 Then
            Select Case GetInteger(drwGeneral(0)("DataI"))
                Case 0 : mWayOfNoElection(1) = WayOfNoElectionKind.COUNTING
                Case 1 : mWayOfNoElection(1) = WayOfNoElectionKind.CONSTITUENCY
                Case Else : mWayOfNoElection(1) = WayOfNoElectionKind.NONE
            End Select
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes the enum's integer value to DataI. getWayOfNoElection reads it back through its
    ''' 0/1/else mapping.
    ''' </summary>
    Private Function setWayOfNoElection(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=15"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "15", CInt(mWayOfNoElection(1)).ToString}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Maps DataI of CodeI 16 to one of four values.
    ''' </summary>
    Private Sub getAcceptOversea(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=16")
        If drwGeneral.Length > 0 Then
            ' There is no Case Else. A stored value outside 0 to 3, such as 4, leaves
            ' mAcceptOversea(1) unchanged instead of resetting it.
            Select Case GetInteger(drwGeneral(0)("DataI"))
                Case 0 : mAcceptOversea(1) = AcceptOverseaKind.不可
                Case 1 : mAcceptOversea(1) = AcceptOverseaKind.国政
                Case 2 : mAcceptOversea(1) = AcceptOverseaKind.国審
                Case 3 : mAcceptOversea(1) = AcceptOverseaKind.国政国審
            End Select
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Saves the enum's integer value to DataI of CodeI 16.
    ''' </summary>
    Private Function setAcceptOversea(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=16"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "16", CInt(mAcceptOversea(1)).ToString}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads CodeI 17, passing 0 as GetInteger's second argument.
    ''' </summary>
    Private Sub getUsePasswordZip(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=17")
        If drwGeneral.Length > 0 Then
            ' 1 maps to PasswordZip and 2 to Encryption. Any other value, including 0, falls to
            ' MDB.
            Select Case GetInteger(drwGeneral(0)("DataI"), 0)
                Case 1 : mUsePasswordZip(1) = UsePasswordZipKind.PasswordZip
                Case 2 : mUsePasswordZip(1) = UsePasswordZipKind.Encryption
                Case Else : mUsePasswordZip(1) = UsePasswordZipKind.MDB
            End Select
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Stores the integer value of mUsePasswordZip(1) under CodeI 17.
    ''' </summary>
    Private Function setUsePasswordZip(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=17"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "17", CInt(mUsePasswordZip(1)).ToString}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 18 flag; only DataI 1 is True.
    ''' </summary>
    Private Sub getBarcodeCount(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=18")
        If drwGeneral.Length > 0 Then
            mBarcodeCount(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes mBarcodeCount(1) as 1 or 0 in DataI of CodeI 18.
    ''' </summary>
    Private Function setBarcodeCount(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=18"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "18", CStr(IIf(mBarcodeCount(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 19 flag in the same 1-means-True form.
    ''' </summary>
    Private Sub getSearchElectorList(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=19")
        If drwGeneral.Length > 0 Then
            mSearchElectorList(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Stores mSearchElectorList(1) as DataI 1 or 0 under CodeI 19.
    ''' </summary>
    Private Function setSearchElectorList(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=19"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "19", CStr(IIf(mSearchElectorList(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Copies the DataS text of CodeI 20 into mRevisionPath(1) without checking it.
    ''' </summary>
    Private Sub getRevisionPath(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=20")
        If drwGeneral.Length > 0 Then
            mRevisionPath(1) = GetString(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Saves mRevisionPath(1) to DataS of CodeI 20 through GetSqlStringValue.
    ''' </summary>
    Private Function setRevisionPath(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=20"
        Dim strField() As String = {"ID", "CodeI", "DataS"}
        Dim strValue() As String = {"'WKU00'", "20", GetSqlStringValue(mRevisionPath(1))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 21 flag; only DataI 1 gives True.
    ''' </summary>
    Private Sub getAutoRestor(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=21")
        If drwGeneral.Length > 0 Then
            mAutoRestor(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes mAutoRestor(1) as 1 or 0 under CodeI 21.
    ''' </summary>
    Private Function setAutoRestor(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=21"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "21", CStr(IIf(mAutoRestor(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Unlike the other readers, this one hands the lookup to getFromGeneral. It passes the ID
    ''' already quoted as a literal and CodeI 22 as text.
    ''' </summary>
    Private Sub getAcceptShowSingle(ByRef tblGeneral As System.Data.DataTable)

        getFromGeneral(tblGeneral, "'WKU00'", "22", mAcceptShowSingle(1))

    End Sub

    ''' <summary>
    ''' Saves CodeI 22 through setToGeneral. This is the only method here that forwards
    ''' strComputerName.
    ''' </summary>
    Private Function setAcceptShowSingle(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU00'", "22", mAcceptShowSingle(1))

    End Function

    ''' <summary>
    ''' Both colour settings share CodeI 23 and differ only by CodeS: '1' for this one and '2' for
    ''' the F colour.
    ''' </summary>
    Private Sub getPersonalColorM(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        ' CodeS is compared as a string, so the number is turned into text and quoted inside the
        ' filter.
        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=23 AND [CodeS]='" & 1.ToString & "'")
        If drwGeneral.Length > 0 Then
            mPersonalColorM(1) = GetColor(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' CodeS appears in the WHERE text and in the field list. This keeps the M colour in its own
    ''' CodeI 23 row, apart from the F colour.
    ''' </summary>
    Private Function setPersonalColorM(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strCodeS As String = "'" & 1.ToString & "'"
        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=23 AND [CodeS]=" & strCodeS
        Dim strField() As String = {"ID", "CodeI", "CodeS", "DataS"}
        ' The text from GetSqlColorValue is wrapped in quotes here, so it enters the statement as
        ' a string literal in DataS.
        Dim strValue() As String = {"'WKU00'", "23", strCodeS, "'" & GetSqlColorValue(mPersonalColorM(1)) & "'"}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the F colour from the CodeI 23 row whose CodeS is '2', converting DataS with GetColor.
    ''' </summary>
    Private Sub getPersonalColorF(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=23 AND [CodeS]='" & 2.ToString & "'")
        If drwGeneral.Length > 0 Then
            mPersonalColorF(1) = GetColor(drwGeneral(0)("DataS"))
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Writes the F colour under CodeI 23 with CodeS '2'. The key must differ from
    ''' setPersonalColorM, or the two colours would overwrite each other.
    ''' </summary>
    Private Function setPersonalColorF(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strCodeS As String = "'" & 2.ToString & "'"
        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=23 AND [CodeS]=" & strCodeS
        Dim strField() As String = {"ID", "CodeI", "CodeS", "DataS"}
        Dim strValue() As String = {"'WKU00'", "23", strCodeS, "'" & GetSqlColorValue(mPersonalColorF(1)) & "'"}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 25 flag; DataI 1 means True.
    ''' </summary>
    Private Sub getAcceptDeputyByList(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=25")
        If drwGeneral.Length > 0 Then
            mAcceptDeputyByList(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

    ''' <summary>
    ''' Stores mAcceptDeputyByList(1) as DataI 1 or 0 under CodeI 25.
    ''' </summary>
    Private Function setAcceptDeputyByList(ByRef strComputerName As String, ByRef dbCommand() As System.Data.Common.DbCommand, ByRef intRetryCount As Integer) As Boolean

        Dim strWhere As String = "[ID]='WKU00' AND [CodeI]=25"
        Dim strField() As String = {"ID", "CodeI", "DataI"}
        Dim strValue() As String = {"'WKU00'", "25", CStr(IIf(mAcceptDeputyByList(1), "1", "0"))}
        Dim blnRet As Boolean

        blnRet = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(strField, strValue, strWhere), GetSqlTextForInsertG(strField, strValue), Nothing)

        strField = Nothing
        strValue = Nothing

        Return blnRet

    End Function

    ''' <summary>
    ''' Reads the CodeI 26 flag into mFourMonthsByList(1). Only DataI 1 gives True, and a missing
    ''' row leaves the current value as it was.
    ''' </summary>
    Private Sub getFourMonthsByList(ByRef tblGeneral As System.Data.DataTable)

        Dim drwGeneral() As System.Data.DataRow

        drwGeneral = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=26")
        If drwGeneral.Length > 0 Then
            mFourMonthsByList(1) = (GetInteger(drwGeneral(0)("DataI")) = 1)
        End If

        drwGeneral = Nothing

    End Sub

End Class
End Namespace
