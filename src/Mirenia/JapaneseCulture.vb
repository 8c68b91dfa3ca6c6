' Converts between Gregorian dates and Japanese-era text using an era list that the caller
' supplies through EraInfo. The setter keeps only entries with Number 5 or more, ordered from the
' highest Number down, and every lookup takes the first hit in that order. Formatting first runs
' IsEra2019Date, which copies the matched era into the private Era2019 fields, and then
' toJpEra2019Sub reads those fields, so the check must come first. Parsing goes through
' dateNewEraToAd, dateJPtoAD and YearJPtoAD, which rewrite the era year as a Gregorian year before
' DateTime.Parse or TryParse runs.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Mirenia
''' <summary>
''' 日本の元号を扱うクラス
''' </summary>
''' <remarks>
''' FormProcessの日本の元号版
''' </remarks>
Public Class JapaneseCulture
    ''' <summary>
    ''' Number must parse as an Integer. Both the first character of Japanese and the letters of
    ''' Alphabetical are accepted as the era mark when parsing, and FirstDate fixes where the era
    ''' starts.
    ''' </summary>
    Public Structure stEraInfo
        Dim Number As String
        Dim Japanese As String
        Dim FirstDate As Date
        Dim Alphabetical As String
    End Structure
    ''' <summary>
    ''' 対応する年号の情報
    ''' </summary>
    ''' <remarks>プロセスで呼び元がセットする</remarks>
    Private _eraInfo As New List(Of stEraInfo)
    ''' <summary>
    ''' The getter hands out the live list, so items added through it skip the filtering and
    ''' ordering below.
    ''' </summary>
    Public Property EraInfo() As List(Of stEraInfo)
        Get
            Return _eraInfo
        End Get
        Set(ByVal value As List(Of stEraInfo))
            ' Negated keys make the ascending SortedDictionary yield the highest Number first, so
            ' Numbers 5 and 6 become keys -6 and -5. A duplicate Number makes Add throw, a
            ' non-numeric one makes Integer.Parse throw, and Numbers below 5 are dropped.
            Dim wSorted As New SortedDictionary(Of Integer, stEraInfo)
            For Each info As stEraInfo In value
                If (Integer.Parse(info.Number) >= 5) Then
                    wSorted.Add(Integer.Parse(info.Number) * -1, info)
                End If
            Next
            _eraInfo = New List(Of stEraInfo)
            For Each item In wSorted
                _eraInfo.Add(item.Value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' These fields hold the era picked by the last successful IsEra2019Date call; a failed match
    ''' leaves them unchanged.
    ''' </summary>
    Private Era2019Japanese As String = ""
    Private Era2019Alphabetical As String = ""
    Private Era2019Number As String = ""
    Private Era2019FirstYear As Integer
    Private Era2019FirstMonth As Integer
    Private Era2019FirstDay As Integer

    Private myFormatJP As DateTimeFormatInfo = Nothing

#Region "定数定義"
    ''' <summary>日本の元号名</summary>
    Private Const markEraJP As String = "元号漢字"
    ''' <summary>和暦年番号2桁</summary>
    Private Const markYearJP2 As String = "和暦年２"
    ''' <summary>和暦年番号1桁</summary>
    Private Const markYearJP1 As String = "和暦年１"
