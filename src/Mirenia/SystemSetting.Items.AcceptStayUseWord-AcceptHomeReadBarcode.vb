' Maps individual system settings to rows of a general-purpose settings table keyed by an ID group
' and a CodeI number, with integer values held in DataI and text in DataS. Each get routine
' filters an already loaded DataTable with DataTable.Select and copies the first matching row into
' element 1 of a member array. Each set routine turns element 1 back into column texts and hands
' ExecuteSql an UPDATE text limited by the same ID/CodeI filter, plus an INSERT text for the same
' columns. When no row matches, a get routine leaves its field unchanged. Two settings pack two
' flags into one DataI bit mask, and the other-database link is stored as its enum's integer.
Imports System.Data.Common

Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis


    '送り状に部署を設定する
    '送付先ラベルや住所ラベルを印刷する
    '住所ラベルを印刷する
    '現住所認定は見舞金等があれば印刷する
    '変更理由の入力を必須とする
    '発行枚数を記録する

    '印刷時に宣誓書ボタンを表示(年齢減少)
    '印刷時に宣誓書ボタンを表示(年齢増加)

    '区分の基本設定(全部)
    '区分の基本設定(ダブル)

    '世帯主の続柄分割の基本設定1
    '世帯主の続柄分割の基本設定2

    '許容無
    '許容無

    '送付情報入力時)仮住所　許容有
    '送付情報入力時）施設気付　許容有
    '送付情報入力時)住所印刷するデフォルトにする

    '入域・退域のとき前後の文字列
    '住所異動のとき前後の文字列

    '作成メニュー　個人番号表示する条件

    '依頼実行時の依頼バージョン

    '他DB接続
    Public Enum LinkOtherDBKind
        'なし
        NONE = 0
        'コスモス
        ACT = 2
        'イーツーエス
        ETOS = 1
    End Enum

    '不在者認定ではバーコード読み取り必須

    '汎用テーブルから取得
    Private Sub getFromGeneral(ByRef tblGeneral As DataTable, ByVal id As String, ByVal codeI As String, ByRef into As String)
        ' The filter is built by concatenation, so id must already carry its own quotes while
        ' codeI is compared as a bare number; callers pass "'WKU10'" and "28", giving [ID]='WKU10'
        ' AND [CodeI]=28.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]=" & id & " AND [CodeI]=" & codeI)
        ' Only the first matching row is used; with no match, into is never assigned, so the
        ' caller's variable keeps the value it already had.
        If (0 < dtr.Length) Then
            ' into is ByRef, so when a caller passes an array element such as
            ' mAcceptStayUseWord(1), that element itself receives the DataS text.
            into = GetString(dtr(0).Item("DataS"))
        End If
        dtr = Nothing
    End Sub

    '汎用テーブルへ設定
    Private Function setToGeneral(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer, ByVal id As String, ByVal codeI As String, ByVal value As Boolean) As Boolean
        ' Same ID/CodeI filter text as getFromGeneral, so a value read by that helper is written
        ' back to the very row it came from.
        Dim where As String = "[ID]=" & id & " AND [CodeI]=" & codeI

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' The Boolean is stored as the text 1 or 0 in DataI, so readers testing DataI = 1 and
        ' readers testing DataI <> 0 both interpret what this writes identically.
        Dim colValues() As String = New String() {id, codeI, IIf(value, "1", "0")}
        ' Both an UPDATE text restricted by where and an INSERT text for the same three columns go
        ' to ExecuteSql with the commands and retry count; its Boolean result is passed straight
        ' back to the caller.
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '汎用テーブルへ設定
    Private Function setToGeneral(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer, ByVal id As String, ByVal codeI As String, ByVal value As String) As Boolean
        ' This overload is chosen when the argument's static type is String and writes DataS
        ' instead of DataI; the filter and column order otherwise match the Boolean overload.
        Dim where As String = "[ID]=" & id & " AND [CodeI]=" & codeI

        Dim colNames() As String = New String() {"ID", "CodeI", "DataS"}
        ' Only the value passes through GetSqlStringValue; id and codeI enter the statement
        ' exactly as the caller supplied them.
        Dim colValues() As String = New String() {id, codeI, GetSqlStringValue(value)}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '入域・退域のとき前後の文字列
    Private Sub getAcceptStayUseWord(ByRef tblGeneral As DataTable)
        ' Settings 28 and 29 of group WKU10 go through the shared helpers, whereas every other
        ' setting below spells out the same filter and statements inline.
        getFromGeneral(tblGeneral, "'WKU10'", "28", mAcceptStayUseWord(1))
    End Sub
    '入域・退域のとき前後の文字列
    Private Function setAcceptStayUseWord(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' Writes element 1 back to the same WKU10/28 row that getAcceptStayUseWord reads, so a
        ' save followed by a reload returns the same text.
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "28", mAcceptStayUseWord(1))
    End Function
    '住所異動のとき前後の文字列
    Private Sub getAcceptPostUseWord(ByRef tblGeneral As DataTable)
        ' CodeI 29 under WKU10 is a different row from CodeI 29 under WKU00 used by
        ' getDivideDefaultName1, because the filter includes the ID as well as the number.
        getFromGeneral(tblGeneral, "'WKU10'", "29", mAcceptPostUseWord(1))
    End Sub
    '住所異動のとき前後の文字列
    Private Function setAcceptPostUseWord(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Return setToGeneral(strComputerName, dbCommand, intRetryCount, "'WKU10'", "29", mAcceptPostUseWord(1))
    End Function

    '送り状に部署を設定する
    Private Sub getAcceptUnitAction(ByRef tblGeneral As DataTable)
        ' Only DataI exactly 1 reads as True; a stored 2 or -1 reads as False here, while the
        ' settings tested with <> 0 further down would treat the same value as True.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=100")
        If (0 < dtr.Length) Then
            mAcceptUnitAction(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '送り状に部署を設定する
    Private Function setAcceptUnitAction(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=100"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' The flag is saved as 1 or 0, which the = 1 test on read turns back into the same
        ' Boolean.
        Dim colValues() As String = New String() {"'WKU10'", "100", IIf(mAcceptUnitAction(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '送付先ラベルや住所ラベルを印刷する
    Private Sub getAcceptPrintLabel(ByRef tblGeneral As DataTable)
        ' DataI for CodeI 101 is a bit mask rather than a single flag, so one row carries both
        ' label settings.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=101")
        If (0 < dtr.Length) Then
            ' The flags are tested independently: DataI 6 sets both True, 4 sets only the address
            ' label, 2 only the send label, and 0 or 1 leaves both False.
            Dim value As Integer = GetInteger(dtr(0).Item("DataI"), 0)
            mAcceptPrintSendLabel(1) = (value And 2) = 2
            mAcceptPrintAddressLabel(1) = (value And 4) = 4
        End If
        dtr = Nothing
    End Sub
    '送付先ラベルや住所ラベルを印刷する
    Private Function setAcceptPrintLabel(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' The mask is rebuilt from zero on each save, so any bit other than 2 and 4 in the stored
        ' value is dropped; a stored 7 with both flags still True is written back as 6.
        Dim value As Integer = 0
        If mAcceptPrintSendLabel(1) Then
            value = value Or 2
        End If
        If mAcceptPrintAddressLabel(1) Then
            value = value Or 4
        End If

        Dim where As String = "[ID]='WKU10' AND [CodeI]=101"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' The combined mask is written as its decimal text, e.g. both flags on gives "6".
        Dim colValues() As String = New String() {"'WKU10'", "101", value.ToString}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '現住所認定は見舞金等があれば印刷する
    Private Sub getAcceptPrintCertificateHome(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=102")
        If (0 < dtr.Length) Then
            ' Any nonzero DataI counts as True for this setting, unlike the strict = 1 test used
            ' for CodeI 100 and 103 to 106.
            mAcceptPrintCertificateHome(1) = GetInteger(dtr(0).Item("DataI")) <> 0
        End If
        dtr = Nothing
    End Sub
    '現住所認定は見舞金等があれば印刷する
    Private Function setAcceptPrintCertificateHome(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=102"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' Save writes only 1 or 0, so a nonzero value other than 1 that was read as True becomes 1
        ' after the first save.
        Dim colValues() As String = New String() {"'WKU10'", "102", IIf(mAcceptPrintCertificateHome(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '変更理由の入力を必須とする
    Private Sub getAcceptReasonEnterAction(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=103")
        If (0 < dtr.Length) Then
            ' Strict = 1 test as for CodeI 100; a row with DataI 0 or any other value leaves the
            ' flag False.
            mAcceptReasonEnterAction(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '変更理由の入力を必須とする
    Private Function setAcceptReasonEnterAction(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=103"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' Written as 1 or 0 into the WKU10/103 row, matching the filter in the where clause above.
        Dim colValues() As String = New String() {"'WKU10'", "103", IIf(mAcceptReasonEnterAction(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '発行枚数を記録する
    Private Sub getAcceptUseCountPrint(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=104")
        If (0 < dtr.Length) Then
            ' Strict = 1 test; CodeI 104 is read and written only by this pair.
            mAcceptUseCountPrint(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '発行枚数を記録する
    Private Function setAcceptUseCountPrint(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=104"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "104", IIf(mAcceptUseCountPrint(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function


    '印刷時に宣誓書ボタンを表示(年齢減少)
    Private Sub getPrintOathButtonBefore(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=105")
        If (0 < dtr.Length) Then
            ' CodeI 105 holds the age-decrease oath button flag with the strict = 1 rule.
            mPrintOathButtonBefore(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '印刷時に宣誓書ボタンを表示(年齢減少)
    Private Function setPrintOathButtonBefore(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=105"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "105", IIf(mPrintOathButtonBefore(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '印刷時に宣誓書ボタンを表示(年齢増加)
    Private Sub getPrintOathButtonAbsent(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=106")
        If (0 < dtr.Length) Then
            ' CodeI 106 holds the age-increase counterpart, read the same strict way as 105.
            mPrintOathButtonAbsent(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '印刷時に宣誓書ボタンを表示(年齢増加)
    Private Function setPrintOathButtonAbsent(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=106"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "106", IIf(mPrintOathButtonAbsent(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function


    '区分の基本設定
    Private Sub getDivideDefault(ByRef tblGeneral As DataTable)
        ' CodeI 110 uses the same two-bit layout as CodeI 101: 2 for the "all" default and 4 for
        ' the "double" default.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=110")
        If (0 < dtr.Length) Then
            ' For example DataI 2 makes only the "all" default True, 4 only the "double" default,
            ' and 6 both.
            Dim value As Integer = GetInteger(dtr(0).Item("DataI"), 0)
            '全部
            mDivideDefaultAll(1) = (value And 2) = 2
            'ダブル
            mDivideDefaultDouble(1) = (value And 4) = 4
        End If
        dtr = Nothing
    End Sub
    '区分の基本設定
    Private Function setDivideDefault(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        ' As with CodeI 101, the mask starts at zero, so only bits 2 and 4 survive a save whatever
        ' else was stored.
        Dim value As Integer = 0
        '全部
        If mDivideDefaultAll(1) Then
            value = value Or 2
        End If
        'ダブル
        If mDivideDefaultDouble(1) Then
            value = value Or 4
        End If

        Dim where As String = "[ID]='WKU10' AND [CodeI]=110"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "110", value.ToString}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '世帯主の続柄分割の基本設定1
    Private Sub getDivideDefaultName1(ByRef tblGeneral As DataTable)
        ' Unlike its neighbours this setting lives in group WKU00 at CodeI 29, while the second
        ' default name lives at WKU10/112.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU00' AND [CodeI]=29")
        If (0 < dtr.Length) Then
            mDivideDefaultName1(1) = GetString(dtr(0).Item("DataS"))
        End If
        dtr = Nothing
    End Sub
    '世帯主の続柄分割の基本設定1
    Private Function setDivideDefaultName1(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU00' AND [CodeI]=29"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataS"}
        ' The ID literal here must stay 'WKU00' to match both the where clause and the reader;
        ' changing one without the others would write a row the get routine never finds.
        Dim colValues() As String = New String() {"'WKU00'", "29", GetSqlStringValue(mDivideDefaultName1(1))}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '世帯主の続柄分割の基本設定2
    Private Sub getDivideDefaultName2(ByRef tblGeneral As DataTable)
        ' Text default read from DataS at WKU10/112; no numeric conversion takes place.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=112")
        If (0 < dtr.Length) Then
            mDivideDefaultName2(1) = GetString(dtr(0).Item("DataS"))
        End If
        dtr = Nothing
    End Sub
    '世帯主の続柄分割の基本設定2
    Private Function setDivideDefaultName2(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=112"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataS"}
        ' Text passes through GetSqlStringValue before it enters the UPDATE and INSERT texts.
        Dim colValues() As String = New String() {"'WKU10'", "112", GetSqlStringValue(mDivideDefaultName2(1))}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function


    '許容無
    Private Sub getAcceptBefAgeBefore(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=113")
        If (0 < dtr.Length) Then
            ' CodeI 113 uses the strict = 1 test.
            mAcceptBefAgeBefore(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '許容無
    Private Function setAcceptBefAgeBefore(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=113"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "113", IIf(mAcceptBefAgeBefore(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '許容無
    Private Sub getAcceptAftAgeAbsent(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=114")
        If (0 < dtr.Length) Then
            ' CodeI 114 uses the strict = 1 test, like 113.
            mAcceptAftAgeAbsent(1) = GetInteger(dtr(0).Item("DataI")) = 1
        End If
        dtr = Nothing
    End Sub
    '許容無
    Private Function setAcceptAftAgeAbsent(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=114"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "114", IIf(mAcceptAftAgeAbsent(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '送付情報入力時)仮住所　許容無
    Private Sub getAcceptPrintSendStay(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=115")
        If (0 < dtr.Length) Then
            ' From CodeI 115 onward the flags in this block read any nonzero DataI as True.
            mAcceptPrintSendStay(1) = GetInteger(dtr(0).Item("DataI")) <> 0
        End If
        dtr = Nothing
    End Sub
    '送付情報入力時)仮住所　許容無
    Private Function setAcceptPrintSendStay(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=115"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' Saved as 1 or 0, which the <> 0 test on read maps back to the same Boolean.
        Dim colValues() As String = New String() {"'WKU10'", "115", IIf(mAcceptPrintSendStay(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '送付情報入力時）施設気付　許容無
    Private Sub getAcceptPrintSendInstitution(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=116")
        If (0 < dtr.Length) Then
            ' CodeI 116 follows the same nonzero rule as 115.
            mAcceptPrintSendInstitution(1) = GetInteger(dtr(0).Item("DataI")) <> 0
        End If
        dtr = Nothing
    End Sub
    '送付情報入力時）施設気付　許容無
    Private Function setAcceptPrintSendInstitution(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=116"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "116", IIf(mAcceptPrintSendInstitution(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '送付情報入力時)住所印刷するデフォルトにする
    Private Sub getAcceptPrintSendPost(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=117")
        If (0 < dtr.Length) Then
            ' CodeI 117 follows the same nonzero rule; save writes 1 or 0.
            mAcceptPrintSendPost(1) = GetInteger(dtr(0).Item("DataI")) <> 0
        End If
        dtr = Nothing
    End Sub
    '送付情報入力時)住所印刷するデフォルトにする
    Private Function setAcceptPrintSendPost(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=117"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        Dim colValues() As String = New String() {"'WKU10'", "117", IIf(mAcceptPrintSendPost(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function


    '作成メニュー　個人番号表示する条件
    Private Sub getShowPersonNumberBefore(ByRef tblGeneral As DataTable)
        ' WKUn0 is concatenated into the filter exactly like the quoted literals used elsewhere,
        ' so its text is what decides which ID group this row belongs to.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]=" & WKUn0 & " AND [CodeI]=118")
        If (0 < dtr.Length) Then
            mShowPersonNumberBefore(1) = GetInteger(dtr(0).Item("DataI")) <> 0
        End If
        dtr = Nothing
    End Sub
    '作成メニュー　個人番号表示する条件
    Private Function setShowPersonNumberBefore(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]=" & WKUn0 & " AND [CodeI]=118"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' WKUn0 is also stored as the ID column value, so the inserted row carries the same key
        ' that the filter and getShowPersonNumberBefore look for.
        Dim colValues() As String = New String() {WKUn0, "118", IIf(mShowPersonNumberBefore(1), "1", "0")}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '依頼実行時の依頼バージョン
    Private Sub getDivRequestVersion(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=120")
        If (0 < dtr.Length) Then
            ' The version is kept as DataS text, so whatever string was saved comes back
            ' unchanged, with no parsing on read.
            mDivRequestVersion(1) = GetString(dtr(0).Item("DataS"))
        End If
        dtr = Nothing
    End Sub
    '依頼実行時の依頼バージョン
    Private Function setDivRequestVersion(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=120"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataS"}
        ' The version text goes through GetSqlStringValue like the other text settings.
        Dim colValues() As String = New String() {"'WKU10'", "120", GetSqlStringValue(mDivRequestVersion(1))}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '他DB
    Private Sub getLinkOtherDB(ByRef tblGeneral As DataTable)
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=121")
        If (0 < dtr.Length) Then
            ' The stored integer is mapped to the enum explicitly rather than cast, so an unknown
            ' value cannot produce an undefined member.
            Select Case GetInteger(dtr(0).Item("DataI"), 0)
                Case 1
                    mLinkOtherDB(1) = LinkOtherDBKind.ETOS
                Case 2
                    mLinkOtherDB(1) = LinkOtherDBKind.ACT
                ' Any other number, such as 0 or 3, reads as NONE; a missing row leaves the field
                ' as it was.
                Case Else
                    mLinkOtherDB(1) = LinkOtherDBKind.NONE
            End Select
        End If
        dtr = Nothing
    End Sub
    '他DB
    Private Function setLinkOtherDB(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, ByRef intRetryCount As Integer) As Boolean
        Dim where As String = "[ID]='WKU10' AND [CodeI]=121"

        Dim colNames() As String = New String() {"ID", "CodeI", "DataI"}
        ' The enum is saved as its integer (NONE 0, ETOS 1, ACT 2), which the Select Case above
        ' maps back to the same member.
        Dim colValues() As String = New String() {"'WKU10'", "121", CInt(mLinkOtherDB(1)).ToString}
        Dim ret As Boolean = ExecuteSql(dbCommand, intRetryCount, GetSqlTextForUpdateG(colNames, colValues, where), GetSqlTextForInsertG(colNames, colValues), Nothing)
        colNames = Nothing
        colValues = Nothing
        Return ret
    End Function

    '不在者認定ではバーコード読み取り必須
    Private Sub getAcceptHomeReadBarcode(ByRef tblGeneral As DataTable)
        ' Flag at WKU10/122, read from DataI.
        Dim dtr() As DataRow = tblGeneral.Select("[ID]='WKU10' AND [CodeI]=122")
        If (0 < dtr.Length) Then
            ' Any nonzero DataI reads as True here, consistent with the nonzero rule used for
            ' CodeI 115 to 118.
            mAcceptHomeReadBarcode(1) = GetInteger(dtr(0).Item("DataI")) <> 0
        End If
        dtr = Nothing
    End Sub

End Class
End Namespace
