' 2012/11/09 Vote.VoteStateKind -> Mirenia.VoteStateKind 置換

Namespace Mirenia
    'VoteDataクラスのVoteState変数用列挙型
    Public Enum VoteStateKind
        ''' <summary>
        ''' NONE is Integer.MinValue, far from the real states, which run from 交付 = 1 to 他市投票 = 11;
        ''' a default of 0 matches no member.
        ''' </summary>
        NONE = Integer.MinValue

        交付 = 1
        受理
        返票
        仮投票
        拒否
        期日前
        当日
        交付無効
        受理無効
        '## 2013/03/08 ADD-Start -----------------------------------------------------
        名簿対照
        '## 2013/03/08 ADD-End -------------------------------------------------------
        '2022.04.20 他市編集 Ins
        他市投票
    End Enum
End Namespace
