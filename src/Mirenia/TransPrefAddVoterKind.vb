Namespace Mirenia
    '指定対応編集における選挙人の追加設定
    Public Enum TransPrefAddVoterKind
        '投票済みのみ追加
        VOTED_ADD

        '常に追加
        ALWAYS_ADD
        '追加なし(手動)
        NONE
    End Enum
End Namespace
