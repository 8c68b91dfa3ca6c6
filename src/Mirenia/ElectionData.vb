' Holds one election's record: its kind, work and list codes with their display names, execution
' and deadline dates, names, voting age and the default names taken from the kind master. Every
' field starts at a sentinel (Integer.MinValue, Date.MinValue, an empty string or NONE) that means
' "not set". Clone gives an independent copy. CompareTo orders records by execution day, then ID,
' for Array.Sort. Equals checks the record's content field by field.
Option Explicit On
Option Strict On

Namespace Mirenia
    '選挙情報46
    '2014/06/20　選挙情報のクラスを整備
    '2019/10/04　選挙情報に一覧表示用3項目追加（選挙区分名,名簿区分名,既定正式名）
    Public Class ElectionData
        Implements IComparable

        Public ID As Integer                        'ID
        Public KindCode As ElectionKind             '選挙種別
        Public WorkKindCode As ElectionWorkKind     '選挙区分
        Public ListCode As ElectionListKind         '名簿区分
        Public WorkKindName As String               '選挙区分名
        Public ListName As String                   '名簿区分名
        Public ExecuteDay As Date                   '執行日
        Public OfficialName As String               '選挙正式名称
        Public Name As String                       '選挙名称
        Public ShortName As String                  '選挙略称
        Public PublicDay As Date                    '公示告示日
        Public OverseasDeliverStart As Date         '在外交付開始日
        Public DeliverStart As Date                 '交付開始日
        Public DeliverEnd As Date                   '交付終了日
        Public AcceptStart As Date                  '受理開始日
        Public VoteStart As Date                    '期日前開始日
        Public EntryDatum As Date                   '登録基準日
        Public VotingAge As Integer                 '執行日満年齢
        Public DefaultOfficialName As String        '既定正式名称
        Public DefaultName As String                '既定選挙名称
        Public DefaultShortName As String           '既定略称

        ''' <summary>
        ''' Formats a kind code as at least two digits with leading zeros: 3 gives "03", 12 gives
        ''' "12" and 123 stays "123". A negative code gives an empty string instead; an example is
        ''' the Integer.MinValue left by the enum cast in ElectionInformation.GetData when the
        ''' stored value is unreadable.
        ''' </summary>
        Public Shared Function KindCodeToString(ByRef intKindCode As ElectionKind) As String
            Dim intKind As Integer = intKindCode
            If (intKind < 0) Then
                Return String.Empty
            End If

            Return intKind.ToString.PadLeft(2, "0"c)
        End Function

        ''' <summary>
        ''' Sets every field to its unset sentinel so that a record that was never filled can be
        ''' recognised; GetData, for example, replaces a negative VotingAge with its default.
        ''' </summary>
        Public Sub New()
            Me.ID = Integer.MinValue
            Me.KindCode = ElectionKind.NONE
            Me.WorkKindCode = ElectionWorkKind.NONE
            Me.ListCode = ElectionListKind.NONE
            Me.WorkKindName = String.Empty
            Me.ListName = String.Empty
            Me.ExecuteDay = Date.MinValue
            Me.OfficialName = String.Empty
            Me.Name = String.Empty
            Me.ShortName = String.Empty
            Me.PublicDay = Date.MinValue
            Me.OverseasDeliverStart = Date.MinValue
            Me.DeliverStart = Date.MinValue
            Me.DeliverEnd = Date.MinValue
            Me.AcceptStart = Date.MinValue
            Me.VoteStart = Date.MinValue
            Me.EntryDatum = Date.MinValue
            Me.VotingAge = Integer.MinValue
            Me.DefaultOfficialName = String.Empty
            Me.DefaultName = String.Empty
            Me.DefaultShortName = String.Empty
        End Sub

        Public ReadOnly Property KindCodeString() As String
            Get
                Return KindCodeToString(Me.KindCode)
            End Get
        End Property

        ''' <summary>
        ''' Copies the fields one by one, so changes to the copy never reach the stored record;
        ''' strings are shared but immutable. A field added to the class must also be added here, or
        ''' the copy keeps the constructor's sentinel.
        ''' </summary>
        Public Function Clone() As ElectionData
            Dim datCopy As ElectionData

            datCopy = New ElectionData
            datCopy.ID = Me.ID
            datCopy.KindCode = Me.KindCode
            datCopy.WorkKindCode = Me.WorkKindCode
            datCopy.ListCode = Me.ListCode
            datCopy.WorkKindName = Me.WorkKindName
            datCopy.ListName = Me.ListName
            datCopy.ExecuteDay = Me.ExecuteDay
            datCopy.OfficialName = Me.OfficialName
            datCopy.Name = Me.Name
            datCopy.ShortName = Me.ShortName
            datCopy.PublicDay = Me.PublicDay
            datCopy.OverseasDeliverStart = Me.OverseasDeliverStart
            datCopy.DeliverStart = Me.DeliverStart
            datCopy.DeliverEnd = Me.DeliverEnd
            datCopy.AcceptStart = Me.AcceptStart
            datCopy.VoteStart = Me.VoteStart
            datCopy.EntryDatum = Me.EntryDatum
            datCopy.VotingAge = Me.VotingAge
            datCopy.DefaultOfficialName = Me.DefaultOfficialName
            datCopy.DefaultName = Me.DefaultName
            datCopy.DefaultShortName = Me.DefaultShortName
            Return datCopy
        End Function

        ''' <summary>
        ''' Orders by execution day, then by ID. The day difference comes from TimeSpan.Days, which
        ''' truncates: a record two days later gives 2, while records less than 24 hours apart give
        ''' 0 and fall through to the ID comparison. Anything that is not an ElectionData, including
        ''' Nothing, compares as equal (0).
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Dim intCompare As Integer
            If (TypeOf (obj) Is ElectionData) Then
                Dim datCompare As ElectionData = CType(obj, ElectionData)
                intCompare = Me.ExecuteDay.Subtract(datCompare.ExecuteDay).Days
                If (intCompare = 0) Then
                    intCompare = Me.ID.CompareTo(datCompare.ID)
                End If

                Return intCompare
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Compares ID, kind, execution day, the three names, all deadline dates and the voting
        ''' age, and stops at the first difference. The work and list codes, their display names and
        ''' the default names are not compared. Names are compared with String.Equals, which is
        ''' ordinal and case sensitive. A Nothing argument gives False. Object.Equals is not
        ''' overridden, so this overload is used only when the argument is typed as ElectionData.
        ''' </summary>
        Public Function Equals(ByRef datElection As ElectionData) As Boolean
            Dim bolEqual As Boolean
            bolEqual = (Not (datElection Is Nothing))
            If (bolEqual) Then
                bolEqual = (datElection.ID = Me.ID)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.KindCode = Me.KindCode)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.ExecuteDay = Me.ExecuteDay)
            End If
            If (bolEqual) Then
                bolEqual = datElection.OfficialName.Equals(Me.OfficialName)
            End If
            If (bolEqual) Then
                bolEqual = datElection.Name.Equals(Me.Name)
            End If
            If (bolEqual) Then
                bolEqual = datElection.ShortName.Equals(Me.ShortName)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.PublicDay = Me.PublicDay)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.OverseasDeliverStart = Me.OverseasDeliverStart)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.DeliverStart = Me.DeliverStart)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.DeliverEnd = Me.DeliverEnd)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.AcceptStart = Me.AcceptStart)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.VoteStart = Me.VoteStart)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.EntryDatum = Me.EntryDatum)
            End If
            If (bolEqual) Then
                bolEqual = (datElection.VotingAge = Me.VotingAge)
            End If
            Return bolEqual
        End Function

    End Class
End Namespace
