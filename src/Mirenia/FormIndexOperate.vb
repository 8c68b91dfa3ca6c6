' Classifies integer form indexes. index \ 100 gives a FormKind category, index \ 10 gives a
' FormKindSub subcategory, and several checks compare exact values built as category * 100 +
' offset. Every member is a shared predicate, and only the two vote-execution checks also read
' AppGlobal.System.AcceptReissueAndVote.
Namespace Mirenia
''' <summary>フォームインデックス関連クラス</summary>
Public Class FormIndexOperate
    ''' <summary>
    ''' Values are the hundreds digit of an index, so 期日前 covers 100–199 and 署名 covers 800–899.
    ''' </summary>
    Private Enum FormKind As Integer
        期日前 = 1
        当日 = 2
        返戻 = 3
        不在 = 4
        帳票 = 5
        管理 = 6
        設定 = 7
        署名 = 8
    End Enum
    ''' <summary>
    ''' Values are index \ 10, which is a FormKind value plus one more digit; for example, 不在受理 = 42
    ''' covers 420–429.
    ''' </summary>
    Private Enum FormKindSub As Integer
        不在直接 = 40
        不在交付 = 41
        不在受理 = 42
        不在返票 = 43
        不在振込 = 44
        管理修正 = 60
        管理登録 = 61
        管理上流 = 62
        管理サーバー = 63
    End Enum
    Public Shared Function IsAccept(ByVal intIndex As Integer) As Boolean
        ' Integer division drops the last two digits: 512 \ 100 = 5 (帳票), so 512 passes here and
        ' in IsPrint, while categories 6 to 8 return False.
        Dim BigClassification As Integer = intIndex \ 100
        Select Case BigClassification
            Case FormKind.期日前,
                 FormKind.当日,
                 FormKind.返戻,
                 FormKind.不在,
                 FormKind.帳票
                Return True
        End Select
        Return False
    End Function

    ''' <summary>管理画面表示判断</summary>
    ''' <param name="intIndex">フォームインデックス</param>
    Public Shared Function IsMaintenance(ByVal intIndex As Integer) As Boolean
        Dim BigClassification As Integer = intIndex \ 100
        Select Case BigClassification
            Case FormKind.管理,
                 FormKind.設定
                Return True
        End Select
        Return False
    End Function

    Public Shared Function IsPrint(ByVal intIndex As Integer) As Boolean
        Dim BigClassification As Integer = intIndex \ 100
        Select Case BigClassification
            Case FormKind.帳票
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' 期日前表示判断
    ''' </summary>
    Public Shared Function Is期日前(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.期日前
    End Function
    ''' <summary>
    ''' 当日表示判断
    ''' </summary>
    Public Shared Function Is当日(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.当日
    End Function
    ''' <summary>
    ''' 返戻表示判断
    ''' </summary>
    Public Shared Function Is返戻(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.返戻
    End Function

    Public Shared Function Is不在(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.不在
    End Function
    Public Shared Function Is不在交付(ByVal intIndex As Integer) As Boolean
        ' 415 \ 10 = 41 matches, but 420 gives 42 and does not.
        Return intIndex \ 10 = FormKindSub.不在交付
    End Function
    Public Shared Function Is不在受理(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 10 = FormKindSub.不在受理
    End Function
    Public Shared Function Is不在受理船員(ByVal intIndex As Integer) As Boolean
        ' Only the exact values 422 and 423 match here; Is不在受理交付不要 adds 424 to the same set.
        Return intIndex = FormKindSub.不在受理 * 10 + 2 Or intIndex = FormKindSub.不在受理 * 10 + 3
    End Function
    Public Shared Function Is不在受理交付不要(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormKindSub.不在受理 * 10 + 2 Or intIndex = FormKindSub.不在受理 * 10 + 3 Or intIndex = FormKindSub.不在受理 * 10 + 4
    End Function
    Public Shared Function Is不在返票以外(ByVal intIndex As Integer) As Boolean
        ' Every 4xx index passes except exactly 430, so 431–439 still pass.
        Return intIndex \ 100 = FormKind.不在 And intIndex <> 430
    End Function

    Public Shared Function Is投票受付(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormKind.期日前 * 100 Or intIndex = FormKind.当日 * 100
    End Function

    ''' <summary>入場券再発行</summary>
    ''' <param name="intIndex">フォームインデックス</param>
    Public Shared Function Is入場券再発行(ByVal intIndex As Integer) As Boolean
        Return intIndex = FormKind.期日前 * 100 + 2 Or intIndex = FormKind.当日 * 100 + 2
    End Function

    Public Shared Function Is期日前投票状態変更(ByVal intIndex As Integer) As Boolean
        ' True for 100 and for 102–199; 101, 104 and anything outside 1xx give False.
        Return intIndex \ 100 = FormKind.期日前 And
                intIndex <> (FormKind.期日前 * 100 + 1) And intIndex <> (FormKind.期日前 * 100 + 4)
    End Function

    Public Shared Function Is当日投票状態変更(ByVal intIndex As Integer) As Boolean
        Return intIndex \ 100 = FormKind.当日 And intIndex <> (FormKind.当日 * 100 + 1)
    End Function

    ''' <summary>期日前投票の実施</summary>
    ''' <param name="intIndex">フォームインデックス</param>
    Public Shared Function Is期日前投票実施(ByVal intIndex As Integer) As Boolean
        ' 100 always qualifies, but 102 qualifies only while AcceptReissueAndVote is True. And and
        ' Or do not short-circuit, so the setting is read on every call.
        Return intIndex = FormKind.期日前 * 100 Or
                (intIndex = FormKind.期日前 * 100 + 2 And AppGlobal.System.AcceptReissueAndVote)
    End Function

    ''' <summary>当日投票の実施</summary>
    ''' <param name="intIndex">フォームインデックス</param>
    Public Shared Function Is当日投票実施(ByVal intIndex As Integer) As Boolean
        ' Same rule in category 2: 200 always qualifies, and 202 qualifies only with
        ' AcceptReissueAndVote.
        Return intIndex = FormKind.当日 * 100 Or
                (intIndex = FormKind.当日 * 100 + 2 And AppGlobal.System.AcceptReissueAndVote)
    End Function

    ''' <summary>代理投票登録</summary>
    ''' <param name="intIndex">フォームインデックス</param>
    Public Shared Function Is代理投票登録(ByVal intIndex As Integer) As Boolean
        ' Matches 101 and 201, which are the indexes left out of the two state-change checks.
        Return intIndex = FormKind.期日前 * 100 + 1 Or
                intIndex = FormKind.当日 * 100 + 1
    End Function

End Class
End Namespace
