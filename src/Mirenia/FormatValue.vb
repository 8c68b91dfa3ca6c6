' Converts dates between Gregorian and Japanese-era text, parses and formats integers and other
' numbers, and normalizes half-width katakana for search, either in memory or as SQL. An instance
' holds two DateTimeFormatInfo objects, en-US with a Gregorian calendar and ja-JP with a Japanese
' calendar, plus two parallel era tables. The constructor seeds those tables, and GetFormatData
' can replace them from the 和暦マスタ table; GetFormatData also fills the era-character sets that
' hasEraName and IsMatchDate rely on. Parsing tries Gregorian text first, then the Japanese
' calendar with 元年 rewritten as 1年, then culJP's own parser; formatting runs through culJP and
' then convartJPText to restore 元年. The focus handlers call these methods through AppGlobal.Format
' rather than Me, and the kana rules come from a database view or from a built-in table.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Mirenia
''' <summary>
''' データを指定書式に従い変換するメソッドを提供します。
''' </summary>
''' <remarks></remarks>
Public Class FormatValue

    ''' <summary>
    ''' Under FormatJP's Japanese calendar, "g" is the era name and "y" the year within the era. The
    ''' GG patterns are used with FormatGG, and GGDATE_NUMBER output is what the constructor and
    ''' DateToIntGG turn into yyyyMMdd integers.
    ''' </summary>
    Public Const JPDATE_NORMAL As String = "gy年M月d日"
    Public Const JPDATE_SLASH As String = "gy/M/d"
    Public Const GGDATE_SLASH As String = "yyyy/MM/dd"
    Public Const GGDATE_NUMBER As String = "yyyyMMdd"
    Public Const TIME_COLON As String = "HH:mm:ss"
    Public Const TIME_NUMBER As String = "HHmmss"
    Public Const TIMES_COLON As String = "HH:mm"
    Public Const TIMES_NUMBER As String = "HHmm"

    ''' <summary>
    ''' Japanese-calendar formatting, used for the fallback parse of era text and for era lookups
    ''' such as GetEra, GetEraName and Calendar.GetYear.
    ''' </summary>
    Private FormatJP As DateTimeFormatInfo
    ''' <summary>
    ''' en-US formatting with its calendar forced to Gregorian. Every Gregorian parse, format and
    ''' integer parse in the class goes through it, and its DateSeparator is inserted when digit
    ''' strings are split into dates.
    ''' </summary>
    Public FormatGG As DateTimeFormatInfo
    ''' <summary>
    ''' Parallel tables with one entry per era at the same index. FormatDataJPI holds {era number,
    ''' first day as a yyyyMMdd integer}, and FormatDataJPS holds {era name, initial letter}.
    ''' Lookups read both lists with one index, so they must keep the same length and order.
    ''' </summary>
    Public FormatDataJPI, FormatDataJPS As System.Collections.ArrayList

#Region "独自日付文字列処理"
    ''' <summary>
    ''' Supplies the era-aware formatting and parsing (ToJpEra2019, ParseEra2019, TryParseEra2019,
    ''' IsEra2019Date). Its EraInfo is rebuilt from the era tables in GetFormatData.
    ''' </summary>
    Private culJP As JapaneseCulture
    ''' <summary>
    ''' Text spliced into regex character classes: every era initial in lower then upper case, and
    ''' the first character of each era name. Only GetFormatData fills these, appending on each
    ''' call.
    ''' </summary>
    Private eraNamesAlphabetical, wEraNamesJapanese As String
    Private Const REPLACE_JP_FIRSTYEAR_FOOTER As Char = "年"c
    Private Const REPLACE_JP_FIRSTYEAR_TEXT As String = "元年"
    Private Const REPLACE_JP_FIRSTYEAR_NUMBER As String = "1年"
    ''' <summary>
    ''' Matches optional whitespace captured as emp, an optional leading zero and then 1年. The
    ''' replacement keeps the whitespace and writes 元年, so once convartJPText puts the era prefix P
    ''' in front, "P 01年" becomes "P 元年".
    ''' </summary>
    Private Const REPLACE_JP_FIRSTYEAR_REGEX_OLD As String = "(?<emp>\s*)(0?)1年"
    Private Const REPLACE_JP_FIRSTYEAR_REGEX_NEW As String = "${emp}元年"
#End Region

    ''' <summary>
    ''' Builds both format objects and seeds four era rows. If the runtime's Japanese calendar knows
    ''' more eras than were seeded, it then scans forward day by day from the last seeded era's
    ''' first day to find where the next era begins.
    ''' </summary>
    Public Sub New()

        '直接の変換用フォーマットオブジェクトを作成
        'AD処理値 GGオブジェクト 常時カレンダーを西暦に設定
        Dim gg As New CultureInfo("en-US", False)
        ' Passing False ignores the user's regional overrides, so separators and patterns are the
        ' culture defaults.
        FormatGG = gg.DateTimeFormat
        FormatGG.Calendar = New GregorianCalendar

        'AD処理値 JPオブジェクト 常時カレンダーを和暦に設定
        Dim jp As New CultureInfo("ja-JP", False)
        ' With JapaneseCalendar set, "g" and "y" yield the era name and the era year when this
        ' object formats dates.
        FormatJP = jp.DateTimeFormat
        FormatJP.Calendar = New JapaneseCalendar

#Region "独自日付文字列処理"
        '文字列定義の初期化
        culJP = New JapaneseCulture(FormatJP)

