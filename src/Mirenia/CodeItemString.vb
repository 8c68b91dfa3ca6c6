' Holds a string code with a display name for list controls such as ComboBox, which show ToString.
' When TextWithCode is set, the shown text is a display code, then Separate, then the name.
' CodeShow is used as the display code when it is non-empty; otherwise Code is used. Every string
' property turns Nothing into an empty string, and the constructor assigns through those
' properties, so ToString always concatenates non-null values.
Namespace Mirenia
''' <summary>
''' コード名称のアイテム
''' </summary>
''' <remarks>各コントロールによくある拡大名称とコードの更新</remarks>
Partial Public Class CodeItemString

    Private Const DEFAULT_SEPARATE As String = " "

    Private mText As String
    Private mCode As String
    ''' <summary>
    ''' Optional display form of the code. When empty, Code itself is shown.
    ''' </summary>
    Private mCodeShow As String
    Private mTextWithCode As Boolean
    Private mSeparate As String


    ''' <summary>
    ''' コード名称のアイテムの構築
    ''' </summary>
    ''' <param name="strText">名称</param>
    ''' <param name="strCode">コード</param>
    ''' <param name="strCodeShow">表示用のコード表現</param>
    ''' <param name="bolTextWithCode">True = 名称とコード表示，False = コードのみ表示</param>
    ''' <param name="strSeparate">
    ''' コードと名称の区切り文字列
    ''' すでに値が存在する場合，設定する必要はありません
    ''' </param>
    Public Sub New(ByRef strText As String _
                 , ByRef strCode As String _
                 , ByRef strCodeShow As String _
                 , ByRef bolTextWithCode As Boolean _
                 , ByRef strSeparate As String)

        ' Assigning through the properties runs the Nothing-to-empty rule on every string
        ' argument.
        Text = strText
        Code = strCode
        CodeShow = strCodeShow
        TextWithCode = bolTextWithCode
        Separate = strSeparate

    End Sub

    ''' <summary>
    ''' コード項目を取得または設定します
    ''' </summary>
    ''' <value>コード項目</value>
    ''' <returns>コード項目を返します</returns>
    Public Property Code As String
        Get
            Return mCode
        End Get
        Set(value As String)
            ' Normalised so that ToString and any comparison on Code never see Nothing.
            If value Is Nothing Then value = String.Empty
            mCode = value
        End Set
    End Property

    ''' <summary>
    ''' 表示コード項目を取得または設定します
    ''' </summary>
    ''' <value>表示コード項目</value>
    ''' <returns>表示コード項目を返します</returns>
    Public Property CodeShow As String
        Get
            Return mCodeShow
        End Get
        Set(value As String)
            If value Is Nothing Then value = String.Empty

            mCodeShow = value
        End Set
    End Property

    ''' <summary>
    ''' 選択した項目の一位置に表示する文字列を取得します
    ''' </summary>
    ''' <returns>選択した項目の一位置に表示する文字列を返します</returns>
    Public ReadOnly Property ItemText As String
        Get
            ' Delegates to ToString, so ItemText and the list text stay identical.
            Return ToString()
        End Get
    End Property


    ''' <summary>
    ''' コードの区切り文字列の変更を行います
    ''' </summary>
    ''' <value>コード名称のアイテム項目の区切り文字列</value>
    ''' <returns>区切り文字列を返します</returns>
    Public Property Separate As String
        Get
            Return mSeparate
        End Get
        Set(value As String)
            If value Is Nothing Then value = String.Empty

            mSeparate = value
        End Set
    End Property

    ''' <summary>
    ''' 項目名の設定または取得を行います
    ''' </summary>
    ''' <value>項目名</value>
    ''' <returns>項目名を返します</returns>
    Public Property Text As String
        Get
            Return mText
        End Get
        Set(value As String)
            If value Is Nothing Then value = String.Empty

            mText = value
        End Set
    End Property

    ''' <summary>
    ''' 項目名の表示方法を取得または設定します
    ''' </summary>
    ''' <value>項目名の表示方法</value>
    ''' <returns>項目名の表示方法を返します</returns>
    Public Property TextWithCode As Boolean
        Get
            Return mTextWithCode
        End Get
        Set(value As Boolean)
            mTextWithCode = value

        End Set
    End Property


    ''' <summary>
    ''' 自身のコピーを行います
    ''' </summary>
    ''' <returns></returns>
    Public Function Clone() As CodeItemString
        ' Rebuilds through the constructor, so the copy carries the same normalised strings and
        ' display mode.
        Return New CodeItemString(Text, Code, CodeShow, TextWithCode, Separate)
    End Function

    ''' <summary>
    ''' 選択した項目の文字列表現（ToStringの代行）を返します。
    ''' </summary>
    ''' <returns>選択した項目の文字列表現を返します。</returns>
    ''' <remarks>ComboBoxの表示に使われるためOverridesする必要があります</remarks>
    Public Overrides Function ToString() As String
        If mTextWithCode Then
            ' Example: Code "A01", Separate ":" and Text "Tokyo" give "A01:Tokyo"; with CodeShow
            ' "1" the result is "1:Tokyo". Because the setter stores empty for Nothing, only the
            ' empty test matters here.
            If String.IsNullOrEmpty(mCodeShow) Then
                Return mCode & mSeparate & mText
            Else
                Return mCodeShow & mSeparate & mText
            End If
        Else
            ' Without TextWithCode only the name is shown, and both Code and CodeShow are ignored.
            Return mText
        End If
    End Function


End Class
End Namespace
