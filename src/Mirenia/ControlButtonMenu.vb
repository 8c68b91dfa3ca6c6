' Extends Button to switch colours and background images with focus and enabled state, hiding the
' caption while an image shows. Text is kept in its own field and copied to the base caption only
' by setView, which the image and text setters and the focus and enabled handlers call. The Name
' setter also parses trailing digits into Index, and each click is logged through AppGlobal.OpeLog
' before handlers run.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Mirenia

    ''' <summary>　共通ボタンコントロール、背景画像対応</summary>
    Public Class ControlButtonMenu
        Inherits Button

        '/// プロパティー変数定義部

        ''' <summary>インデックスデータ</summary>
        Private mIndex As Integer = Integer.MinValue

        ''' <summary>標準テキスト（背景画像を利用する場合に使用）</summary>
        Private mText As String = Nothing

        ''' <summary>バックイメージをフラットにするかどうか</summary>
        Private mFlat As Boolean = False

        ''' <summary>フォーカス／イベント時の標準色</summary>
        Private mBackFocus As Color = Color.White

        ''' <summary>標準、読み取り専用の色</summary>
        Private mBackNormal As Color = Color.White

        ''' <summary>フォーカス／イベント時の標準色</summary>
        Private mForeFocus As Color = Color.Black

        ''' <summary>標準、読み取り専用の色</summary>
        Private mForeNormal As Color = Color.Black

        ''' <summary>選択時背景イメージ</summary>
        Private mSelectImage As Image = Nothing

        ''' <summary>標準色背景イメージ</summary>
        Private mNormalImage As Image = Nothing

        ''' <summary>Disenableイメージ</summary>
        Private mDisenabledImage As Image = Nothing

        ''' <summary>選択状態の場合はTrue</summary>
        Private mSelect As Boolean = False

        '/// プロパティー定義部

        ''' <summary>フォーカス初期化バックカラー</summary>
        Public Property BackFocus() As Color
            Get
                Return mBackFocus
            End Get
            Set(ByVal Value As Color)
                mBackFocus = Value
            End Set
        End Property

        ''' <summary>Disenableイメージ</summary>
        Public Property DisenabledImage() As Image
            Get
                Return mDisenabledImage
            End Get
            Set(value As Image)
                mDisenabledImage = value
                setView()
            End Set
        End Property

        ''' <summary>フォーカス初期化フォアカラー</summary>
        Public Property ForeFocusColor() As Color
            Get
                Return mForeFocus
            End Get
            Set(ByVal Value As Color)
                mForeFocus = Value
            End Set
        End Property

        ''' <summary>背景画像をフラットにするかどうか</summary>
        Public Property Flat() As Boolean
            Get
                Return mFlat
            End Get
            Set(ByVal Value As Boolean)
                mFlat = Value
            End Set
        End Property

        ''' <summary>インデックスデータ</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return mIndex
            End Get
        End Property

        ''' <summary>コントロール名称</summary>
        Public Overloads Property Name() As String
            Get
                Return MyBase.Name
            End Get
            Set(ByVal Value As String)
                MyBase.Name = Value

                'インデックス要素の取得
                mIndex = Integer.MinValue
                If Value IsNot Nothing Then
                    Dim intMag As Integer = 1
                    ' Reads digits from the end backwards: btnMenu12 gives 2, then 2 + 1 × 10 =
                    ' 12, stopping at u. A name without trailing digits leaves Index at
                    ' Integer.MinValue.
                    For i As Integer = Value.Length - 1 To 0 Step -1
                        If Char.IsDigit(Value.Chars(i)) Then
                            If mIndex = Integer.MinValue Then mIndex = 0
                            mIndex += CInt(Char.GetNumericValue(Value.Chars(i))) * intMag
                            intMag *= 10
                        Else
                            Exit For
                        End If
                    Next
                End If
            End Set
        End Property

        ''' <summary>標準状態の背景イメージ</summary>
        Public Property NormalImage() As Image
            Get
                Return mNormalImage
            End Get
            Set(ByVal Value As Image)
                mNormalImage = Value
                setView()
            End Set
        End Property

        ''' <summary>選択時背景イメージ</summary>
        Public Property SelectImage() As Image
            Get
                Return mSelectImage
            End Get
            Set(ByVal Value As Image)
                mSelectImage = Value
                setView()
            End Set
        End Property

        ''' <summary>テキストを自動的に適用する</summary>
        Public Overloads Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal Value As String)
                mText = Value
                setView()
            End Set
        End Property


        '/// メソッド定義部

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            setView()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            ' The colours the button has on gaining focus become the normal colours restored on
            ' losing it, so colours set directly beforehand are kept.
            mForeNormal = Me.ForeColor
            mBackNormal = Me.BackColor
            mSelect = True
            setView()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            mSelect = False
            setView()
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
            MyBase.OnPreviewKeyDown(e)

            'Tab.キー・矢印キーを入力キーとして扱う
            Select Case e.KeyCode
                Case Keys.Tab, Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    ' These keys become input keys, so they reach the button's key events instead
                    ' of driving the form's default focus navigation.
                    e.IsInputKey = True
            End Select
        End Sub

        ''' <summary>
        ''' The log entry is written before MyBase.OnClick raises Click, so it exists even if a
        ''' Click handler throws.
        ''' </summary>
        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            '処理ログ記録
            AppGlobal.OpeLog.AddLog_Operate(Me, Nothing, False, "", Nothing, Nothing)

            'クリック実行
            MyBase.OnClick(e)
        End Sub

        ''' <summary>コントロールのフォーカス有無から枠取りの色を制御する</summary>
        Private Sub setView()
            If mSelect Then
                'フォーカス時
                ' Comparing with Nothing tests for the default Color. An unset colour leaves the
                ' current one in place.
                If mForeFocus <> Nothing Then MyBase.ForeColor = mForeFocus
                If mBackFocus <> Nothing Then MyBase.BackColor = mBackFocus
            Else
                '通常
                If mForeNormal <> Nothing Then MyBase.ForeColor = mForeNormal
                If mBackNormal <> Nothing Then MyBase.BackColor = mBackNormal
            End If

            Dim blnSetImage As Boolean = False
            ' A disabled button with a disabled image shows that image whatever its focus.
            If (mDisenabledImage IsNot Nothing) And (Not Me.Enabled) Then
                MyBase.BackgroundImage = mDisenabledImage
                blnSetImage = True
            End If
            ' Otherwise focus shows SelectImage and no focus shows NormalImage, each falling back
            ' to the other when unset; with neither set, no image is shown.
            If mSelect Then
                If Not blnSetImage Then MyBase.BackgroundImage = mSelectImage
                If Not blnSetImage And mSelectImage Is Nothing And mNormalImage IsNot Nothing Then
                    MyBase.BackgroundImage = mNormalImage
                End If
            Else
                If Not blnSetImage Then MyBase.BackgroundImage = mNormalImage
                If Not blnSetImage And mNormalImage Is Nothing And mSelectImage IsNot Nothing Then
                    MyBase.BackgroundImage = mSelectImage
                End If
            End If

            ' The caption is cleared while an image shows and restored from mText when none does,
            ' so Text can change at any time without appearing over the image.
            If MyBase.BackgroundImage Is Nothing Then
                FlatStyle = FlatStyle.Standard
                MyBase.Text = mText
            Else
                ' Flat with a zero border lets the image fill the face; otherwise the standard
                ' style draws its border around it.
                If mFlat Then
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = 0
                Else
                    FlatStyle = FlatStyle.Standard
                End If
                MyBase.Text = Nothing
            End If
        End Sub

    End Class

End Namespace