#End Region

    Public Sub New(ByVal formatInfo As DateTimeFormatInfo)
        myFormatJP = formatInfo
    End Sub

    ''' <summary>
    ''' Returns Nothing (Date.MinValue) when no listed era with a numeric year is found. Otherwise
    ''' it returns DateTime.Parse of the rewritten text, which throws on text it cannot read.
    ''' </summary>
    Public Function ParseEra2019(ByVal strDate As String) As Date
        Dim wDate As Date
        Dim strWork As String = dateNewEraToAd(strDate)

        If strWork.Length <> 0 Then
            wDate = DateTime.Parse(strWork)
        Else
            wDate = Nothing
        End If
        Return wDate

    End Function
    ''' <summary>
    ''' A False result from the era search leaves datDate untouched.
    ''' </summary>
    Public Function TryParseEra2019(ByVal strDate As String, ByRef datDate As Date) As Boolean
        Dim intResult As Boolean = False
        Dim strWork As String = dateNewEraToAd(strDate)

        If strWork.Length <> 0 Then
            intResult = DateTime.TryParse(strWork, datDate)
        End If
        Return intResult
    End Function
    ''' <summary>
    ''' 日本人向け日付への変換(令和対応版)
    ''' </summary>
    ''' <param name="wDate">変換したい日付</param>
    ''' <param name="strFormat">日付のフォーマット</param>
    ''' <returns>戻り値 文字列としての和暦日付</returns>
    Public Function ToJpEra2019(ByVal wDate As Date, ByVal strFormat As String) As String
        Dim strWork As String = Nothing

        If IsEra2019Date(wDate) Then
            strWork = toJpEra2019Sub(wDate, strFormat)
        Else
            strWork = wDate.ToString(strFormat, myFormatJP)
        End If
        Return strWork
    End Function

    Public Function IsEra2019Date(ByVal wDate As Date) As Boolean
        Dim result As Boolean = False

        ' Compares year, month and day only, so the time is ignored: a time late on FirstDate's
        ' own day matches, and the day before does not. The first hit in list order wins.
        For i As Integer = 0 To EraInfo.Count - 1
            If wDate.Year > EraInfo(i).FirstDate.Year OrElse
                (wDate.Year = EraInfo(i).FirstDate.Year AndAlso wDate.Month > EraInfo(i).FirstDate.Month) OrElse
                (wDate.Year = EraInfo(i).FirstDate.Year AndAlso wDate.Month = EraInfo(i).FirstDate.Month AndAlso wDate.Day >= EraInfo(i).FirstDate.Day) Then
                result = True
                ' This side effect feeds toJpEra2019Sub and the ByRef overload, which is why
                ' ToJpEra2019 runs the check first.
                eraInfoValues = EraInfo(i)
                Exit For
            End If
        Next
        Return result

    End Function
    Public Function IsEra2019Date(ByVal pDate As Date, ByRef pEraInfo As stEraInfo) As Boolean
        If IsEra2019Date(pDate) Then
            pEraInfo = eraInfoValues
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The getter rebuilds FirstDate from the stored parts. Before any successful match those parts
    ''' are zero and New Date throws, so read it only after a True result.
    ''' </summary>
    Private Property eraInfoValues() As stEraInfo
        Get
            Dim EraInfoWork As stEraInfo
            EraInfoWork.Japanese = Era2019Japanese
            EraInfoWork.Alphabetical = Era2019Alphabetical
            EraInfoWork.Number = Era2019Number
            EraInfoWork.FirstDate = New Date(Era2019FirstYear, Era2019FirstMonth, Era2019FirstDay)
            Return EraInfoWork
        End Get
        Set(ByVal Value As stEraInfo)
            Era2019Japanese = Value.Japanese
            Era2019Alphabetical = Value.Alphabetical
            Era2019Number = Value.Number
            Era2019FirstYear = Value.FirstDate.Year
            Era2019FirstMonth = Value.FirstDate.Month
            Era2019FirstDay = Value.FirstDate.Day
        End Set
    End Property

    Public Function ReplaceEra2019NameJpToAlpha(ByVal strWareki As String) As String

        For i As Integer = 0 To EraInfo.Count - 1
            ' Only the first era name found in list order is replaced, including all of its
            ' occurrences; other era names stay as they are.
            If strWareki.IndexOf(EraInfo(i).Japanese) >= 0 Then
                strWareki = strWareki.Replace(EraInfo(i).Japanese, EraInfo(i).Alphabetical)
                Exit For
            End If
        Next
        Return strWareki
    End Function

#Region "日本人向け和暦日付"
    ''' <summary>
    ''' 和暦変換実施
    ''' </summary>
    ''' <param name="pFormat">日付のフォーマット 例:"yy年MM月dd日"</param>
    ''' <returns>戻り値 文字列としての和暦日付</returns>
    Private Function toJpEra2019Sub(ByVal pDate As Date, ByVal pFormat As String) As String
        Dim strWork As String = String.Empty
        Dim strYear As String = String.Empty

        Dim strMark As String = formatJpToMark(pFormat)

        If strMark <> String.Empty Then
            ' The marker words hold no format letters, so ToString passes them through unchanged
            ' and they are swapped for real values afterwards.
            strWork = pDate.ToString(strMark, myFormatJP)

            strWork = Replace(strWork, markEraJP, Era2019Japanese)
            ' The era year counts the first calendar year as 1 whatever the month. With
            ' Era2019FirstYear F, a date in year F + 2 gives 3, written as 03 for the two-digit
            ' marker.
            strYear = yearADtoJP(Year(pDate), Era2019FirstYear)

            strWork = Replace(strWork, markYearJP2, strYear.PadLeft(2, "0"c))
            strWork = Replace(strWork, markYearJP1, strYear)

        Else
            strWork = pDate.ToString(pFormat, myFormatJP)
        End If
        Return strWork

    End Function

    ''' <summary>
    ''' 和暦年への変換
    ''' </summary>
    ''' <param name="pYearAD">西暦年</param>
    ''' <returns>戻り値 文字列としての和暦年番号</returns>
    Private Function yearADtoJP(ByVal pYearAD As Integer, ByVal pFirstYear As Integer) As String
        Return CStr(pYearAD - pFirstYear + 1)
    End Function

    ''' <summary>
    ''' 日本語形式の日付書式を独自符号に変換する
    ''' </summary>
    ''' <param name="pFormat">日本語書式  (例)"ggg yy年 MM月 dd日"</param>
    ''' <returns>独自符号に変換完了した書式  (例)"元号漢字 和暦年２年 MM月 dd日"</returns>
    Private Function formatJpToMark(ByVal pFormat As String) As String
        Dim strMark As String = String.Empty

        ' Escaped \g and \y are parked under full-width placeholders, which the g and y patterns
        ' do not match, and are restored at the end.
        Dim isCancel_g As Boolean = (pFormat.IndexOf("\g") >= 0)
        Dim isCancel_y As Boolean = (pFormat.IndexOf("\y") >= 0)

        If pFormat.Length < 2 Then
            Return String.Empty
        End If

        If isCancel_g Then
            pFormat = pFormat.Replace("\g", "エスケープｇ")
        End If

        If isCancel_y Then
            pFormat = pFormat.Replace("\y", "エスケープｙ")
        End If

        ' This check runs after escaping, so a format whose only g or y characters are escaped is
        ' not rewritten.
        If pFormat.IndexOf("g"c) < 0 AndAlso pFormat.IndexOf("y"c) < 0 Then
            Return String.Empty
        End If


        strMark = Regex.Replace(pFormat, "g+", markEraJP)
        ' Two or more y, yyyy included, become the padded two-digit marker; a lone y becomes the
        ' unpadded one.
        strMark = Regex.Replace(strMark, "y{2,}", markYearJP2)
        strMark = strMark.Replace("y", markYearJP1)

        If isCancel_g Then
            strMark = strMark.Replace("エスケープｇ", "\g")
        End If

        If isCancel_y Then
            strMark = strMark.Replace("エスケープｙ", "\y")
        End If

        Return strMark

    End Function

    Private Function dateNewEraToAd(ByVal pDateStr As String) As String
        Dim Flg As Boolean = False
        Dim strResult As String = String.Empty
        For i As Integer = 0 To EraInfo.Count - 1
            ' The first era with a non-empty result wins, including the single space dateJPtoAD
            ' returns for a non-numeric year. Trim then makes that result empty, so later eras are
            ' never tried.
            strResult = dateJPtoAD(pDateStr, EraInfo(i))
            If strResult.Length <> 0 Then
                Exit For
            End If
        Next
        Return strResult.Trim
    End Function

    ''' <summary>
    ''' 和暦から西暦への変換
    ''' </summary>
    ''' <param name="pDateStr">和暦</param>
    ''' <param name="pEraInfo">対象年号</param>
    ''' <returns>戻り値 文字列としての西暦番号</returns>
    Private Function dateJPtoAD(ByVal pDateStr As String, ByVal pEraInfo As stEraInfo) As String
        Dim strResult As String = String.Empty
        Dim strEra As String = String.Empty         '元号
        Dim strWork As String = String.Empty
        Dim strMonthDate As String = String.Empty   '月・日・時間・分以下
        Dim intSepPos As Integer = 0
        ' Builds the Like character set from the first character of Japanese plus every
        ' Alphabetical letter in both cases, so either kind of era mark is found.
        strEra = Left(pEraInfo.Japanese, 1) & pEraInfo.Alphabetical.ToUpper & pEraInfo.Alphabetical.ToLower

        pDateStr = pDateStr.Trim
        For intPos As Integer = 0 To Len(pDateStr) - 1
            If CStr(pDateStr.Chars(intPos)) Like "[" & strEra & "]" Then
                If (intPos >= 1) Then
                    strWork = pDateStr.Substring(0, intPos)
                End If

                '年号アルファベットで始まる文字列が和暦元号の漢字１文字と末尾アルファベットを両方含む場合はその判定を採用する
                If intPos < (pDateStr.Length - 1) AndAlso pDateStr.Substring(intPos, 2) = pEraInfo.Japanese Then
                    intSepPos = intPos + 2
                Else
                    '和暦元号の漢字１文字のみの場合はその判定を採用する
                    intSepPos = intPos + 1
                End If
                Exit For
            End If
        Next
        If intSepPos > 0 Then

            Dim strJapanYear As String = String.Empty
            Dim strChar As String
            Dim strWork2 As String
            ' Half- and full-width spaces before the first digit are skipped, and the first other
            ' non-digit ends the year, with everything from it becoming strMonthDate. With
            ' FirstDate year F, a mark followed by 3年5月1日 gives digits 3, year F + 2 and rest
            ' 年5月1日.
            For intPos As Integer = intSepPos To Len(pDateStr) - 1
                strChar = pDateStr.Substring(intPos, 1)
                If strChar Like "[0-9]" Then
                    strJapanYear &= strChar
                Else
                    If strJapanYear.Length = 0 AndAlso (strChar = " " Or strChar = "　") Then
                        Continue For
                    Else
                        strMonthDate = pDateStr.Substring(intPos)
                        Exit For
                    End If
                End If
            Next
            strWork2 = YearJPtoAD(strJapanYear, pEraInfo.FirstDate.Year)

            If strWork2.Length <> 0 Then
                strResult = strWork & " " & strWork2 & " " & strMonthDate
            Else
                strResult = " "
            End If
        End If
        Return strResult

    End Function

    ''' <summary>
    ''' 和暦年への変換
    ''' </summary>
    ''' <param name="pYearJP">和暦年番号</param>
    ''' <returns>戻り値 文字列としての西暦年番号</returns>
    Private Function YearJPtoAD(ByVal pYearJP As String, ByVal pFirstYear As Integer) As String
        Dim strYear As String = ""
        ' An empty digit run fails IsNumeric and gives empty. A digit run past the Integer range
        ' passes IsNumeric but makes CInt throw OverflowException.
        If IsNumeric(pYearJP) Then
            strYear = CStr(pFirstYear + CInt(pYearJP) - 1)
        End If
        Return strYear
    End Function

#End Region

End Class
End Namespace