#End Region

        '和暦→西暦 変換テーブルの作成
        FormatDataJPI = New ArrayList
        ' The seeded era numbers 1 to 4 follow JapaneseCalendar's own numbering, so GetEra results
        ' can be compared directly with column 0 of FormatDataJPI.
        FormatDataJPS = New ArrayList

        '明治元年１月２５日
        FormatDataJPI.Add(New Integer() {1, 18680125})
        FormatDataJPS.Add(New String() {"明治", "M"})

        '大正元年７月３０日
        FormatDataJPI.Add(New Integer() {2, 19120730})
        FormatDataJPS.Add(New String() {"大正", "T"})

        '昭和元年１２月２５日
        FormatDataJPI.Add(New Integer() {3, 19261225})
        FormatDataJPS.Add(New String() {"昭和", "S"})

        '平成元年１月８日
        FormatDataJPI.Add(New Integer() {4, 19890108})
        FormatDataJPS.Add(New String() {"平成", "H"})


        '年号が最後まで追加されているか？
        If FormatDataJPI.Count < FormatJP.Calendar.Eras.Length Then
            Dim intNowEra() As Integer = DirectCast(FormatDataJPI.Item(FormatDataJPI.Count - 1), Integer())
            ' The last seeded start integer is rebuilt as yyyy/MM/dd text and parsed with
            ' FormatGG, giving the day the scan starts from.
            Dim dateNow As Date = ParseDate(IntDateSprit(intNowEra(1)))
            Dim intEra As Integer = intNowEra(0)
            Dim dateMax As Date = FormatJP.Calendar.MaxSupportedDateTime.Date
            ' Each step moves forward one day and asks for that day's era. Days still in the
            ' current era are skipped, so the first day with a different era number is the new
            ' era's first day.
            Do Until dateNow > dateMax
                dateNow = dateNow.AddDays(1)
                Dim intEraYear As Integer = FormatJP.Calendar.GetEra(dateNow)
                If intEraYear = intEra Then Continue Do
                Dim strEraJPS_Initial As String = FormatJP.GetAbbreviatedEraName(intEraYear)
                ' Tries the letters A to Z and keeps the first one that FormatJP.GetEra maps to
                ' the new era number. If no letter maps, the abbreviated era name stays as the
                ' initial.
                For intIndex As Integer = 0 To 25
                    Dim strChar As Char = Chr(65 + intIndex)
                    If FormatJP.GetEra(CStr(strChar)) = intEraYear Then
                        strEraJPS_Initial = CStr(strChar)
                        Exit For
                    End If
                Next

                ' The first day is stored as yyyyMMdd by formatting it with GGDATE_NUMBER and
                ' parsing the digits, matching the seeded rows' layout.
                FormatDataJPI.Add(New Integer() {intEraYear, ParseInteger(ToGG(dateNow, GGDATE_NUMBER))})
                FormatDataJPS.Add(New String() {FormatJP.GetEraName(intEraYear), strEraJPS_Initial})
                ' The scan only starts while the table is shorter than Calendar.Eras, and one
                ' addition brings it to at most that length. This test therefore ends the loop
                ' after the first new era is recorded.
                If FormatDataJPI.Count <= FormatJP.Calendar.Eras.Length Then
                    Exit Do
                End If
                intEra = intEraYear
            Loop
        End If
        Return
    End Sub

    ''' <summary>
    ''' ユーザーコントロール群GotFocusイベント用　決定された値から年号非表示の日付に文字列を編集する
    ''' </summary>
    ''' <param name="strInput"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ActionDateControlGotFocus(ByRef strInput As String) As String
        ' Nothing and empty strings are returned unchanged, which also keeps the last-character
        ' lookup below from indexing an empty string.
        If strInput Is Nothing Then
            Return strInput
        ElseIf strInput.Length < 1 Then
            Return strInput
        End If

        Dim strRet As String = strInput
        Dim strTextJP As String = strInput
        Dim D As DateTime = Nothing
        ' On success, the input's last character picks the precision: 年 keeps era and year, 月 adds
        ' the month, and anything else gives a full date. EraNameTextKind.NUMBER then swaps the
        ' era name for its era number from FormatDataJPI; with the seeded table, 平成 becomes 4.
        If AppGlobal.Format.TryParseDate(strRet, D) Then
            Select Case strRet(strRet.Length - 1)
                Case "年"c
                    strTextJP = AppGlobal.Format.ToJP(D, "gyy", Mirenia.EraNameTextKind.NUMBER)
                Case "月"c
                    strTextJP = AppGlobal.Format.ToJP(D, "gyyMM", Mirenia.EraNameTextKind.NUMBER)
                Case Else
                    strTextJP = AppGlobal.Format.ToJP(D, "gyyMMdd", Mirenia.EraNameTextKind.NUMBER)
            End Select
        End If

        Return strTextJP
    End Function

    ''' <summary>
    ''' ユーザーコントロール群LostFocusイベント用　文字列型から整形した日付文字列に変換する
    ''' </summary>
    ''' <param name="strInput"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ActionDateControlLostFocus(ByRef strInput As String) As String
        If strInput Is Nothing Then
            Return strInput
        ElseIf strInput.Length < 1 Then
            Return strInput
        End If

        Dim strRet As String = strInput
        Dim strTextJP As String = strInput

        Dim isFoundEra As Boolean = False
        ' Each era is tried in table order with five prefix spellings: the full name, its first
        ' character, the upper-case initial, the lower-case initial and the era number. The first
        ' spelling that yields a parseable date wins, and its text is returned at once.
        For intIndex As Integer = 0 To AppGlobal.Format.FormatDataJPI.Count - 1
            Dim intEraData As Integer() = DirectCast(AppGlobal.Format.FormatDataJPI(intIndex), Integer())
            Dim s_ As String() = DirectCast(AppGlobal.Format.FormatDataJPS(intIndex), String())

            Dim dGG As String = String.Empty
            isFoundEra = actionControlToDateText(strRet, s_(0), s_(0), dGG)
            If Not isFoundEra Then
                '元号の1文字目 + 数字 で行われた場合を確認
                If s_(0).Length > 1 Then
                    ' One-character names skip this attempt because the full-name attempt above
                    ' already covered that spelling.
                    isFoundEra = actionControlToDateText(strRet, CStr(s_(0)(0)), s_(0), dGG)
                End If
            End If
            If Not isFoundEra Then
                'イニシャルの大文字小文字に対応
                isFoundEra = actionControlToDateText(strRet, s_(1).ToUpper, s_(0), dGG)
            End If
            If Not isFoundEra Then
                'イニシャルの大文字小文字に対応
                isFoundEra = actionControlToDateText(strRet, s_(1).ToLower, s_(0), dGG)
            End If
            ' Digits are also tried as prefixes, so a numeric entry can be read as an era date
            ' before the Gregorian fallbacks below. This happens when its first digit is an era
            ' number and the rest has 2, 4 or 6 characters; with the seeded table, "40504" is read
            ' as era 4, year 05, month 04.
            If Not isFoundEra Then
                '元号の番号 + 数字 で行われた場合を確認
                isFoundEra = actionControlToDateText(strRet, intEraData(0).ToString, s_(0), dGG)
            End If

            If isFoundEra Then
                Return dGG
            End If
        Next

        ' When no era prefix matched, the whole string goes to TryParseDate and is formatted with
        ' NORMAL, so a first year comes out as 元年. The trailing character chooses the precision,
        ' as in the GotFocus handler.
        If Not isFoundEra Then
            Dim D As DateTime = Nothing
            If AppGlobal.Format.TryParseDate(strRet, D) Then
                Select Case strRet(strRet.Length - 1)
                    Case "年"c
                        strTextJP = AppGlobal.Format.ToJP(D, "gy年", EraNameTextKind.NORMAL)
                    Case "月"c
                        strTextJP = AppGlobal.Format.ToJP(D, "gy年M月", EraNameTextKind.NORMAL)
                    Case Else
                        strTextJP = AppGlobal.Format.ToJP(D, JPDATE_NORMAL, EraNameTextKind.NORMAL)
                End Select
                isFoundEra = True
            End If
        End If

        '4桁・6桁・8桁の数字は別途処理
        If Not isFoundEra And (strRet.Length = 4 Or strRet.Length = 6 Or strRet.Length = 8) Then
            ' Plain Gregorian digit strings of length 4, 6 or 8 are read as yyyy, yyyyMM or
            ' yyyyMMdd, and a missing month or day becomes 01.
            Dim intNumber As Integer = Integer.MinValue
            If AppGlobal.Format.TryParseInteger(strRet, intNumber) Then
                ''日付として仮定、年が1868年より後でなければ、処理なし
                Dim intDate As Integer = Integer.MinValue
                If AppGlobal.Format.TryParseInteger(strRet.Substring(0, 4), intDate) Then
                    ' The input is left as entered when the leading four characters are not a
                    ' number, or when they give a year of 1868 or earlier.
                    If intDate > 1868 Then
                        Dim strSeparator As String = AppGlobal.Format.FormatGG.DateSeparator
                        Dim strSprit As String = Nothing
                        Dim strFormat As String = Nothing
                        Select Case strRet.Length
                            Case 4
                                strSprit = strRet.Substring(0, 4) & strSeparator & "01" & strSeparator & "01"
                                strFormat = "gy年"
                            Case 6
                                strSprit = strRet.Substring(0, 4) & strSeparator & strRet.Substring(4, 2) & strSeparator & "01"
                                strFormat = "gy年M月"
                            Case 8
                                strSprit = strRet.Substring(0, 4) & strSeparator & strRet.Substring(4, 2) & strSeparator & strRet.Substring(6, 2)
                                strFormat = JPDATE_NORMAL
                        End Select
                        ' For string input that does not parse, ToJP returns objDate.ToString, so
                        ' an unchanged result means the split text was not a valid date. For
                        ' example, "199913" becomes "1999/13/01", which fails to parse, and the
                        ' input is returned as entered.
                        Dim strJP As String = AppGlobal.Format.ToJP(strSprit, strFormat)
                        isFoundEra = (strJP <> strSprit)
                        If isFoundEra Then
                            strTextJP = strJP
                        End If
                    End If
                End If
            End If
        End If

        Return strTextJP
    End Function

    '文字列から分割、変換を行ったのち、西暦の日付フォーマットで書式を整え返す
    Public Function Convert(ByRef strDate As String _
                          , ByRef strFormatFrom As String _
                          , ByRef strFormatTo As String) As String

        ' Any failure is reported as an empty string instead of an exception. This covers Nothing
        ' input, text that does not match strFormatFrom and an invalid output pattern.
        Try
            Dim d As DateTime
            ' Parsing and formatting both use FormatGG, so years are Gregorian and month or day
            ' names in either pattern are English.
            d = DateTime.ParseExact(strDate, strFormatFrom, FormatGG)
            Return d.ToString(strFormatTo, FormatGG)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Sub GetFormatData(ByRef dbOperate As Database)
        ' Requires a created Database. Both checks throw ExceptionCommon before any query is sent.
        If dbOperate Is Nothing Then
            Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
        ElseIf dbOperate.IsCreated = False Then
            Throw New ExceptionCommon("データベース接続が行われていません。")
        End If

        Dim exErr As MessageDialogErrorException = Nothing

        '登録用、一時ArrayListオブジェクト作成
        Dim inti As New ArrayList
        Dim strs As New ArrayList

        ' Rows are ordered by c_skey, the value stored in position 1, which the rest of the class
        ' reads as the era's first day.
        Dim strQ As String = "SELECT * FROM [和暦マスタ] ORDER BY [c_skey] ASC;"
        Dim dt As DataTable = Nothing
        Try
            dt = dbOperate.GetDataTable(strQ, Nothing)
            For index As Integer = 0 To dt.Rows.Count - 1
                Dim drRow As DataRow = dt.Rows(index)
                Dim dateMin, dateMax As Integer
                Dim strDataS1, strDataS2 As String

                ' c_key goes to position 0, read elsewhere as the era number, and c_skey to
                ' position 1, read as the yyyyMMdd first day. A row where either value fails to
                ' parse as an integer is skipped without error.
                If TryParseInteger(getString(drRow("c_key")), dateMin) Then
                    If TryParseInteger(getString(drRow("c_skey")), dateMax) Then
                        strDataS1 = getString(drRow("c_data"))
                        strDataS2 = getString(drRow("c_wk"))

                        inti.Add(New Integer() {dateMin, dateMax})
                        strs.Add(New String() {strDataS1, strDataS2})
                    End If
                End If
            Next
        Catch excMSG As MessageDialogErrorException
            ' Dialog-ready errors are kept as they are, and any other failure is wrapped in
            ' ExceptionDbSelect. The throw waits until the DataTable is disposed and the temporary
            ' lists are cleared, so the current era tables are not touched on failure.
            exErr = excMSG
        Catch ex As Exception
            exErr = New Mirenia.ExceptionDbSelect(ex.Message, ex)
        End Try
        If Not dt Is Nothing Then
            dt.Dispose()
            dt = Nothing
        End If
        If Not exErr Is Nothing Then
            inti.Clear()
            strs.Clear()

            Throw exErr
        End If

        'クラスの再設定
        If inti.Count > FormatDataJPI.Count Then
            ' The database rows replace the tables only when there are more of them than current
            ' entries. An equal or shorter master, including an empty one, keeps the existing
            ' tables.
            If Not FormatDataJPI Is Nothing Then
                FormatDataJPI.Clear()
                FormatDataJPS.Clear()
            Else
                FormatDataJPI = New ArrayList
                FormatDataJPS = New ArrayList
            End If
            For index As Integer = 0 To inti.Count - 1
                FormatDataJPI.Add(DirectCast(inti(index), Integer()))
                FormatDataJPS.Add(DirectCast(strs(index), String()))
            Next
        End If
        inti.Clear()
        strs.Clear()

