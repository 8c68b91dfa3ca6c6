' Provides a text box that changes colour on focus, converts typed and pasted characters to a
' fixed IME width or kana script, filters them against an allowed-character set, and shrinks its
' font so the text fits the box width. Typed characters arrive as WM_CHAR in WndProc and pass
' through OnSendChar, which calls getImeFixedChar and then isPermitChar. Each is then dropped,
' rewritten in the message, or merged with the preceding kana when it is a voiced or semi-voiced
' mark. Pastes go through OnSendPaste and the whole-string conversion when PermitChars is set.
' Colour changes go through setView and text changes through setFont, which finds its base font
' with getFitBaseFont. The subclasses preset conversion and filtering for codes and digits, or
' rewrite text on focus changes for dates and sex entries.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Mirenia

    ''' <summary>　共通テキストボックスコントロール基本クラスの定義</summary>
    Public Class ControlBasisTextbox
        Inherits TextBox
        Implements IControlBasis, IControlInputBasis, IControlFitFont

        '/// 定数定義部

        Private Const CHARS_SONANT_BASE As String = "かきくけこさしすせそたちつてとはひふへほカキクケコサシスセソタチツテトハヒフヘホ"
        ''' <summary>
        ''' Unvoiced kana that take the semi-voiced mark, paired by index with CHARS_P_SOUND, so は
        ''' at index 0 becomes ぱ at index 0.
        ''' </summary>
        Private Const CHARS_P_SOUND_BASE As String = "はひふへほハヒフヘホ"
        ''' <summary>
        ''' Paired by index with CHARS_SONANT_BASE, so か at index 0 there maps to が at index 0 here;
        ''' WndProc relies on both strings keeping the same length and order.
        ''' </summary>
        Private Const CHARS_SONANT As String = "がぎぐげござじずぜぞだぢづでどばびぶべぼガギグゲゴザジズゼゾダヂヅデドバビブベボ"
        Private Const CHARS_P_SOUND As String = "ぱぴぷぺぽパピプペポ"

        ''' <summary>
        ''' CHARS_WIDE and CHARS_HALF pair by index (ー with -, ゛ with ﾞ, ゜ with ﾟ); getImeFixedChar
        ''' checks this table before falling back to StrConv.
        ''' </summary>
        Private Const CHARS_WIDE As String = "ー゛゜"
        Private Const CHARS_HALF As String = "-ﾞﾟ"

        '/// プロパティー変数定義部

        ''' <summary>フォーカス／イベント時の標準色</summary>
        Private mBackFocus As Color
        ''' <summary>標準、読み取り専用の色</summary>
        Private mBackNormal As Color
        ''' <summary>フォーカス／イベント時の標準色</summary>
        Private mForeFocus As Color
        ''' <summary>標準、読み取り専用の色</summary>
        Private mForeNormal As Color
        ''' <summary>フォーカス取得時にテキスト全体を選択するかどうか</summary>
        Private mFocusAllSelect As Boolean = False
        ''' <summary>読み取り専用モード時に標準色を適用する</summary>
        Private mUseReadOnlyColor As Boolean = True
        ''' <summary>Enter.キーでフォーカス移動を行なうかどうか</summary>
        Private mUseKeyFocusEnter As Boolean = False
        ''' <summary>Tab.キーでフォーカスを移動させるかどうか</summary>
        Private mUseKeyFocusTab As Boolean = True

        ''' <summary>読み込み時にチェックを行なうかどうか</summary>
        Private mNeedValue As Boolean = False
        ''' <summary>Enterキー押下ビープ音を抑止するかどうか</summary>
        Private mStopEnterBeep As Boolean = False
        ''' <summary>入力可能文字のセット</summary>
        Private mPermitChars As String = ""
        ''' <summary>IMEモード指定</summary>
        Private mImeModeFixed As ImeMode = ImeMode.NoControl

        ''' <summary>フォントの自動調整を行なうかどうか</summary>
        Private mUseFitFont As Boolean = True
        ''' <summary>フィットチェック用元基本フォント</summary>
        Private mFontBasis As Font = Nothing    'フォント自動調整時に必要な基本フォント
        ''' <summary>
        ''' The last fitted font actually applied; getFitBaseFont skips it so a shrunk font is never
        ''' taken as the base for the next fit, which would shrink the text again on every change.
        ''' </summary>
        Private mFitFont As Font = Nothing

        '/// その他の変数定義部

        ''' <summary>初回のマウスダウンが、フォーカス取得によるものかどうか</summary>
        Private mIsFirstFocusMouseDown As Boolean = False

        Public Sub New()
            MyBase.New()
            'デフォルトの色設定
            mBackNormal = Color.White
            mForeNormal = Color.Black
            ' Focus colours start equal to the normal ones, so gaining focus shows no change until
            ' BackFocusColor or ForeFocusColor is set.
            mBackFocus = mBackNormal
            mForeFocus = mForeNormal
            '初期化コードをここに追加します。
            MyBase.BackColor = mBackNormal
            MyBase.ForeColor = mForeNormal
            AutoSize = False
        End Sub

        '/// プロパティー定義部

        ''' <summary>標準バックカラー</summary>
        Public Overloads Property BackColor() As Color
            Get
                Return mBackNormal
            End Get
            Set(value As Color)
                ' Only the stored normal colour changes here; setView decides whether it is
                ' painted now, since a focused or read-only box shows another colour. Code that
                ' sets the colour through a Control-typed reference reaches the base property and
                ' bypasses this.
                mBackNormal = value
                setView()
            End Set
        End Property

        ''' <summary>フォーカス初期化バックカラー</summary>
        Public Property BackFocusColor() As Color
            Get
                Return mBackFocus
            End Get
            Set(value As Color)
                mBackFocus = value
                setView()
            End Set
        End Property

        ''' <summary>標準フォアカラー</summary>
        Public Overloads Property ForeColor() As Color
            Get
                Return mForeNormal
            End Get
            Set(value As Color)
                mForeNormal = value
                setView()
            End Set
        End Property

        ''' <summary>フォーカス初期化フォアカラー</summary>
        Public Property ForeFocusColor() As Color
            Get
                Return mForeFocus
            End Get
            Set(value As Color)
                mForeFocus = value
                setView()
            End Set
        End Property

        ''' <summary>フォーカス取得時にテキストを選択するかどうか</summary>
        Public Property FocusAllSelect() As Boolean
            Get
                Return mFocusAllSelect
            End Get
            Set(Value As Boolean)
                mFocusAllSelect = Value
            End Set
        End Property

        ''' <summary>値が設定されいるかどうか</summary>
        Public ReadOnly Property HasValue() As Boolean Implements IControlInputBasis.HasValue
            Get
                ' Whitespace-only text counts as a value; only Nothing or an empty string give
                ' False.
                Return Not String.IsNullOrEmpty(Me.Text)
            End Get
        End Property

        ''' <summary>IMEモード指定</summary>
        Public Property ImeModeFixed() As ImeMode
            Get
                Return mImeModeFixed
            End Get
            Set(Value As ImeMode)
                ' NoControl, the default, turns all character conversion off; any other mode
                ' drives input conversion and is also the ImeMode restored when focus is lost.
                mImeModeFixed = Value
            End Set
        End Property

        ''' <summary>読み込み時にチェックを行なうかどうか</summary>
        Public Property NeedValue() As Boolean Implements IControlInputBasis.NeedValue
            Get
                Return mNeedValue
            End Get
            Set(Value As Boolean)
                mNeedValue = Value
            End Set
        End Property

        ''' <summary>入力可能文字</summary>
        Public Property PermitChars() As String
            Get
                Return mPermitChars
            End Get
            Set(Value As String)
                ' An empty string allows every character; otherwise each typed or pasted
                ' non-control character must appear in it.
                mPermitChars = Value
            End Set
        End Property

        ''' <summary>Enterキー押下ビープ音を抑止するかどうか</summary>
        Public Property StopEnterBeep() As Boolean
            Get
                Return mStopEnterBeep
            End Get
            Set(Value As Boolean)
                mStopEnterBeep = Value
            End Set
        End Property

        ''' <summary>自動的にテキスト表示範囲に収まるようにフォントを調整するかどうか</summary>
        Public Property UseFitFont() As Boolean Implements IControlFitFont.UseFitFont
            Get
                Return mUseFitFont
            End Get
            Set(ByVal Value As Boolean)
                mUseFitFont = Value
                ' Re-fits at once, so turning fitting off restores the base font immediately.
                setFont()
            End Set
        End Property

        ''' <summary>Enter.キーでフォーカス移動を行なうかどうか</summary>
        Public Property UseKeyFocusEnter() As Boolean Implements IControlBasis.UseKeyFocusEnter
            Get
                Return mUseKeyFocusEnter
            End Get
            Set(Value As Boolean)
                mUseKeyFocusEnter = Value
            End Set
        End Property

        ''' <summary>Tab.キーでフォーカスを移動させるかどうか</summary>
        Public Property UseKeyFocusTab() As Boolean Implements IControlBasis.UseKeyFocusTab
            Get
                Return mUseKeyFocusTab
            End Get
            Set(Value As Boolean)
                mUseKeyFocusTab = Value
            End Set
        End Property

        ''' <summary>読み取り専用表示色を適用するかどうか</summary>
        Public Property UseReadOnlyColor() As Boolean
            Get
                Return mUseReadOnlyColor
            End Get
            Set(Value As Boolean)
                mUseReadOnlyColor = Value
            End Set
        End Property

        '/// メソッド定義部

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            ' Marks the next mouse-down as the click that gave focus, so OnMouseDown can redo
            ' SelectAll after that click has placed the caret.
            mIsFirstFocusMouseDown = True

            '現在選択されているコントロールの色設定を行なう
            setView()

            ' An empty box is not selected; with FocusAllSelect on, tabbing into a box holding
            ' text selects all of it.
            If mFocusAllSelect AndAlso Me.TextLength > 0 Then
                Me.SelectAll()
            End If
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            'Enter押下時にビープ音抑止
            If e.KeyCode = Keys.Enter AndAlso mStopEnterBeep Then
                ' Multi-line boxes keep the key so Enter still inserts a line break.
                If Not Me.Multiline Then
                    e.SuppressKeyPress = True
                End If
            End If

            'オーバーライド時の基本事項
            MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            mIsFirstFocusMouseDown = False

            ' Any IME mode the user switched to while editing is reset to the fixed mode, so the
            ' next focus starts in it.
            If mImeModeFixed <> ImeMode.NoControl AndAlso Me.ImeMode <> mImeModeFixed Then
                Me.ImeMode = mImeModeFixed
            End If

            '現在選択されているコントロールの色設定を行なう
            setView()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)

            ' Only the first mouse-down after focus re-selects; the flag is cleared below, so
            ' later clicks place the caret normally.
            If mIsFirstFocusMouseDown AndAlso mFocusAllSelect AndAlso Me.TextLength > 0 Then
                Me.SelectAll()
            End If

            mIsFirstFocusMouseDown = False
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
            MyBase.OnPreviewKeyDown(e)

            'Tab.キーの取り扱い
            If mUseKeyFocusTab = False AndAlso e.KeyCode = Keys.Tab Then
                ' Marking Tab as an input key keeps it in the box instead of moving focus;
                ' combinations with Ctrl or Alt are left to normal handling.
                If Not e.Control And Not e.Alt Then
                    e.IsInputKey = True
                End If
            End If

            'Enter.キーの取り扱い
            If mUseKeyFocusEnter AndAlso e.KeyCode = Keys.Enter Then
                ' Enter becomes an input key so it reaches this control's key events rather than
                ' being taken as a dialog key; this class itself does not move focus on Enter.
                If Not e.Control And Not e.Alt Then
                    e.IsInputKey = True
                End If
            End If
        End Sub

        Protected Overrides Sub OnReadOnlyChanged(e As EventArgs)
            ' Turning ReadOnly off sets TabStop back to True, overriding any earlier TabStop of
            ' False.
            MyBase.OnReadOnlyChanged(e)
            '読み取り専用は自動でタブストップを外す
            TabStop = Not Me.ReadOnly

            '色設定の変更
            setView()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            ' Within this class only this handler and the UseFitFont setter call setFont, so
            ' resizing without a text change keeps the current font size.
            setFont()
        End Sub

        ''' <summary>表示や拡張文字制御を行なう</summary>
        Protected Overridable Sub OnSendChar(e As KeyPressEventArgs)
            ' Control characters such as Backspace pass unconverted and unfiltered.
            If Char.IsControl(e.KeyChar) Then Return
            '拘束文字変換
            e.KeyChar = getImeFixedChar(e.KeyChar)

            ' Filtering runs after conversion, so with Disable mode and digits allowed a
            ' full-width １ is first narrowed to 1 and then accepted. Handled tells WndProc to drop
            ' the character.
            If Not String.IsNullOrEmpty(mPermitChars) AndAlso
               Not isPermitChar(e.KeyChar, mPermitChars) Then

                e.Handled = True
            End If
        End Sub

        Protected Overridable Sub OnSendPaste(e As EventArgs)
            ''貼り付け時の制限
            Dim objPaste As Object = Clipboard.GetDataObject.GetData(DataFormats.Text)
            ' Clipboard data without a text form gives Nothing, and the paste does nothing.
            If objPaste Is Nothing Then Return
            Dim strPaste As String = objPaste.ToString
            If strPaste Is Nothing Then Return

            '拘束文字変換
            strPaste = getImeFixedString(strPaste)

            ' The result replaces the current selection; pasting 12-34 with PermitChars 0123456789
            ' inserts 1234.
            If Not String.IsNullOrEmpty(mPermitChars) Then
                Me.SelectedText = getPermitString(strPaste, mPermitChars)
            Else
                Me.SelectedText = strPaste
            End If
        End Sub

        ''' <summary>外部コマンド／ショートカットの制御を行なう</summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            '送信
            Select Case m.Msg
                Case &H102 'WM_CHAR　文字入力
                    ' WParam carries the typed character code; it is wrapped in KeyPressEventArgs
                    ' so OnSendChar can rewrite or reject it.
                    Dim chrOldChar As Char = ChrW(m.WParam.ToInt32)
                    Dim evnPress As New KeyPressEventArgs(chrOldChar)

                    'オーバーライド時の基本文字処理
                    OnSendChar(evnPress)
                    If evnPress.Handled Then Return

                    '濁点や半濁点は直前の文字と合成する
                    If chrOldChar <> evnPress.KeyChar And (chrOldChar = ChrW(&HFF9E) Or chrOldChar = ChrW(&HFF9F)) Then
                        ' A mark typed at the very start has no character to join and is dropped.
                        If Not (Me.SelectionStart > 0) Then Return
                        Dim chrBefore As Char = Me.Text.Chars(Me.SelectionStart - 1)
                        Dim intIndex As Integer
                        Dim chrSonant As Char = ChrW(0)
                        ' The mark joins the character left of the caret: typing ﾞ after か in
                        ' Hiragana mode gives ゛, か is at index 0 of CHARS_SONANT_BASE, so
                        ' chrSonant becomes が.
                        Select Case evnPress.KeyChar
                            Case "゛"c
                                intIndex = CHARS_SONANT_BASE.IndexOf(chrBefore)
                                If intIndex >= 0 Then chrSonant = CHARS_SONANT.Chars(intIndex)
                            Case "゜"c
                                intIndex = CHARS_P_SOUND_BASE.IndexOf(chrBefore)
                                If intIndex >= 0 Then chrSonant = CHARS_P_SOUND.Chars(intIndex)
                        End Select
                        ' A character with no voiced form takes no mark either, so the mark is dropped.
                        If chrSonant = ChrW(0) Then Return

                        Dim strBefore As String = String.Empty
                        ' The character left of the caret and any selected text are replaced by
                        ' the voiced one, with the caret right after it: text あか with the caret at
                        ' 2 gives strBefore あ, an empty strAfter, then あが with the caret at 2.
                        If Me.SelectionStart > 1 Then strBefore = Me.Text.Substring(0, Me.SelectionStart - 1)
                        Dim strAfter As String = String.Empty
                        If Me.SelectionStart + Me.SelectionLength < Me.Text.Length Then strAfter = Me.Text.Substring(Me.SelectionStart + Me.SelectionLength)
                        Me.Text = strBefore & chrSonant & strAfter
                        Me.SelectionStart = strBefore.Length + 1
                        Me.SelectionLength = 0
                        ' Returning here skips the base handler, so the mark itself is never
                        ' inserted.
                        Return
                    End If

                    '拘束を受けた文字があれば変換
                    If chrOldChar <> evnPress.KeyChar Then
                        ' The converted character is written back into the message, so the base
                        ' control inserts it instead of the typed one.
                        m.WParam = New IntPtr(AscW(evnPress.KeyChar))
                    End If

                    MyBase.WndProc(m)

                    '濁点や半濁点の処理
                    If chrOldChar <> evnPress.KeyChar AndAlso (CHARS_SONANT & CHARS_P_SOUND).IndexOf(evnPress.KeyChar) < 0 Then
                        ' Narrowing a voiced kana keeps only the first character (ガ becomes ｶ), so
                        ' the mark is sent as a second WM_CHAR to complete ｶﾞ. Widening to the
                        ' other script (ガ becomes が) keeps the mark and sends none.
                        If CHARS_SONANT.IndexOf(chrOldChar) >= 0 Then
                            m.WParam = New IntPtr(&HFF9E)
                            MyBase.WndProc(m)
                        ElseIf CHARS_P_SOUND.IndexOf(chrOldChar) >= 0 Then
                            m.WParam = New IntPtr(&HFF9F)
                            MyBase.WndProc(m)
                        End If
                    End If

                    Return

                Case &H302 'WM_PASTE
                    ' Paste is intercepted only when PermitChars is set and the box is editable.
                    ' Otherwise the base control pastes the clipboard text without IME
                    ' conversion, or refuses it when read-only.
                    If Not String.IsNullOrEmpty(mPermitChars) AndAlso Not Me.ReadOnly Then
                        OnSendPaste(New EventArgs)
                        Return
                    End If

            End Select

            '基本的な文字送信の場合
            MyBase.WndProc(m)
        End Sub

        ''' <summary>標準フォントを元に、自動的にフィットさせる。</summary>
        Private Function getFitBaseFont() As Font
            ' Walks up the parent chain to the first control whose font differs from
            ' Control.DefaultFont and is not the fitted font. If none differs, the top-most
            ' control's font is used.
            Dim fntResult As Font = Nothing
            Dim ctlTarget As Control = Me
            Do Until fntResult IsNot Nothing
                ' Control.Font is ambient, so a control without its own font reports its
                ' container's, and the walk continues upward past it.
                If ctlTarget.Font.Equals(Control.DefaultFont) OrElse ctlTarget.Font Is mFitFont Then
                    If ctlTarget.Parent Is Nothing Then
                        fntResult = ctlTarget.Font
                    Else
                        ctlTarget = ctlTarget.Parent
                    End If
                Else
                    fntResult = ctlTarget.Font
                End If
            Loop
            Return fntResult
        End Function

        ''' <summary>IMEモード指定より、文字変換を行なう</summary>
        Private Function getImeFixedChar(chrChar As Char) As Char
            If Char.IsControl(chrChar) Then Return chrChar

            ' Each case returns one character; when StrConv yields two, as for a voiced half-width
            ' kana, only the first is kept and WndProc sends the mark separately.
            Select Case mImeModeFixed
                Case ImeMode.NoControl
                    'Nop

                Case ImeMode.Disable, ImeMode.Alpha
                    ' Chr(&H7FS) is the last ASCII code, so only non-ASCII characters are narrowed
                    ' here, e.g. Ａ becomes A.
                    If chrChar > Chr(&H7FS) Then
                        Dim intIndex As Integer = CHARS_WIDE.IndexOf(chrChar)
                        If intIndex >= 0 Then
                            Return CHARS_HALF.Chars(intIndex)
                        Else
                            Return (StrConv(chrChar, vbNarrow))(0)
                        End If
                    End If

                Case ImeMode.AlphaFull
                    ' Only ASCII is widened, e.g. a becomes ａ.
                    If chrChar <= Chr(&H7FS) Then
                        Dim intIndex As Integer = CHARS_HALF.IndexOf(chrChar)
                        If intIndex >= 0 Then
                            Return CHARS_WIDE.Chars(intIndex)
                        Else
                            Return (StrConv(chrChar, vbWide))(0)
                        End If
                    End If

                Case ImeMode.Hiragana
                    Dim intIndex As Integer = CHARS_HALF.IndexOf(chrChar)
                    If intIndex >= 0 Then
                        Return CHARS_WIDE.Chars(intIndex)
                    ElseIf CHARS_WIDE.IndexOf(chrChar) < 0 Then
                        Return (StrConv(chrChar, vbWide Or vbHiragana))(0)
                    End If

                Case ImeMode.Katakana
                    Dim intIndex As Integer = CHARS_HALF.IndexOf(chrChar)
                    If intIndex >= 0 Then
                        Return CHARS_WIDE.Chars(intIndex)
                    ElseIf CHARS_WIDE.IndexOf(chrChar) < 0 Then
                        ' Same rule as Hiragana but to katakana, so か becomes カ.
                        Return (StrConv(chrChar, vbWide Or vbKatakana))(0)
                    End If

                Case ImeMode.KatakanaHalf
                    Dim intIndex As Integer = CHARS_WIDE.IndexOf(chrChar)
                    If intIndex >= 0 Then
                        Return CHARS_HALF.Chars(intIndex)
                    ElseIf CHARS_HALF.IndexOf(chrChar) < 0 Then
                        ' A voiced kana narrows to two characters; the second is dropped here and
                        ' re-sent by WndProc.
                        Return (StrConv(chrChar, vbNarrow Or vbKatakana))(0)
                    End If

            End Select

            Return chrChar
        End Function

        Private Function getImeFixedString(strString As String) As String
            ' Converts the whole string at once, so unlike getImeFixedChar multi-character StrConv
            ' results stay whole and the CHARS_WIDE/CHARS_HALF table is not used; Nothing or empty
            ' input is returned unchanged.
            If Not String.IsNullOrEmpty(strString) Then
                Select Case mImeModeFixed
                    Case ImeMode.NoControl
                        Return strString

                    Case ImeMode.Disable, ImeMode.Alpha
                        Return StrConv(strString, vbNarrow)

                    Case ImeMode.AlphaFull
                        Return StrConv(strString, vbWide)

                    Case ImeMode.Hiragana
                        Return StrConv(strString, vbWide Or vbHiragana)

                    Case ImeMode.Katakana
                        Return StrConv(strString, vbWide Or vbKatakana)

                    Case ImeMode.KatakanaHalf
                        Return StrConv(strString, vbNarrow Or vbKatakana)

                End Select
            End If

            Return strString
        End Function

        ''' <summary>文字列テストより、許容文字のみを取り出す</summary>
        Private Function getPermitString(ByRef strTarget As String, ByRef strParmit As String) As String
            If String.IsNullOrEmpty(strParmit) Then Return strTarget

            Dim strResult As String = String.Empty

            Dim strLocal As String = strTarget
            ' Characters keep their original order; control characters such as line breaks always
            ' pass through isPermitChar.
            For Each chrTarget As Char In strLocal
                If isPermitChar(chrTarget, strParmit) Then
                    strResult &= chrTarget
                End If
            Next

            Return strResult
        End Function

        Private Function isPermitChar(ByRef chrTarget As Char, ByRef strParmit As String) As Boolean
            ' Control characters are always accepted, so editing keys and line breaks are never
            ' filtered out.
            If Char.IsControl(chrTarget) Then Return True
            If String.IsNullOrEmpty(strParmit) Then Return True
            Return (strParmit.IndexOf(chrTarget) >= 0)
        End Function

        ''' <summary>テキストが表示範囲に収まるようにフォントを調整する</summary>
        Private Sub setFont()
            'フィッティングチェック
            mFontBasis = getFitBaseFont()
            ' Falls back to the base font when fitting is off or the text is empty or only
            ' whitespace.
            If Not (mUseFitFont AndAlso Not String.IsNullOrEmpty(Me.Text)) OrElse
               Me.Text.Trim.Length < 1 Then

                '標準フォント
                MyBase.Font = mFontBasis
                Return
            End If

            '文字列サイズを計測する
            Dim grContainer As Graphics = Me.CreateGraphics
            ' Measured with the base font, not the current one, so each fit starts from the full
            ' size.
            Dim szTextSize As SizeF = grContainer.MeasureString(Me.Text, mFontBasis)
            grContainer.Dispose()

            'フィットさせるルーチン
            If szTextSize.Width <= Me.ClientRectangle.Width Then
                '標準フォント
                MyBase.Font = mFontBasis
                Return
            End If

            'フォントをフィットさせる
            Dim fitFont As New Font(mFontBasis.FontFamily,
                                        mFontBasis.Size * (Me.ClientRectangle.Width / szTextSize.Width),
                                        mFontBasis.Unit)
            ' The size scales by client width over text width: base 12pt text measuring 300 in a
            ' 200-wide box gives 12 × 200 / 300 = 8pt, keeping family and unit.
            MyBase.Font = fitFont
            ' Font keeps its current object when the new one is equal, so only a font in use is kept.
            If MyBase.Font Is fitFont Then mFitFont = fitFont

            '再描画のための文字選択制御
            Dim intSelectionStart As Integer = Me.SelectionStart
            ' The caret and selection are saved and put back unchanged after the reset to 0.
            Dim intSelectionLength As Integer = Me.SelectionLength
            Me.SelectionStart = 0
            Me.SelectionLength = 0
            Me.SelectionStart = intSelectionStart
            Me.SelectionLength = intSelectionLength
        End Sub

        ''' <summary>コントロールのフォーカス有無から枠取りの色を制御する</summary>
        Private Sub setView()
            ' Read-only takes precedence over focus: with UseReadOnlyColor on, the box takes its
            ' parent's colours, or the normal colours when it has no parent.
            If Me.ReadOnly And mUseReadOnlyColor Then
                '読み取り専用
                Dim objFore As Color = mForeNormal
                Dim objBack As Color = mBackNormal
                If Parent IsNot Nothing Then
                    '親から色を取得
                    objFore = Me.Parent.ForeColor
                    objBack = Me.Parent.BackColor
                End If
                MyBase.ForeColor = objFore
                MyBase.BackColor = objBack
            ElseIf Focused And Not Me.ReadOnly Then
                'フォーカス時
                MyBase.ForeColor = mForeFocus
                ' Focus colours apply only to editable boxes; a read-only box with
                ' UseReadOnlyColor off shows the normal colours even when focused.
                MyBase.BackColor = mBackFocus
            Else
                '通常
                MyBase.ForeColor = mForeNormal
                MyBase.BackColor = mBackNormal
            End If
        End Sub

    End Class

    ''' <summary>
    ''' 共通テキストボックスコントロール<br/>識別用文字のみ入力の場合に利用する。
    ''' </summary>
    Public Class ControlBasisTextboxCodeOnly
        Inherits ControlBasisTextbox

        Public Sub New()
            MyBase.New()
            ' Disable mode narrows full-width input before the letter and digit filter, so typing
            ' Ａ gives A.
            ImeMode = ImeMode.Disable
            ImeModeFixed = ImeMode
            PermitChars = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
        End Sub

    End Class

    ''' <summary>
    ''' 共通テキストボックスコントロール<br/>日付入力の場合に利用する。
    ''' </summary>
    Public Class ControlBasisTextboxDate
        Inherits ControlBasisTextbox

        Public Sub New()
            MyBase.New()
            ImeMode = ImeMode.Off
            ' No conversion or filter is set for dates; MaxLength alone bounds the input.
            MaxLength = 20

        End Sub

        Public Sub ActionGotFocus()
            Dim strInput As String = Nothing
            ' Hands the trimmed text to AppGlobal.Format for its focus-in form; nothing happens
            ' when no formatter is set, the box is read-only or the text is blank.
            If AppGlobal.Format Is Nothing Then Return
            If Not Me.ReadOnly Then
                strInput = Me.Text.Trim
                If strInput.Length < 1 Then strInput = Nothing
            End If

            If strInput Is Nothing Then Return

            Me.Text = AppGlobal.Format.ActionDateControlGotFocus(strInput)
        End Sub

        Public Sub ActionLostFocus()
            Dim strInput As String = Nothing
            ' Same guards as ActionGotFocus, using the focus-out conversion.
            If AppGlobal.Format Is Nothing Then Return
            If Not Me.ReadOnly Then
                strInput = Me.Text.Trim
                If strInput.Length < 1 Then strInput = Nothing
            End If

            If strInput Is Nothing Then Return

            Me.Text = AppGlobal.Format.ActionDateControlLostFocus(strInput)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            If Me.ReadOnly Then Return

            'カレンダー有効
            showCalendar()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            ' Conversion runs before the base handler so that FocusAllSelect selects the converted
            ' text; replacing Text after SelectAll would lose the selection.
            ActionGotFocus()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            ' The text is converted before the base handler restores IME mode and colours.
            ActionLostFocus()
            MyBase.OnLostFocus(e)
        End Sub

        Private Sub showCalendar()
            If Me.ReadOnly Or Not Visible Or Not Enabled Then Return

            'FormBasisオブジェクトの取得
            Dim obfFormBasis As FormBasis = Nothing
            Try
                ' CType throws when the form is not a FormBasis; that case is caught and no
                ' calendar is shown.
                If FindForm() IsNot Nothing Then obfFormBasis = CType(FindForm(), FormBasis)
            Catch ex As Exception
                obfFormBasis = Nothing
            End Try
            If obfFormBasis Is Nothing Then Return

            'カレンダーを表示
            OnLostFocus(New EventArgs)
            ' OnLostFocus runs first so the text is in its focus-out form before the dialog opens.
            Dim objCalendar As New AcceptCalendar(Me, obfFormBasis)
            Dim enmResult As DialogResult = objCalendar.ShowDialog(obfFormBasis)
            If enmResult = DialogResult.OK Then
                'フォーカス移行
                OnLostFocus(New EventArgs)
                Me.SelectAll()
            End If
        End Sub


    End Class

    ''' <summary>
    ''' 共通テキストボックスコントロール<br/>数値入力の場合に利用する。
    ''' </summary>
    Public Class ControlBasisTextboxNumberOnly
        Inherits ControlBasisTextbox

        Public Sub New()
            MyBase.New()
            ImeMode = ImeMode.Disable
            ImeModeFixed = ImeMode
            ' Only ASCII digits are accepted; a full-width ５ is narrowed to 5 first.
            PermitChars = "0123456789"
        End Sub

    End Class

    ''' <summary>
    ''' 共通テキストボックスコントロール<br/>性別入力の場合に利用する。
    ''' </summary>
    Public Class ControlBasisTextboxSex
        Inherits ControlBasisTextbox

        Private Const SEX_CODE_M As Integer = 1
        Private Const SEX_CODE_F As Integer = 2
        Private Const SEX_NAME_M As String = "男"
        Private Const SEX_NAME_F As String = "女"

        ''' <summary>
        ''' Two-entry master pairing code 1 with 男 and code 2 with 女; validation and both
        ''' conversions search it in order.
        ''' </summary>
        Public Mst性別(1) As CodeItemInteger

        Public Sub New()
            MyBase.New()
            ImeMode = ImeMode.Off
            ' One character fits both the one-digit codes and the one-character names.
            MaxLength = 1
            Mst性別(0) = New CodeItemInteger(SEX_NAME_M, SEX_CODE_M)
            Mst性別(1) = New CodeItemInteger(SEX_NAME_F, SEX_CODE_F)

        End Sub

        ''' <summary>
        ''' Blank text is valid; otherwise it must equal a code or a name, and strCode receives the
        ''' code string, e.g. 女 sets it to 2. Without a match strCode is left as passed and False is
        ''' returned.
        ''' </summary>
        Public Function IsInputValid(ByRef strCode As String) As Boolean
            Dim intCode As Integer = Integer.MinValue
            Dim blnInputValid As Boolean = False
            Dim strPattern As String = Me.Text
            If strPattern Is Nothing Then strPattern = String.Empty
            strPattern = strPattern.Trim

            If strPattern.Length < 1 Then Return True

            'マスターからチェックを行なう
            For Each mst As CodeItemInteger In Mst性別
                Dim mstItem As CodeItemInteger = mst
                If strPattern = mstItem.Code.ToString OrElse
                   strPattern = mstItem.Text Then

                    strCode = mstItem.Code.ToString
                    blnInputValid = True
                    Exit For
                End If
                mstItem = Nothing
            Next
            Return blnInputValid
        End Function


        Public Sub ActionLostFocus()
            Dim strInput As String = Nothing
            If Not Me.ReadOnly Then
                strInput = Me.Text.Trim
                If strInput.Length < 1 Then strInput = Nothing
            End If
            If strInput Is Nothing Then Return
            Me.Text = ActionSexControlLostFocus(strInput)
        End Sub

        ''' <summary>
        ''' Maps a code to its name, 1 to 男; names and unknown text come back unchanged.
        ''' </summary>
        Private Function ActionSexControlLostFocus(ByRef strInput As String) As String
            If strInput Is Nothing Then Return strInput
            If strInput.Length < 1 Then Return strInput

            Dim strResult As String = strInput
            Dim strText As String = strInput
            Dim blnInputValid As Boolean = False
            For Each mst As CodeItemInteger In Mst性別
                Dim mstItem As CodeItemInteger = mst
                If (strInput = mstItem.Code.ToString) Then
                    strText = mstItem.Text
                    Exit For
                End If
                mstItem = Nothing
            Next
            Return strText
        End Function

        ''' <summary>
        ''' The reverse mapping for editing: a name becomes its code, 男 to 1; anything else is
        ''' returned as given.
        ''' </summary>
        Private Function ActionSexControlGotFocus(ByRef strInput As String) As String
            If strInput Is Nothing Then Return strInput
            If strInput.Length < 1 Then Return strInput

            Dim strResult As String = strInput
            Dim strCode As String = strInput
            For Each mst As CodeItemInteger In Mst性別
                Dim mstItem As CodeItemInteger = mst
                If (strInput = mstItem.Text) Then
                    strCode = mstItem.Code.ToString
                    Exit For
                End If
                mstItem = Nothing
            Next
            Return strCode
        End Function

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' Shows the code while editing, converting before the base handler so FocusAllSelect
            ' selects the converted text; read-only or blank boxes go straight to the base.
            Dim strInput As String = Nothing
            If Not Me.ReadOnly Then
                strInput = Me.Text.Trim
                If strInput.Length < 1 Then strInput = Nothing
            End If
            If strInput Is Nothing Then
                MyBase.OnGotFocus(e)
                Return
            End If

            '文字列修正
            Me.Text = ActionSexControlGotFocus(strInput)

            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            ' On leaving, a code is turned back into its name, so an unfocused box shows 男 or 女.
            ActionLostFocus()
            MyBase.OnLostFocus(e)
        End Sub

    End Class

End Namespace
