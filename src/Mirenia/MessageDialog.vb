' Shows a reusable modal message box with an optional icon, main text, secondary source text, a
' read-only details box and one or two buttons. Callers set the message properties, or use a Show,
' ShowInformation or ShowQuestion overload that sets them, and then call Show. Show measures the
' text, lays out every area, sizes the form around it, places the buttons and opens the form
' modally. Clicks and F1/F12 or Ctrl+letter keys all go through actionButtonClick, which records
' ResultMessage and closes the form. After the dialog returns, the message fields are cleared when
' MessageClear is set.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing.Text


Namespace Mirenia
Public Class MessageDialog

    '================================================================================
    '   Constant
    '================================================================================
    Private Const INNER_MAGIN As Integer = 8
    ''' <summary>
    ''' Maximum client width used to wrap the text. With no icon, the text wraps at 600 - 8 - 8 =
    ''' 584 pixels.
    ''' </summary>
    Private Const INNER_LIMIT_WIDTH As Integer = 600
    Private Const INNER_LIMIT_HEIGHT As Integer = 550
    '-----------------------------------------------
    Private Const BUTTON_WIDTH As Integer = 100
    Private Const BUTTON_HEIGHT As Integer = 28
    ''' <summary>
    ''' Point size for normal button captions. BUTTON_FONT_SIZE_KEY is a smaller size used when the
    ''' caption also shows its function key.
    ''' </summary>
    Private Const BUTTON_FONT_SIZE As Integer = 12
    Private Const BUTTON_FONT_SIZE_KEY As Integer = 10
    ''' <summary>
    ''' Minimum gap between the OK and Cancel buttons, and the space left above the button row.
    ''' BUTTON_MAGIN_MAX caps how wide the gap may grow when the form is wider than the buttons.
    ''' </summary>
    Private Const BUTTON_MAGIN As Integer = 32
    Private Const BUTTON_MAGIN_MAX As Integer = 100
    '-----------------------------------------------
    Private Const BUTTON_TEXT_OK As String = "OK"
    Private Const BUTTON_TEXT_CANCEL As String = "キャンセル"
    Private Const BUTTON_TEXT_YES As String = "はい"
    Private Const BUTTON_TEXT_NO As String = "いいえ"
    '-----------------------------------------------
    Private Const BUTTON_KEY_FIX_OK As Keys = Keys.F1
    Private Const BUTTON_KEY_FIX_CANCEL As Keys = Keys.F12
    '-----------------------------------------------
    Private Const BUTTON_KEY_TEXT_OK As Keys = Keys.O
    Private Const BUTTON_KEY_TEXT_CANCEL As Keys = Keys.C
    Private Const BUTTON_KEY_TEXT_YES As Keys = Keys.Y
    Private Const BUTTON_KEY_TEXT_NO As Keys = Keys.N
    '-----------------------------------------------
    Private Const DETAILS_WIDTH As Integer = 400
    Private Const DETAILS_HEIGHT As Integer = 200

    '================================================================================
    '   Private Member
    '================================================================================
    Private mMessageIcon As Icon = Nothing
    Private mMessageText As String = Nothing
    Private mMessageSource As String = Nothing
    Private mMessageSourceVisible As Boolean = True
    ''' <summary>
    ''' When True, Show clears the icon, text, source and details after the dialog closes, so the
    ''' next use starts empty.
    ''' </summary>
    Private mMessageClear As Boolean = True
    Private mMessageDetails As String = Nothing

    Private mSoundKind As SoundKind = SoundKind.NONE
    Private mSoundLocation As String = String.Empty

    Private mCancelVisible As Boolean = False
    ''' <summary>
    ''' Chooses which button gets TabIndex 0 in Show. Setting CancelVisible to False forces this
    ''' back to True.
    ''' </summary>
    Private mFocusSetOk As Boolean = True
    Private mResultOK As DialogResult = DialogResult.OK
    Private mResultCancel As DialogResult = DialogResult.Cancel
    ''' <summary>
    ''' Result of the last dialog. Show resets it to None, and actionButtonClick sets it from
    ''' mResultOK or mResultCancel.
    ''' </summary>
    Private mResultMessage As DialogResult = DialogResult.None

    ''' <summary>
    ''' When True, the Click event (mouse or keyboard activation) presses a button. When False, only
    ''' MouseClick does, so Enter or Space on a focused button does nothing.
    ''' </summary>
    Private mEnterClick As Boolean = True

    '   Internal
    Private mDrawAreaText As New RectangleF
    Private mDrawAreaSource As New RectangleF
    Private mFontButton As Font = Nothing
    Private mFontButtonKey As Font = Nothing
    Private mFontText As Font = Nothing
    Private mFontSource As Font = Nothing
    Private mTextBrush As Brush = Nothing

    ''' <summary>
    ''' Current Ctrl+letter shortcuts for the two buttons. SetButtonDefault and SetButtonForQuestion
    ''' switch them between O/C and Y/N.
    ''' </summary>
    Private mKeyTextButtonOK As Keys = BUTTON_KEY_TEXT_OK
    Private mKeyTextButtonCancel As Keys = BUTTON_KEY_TEXT_CANCEL

    '================================================================================
    '   Public Methods / Property
    '================================================================================
    Public Sub New()
        MyBase.New()
        ' Replaces the form font with a 12pt font of the same family. Show clones this font as the
        ' message text font, so the message text also ends up 12pt.
        Me.Font = New Font(Me.Font.FontFamily, BUTTON_FONT_SIZE, FontStyle.Regular, GraphicsUnit.Point, 128)
        '   Form
        Me.Icon = Nothing
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ControlBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = My.Application.Info.Title
        Me.KeyPreview = True
        '   Button Font
        mFontButton = New Font(Me.Font.FontFamily, BUTTON_FONT_SIZE, FontStyle.Regular)
        mFontButtonKey = New Font(Me.Font.FontFamily, BUTTON_FONT_SIZE_KEY, FontStyle.Regular)
        '   Button
        ButtonOK = New ControlBasisButton
        ButtonOK.Name = "ButtonOK"
        ButtonOK.Text = BUTTON_TEXT_OK
        ButtonOK.Font = mFontButton
        ButtonOK.Size = New Size(BUTTON_WIDTH, BUTTON_HEIGHT)
        ButtonOK.BackgroundImageLayout = ImageLayout.Stretch
        ButtonOK.TabIndex = 0

        '   Button Visible
        Me.Controls.Add(ButtonOK)

        '   Button
        ButtonCancel = New ControlBasisButton
        ButtonCancel.Name = "ButtonCancel"
        ButtonCancel.Text = BUTTON_TEXT_CANCEL
        ButtonCancel.Font = ButtonOK.Font
        ButtonCancel.Size = ButtonOK.Size
        ButtonCancel.BackgroundImageLayout = ImageLayout.Stretch
        ButtonCancel.TabIndex = ButtonOK.TabIndex + 1
        ButtonCancel.Visible = False

        '   Button Visible
        Me.Controls.Add(ButtonCancel)

        mKeyTextButtonOK = BUTTON_KEY_TEXT_OK
        mKeyTextButtonCancel = BUTTON_KEY_TEXT_CANCEL
        '   Button Event
        AddHandler ButtonOK.Click, AddressOf onButtonClick
        AddHandler ButtonCancel.Click, AddressOf onButtonClick
        AddHandler ButtonOK.MouseClick, AddressOf onButtonMouseClick
        AddHandler ButtonCancel.MouseClick, AddressOf onButtonMouseClick
    End Sub

    ''' <summary>
    ''' The button appearance properties write to both buttons but read back only from ButtonOK, so
    ''' the two stay identical as long as these setters are used.
    ''' </summary>
    Public Property ButtonBackColor As Color
        Get
            Return ButtonOK.BackColor
        End Get
        Set(value As Color)
            ButtonOK.BackColor = value
            ButtonCancel.BackColor = value
        End Set
    End Property
    Public Property ButtonBackImage As Image
        Get
            Return ButtonOK.BackgroundImage
        End Get
        Set(value As Image)
            ButtonOK.BackgroundImage = value
            ButtonCancel.BackgroundImage = value
        End Set
    End Property
    Public Property ButtonForeColor As Color
        Get
            Return ButtonOK.ForeColor
        End Get
        Set(value As Color)
            ButtonOK.ForeColor = value
            ButtonCancel.ForeColor = value
        End Set
    End Property
    '--------------------------------------------------------------------------------
    Public Property ButtonFocusBackColor As Color
        Get
            Return ButtonOK.BackFocus
        End Get
        Set(value As Color)
            ButtonOK.BackFocus = value
            ButtonCancel.BackFocus = value
        End Set
    End Property
    Public Property ButtonFocusBackImage As Image
        Get
            Return ButtonOK.BackFocusImage
        End Get
        Set(value As Image)
            ButtonOK.BackFocusImage = value
            ButtonCancel.BackFocusImage = value
        End Set
    End Property
    Public Property ButtonFocusForeColor As Color
        Get
            Return ButtonOK.ForeFocusColor
        End Get
        Set(value As Color)
            ButtonOK.ForeFocusColor = value
            ButtonCancel.ForeFocusColor = value
        End Set
    End Property

    ''' <summary>
    ''' Hiding Cancel resets FocusSetOk to True, so tab order cannot start on an invisible button.
    ''' </summary>
    Public Property CancelVisible As Boolean
        Get
            Return mCancelVisible
        End Get
        Set(value As Boolean)
            mCancelVisible = value
            If value = False Then
                mFocusSetOk = True
            End If
        End Set
    End Property
    Public Property EnterClick As Boolean
        Get
            Return mEnterClick
        End Get
        Set(value As Boolean)
            mEnterClick = value
        End Set
    End Property
    Public Property FocusSetOk As Boolean
        Get
            Return mFocusSetOk
        End Get
        Set(value As Boolean)
            mFocusSetOk = value
        End Set
    End Property
    Public Property MessageClear As Boolean
        Get
            Return mMessageClear
        End Get
        Set(value As Boolean)
            mMessageClear = value
        End Set
    End Property
    Public Property MessageDetails As String
        Get
            Return mMessageDetails
        End Get
        Set(value As String)
            mMessageDetails = value
        End Set
    End Property
    Public Property MessageIcon As Icon
        Get
            Return mMessageIcon
        End Get
        Set(value As Icon)
            mMessageIcon = value
        End Set
    End Property
    ''' <summary>
    ''' Like MessageText, the setter turns each "↓" into CR+LF, letting callers embed line breaks in
    ''' a single-line string. Nothing stays Nothing.
    ''' </summary>
    Public Property MessageSource As String
        Get
            Return mMessageSource
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                mMessageSource = value.Replace("↓", vbCrLf)
            Else
                mMessageSource = value
            End If
        End Set
    End Property
    Public Property MessageSourceVisible As Boolean
        Get
            Return mMessageSourceVisible
        End Get
        Set(value As Boolean)
            mMessageSourceVisible = value
        End Set
    End Property
    Public Property MessageText As String
        Get
            Return mMessageText
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                mMessageText = value.Replace("↓", vbCrLf)
            Else
                mMessageText = value
            End If
        End Set
    End Property
    Public Property ResultButtonCancel As DialogResult
        Get
            Return mResultCancel
        End Get
        Set(value As DialogResult)
            mResultCancel = value
        End Set
    End Property
    Public Property ResultButtonOK As DialogResult
        Get
            Return mResultOK
        End Get
        Set(value As DialogResult)
            mResultOK = value
        End Set
    End Property
    Public ReadOnly Property ResultMessage As DialogResult
        Get
            Return mResultMessage
        End Get
    End Property
    Public Property SoundKind As SoundKind
        Get
            Return mSoundKind
        End Get
        Set(value As SoundKind)
            mSoundKind = value
        End Set
    End Property
    Public Property SoundLocation As String
        Get
            Return mSoundLocation
        End Get
        Set(value As String)
            mSoundLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Restores OK/Cancel captions, F1/F12 labels handling and the Ctrl+O/Ctrl+C shortcuts.
    ''' ShowQuestion calls this after the dialog closes so the next use is not left in Yes/No mode.
    ''' </summary>
    Public Sub SetButtonDefault()
        Call SetButtonDefault(False)
    End Sub
    Public Sub SetButtonDefault(ByRef bolNoFocus As Boolean)
        Call setButtonObject(ButtonOK, BUTTON_TEXT_OK, BUTTON_KEY_FIX_OK, bolNoFocus)
        Call setButtonObject(ButtonCancel, BUTTON_TEXT_CANCEL, BUTTON_KEY_FIX_CANCEL, bolNoFocus)
        mKeyTextButtonOK = BUTTON_KEY_TEXT_OK
        mKeyTextButtonCancel = BUTTON_KEY_TEXT_CANCEL
    End Sub
    Public Sub SetButtonForQuestion()
        Call SetButtonForQuestion(False)
    End Sub
    ''' <summary>
    ''' Switches the captions to Yes/No and the Ctrl shortcuts to Y/N. F1 and F12 still map to the
    ''' same two buttons. With bolNoFocus True, the buttons lose TabStop and show their key instead.
    ''' </summary>
    Public Sub SetButtonForQuestion(ByRef bolNoFocus As Boolean)
        Call setButtonObject(ButtonOK, BUTTON_TEXT_YES, BUTTON_KEY_FIX_OK, bolNoFocus)
        Call setButtonObject(ButtonCancel, BUTTON_TEXT_NO, BUTTON_KEY_FIX_CANCEL, bolNoFocus)
        mKeyTextButtonOK = BUTTON_KEY_TEXT_YES
        mKeyTextButtonCancel = BUTTON_KEY_TEXT_NO
    End Sub

    ''' <summary>
    ''' Copies the owner's colours to the form and uses the same colours for the buttons in both
    ''' normal and focused states, which hides any focus highlight. Button images are cleared. With
    ''' no owner, the form keeps its current colours.
    ''' </summary>
    Public Sub SetFormColor(ByRef frmOwner As Form)
        Dim bolSetButtonColor As Boolean = False

        If frmOwner IsNot Nothing Then
            Me.BackColor = frmOwner.BackColor
            Me.ForeColor = frmOwner.ForeColor
        End If

        If bolSetButtonColor = False Then
            Me.ButtonBackColor = Me.BackColor
            Me.ButtonForeColor = Me.ForeColor
            Me.ButtonFocusBackColor = Me.ButtonBackColor
            Me.ButtonFocusForeColor = Me.ButtonForeColor
        End If

        Me.ButtonBackImage = Nothing
        Me.ButtonFocusBackImage = Nothing
    End Sub
    '--------------------------------------------------------------------------------
    '   Overloads Show
    '--------------------------------------------------------------------------------
    Public Shadows Sub Show()
        mResultMessage = DialogResult.None

        If Me.IsDisposed = True Then
            Exit Sub
        End If

        ' Fonts and brush are recreated on every Show, so the previous ones are disposed first to
        ' avoid leaking GDI objects across reuses.
        If mFontText IsNot Nothing Then
            mFontText.Dispose()
            mFontText = Nothing
        End If
        If mFontSource IsNot Nothing Then
            mFontSource.Dispose()
            mFontSource = Nothing
        End If
        If mTextBrush IsNot Nothing Then
            mTextBrush.Dispose()
            mTextBrush = Nothing
        End If
        mFontText = CType(Me.Font.Clone, Font)
        ' Source text uses the text font one point smaller. The brush takes ForeColor as it is
        ' now, so SetFormColor must run before Show to affect the text colour.
        mFontSource = New Font(mFontText.FontFamily, mFontText.Size - 1, mFontText.Style, GraphicsUnit.Point, 128)
        mTextBrush = New SolidBrush(Me.ForeColor)

        '------------------------------------------------------------------------
        '   Define draw area
        '------------------------------------------------------------------------
        Dim intMargine As Integer = Me.Width - Me.ClientRectangle.Width
        Dim intCaption As Integer = Me.Height - Me.ClientRectangle.Height

        Dim grpMeasure As Graphics = Me.CreateGraphics()
        Dim intMeasureWidth As Integer = 0
        If mMessageIcon Is Nothing Then
            intMeasureWidth = INNER_LIMIT_WIDTH - INNER_MAGIN - INNER_MAGIN
        Else
            ' With an icon, the text sits to its right, so the wrap width loses the icon width and
            ' one more margin. For a 32px icon this gives 600 - 32 - 24 = 544.
            intMeasureWidth = INNER_LIMIT_WIDTH - mMessageIcon.Width - (INNER_MAGIN * 3)
        End If

        Dim sizeText As New SizeF
        If String.IsNullOrEmpty(mMessageText) = False Then
            sizeText = grpMeasure.MeasureString(mMessageText, mFontText, intMeasureWidth)
        End If

        Dim sizeSource As New SizeF
        If String.IsNullOrEmpty(mMessageSource) = False Then
            If mMessageSourceVisible = True Then
                ' When text exists and an icon is shown, the source starts at X = 8 below both, so
                ' it can wrap at the full 584px width instead of the narrower width beside the
                ' icon.
                If sizeText <> Nothing Then
                    If mMessageIcon IsNot Nothing Then
                        intMeasureWidth = INNER_LIMIT_WIDTH - INNER_MAGIN - INNER_MAGIN
                    End If
                End If
                sizeSource = grpMeasure.MeasureString(mMessageSource, mFontSource, intMeasureWidth)
            End If
        End If

        grpMeasure.Dispose()
        grpMeasure = Nothing
        '   Measure area
        If sizeText = Nothing Then
            sizeText = New Size(0, 0)
        End If
        If sizeSource = Nothing Then
            sizeSource = New Size(0, 0)
        End If

        '   Area Text
        mDrawAreaText.Width = sizeText.Width
        mDrawAreaText.Height = sizeText.Height
        mDrawAreaText.X = INNER_MAGIN
        mDrawAreaText.Y = INNER_MAGIN
        ' With an icon, text shorter than the icon is moved down and stretched so its bottom lines
        ' up with the icon's. For a 32px icon and 20px text: intY = 6, Y = 14, Height = 26, bottom
        ' = 40 = 8 + 32.
        If mMessageIcon IsNot Nothing Then
            mDrawAreaText.X += mMessageIcon.Width + INNER_MAGIN
            If sizeText.Height > 0 Then
                If mMessageIcon.Height > sizeText.Height Then
                    Dim intY As Integer = CType((mMessageIcon.Height - mDrawAreaText.Height) / 2, Integer)
                    mDrawAreaText.Y += intY
                    mDrawAreaText.Height = mMessageIcon.Height - intY
                End If
            End If
        End If


        '   Area Source
        mDrawAreaSource.Width = sizeSource.Width
        mDrawAreaSource.Height = sizeSource.Height
        ' Source text goes below the text block, at the left margin. If there is no text, it takes
        ' the text's place beside the icon and gets the same vertical centering.
        If sizeText.Height > 0 Then
            mDrawAreaSource.X = INNER_MAGIN
            mDrawAreaSource.Y = mDrawAreaText.Y + mDrawAreaText.Height + INNER_MAGIN
        Else
            If mMessageIcon Is Nothing Then
                mDrawAreaSource.X = INNER_MAGIN
                mDrawAreaSource.Y = INNER_MAGIN
            Else
                mDrawAreaSource.X = INNER_MAGIN + mMessageIcon.Width + INNER_MAGIN
                mDrawAreaSource.Y = INNER_MAGIN
                If sizeSource.Height > 0 Then
                    If mMessageIcon.Height > sizeSource.Height Then
                        Dim intY As Integer = CType((mMessageIcon.Height - mDrawAreaSource.Height) / 2, Integer)
                        mDrawAreaSource.Y += intY
                        mDrawAreaSource.Height = mMessageIcon.Height - intY
                    End If
                End If
            End If
        End If

        '   Area Detail Text
        Dim rectDetails As New Rectangle
        rectDetails.X = INNER_MAGIN
        rectDetails.Y = CType(mDrawAreaSource.Y + mDrawAreaSource.Height, Integer) + INNER_MAGIN
        If createTextDetails(mMessageDetails, rectDetails) = True Then
            rectDetails = TextDetails.Bounds
        End If

        '------------------------------------------------------------------------
        '   Define button area
        '------------------------------------------------------------------------
        Dim intButtonArea As Integer = ButtonOK.Width
        If mCancelVisible = True Then
            intButtonArea += BUTTON_MAGIN + ButtonCancel.Width
        End If

        '   Define from size
        Dim intInnerWidth As Integer = INNER_MAGIN + intButtonArea
        intInnerWidth = Math.Max(intInnerWidth, CType(mDrawAreaText.X + mDrawAreaText.Width, Integer))
        intInnerWidth = Math.Max(intInnerWidth, CType(mDrawAreaSource.X + mDrawAreaSource.Width, Integer))
        intInnerWidth = Math.Max(intInnerWidth, rectDetails.X + rectDetails.Width)
        intInnerWidth += INNER_MAGIN

        ' Client height is the details bottom plus 8 + 28 + 32, so with ButtonOK.Top set below the
        ' button row lands 32px under the content and 8px above the bottom edge.
        Dim intInnerHtight As Integer = rectDetails.Top + rectDetails.Height + INNER_MAGIN
        intInnerHtight += ButtonOK.Height + BUTTON_MAGIN

        Me.Width = intInnerWidth + intMargine
        Me.Height = intInnerHtight + intCaption

        ' The details box is widened from its fixed 400px to the client width minus a margin on
        ' each side.
        If rectDetails.Width > 0 And rectDetails.Height > 0 Then
            TextDetails.Width = Me.Width - (intMargine + (rectDetails.X * 2))
        End If

        ' With Cancel shown, the pair spreads to fill the client width minus both margins, capped
        ' at 100 + 100 + 100. For 356 wide: 340 is capped to 300, OK.Left = 28 and Cancel.Left =
        ' 228.
        If intButtonArea < intInnerWidth Then
            If mCancelVisible = True Then
                intButtonArea = intInnerWidth - INNER_MAGIN * 2
                If intButtonArea > ButtonOK.Width + BUTTON_MAGIN_MAX + ButtonCancel.Width Then
                    intButtonArea = ButtonOK.Width + BUTTON_MAGIN_MAX + ButtonCancel.Width
                End If
            End If
        End If

        ' The span is centred. Cancel is right-aligned within it, so without Cancel the span is
        ' just OK's width and OK is centred alone.
        ButtonOK.Left = (intInnerWidth - intButtonArea) \ 2
        ButtonOK.Top = intInnerHtight - INNER_MAGIN - ButtonOK.Height

        ButtonCancel.Left = ButtonOK.Left + intButtonArea - ButtonCancel.Width
        ButtonCancel.Top = ButtonOK.Top

        '   Set visible
        ButtonOK.Visible = True
        ButtonCancel.Visible = mCancelVisible

        ' The button given TabIndex 0 is the one the form focuses first when it opens, unless it
        ' has TabStop turned off.
        If mFocusSetOk = True Then
            ButtonOK.TabIndex = 0
            ButtonCancel.TabIndex = 1
        Else
            ButtonCancel.TabIndex = 0
            ButtonOK.TabIndex = 1
        End If

        If Me.Owner Is Nothing Then
            Me.CenterToScreen()
        Else
            Me.CenterToParent()
        End If
        ' Opens the form modally, and this call blocks until actionButtonClick closes it. Its
        ' return value is ignored; callers read ResultMessage instead.
        MyBase.ShowDialog(Me.Owner)

        If mMessageClear = True Then
            mMessageIcon = Nothing
            mMessageText = Nothing
            mMessageSource = Nothing
            mMessageDetails = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The Show overloads fill the message properties and always clear MessageDetails before
    ''' calling the main Show. Overloads without a source also hide the source line.
    ''' </summary>
    Public Shadows Sub Show(ByVal frmOwner As Form)
        Me.Owner = frmOwner
        Me.Show()
    End Sub
    Public Shadows Sub Show(ByVal frmOwner As Form, ByRef strMsgText As String)
        Me.Owner = frmOwner
        Me.MessageText = strMsgText
        Me.MessageSource = Nothing
        Me.MessageSourceVisible = False
        Me.MessageIcon = Nothing
        Me.MessageDetails = Nothing
        Me.Show()
    End Sub
    Public Shadows Sub Show(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef icoIcon As Icon)
        Me.Owner = frmOwner
        Me.MessageText = strMsgText
        Me.MessageSource = Nothing
        Me.MessageSourceVisible = False
        Me.MessageIcon = icoIcon
        Me.MessageDetails = Nothing
        Me.Show()
    End Sub
    Public Shadows Sub Show(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strMsgSource As String)
        Me.Owner = frmOwner
        Me.MessageText = strMsgText
        Me.MessageSource = strMsgSource
        Me.MessageSourceVisible = True
        Me.MessageIcon = Nothing
        Me.MessageDetails = Nothing
        Me.Show()
    End Sub
    Public Shadows Sub Show(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strMsgSource As String, ByRef icoIcon As Icon)
        Me.Owner = frmOwner
        Me.MessageText = strMsgText
        Me.MessageSource = strMsgSource
        Me.MessageSourceVisible = True
        Me.MessageIcon = icoIcon
        Me.MessageDetails = Nothing
        Me.Show()
    End Sub

    ''' <summary>
    ''' bolFocusCancel is inverted into FocusSetOk. Setting CancelVisible before FocusSetOk matters,
    ''' because CancelVisible = False would otherwise overwrite it.
    ''' </summary>
    Public Shadows Sub Show(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strMsgSource As String, ByRef bolCancelShow As Boolean, ByRef bolFocusCancel As Boolean, ByRef icoIcon As Icon)
        Me.Owner = frmOwner
        Me.MessageText = strMsgText
        Me.MessageSource = strMsgSource
        Me.MessageSourceVisible = True
        Me.MessageIcon = icoIcon
        Me.MessageDetails = Nothing
        Me.CancelVisible = bolCancelShow
        Me.FocusSetOk = Not bolFocusCancel
        Me.Show()
    End Sub

    Public Shadows Sub Show(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strMsgSource As String, ByRef strTitle As String, ByRef bolCancelShow As Boolean, ByRef bolFocusCancel As Boolean, ByRef icoIcon As Icon)
        Me.Owner = frmOwner
        Me.Text = strTitle
        Me.MessageText = strMsgText
        Me.MessageSource = strMsgSource
        Me.MessageSourceVisible = True
        Me.MessageIcon = icoIcon
        Me.MessageDetails = Nothing
        Me.CancelVisible = bolCancelShow
        Me.FocusSetOk = Not bolFocusCancel
        Me.Show()
    End Sub

    ''' <summary>
    ''' Shadows ShowDialog so a base-class call cannot skip the layout. The dialog still opens
    ''' modally through Show.
    ''' </summary>
    Public Shadows Sub ShowDialog()
        Me.Show()
    End Sub
    Public Shadows Sub ShowDialog(ByVal frmOwner As Form)
        Me.Owner = frmOwner
        Me.Show()
    End Sub

    '--------------------------------------------------------------------------------
    '   Information
    '--------------------------------------------------------------------------------
    Public Sub ShowInformation(ByVal frmOwner As Form, ByRef strMsgText As String)
        Call ShowInformation(frmOwner, strMsgText, Nothing)
    End Sub
    ''' <summary>
    ''' Shows an information message with the asterisk icon and only the OK button. The title comes
    ''' from the owner's Text, then the system name if that is blank, and a non-empty strTitle
    ''' overrides both.
    ''' </summary>
    Public Sub ShowInformation(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strTitle As String)
        Me.SetFormColor(frmOwner)
        Me.MessageClear = True
        Me.CancelVisible = False

        If frmOwner IsNot Nothing Then
            If TypeOf frmOwner Is FormBasis Then
                Me.Text = CType(frmOwner, FormBasis).Text
            Else
                Me.Text = frmOwner.Text
            End If
            If Me.Text.Trim.Length < 1 Then
                Me.Text = My.Forms.FormBasis.getSystemName()
            End If
        Else
            Me.Text = My.Forms.FormBasis.getSystemName()
        End If
        If strTitle IsNot Nothing Then
            If strTitle.Length > 0 Then
                Me.Text = strTitle
            End If
        End If

        Me.MessageText = strMsgText
        Me.MessageSourceVisible = False
        Me.MessageIcon = SystemIcons.Asterisk
        Me.SoundKind = SoundKind.SYSTEM_ASTERISK
        Me.Owner = frmOwner
        Me.Show()
    End Sub

    '--------------------------------------------------------------------------------
    '   Question
    '--------------------------------------------------------------------------------
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef bolFocusOK As Boolean, ByRef strDetails As String) As Boolean
        ' The ShowQuestion overloads fill in defaults (no title, question icon, focusable buttons,
        ' no details) and end in the seven-argument version.
        Return ShowQuestion(frmOwner, strMsgText, Nothing, bolFocusOK, MessageIconKind.SYS_QUESTION, False, strDetails)
    End Function
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef bolFocusOK As Boolean) As Boolean
        Return ShowQuestion(frmOwner, strMsgText, bolFocusOK, MessageIconKind.SYS_QUESTION)
    End Function
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef bolFocusOK As Boolean, ByVal icoKind As MessageIconKind) As Boolean
        Return ShowQuestion(frmOwner, strMsgText, bolFocusOK, icoKind, False)
    End Function
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef bolFocusOK As Boolean, ByVal bolNonFocus As Boolean) As Boolean
        Return ShowQuestion(frmOwner, strMsgText, Nothing, bolFocusOK, MessageIconKind.SYS_QUESTION, bolNonFocus)
    End Function
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef bolFocusOK As Boolean, ByRef icoKind As MessageIconKind, ByRef bolNonFocus As Boolean) As Boolean
        Return ShowQuestion(frmOwner, strMsgText, Nothing, bolFocusOK, icoKind, bolNonFocus)
    End Function
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strTitle As String, ByRef bolFocusOK As Boolean, ByRef icoKind As MessageIconKind, ByRef bolNonFocus As Boolean) As Boolean
        Return ShowQuestion(frmOwner, strMsgText, strTitle, bolFocusOK, icoKind, bolNonFocus, Nothing)
    End Function
    ''' <summary>
    ''' Shows a Yes/No question and returns True only if the OK (Yes) button set ResultMessage to
    ''' OK. Result codes are reset to OK/Cancel first, so earlier custom values cannot change the
    ''' answer.
    ''' </summary>
    Public Function ShowQuestion(ByVal frmOwner As Form, ByRef strMsgText As String, ByRef strTitle As String, ByRef bolFocusOK As Boolean, ByRef icoKind As MessageIconKind, ByRef bolNonFocus As Boolean, ByRef strDetails As String) As Boolean
        Me.SetFormColor(frmOwner)
        Me.MessageClear = True
        Me.CancelVisible = True
        Me.FocusSetOk = bolFocusOK
        Me.ResultButtonOK = DialogResult.OK
        Me.ResultButtonCancel = DialogResult.Cancel

        If frmOwner IsNot Nothing Then
            ' If the owner cannot be cast to FormBasis, the exception falls back to the owner's
            ' own Text.
            Try
                Me.Text = CType(frmOwner, FormBasis).Text
            Catch ex As Exception
                Me.Text = frmOwner.Text
            End Try
            If Me.Text.Trim.Length < 1 Then
                Me.Text = My.Forms.FormBasis.getSystemName()
            End If
        Else
            Me.Text = My.Forms.FormBasis.getSystemName()
        End If
        If strTitle IsNot Nothing Then
            If strTitle.Length > 0 Then
                Me.Text = strTitle
            End If
        End If

        Me.MessageText = strMsgText
        Me.MessageSourceVisible = False
        Me.MessageDetails = strDetails

        ' Any kind not listed, including SYS_QUESTION, gets the question icon.
        Select Case icoKind
            Case MessageIconKind.NONE
                Me.MessageIcon = Nothing
            Case MessageIconKind.SYS_INFORMATION
                Me.MessageIcon = SystemIcons.Information
            Case MessageIconKind.SYS_WARNING
                Me.MessageIcon = SystemIcons.Warning
            Case MessageIconKind.SYS_ERROR
                Me.MessageIcon = SystemIcons.Error
            Case Else
                Me.MessageIcon = SystemIcons.Question
        End Select

        Me.SoundKind = SoundKind.SYSTEM_QUESTION

        ' The buttons are switched to Yes/No just for this dialog and restored to OK/Cancel with
        ' default settings once it closes.
        Me.SetButtonForQuestion(bolNonFocus)
        Me.Owner = frmOwner
        Me.Show()
        Me.SetButtonDefault()

        Return (Me.ResultMessage = DialogResult.OK)
    End Function

    '================================================================================
    '   Event : Button
    '================================================================================
    Private Sub onButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If mEnterClick = True Then
            Call actionButtonClick(sender)
        End If
    End Sub
    Private Sub onButtonMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If mEnterClick = False Then
            Call actionButtonClick(sender)
        End If
    End Sub
    ''' <summary>
    ''' Maps the sender to OK, Cancel or None and closes the form, which ends the blocking
    ''' ShowDialog inside Show. Keyboard shortcuts pass pOpeLog = True, so only they send the sender
    ''' to AppGlobal.OpeLog.AddLog_Operate.
    ''' </summary>
    Private Sub actionButtonClick(ByRef sender As Object, Optional ByVal pOpeLog As Boolean = False)
        If pOpeLog = True Then
            AppGlobal.OpeLog.AddLog_Operate(sender, Nothing, False, "", Nothing, Nothing)
        End If

        If sender.Equals(ButtonOK) = True Then
            mResultMessage = mResultOK
        ElseIf sender.Equals(ButtonCancel) = True Then
            mResultMessage = mResultCancel
        Else
            mResultMessage = DialogResult.None
        End If
        Me.Close()
    End Sub

    '================================================================================
    '   Event : Specific
    '================================================================================
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        Dim objSender As Object
        ' F1 and F12 act without modifiers. CanSelect is False for a hidden button, so F12 does
        ' nothing while Cancel is hidden.
        Select Case e.KeyCode
            Case Keys.F1
                If ButtonOK.CanSelect = True Then
                    objSender = ButtonOK
                    Call actionButtonClick(objSender, True)
                End If
            Case Keys.F12
                If ButtonCancel.CanSelect = True Then
                    objSender = ButtonCancel
                    Call actionButtonClick(objSender, True)
                End If
            Case Else
                ' Letter shortcuts need Ctrl alone. The letters come from the fields switched
                ' between O/C and Y/N, and the first matching Case wins.
                If e.Control = True And e.Shift = False And e.Alt = False Then
                    Select Case e.KeyCode
                        Case mKeyTextButtonOK
                            If ButtonOK.CanSelect = True Then
                                objSender = ButtonOK
                                Call actionButtonClick(objSender, True)
                            End If
                        Case mKeyTextButtonCancel
                            If ButtonCancel.CanSelect = True Then
                                objSender = ButtonCancel
                                Call actionButtonClick(objSender, True)
                            End If
                    End Select
                End If
        End Select
    End Sub

    '================================================================================
    '   Event : Paint
    '================================================================================
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        Dim grpDraw As Graphics = e.Graphics

        If mMessageIcon IsNot Nothing Then
            grpDraw.DrawIcon(mMessageIcon, INNER_MAGIN, INNER_MAGIN)
        End If

        If mDrawAreaText.Width > 0 And mDrawAreaText.Height > 0 Then
            grpDraw.DrawString(mMessageText, mFontText, mTextBrush, mDrawAreaText)
        End If
        If mDrawAreaSource.Width > 0 And mDrawAreaSource.Height > 0 Then
            grpDraw.DrawString(mMessageSource, mFontSource, mTextBrush, mDrawAreaSource)
        End If

        grpDraw = Nothing
    End Sub

    '================================================================================
    '   Private Method
    '================================================================================
    Private Function createTextDetails(ByRef strDetails As String, ByRef rectArea As Rectangle) As Boolean
        If String.IsNullOrEmpty(strDetails) = True Then
            If TextDetails IsNot Nothing Then
                TextDetails.Visible = False
                TextDetails.Text = String.Empty
                Me.Controls.Remove(TextDetails)
            End If
            Return False
        End If

        If TextDetails Is Nothing Then
            TextDetails = New TextBox
            TextDetails.Name = "TextDetails"
            ' The font is set again on every call, because Show disposes and recreates mFontSource
            ' each time.
            TextDetails.Font = mFontSource
            TextDetails.Multiline = True
            TextDetails.ReadOnly = True
            TextDetails.ScrollBars = ScrollBars.Vertical
            TextDetails.BorderStyle = BorderStyle.FixedSingle
            TextDetails.TabIndex = 2
            TextDetails.TabStop = False
        End If
        TextDetails.Font = mFontSource

        TextDetails.Left = rectArea.X
        TextDetails.Top = rectArea.Y
        TextDetails.Width = DETAILS_WIDTH
        TextDetails.Height = DETAILS_HEIGHT

        TextDetails.Visible = True
        Me.Controls.Add(TextDetails)
        TextDetails.BackColor = Me.BackColor
        TextDetails.ForeColor = Me.ForeColor
        TextDetails.Text = strDetails

        Return True
    End Function

    ''' <summary>
    ''' With bolNoFocus True, the caption switches to the smaller font and adds the key name, for
    ''' example "OK(F1)", and the button is taken out of the tab order.
    ''' </summary>
    Private Sub setButtonObject(ByRef btnTarget As ControlBasisButton, ByRef strText As String, ByRef keyFix As Keys, ByRef bolNoFocus As Boolean)
        If bolNoFocus = True Then
            btnTarget.Font = mFontButtonKey
            btnTarget.Text = strText + "(" + keyFix.ToString + ")"
        Else
            btnTarget.Font = mFontButton
            btnTarget.Text = strText
        End If
        btnTarget.TabStop = Not bolNoFocus
    End Sub

End Class
End Namespace