#Region "独自日付文字列処理"
        '文字列定義のリセット
        culJP.EraInfo = GetEraInfo(FormatDataJPI, FormatDataJPS)

        ' With the seeded table, one call yields mMtTsShH and 明大昭平. A further call appends the
        ' same characters again; repeated characters inside a regex character class do not change
        ' what it matches.
        For index As Integer = 0 To FormatDataJPS.Count - 1
            eraNamesAlphabetical &= DirectCast(FormatDataJPS.Item(index), String())(1).ToLower
            eraNamesAlphabetical &= DirectCast(FormatDataJPS.Item(index), String())(1).ToUpper
            wEraNamesJapanese &= DirectCast(FormatDataJPS.Item(index), String())(0)(0)
        Next

#End Region

        Return
    End Sub

    ''' <summary>
    ''' Converts the parallel tables into the list culJP expects, reading number, first day, name
    ''' and initial from the FormatDataJPI and FormatDataJPS fields at each index. The date integer
    ''' is split as in IntDateSprit, and New Date throws if the parts do not form a valid date.
    ''' </summary>
    Private Function GetEraInfo(ByVal pFormatDataJPI As ArrayList, ByVal pFormatDataJPS As ArrayList) As List(Of JapaneseCulture.stEraInfo)
        Dim lRet As List(Of JapaneseCulture.stEraInfo) = New List(Of JapaneseCulture.stEraInfo)
        Dim ERAinfo As JapaneseCulture.stEraInfo
        With pFormatDataJPI
            For ii As Integer = 0 To .Count - 1
                ERAinfo = New JapaneseCulture.stEraInfo
                Dim era As Object = .Item(ii)
                ERAinfo.Number = DirectCast(FormatDataJPI(ii), Integer())(0).ToString
                Dim Date8 As Integer = DirectCast(FormatDataJPI(ii), Integer())(1)
                ERAinfo.FirstDate = New Date(Date8 \ 10000, (Date8 Mod 10000) \ 100, Date8 Mod 100)
                ERAinfo.Japanese = DirectCast(FormatDataJPS(ii), String())(0)
                ERAinfo.Alphabetical = DirectCast(FormatDataJPS(ii), String())(1)
                era = Nothing

                lRet.Add(ERAinfo)
            Next
        End With

        Return lRet
    End Function

    ''' <summary>
    ''' 日付らしき文字列かどうか判定する
    ''' </summary>
    ''' <param name="strValue">日付として使用できる文字列</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMatchDate(ByVal strValue As String) As Boolean
        ' Returns True when the text is all digits, or when its first character is an era initial
        ' and the rest is digits. With the seeded initials, "12345" and "h0504" pass and "x0504"
        ' does not. Empty text returns False, and a lone initial returns True because its empty
        ' remainder has no non-digit.
        Dim isRet As Boolean = False

        If 0 < strValue.Length Then
            '数字以外の文字を含んでいないか？
            '先頭が年号のアルファベットで、残りが数字か？
            isRet = (Not Regex.IsMatch(strValue, "[^0-9]+")) _
                Or (Not Regex.IsMatch(strValue.Substring(1), "[^0-9]+") _
                And Not Regex.IsMatch(strValue.Substring(0, 1), "[^" & eraNamesAlphabetical & "]+"))
        End If

        Return isRet
    End Function

    ''' <summary>
    ''' 渡された文字が、アルファベット表記の年号と一致するか
    ''' </summary>
    ''' <param name="pChar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsEraNameAlphabetical(ByVal pChar As String) As Boolean
        Dim bRet As Boolean = False
        ' Searches for pChar as a substring of the initials text, so a two-character argument such
        ' as "mM" also returns True when those characters appear there in that order.
        Return Not String.IsNullOrEmpty(pChar) AndAlso eraNamesAlphabetical.IndexOf(pChar) >= 0
    End Function

    ''' <summary>
    ''' Splits a yyyyMMdd integer arithmetically without validating it; for example, 12345678 gives
    ''' "1234/56/78" with en-US's separator. Negative input returns an empty string, and month and
    ''' day are padded to two digits while the year is not.
    ''' </summary>
    Public Function IntDateSprit(ByRef intDate As Integer) As String
        If intDate < 0 Then Return String.Empty

        Dim intY As Integer = intDate \ 10000
        Dim intM As Integer = (intDate Mod 10000) \ 100
        Dim intD As Integer = intDate Mod 100

        Return intY.ToString & FormatGG.DateSeparator & intM.ToString.PadLeft(2, "0"c) & FormatGG.DateSeparator & intD.ToString.PadLeft(2, "0"c)
    End Function

    ''' <summary>
    ''' Needs at least five characters. The last four become MM and dd, and everything before them
    ''' is the year, so "1234567" gives "123/45/67"; the pieces are copied as text without any
    ''' numeric check.
    ''' </summary>
    Public Function IntDateSprit(ByRef strDate As String) As String
        If String.IsNullOrEmpty(strDate) Then Return String.Empty

        If strDate.Length < 5 Then Return String.Empty
        Dim intY As String = strDate.Substring(0, strDate.Length - 4)
        Dim intM As String = strDate.Substring(intY.Length, 2)
        Dim intD As String = strDate.Substring(intY.Length + intM.Length, 2)

        Return intY & FormatGG.DateSeparator & intM & FormatGG.DateSeparator & intD
    End Function

    ''' <summary>
    ''' ＤＢから取得したデータで日付型に変換できる値を返します。
    ''' </summary>
    ''' <param name="objValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ParseDate(ByRef objValue As Object) As Date
        ' DBNull becomes an empty string and Nothing stays Nothing, so neither can yield a date in
        ' the string overload. Any other value is parsed through its ToString.
        Dim sDateText As String = Nothing
        If Not objValue Is Nothing Then
            If IsDBNull(objValue) Then
                sDateText = String.Empty
            Else
                sDateText = objValue.ToString
            End If
        End If

        Return ParseDate(sDateText)
    End Function

    ''' <summary>
    ''' 文字列を日付として処理し、西暦の日付に変換したものを返します。
    ''' </summary>
    ''' <param name="strDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ParseDate(ByRef strDate As String) As Date
        ' Makes three attempts in order. First, Gregorian text with FormatGG. Then, only if the
        ' text contains an era character, the Japanese calendar on the text with 元年 rewritten as
        ' 1年. Last, culJP.ParseEra2019 on that rewritten text, where a Date.MinValue result counts
        ' as no match. The exception from the last failing step is wrapped in ExceptionCommon.
        Dim dtRet As DateTime
        Dim exErr As Exception = Nothing

        Try
            dtRet = DateTime.Parse(strDate, FormatGG)
            Return dtRet
        Catch ex As Exception
            ' A Nothing argument, or text with no era character, fails here without trying the
            ' Japanese forms.
            If TypeOf ex Is ArgumentNullException OrElse Not hasEraName(strDate) Then
                Throw New Mirenia.ExceptionCommon("指定された値は日付として使用できません。", ex)
            End If
        End Try

        Dim strDateJP As String = strDate
        Dim strDateReplace As String = strDate.Replace(REPLACE_JP_FIRSTYEAR_TEXT, REPLACE_JP_FIRSTYEAR_NUMBER)
        Try
            dtRet = DateTime.Parse(strDateReplace, FormatJP)
            Return dtRet
        Catch ex As Exception
            exErr = ex
            Try
                Dim dateEra2019 As Date = culJP.ParseEra2019(strDateReplace)
                If dateEra2019 <> Date.MinValue Then
                    dtRet = dateEra2019
                    Return dtRet
                End If
            Catch exEra As Exception
                exErr = exEra
            End Try
        End Try

        If exErr IsNot Nothing Then
            Throw New Mirenia.ExceptionCommon("指定された値は日付として使用できません。", exErr)
        End If

        Return dtRet
    End Function

    ''' <summary>
    ''' 文字列を整数値として処理し返します。
    ''' </summary>
    ''' <param name="strNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ParseInteger(ByRef strNumber As String) As Integer
        ' NumberStyles.Integer allows surrounding whitespace and a leading sign but no group
        ' separators or decimal point. So " -12 " parses while "1,000" throws ExceptionCommon, and
        ' ParseLong and both TryParse methods treat these inputs the same way.
        Dim intI As Integer = 0
        If Not Integer.TryParse(strNumber, NumberStyles.Integer, FormatGG, intI) Then
            Throw New ExceptionCommon("指定された値は整数値として使用できません。")
        End If
        Return intI
    End Function

    ''' <summary>
    ''' 文字列を長整数として処理し返します。
    ''' </summary>
    ''' <param name="strNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ParseLong(ByRef strNumber As String) As Long
        Dim lngL As Long = 0
        If Not Long.TryParse(strNumber, NumberStyles.Integer, FormatGG, lngL) Then
            Throw New ExceptionCommon("指定された値は整数値として使用できません。")
        End If
        Return lngL
    End Function

    ''' <summary>
    ''' 日付を西暦8桁表示のＤＢ検索用整数に編集し返します。
    ''' </summary>
    ''' <param name="pDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DateToIntGG(ByVal pDate As Date) As Integer
        ' Date.MinValue and Date.MaxValue are mapped to Integer.MinValue and Integer.MaxValue
        ' instead of being formatted. Any other date becomes yyyyMMdd, which fits in an Integer
        ' because year 9999 gives at most 99991231.
        If pDate = Date.MinValue Then Return Integer.MinValue
        If pDate = Date.MaxValue Then Return Integer.MaxValue

        Dim intValue As Integer = Integer.MinValue

        If Not TryParseInteger(ToGG(pDate, GGDATE_NUMBER), intValue) Then Return Integer.MinValue
        Return intValue

    End Function

    ''' <summary>
    ''' 日付をユーザー設定時標準　西暦スラッシュレイアウトの文字列に編集し返します。
    ''' </summary>
    ''' <param name="objDate">日付として使用するオブジェクト</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToGG(ByVal objDate As Object) As String
        Return ToGG(objDate, GGDATE_SLASH)
    End Function

    ''' <summary>
    ''' 日付を指定書式の西暦文字列に編集し返します。
    ''' </summary>
    ''' <param name="objDate">日付として使用するオブジェクト</param>
    ''' <param name="strFormat">新日付文字列書式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToGG(ByVal objDate As Object, ByRef strFormat As String) As String

        ' objDate must not be Nothing, because GetType is called on it. A Date is formatted
        ' directly and a String is parsed with TryParseDate first, so era text can come out as
        ' Gregorian. Any other type, or a string that does not parse, comes back as its own
        ' ToString.
        Select Case objDate.GetType
            Case GetType(Date)
                Return CDate(objDate).ToString(strFormat, FormatGG)
            Case GetType(String)
                Dim D As Date = Date.MinValue
                If TryParseDate(DirectCast(objDate, String), D) Then
                    Return D.ToString(strFormat, FormatGG)
                End If
        End Select
        Return objDate.ToString

    End Function

    ''' <summary>
    ''' 日付をユーザー設定時標準　和暦日本語・スラッシュレイアウトの文字列に編集し返します。
    ''' </summary>
    ''' <param name="objDate">日付として使用するオブジェクト</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object) As String
        Return ToJP(objDate, JPDATE_NORMAL, True)
    End Function

    ''' <summary>
    ''' 日付を指定書式の和暦文字列に編集し返します。
    ''' </summary>
    ''' <param name="objDate">日付として使用するオブジェクト</param>
    ''' <param name="strFormat">新日付文字列書式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object, ByRef strFormat As String) As String
        Return ToJP(objDate, strFormat, True)
    End Function

    ''' <summary>
    ''' 日付を指定書式の和暦文字列に編集し返します。
    ''' </summary>
    ''' <param name="objDate">日付として使用するオブジェクト</param>
    ''' <param name="strFormat">新日付文字列書式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object, ByRef strFormat As String, ByRef useFirstYearText As Boolean) As String
        ' Uses the same dispatch as ToGG. A date goes through culJP.ToJpEra2019 and then
        ' convartJPText for the 元年 rewrite; if culJP throws, it is formatted with FormatGG and the
        ' same pattern instead. Unparseable strings and other types come back through ToString.
        Select Case objDate.GetType
            Case GetType(Date)
                Dim D As Date = CDate(objDate)
                Try
                    Return convartJPText(culJP.ToJpEra2019(D, strFormat), D, useFirstYearText)
                Catch exCulJP As Exception
                    Return D.ToString(strFormat, FormatGG)
                End Try
            Case GetType(String)
                Dim D As Date = Date.MinValue
                If TryParseDate(DirectCast(objDate, String), D) Then
                    Try
                        Return convartJPText(culJP.ToJpEra2019(D, strFormat), D, useFirstYearText)
                    Catch exCulJP As Exception
                        Return D.ToString(strFormat, FormatGG)
                    End Try
                End If
        End Select

        Return objDate.ToString
    End Function

    ''' <summary>
    ''' 日付を指定書式の和暦文字列に編集し返します。
    ''' </summary>
    ''' <param name="objDate">日付として使用するオブジェクト</param>
    ''' <param name="strFormat">新日付文字列書式</param>
    ''' <param name="enmKind">元号名の表示形式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToJP(ByVal objDate As Object, ByRef strFormat As String, ByRef enmKind As EraNameTextKind) As String

        ' First-year text is requested only for NORMAL, so convartJPText leaves 1年 as it is for
        ' the other kinds. When the pattern contains "g", the first era name from FormatDataJPS
        ' found in the result is replaced and the method returns at once. With the seeded table,
        ' ONE_CHAR turns 平成 into 平 and LOWER turns it into h.
        Dim ret As String = ToJP(objDate, strFormat, enmKind = EraNameTextKind.NORMAL)

        '現在最初の年号のみ実装
        If enmKind <> EraNameTextKind.NORMAL AndAlso strFormat.IndexOf("g"c) >= 0 Then
            For intIndex As Integer = 0 To FormatDataJPS.Count - 1
                Dim strTarget As String = (DirectCast(FormatDataJPS.Item(intIndex), String()))(0)
                If ret.IndexOf(strTarget) >= 0 Then
                    Select Case enmKind
                        Case EraNameTextKind.ONE_CHAR
                            Return ret.Replace(strTarget, CStr(strTarget.Chars(0)))
                        Case EraNameTextKind.UPPER
                            Return ret.Replace(strTarget, (DirectCast(FormatDataJPS.Item(intIndex), String()))(1).ToUpper)
                        Case EraNameTextKind.LOWER
                            Return ret.Replace(strTarget, (DirectCast(FormatDataJPS.Item(intIndex), String()))(1).ToLower)
                        Case EraNameTextKind.NUMBER
                            Return ret.Replace(strTarget, (DirectCast(FormatDataJPI.Item(intIndex), Integer()))(0).ToString)
                        Case Else
                            Exit For
                    End Select
                End If
            Next
        End If

        Return ret
    End Function

    ''' <summary>
    ''' 指定書式の数値文字列に編集し返します。
    ''' </summary>
    ''' <param name="objNumber">数値として使用するオブジェクト</param>
    ''' <param name="strFormat">新数値文字列書式</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToStringNumber(ByVal objNumber As Object, ByRef strFormat As String) As String

        ' Only these eight exact numeric types are formatted with strFormat under FormatGG. Any
        ' other type, such as an unsigned integer, falls through to ToString without the format,
        ' and Nothing fails at GetType.
        Select Case objNumber.GetType
            Case GetType(Integer)
                Return CInt(objNumber).ToString(strFormat, FormatGG)
            Case GetType(Long)
                Return CLng(objNumber).ToString(strFormat, FormatGG)
            Case GetType(Short)
                Return CShort(objNumber).ToString(strFormat, FormatGG)
            Case GetType(Double)
                Return CDbl(objNumber).ToString(strFormat, FormatGG)
            Case GetType(Decimal)
                Return CDec(objNumber).ToString(strFormat, FormatGG)
            Case GetType(Single)
                Return CSng(objNumber).ToString(strFormat, FormatGG)
            Case GetType(Byte)
                Return CByte(objNumber).ToString(strFormat, FormatGG)
            Case GetType(SByte)
                Return CSByte(objNumber).ToString(strFormat, FormatGG)
        End Select
        Return objNumber.ToString
    End Function

    ''' <summary>
    ''' 文字列を日付として処理し、西暦の日付に変換したものを返します。
    ''' </summary>
    ''' <param name="strDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TryParseDate(ByRef strDate As String, ByRef datDate As Date) As Boolean
        ' Follows the same three-step order as ParseDate but swallows every parse error. datDate
        ' is written only on success and otherwise keeps the caller's value.
        Dim isParse As Boolean = False
        Dim D As DateTime
        Try
            isParse = DateTime.TryParse(strDate, FormatGG, DateTimeStyles.None, D)
        Catch ex As Exception
        End Try
        If Not isParse AndAlso hasEraName(strDate) Then
            If Not isParse Then
                Try
                    isParse = DateTime.TryParse(strDate.Replace(REPLACE_JP_FIRSTYEAR_TEXT, REPLACE_JP_FIRSTYEAR_NUMBER), FormatJP, DateTimeStyles.None, D)
                Catch ex As Exception
                End Try
            End If
            If Not isParse Then
                Try
                    isParse = culJP.TryParseEra2019(strDate.Replace(REPLACE_JP_FIRSTYEAR_TEXT, REPLACE_JP_FIRSTYEAR_NUMBER), D)
                Catch ex As Exception
                End Try
            End If
        End If
        If isParse Then datDate = D
        Return isParse
    End Function

    ''' <summary>
    ''' 文字列を整数値として処理し返します。
    ''' </summary>
    ''' <param name="strNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TryParseInteger(ByRef strNumber As String, ByRef intNumber As Integer) As Boolean
        Dim intI As Integer = 0
        ' intNumber is assigned only on success, so callers can preset a sentinel such as
        ' Integer.MinValue, as ActionDateControlLostFocus does.
        Dim isParse As Boolean = Integer.TryParse(strNumber, NumberStyles.Integer, FormatGG, intI)
        If isParse Then intNumber = intI
        Return isParse
    End Function

    ''' <summary>
    ''' 文字列を長整数として処理し返します。
    ''' </summary>
    ''' <param name="strNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TryParseLong(ByRef strNumber As String, ByRef intNumber As Long) As Boolean
        Dim lngL As Long = 0
        Dim isParse As Boolean = Long.TryParse(strNumber, NumberStyles.Integer, FormatGG, lngL)
        If isParse Then intNumber = lngL
        Return isParse
    End Function

#Region "独自日付文字列処理"

    ''' <summary>
    ''' Strips strInputEraName when the input starts with it and expects 2, 4 or 6 characters after
    ''' it (yy, yyMM or yyMMdd). It rebuilds them as yy/MM/dd with 01 for missing parts and prefixes
    ''' the full era name strBasisEraName before parsing, so "H0504" with basis 平成 becomes
    ''' "平成05/04/01".
    ''' </summary>
    Private Function actionControlToDateText(ByRef strInput As String, ByRef strInputEraName As String, ByRef strBasisEraName As String, ByRef strTextJP As String) As Boolean
        Dim strYMD As String = String.Empty

        ' When the prefix is absent, strYMD stays empty, and its length of 0 falls to Case Else
        ' and reports no match.
        If strInput.IndexOf(strInputEraName) = 0 Then
            strYMD = strInput.Substring(strInputEraName.Length)
        End If
        Const nen As Integer = 2           '   "nn".Length
        Const nenGetu As Integer = 4       '   "nnMM".Length
        Const nenGetuNiti As Integer = 6   '   "nnMMdd".Length
        Const CENTURY_GY_CHAR As Char = "年"c

        Dim strInputLength As Integer = strYMD.Length
        Dim strSeparator As String = AppGlobal.Format.FormatGG.DateSeparator
        Select Case strInputLength

            Case nen  'nn
                strYMD = strYMD & strSeparator & "01" & strSeparator & "01"
            Case nenGetu  'nnMM
                strYMD = strYMD.Substring(0, 2) & strSeparator & strYMD.Substring(2, 2) & strSeparator & "01"
            Case nenGetuNiti  'nnMMdd
                strYMD = strYMD.Substring(0, 2) & strSeparator & strYMD.Substring(2, 2) & strSeparator & strYMD.Substring(4, 2)

            Case Else
                strTextJP = strInput
                Return False
        End Select

        Dim D As DateTime = Nothing
        ' The remainder is not checked for digits here; any text of the right length is handed to
        ' TryParseDate, which decides.
        If AppGlobal.Format.TryParseDate(strBasisEraName & strYMD, D) Then
            ' ToJP(D) uses JPDATE_NORMAL with first-year text, so the result is 年月日 text with 元年
            ' for a first year.
            strYMD = AppGlobal.Format.ToJP(D)

            ' For yy and yyMM input, the text is cut after the last 年 or the last 月, so the output
            ' matches the precision typed; six-character input keeps the full date.
            Select Case strInputLength
                Case nen
                    strYMD = strYMD.Substring(0, strYMD.LastIndexOf(CENTURY_GY_CHAR) + 1)
                Case nenGetu
                    strYMD = strYMD.Substring(0, strYMD.LastIndexOf("月"c) + 1)
            End Select
            strTextJP = strYMD
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Turns a formatted 1年 back into 元年 when the date lies in the first year of its era. The era
    ''' prefix comes from formatting the date as "gy" (or from culJP's era name when IsEra2019Date
    ''' matches) with the trailing 1 dropped. That prefix plus REPLACE_JP_FIRSTYEAR_REGEX_OLD is
    ''' applied to the whole text. Text without 1年, or useFirstYearText False, is returned
    ''' unchanged, and any exception cancels the rewrite.
    ''' </summary>
    Private Function convartJPText(ByRef strValue As String, ByRef datValue As DateTime, ByRef useFirstYearText As Boolean) As String
        If Not useFirstYearText Then Return strValue
        If String.IsNullOrEmpty(strValue) OrElse strValue.IndexOf(REPLACE_JP_FIRSTYEAR_NUMBER) < 0 Then Return strValue

        Dim strRegex As String = Nothing
        Dim strReplace As String = Nothing
        Dim stEra As New JapaneseCulture.stEraInfo
        Try
            If FormatJP.Calendar.GetYear(datValue) = 1 Then
                'FormatJPでは"III1"で返されるので
                Dim strYearText As String = datValue.ToString("gy", FormatJP)
                If culJP.IsEra2019Date(datValue, stEra) Then
                    strYearText = stEra.Japanese & "1"
                End If
                ' A prefix is taken only when the "gy" text ends in 1; otherwise strReplace stays
                ' Nothing and the text is returned as it is.
                If strYearText.LastIndexOf("1"c) = strYearText.Length - 1 Then
                    '年の仮想値が"1"であれば"I"や"III"の文字だけ取り出し、新元号名と組み合わせる
                    strYearText = strYearText.Substring(0, strYearText.Length - 1)
                    strRegex = strYearText & REPLACE_JP_FIRSTYEAR_REGEX_OLD
                    strReplace = strYearText & REPLACE_JP_FIRSTYEAR_REGEX_NEW
                End If

            ElseIf culJP.IsEra2019Date(datValue, stEra) Then
                ' Reached for dates whose Japanese-calendar year is not 1 but for which
                ' IsEra2019Date returns True; culJP's era name is used as the prefix.
                Dim strYearText As String = stEra.Japanese & "1"
                '年の仮想値が"1"であれば"I"や"III"の文字だけ取り出し、新元号名と組み合わせる
                strYearText = strYearText.Substring(0, strYearText.Length - 1)
                strRegex = strYearText & REPLACE_JP_FIRSTYEAR_REGEX_OLD
                strReplace = strYearText & REPLACE_JP_FIRSTYEAR_REGEX_NEW
            End If
        Catch ex As Exception
            strRegex = Nothing
            strReplace = Nothing
        End Try

        If Not String.IsNullOrEmpty(strReplace) Then
            Return Regex.Replace(strValue, strRegex, strReplace)
        End If

        Return strValue
    End Function

    ''' <summary>
    ''' DBNull maps to strNullValue and strings are returned as they are. Other values fall back to
    ''' ToString after the failed cast, and Nothing comes back as Nothing.
    ''' </summary>
    Friend Function getString(ByRef objValue As Object, ByRef strNullValue As String) As String
        If IsDBNull(objValue) Then
            Return strNullValue
        End If

        Try
            Return DirectCast(objValue, String)
        Catch ex As Exception
            Return objValue.ToString
        End Try
    End Function

    Friend Function getString(ByRef objValue As Object) As String
        Return getString(objValue, String.Empty)
    End Function

    ''' <summary>
    ''' Returns True when the text contains any era initial, in either case, or the first character
    ''' of any era name. It depends on the character sets that GetFormatData builds.
    ''' </summary>
    Private Function hasEraName(ByVal strDate As String) As Boolean
        '年号の文字を含んでいるか？
        Return Regex.IsMatch(strDate, "[" & eraNamesAlphabetical & wEraNamesJapanese & "]")
    End Function

#End Region

#Region "ユニバーサルデザイン"
    ''' <summary>
    ''' The view exposes the 'NRM00' rows of 汎用マスタ under the column names that LoadMst清音変換 reads,
    ''' and keeps every original column through *.
    ''' </summary>
    Friend Shared Function Create清音変換マスタView() As String
        Return "CREATE VIEW [清音変換マスタ] AS SELECT [CodeI] AS [適用順], [CodeS] AS [変換前], [DataS] AS [変換後], [DataI] AS [Optional], * FROM [汎用マスタ] WHERE [ID]='NRM00';"
    End Function

    ''' <summary>
    ''' Returns at most one 'NRM00' row, which is enough to tell whether the rules have been stored.
    ''' </summary>
    Friend Shared Function 清音変換マスタ_ExistsDataQuery() As String
        Return "SELECT TOP 1 * FROM [汎用マスタ] WHERE [ID]='NRM00';"
    End Function

    ''' <summary>
    ''' Builds one INSERT per built-in rule, in row order. Strings are quoted by db.GetSqlString,
    ''' and the update time is the expression from db.GetServerNowSql.
    ''' </summary>
    Friend Shared Function Build清音マスタDefaultDataBatchQueres(db As Database) As List(Of String)
        Dim rt As New List(Of String)
        For Each dr As DataRow In Build清音マスタDefaultTable.Rows
            rt.Add("INSERT INTO [汎用マスタ] ([ID],[CodeI],[CodeS],[DataI],[DataS],[UpdateTime],[UpdateUser]) " _
                   & "VALUES('NRM00'," & dr.Field(Of Byte)("適用順").ToString & "," & db.GetSqlString(dr.Field(Of String)("変換前"), True) _
                   & "," & dr.Field(Of Short)("Optional").ToString _
                   & "," & db.GetSqlString(dr.Field(Of String)("変換後"), True) & "," & db.GetServerNowSql(Database.DateTimeFormat.None) _
                   & ",'634')"
                   )
        Next
        Return rt
    End Function

    ''' <summary>
    ''' Uses the given connection or, when none is passed, AppGlobal.DB. When 清音変換マスタ is absent, the
    ''' built-in rules are used instead.
    ''' </summary>
    Friend Sub LoadMst清音変換(Optional db As Database = Nothing)
        With If(db, AppGlobal.DB)
            If .HasTable("清音変換マスタ", False) Then
                mst清音変換 = .GetDataTable("SELECT [適用順], [変換前], [変換後], [Optional] FROM [清音変換マスタ] " _
                                            & "ORDER BY [適用順]", Nothing)
            Else
                mst清音変換 = Build清音マスタDefaultTable()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Holds the built-in rules, numbered from 1 in 適用順. Longer patterns come before shorter ones
    ''' they contain, such as ｳﾞｧ before ｳﾞ, and stray voicing marks are removed only after the
    ''' combined forms are rewritten. DefaultView.Sort affects only the view: KanaNormalize
    ''' enumerates Rows, so rule order is insertion order, which already rises with num.
    ''' </summary>
    Friend Shared Function Build清音マスタDefaultTable() As DataTable
        Dim rt As New DataTable
        With rt.Columns
            .Add("適用順", GetType(Byte))
            .Add("変換前", GetType(String))
            .Add("変換後", GetType(String))
            .Add("Optional", GetType(Short))
        End With

        With rt.Rows
            ' num stays within Byte: the 36 rules leave it at 37 after the last increment.
            Dim num As Byte = 1, inc As Byte = 1
            .Add(num, "ﾁﾞ", "ｼﾞ", 0) : num += inc       '1文字に置き換える清音変換(濁点分離の結果)
            .Add(num, "ﾂﾞ", "ｽﾞ", 0) : num += inc
            .Add(num, "ｳﾞｧ", "ﾊﾞ", 0) : num += inc
            .Add(num, "ｳﾞｨ", "ﾋﾞ", 0) : num += inc
            .Add(num, "ｳﾞｪ", "ﾍﾞ", 0) : num += inc
            .Add(num, "ｳﾞｫ", "ﾎﾞ", 0) : num += inc
            .Add(num, "ｳﾞ", "ﾌﾞ", 0) : num += inc
            .Add(num, "ﾞ", "", 0) : num += inc              '半角濁点文字は残っている場合削除
            .Add(num, "ﾟ", "", 0) : num += inc              '半角半濁点文字は残っている場合削除

            .Add(num, "ｬ", "ﾔ", 0) : num += inc            '拗音を１文字拗音に
            .Add(num, "ｭ", "ﾕ", 0) : num += inc
            .Add(num, "ｮ", "ﾖ", 0) : num += inc

            .Add(num, "ｧ", "ｱ", 0) : num += inc            '小書き文字を通常の文字に
            .Add(num, "ｨ", "ｲ", 0) : num += inc
            .Add(num, "ｩ", "ｳ", 0) : num += inc
            .Add(num, "ｪ", "ｴ", 0) : num += inc
            .Add(num, "ｫ", "ｵ", 0) : num += inc
            .Add(num, "ｯ", "ﾂ", 0) : num += inc

            .Add(num, "ｦ", "ｵ", 0) : num += inc            'ヲをオに

            ' The Optional value (1 for the repeated-vowel rows and for ﾊ to ﾜ, 0 elsewhere) is
            ' stored and selected, but KanaNormalize and BuildKanaNormalizeOnQueries do not read
            ' it.
            .Add(num, "ｱｱ", "ｱ", 1) : num += inc           '同音反復母音
            .Add(num, "ｲｲ", "ｲ", 1) : num += inc
            .Add(num, "ｳｳ", "ｳ", 1) : num += inc
            .Add(num, "ｴｴ", "ｴ", 1) : num += inc
            .Add(num, "ｵｵ", "ｵ", 1) : num += inc
            ' Rewriting ｵｳ as ｵｵ lets the earlier ｵｵ-to-ｵ rule shorten it on the next pass of
            ' KanaNormalize's loop.
            .Add(num, "ｵｳ", "ｵｵ", 0) : num += inc          '「オ段＋う」の表記を「オ段長音」の表記に置き換える、連母音処理
            .Add(num, "ｺｳ", "ｺｵ", 0) : num += inc
            .Add(num, "ｿｳ", "ｿｵ", 0) : num += inc
            .Add(num, "ﾄｳ", "ﾄｵ", 0) : num += inc
            .Add(num, "ﾉｳ", "ﾉｵ", 0) : num += inc
            .Add(num, "ﾎｳ", "ﾎｵ", 0) : num += inc
            .Add(num, "ﾓｳ", "ﾓｵ", 0) : num += inc
            .Add(num, "ﾖｳ", "ﾖｵ", 0) : num += inc
            .Add(num, "ﾛｳ", "ﾛｵ", 0) : num += inc
            .Add(num, "ﾊ", "ﾜ", 1) : num += inc             'ハをワに

            .Add(num, " ", "", 0) : num += inc              '残っている半角スペースは削除
            .Add(num, "-", "", 0) : num += inc              '残っている半角ハイフンは削除
        End With

        With rt
            .DefaultView.Sort = "適用順"
        End With

        Return rt
    End Function
    ''' <summary>
    ''' Caches the rule table on first use by KanaNormalize or BuildKanaNormalizeOnQueries; it is
    ''' not reloaded afterwards.
    ''' </summary>
    Private mst清音変換 As DataTable

    ''' <summary>
    ''' First narrows hiragana and full-width text to half-width katakana. Then every rule is
    ''' applied in order with Replace, and whole passes repeat until a pass changes nothing. For
    ''' example, in "ﾄｳｷｮｳ" the rule ｮ to ﾖ gives "ﾄｳｷﾖｳ", then ﾄｳ to ﾄｵ and ﾖｳ to ﾖｵ give "ﾄｵｷﾖｵ",
    ''' and a second pass finds nothing more. Nothing or empty input returns an empty string.
    ''' </summary>
    Public Function KanaNormalize(ByVal strText As String) As String

        If String.IsNullOrEmpty(strText) Then Return String.Empty
        Dim strBefore As String = StrConv(strText, VbStrConv.Narrow Or VbStrConv.Katakana)
        If mst清音変換 Is Nothing Then LoadMst清音変換()

        Dim strAfter As String = strBefore
        Do
            strBefore = strAfter
            For Each dr As DataRow In mst清音変換.Rows
                If strAfter.Contains(dr.Field(Of String)("変換前")) Then
                    strAfter = strAfter.Replace(dr.Field(Of String)("変換前"), dr.Field(Of String)("変換後"))
                End If
            Next
        Loop Until (strBefore = strAfter)

        Return strAfter
    End Function

    ''' <summary>
    ''' Produces UPDATE statements that write a normalized form of colFrom into colTo inside the
    ''' database, in batches. With IsFromBase, a first group folds full-width hiragana and katakana
    ''' to half-width kana; its first batch reads colFrom and later ones read colTo. The kana rules
    ''' then follow, and their first batch reads colFrom only when IsFromBase is False. With the
    ''' built-in rules and IsFromBase True, this gives 16 statements.
    ''' </summary>
    Public Function BuildKanaNormalizeOnQueries(db As Database, tableName As String, colFrom As String, colTo As String, IsFromBase As Boolean) As List(Of String)
        Dim rt As New List(Of String)

        'SQL Serverのとき、照合順序を指定して検索条件の文字を判定する
        Dim cn As String = "", cm As String = colFrom
        ' Chr runs from 1 to 56, so w takes the 56 consecutive code points after 65381, which the
        ' comment on BATCH_MAX describes as half-width ｦ to ﾝ. Each one is paired with its
        ' full-width hiragana and katakana from StrConv.
        Dim BATCH_MAX As Integer = 56  '半角カナ ｦ～ﾝ の文字数
        Dim uses As New List(Of String())
        ' On SQL Server, the LIKE conditions of the first group use a case- and accent-insensitive
        ' Japanese collation. The rule group later switches to a binary collation, which compares
        ' characters exactly.
        Select Case db.Kind
            Case DatabaseKind.SqlServer
                cn = " COLLATE Japanese_CI_AI"
        End Select
        Dim intCNT As Integer = 1
        If IsFromBase Then
            '一旦、全角のひらがな・カタカナをすべて半角カナ化する
            Dim sefromStr As New Text.StringBuilder, seFrom As New Text.StringBuilder
            seFrom.Append(colFrom)
            intCNT = 1
            For Chr As Integer = 1 To BATCH_MAX
                Dim w As String = ChrW(65381 + Chr), hira As String = StrConv(w, VbStrConv.Wide Or VbStrConv.Hiragana), kana = StrConv(w, VbStrConv.Wide Or VbStrConv.Katakana)
                db.WrapQueryReplace(seFrom, hira, w, True, cn)
                db.WrapQueryReplace(seFrom, kana, w, True, cn)
                sefromStr.Append(hira & kana)
                ' intCNT counts from 1 to 5 and then restarts at 1, so a batch is emitted after
                ' every fifth character: 11 batches here, with the 56th character in the batch
                ' added after the loop. The LIKE character list is not cleared between batches, so
                ' each condition lists every character folded so far.
                If intCNT = 5 Then
                    uses.Add(New String() {seFrom.ToString, cm & " LIKE '%[" & sefromStr.ToString & "]%'" & cn})
                    seFrom.Clear()
                    seFrom.Append(colTo)
                    cm = colTo : intCNT = 0
                End If
                intCNT += 1
            Next
            uses.Add(New String() {seFrom.ToString, cm & " LIKE '%[" & sefromStr.ToString & "]%'" & cn})
            seFrom.Clear() : sefromStr.Clear()
            '変換対象はカラムTo以降
            cm = colTo
        End If

        Dim seto As New Text.StringBuilder
        seto.Append(cm)
        ' When the rules are not cached yet, they are loaded through db rather than AppGlobal.DB.
        If mst清音変換 Is Nothing Then LoadMst清音変換(db)
        intCNT = 1

        '濁音を分離した後、清音に変換する
        Dim q = mst清音変換.AsEnumerable()
        Dim tar As New List(Of String)

        Select Case db.Kind
            Case DatabaseKind.SqlServer
                cn = " COLLATE Japanese_BIN2"
        End Select

        ' Puts ten rules in each batch. Each rule wraps seto through WrapQueryReplace, and its 変換前
        ' text joins an OR of LIKE tests with quotes doubled. The 36 built-in rules give three
        ' batches here and six rules in the batch added after the loop.
        For Each dr As DataRow In q
            db.WrapQueryReplace(seto, dr.Field(Of String)("変換前"), dr.Field(Of String)("変換後"), True, "")
            tar.Add(dr.Field(Of String)("変換前"))
            If intCNT = 10 Then
                uses.Add(New String() {seto.ToString, "(" & String.Join(" OR ", tar.Select(Function(s) String.Format("({0} LIKE '%{1}%'{2})", cm, If(s, String.Empty).Replace("'", "''"), cn))) & ")"})
                seto.Clear() : cm = colTo : seto.Append(cm)
                tar.Clear()
                intCNT = 0
            End If
            intCNT += 1
        Next
        uses.Add(New String() {seto.ToString, "(" & String.Join(" OR ", tar.Select(Function(s) String.Format("({0} LIKE '%{1}%'{2})", cm, If(s, String.Empty).Replace("'", "''"), cn))) & ")"})
        seto.Clear()

        'UPDATE文を作成する
        For Each e In uses
            ' Each batch becomes one UPDATE on rows where colTo is still NULL or where the batch's
            ' condition finds text to replace. The statements must run in list order, because
            ' later ones read colTo as written by earlier ones.
            rt.Add("UPDATE " & tableName & " SET " & colTo & " = " & e(0) & " WHERE " & colTo & " IS NULL OR " & e(1))
        Next
        Return rt
    End Function
    Public Function FillKanaNormalizeOnApp(db As Database, tableName As String, colFrom As String, colTo As String, KeyCols() As String) As IEnumerable(Of Integer)

        Return Nothing
    End Function
#End Region

#Region "条件設定値処理　データクラス以下でのみ使用,　UI編集では直接行う"
    ''' <summary>
    ''' データベース問い合わせ用に、横線等の同一表記文字を全角ハイフンマイナスに変換する
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <returns></returns>
    Public Shared Function WideRipToSearch(txt As String) As String
        ' Maps four dash-like characters, including the long-vowel mark ー, onto the full-width
        ' hyphen-minus so that search values compare equal. txt must not be Nothing, because
        ' Replace is called on it.
        Dim rt As String = txt
        '半角ハイフンマイナスは一旦処理しない（正規表現の予約文字の為）
        rt = rt.Replace("―", "－") '横線　異体字
        rt = rt.Replace("‐", "－")
        rt = rt.Replace("ー", "－") '全角横線もカタカナの一種であるので問い合わせ対象として分別
        rt = rt.Replace("～", "－") '様々な横線の一種を統一する
        Return rt
    End Function

    Public Function LikeHyphenNormalize(column As String, value As String) As String
        ' Delegates to AppGlobal.DB.LikeHiphenNormalize and uses no state of this instance.
        Return AppGlobal.DB.LikeHiphenNormalize(column, value)
    End Function

#End Region

End Class
End Namespace
