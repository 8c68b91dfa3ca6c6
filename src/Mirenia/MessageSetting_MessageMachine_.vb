' Builds and delivers messages looked up by MessageID. Each public entry point fetches a
' MessageValue through getFromID and formats it with substitution values and an added text through
' GetMessageText. It then returns the text, queues it, or hands it to showMessage for display.
' DoEffectOnly returns single-line text and fires the message's back-flash and sound without a
' dialog. Stack appends formatted texts to mTextStack, StackShow displays through showMessage with
' its last flag set to True, and StackClear or DoEffectOnly empties the queue.
Namespace Mirenia
Partial Public Class MessageSetting


  ''' <summary>
  ''' Both fields are checked for Nothing first, so calling Dispose twice does no harm. A later
  ''' Stack call recreates mTextStack lazily, but mMessages stays Nothing, so GetEditList then
  ''' returns an empty list.
  ''' </summary>
  Public Sub Dispose()
    If Me.mTextStack IsNot Nothing Then
      Me.mTextStack.Clear()
    End If
    Me.mTextStack = Nothing

    If Me.mMessages IsNot Nothing Then
      Me.mMessages.Clear()
    End If
    Me.mMessages = Nothing
  End Sub


  ''' <summary>
  ''' The shorter overloads fill the missing added text and values with String.Empty and delegate to
  ''' the four-argument form.
  ''' </summary>
  Public Function DoEffectOnly(ByRef intID As MessageID) As String
    Return Me.DoEffectOnly(String.Empty, intID, String.Empty, String.Empty)
  End Function
  Public Function DoEffectOnly(ByRef intID As MessageID, ByRef strValue As String) As String
    Return Me.DoEffectOnly(String.Empty, intID, strValue, String.Empty)
  End Function
  Public Function DoEffectOnly(ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As String
    Return Me.DoEffectOnly(String.Empty, intID, strValue1, strValue2)
  End Function
  Public Function DoEffectOnly(ByRef strMessageAdd As String, ByRef intID As MessageID) As String
    Return Me.DoEffectOnly(strMessageAdd, intID, String.Empty, String.Empty)
  End Function
  Public Function DoEffectOnly(ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As String

    ' Texts queued earlier by Stack do not survive this call, even when the ID below turns out to
    ' be unknown.
    Me.StackClear()

    Dim objMessage As MessageValue = Me.getFromID(intID)
    ' An unknown ID yields an empty string and triggers no effects.
    If objMessage Is Nothing Then
      Return String.Empty
    End If

    ' A message set to ShowKind NONE is suppressed entirely: no text, no flash and no sound.
    If objMessage.ShowKind = MessageShowKind.NONE Then
      objMessage = Nothing
      Return String.Empty
    End If

    ' Only two substitution values are passed here, while Stack and Show pass three. The added
    ' text goes in the fourth argument, the same slot Stack uses.
    Dim strMessageText As String = Me.GetMessageText(objMessage, New String() {strValue1, strValue2}, String.Empty, strMessageAdd)
    ''  '↓'及び改行を半角スペースに置換（エラー発生時にステータスモニタで'↓'、改行がまとめてエスケープされてしまうため、置換する） 
    strMessageText = strMessageText.Replace("↓", " ")
    ' CRLF must be replaced before the lone CR and LF so that one Windows line break becomes one
    ' space. For example, "A" & vbCrLf & "B" gives "A B", whereas replacing vbCr first would leave
    ' "A  B" with two spaces.
    strMessageText = strMessageText.Replace(vbCrLf, " ")
    strMessageText = strMessageText.Replace(vbCr, " ")
    strMessageText = strMessageText.Replace(vbLf, " ")

    '-----------------------------------------------
    'エフェクトがかかっているならやる
    '-----------------------------------------------
    'バックフラッシュ
    MessageEffector.BackFlash(objMessage.BackFlashCount, _
                              objMessage.BackFlashTime, _
                              objMessage.BackFlashColor1, _
                              objMessage.BackFlashColor2, _
                              False)
    '-----------------------------------------------

    '-----------------------------------------------
    '効果音がかかってるならやる
    '-----------------------------------------------
    MessageEffector.PlaySound(objMessage.SoundKind, _
                              objMessage.SoundLocation)
    '-----------------------------------------------

    Return strMessageText
  End Function

  ''' <summary>
  ''' A message is included when its EditLevel is at most AppGlobal.User.Level. With user level 3,
  ''' an EditLevel of 3 is listed and 4 is not. The result is never Nothing: it is empty when
  ''' mMessages is Nothing.
  ''' </summary>
  Public Function GetEditList() As ArrayList
    Dim arrList As New ArrayList
    If Me.mMessages IsNot Nothing Then
      For intIdx As Integer = 0 To Me.mMessages.Count - 1
        Dim objMessage As MessageValue = Me.mMessages(intIdx)
        If Not (AppGlobal.User.Level < objMessage.EditLevel) Then
          arrList.Add(objMessage)
        End If
      Next
    End If
    Return arrList
  End Function

  ''-----------------------
  ''文字色が指定されているかを返す
  ''-----------------------
  Public Function IsColor(ByRef intRRGGBB As Integer) As Boolean
    ' The accepted range is 0 to &HFFFFFF inclusive, the 24-bit RRGGBB space. &HFF0000 returns
    ' True, while -1 or &H1000000 returns False, so any negative value counts as unspecified.
    If intRRGGBB >= 0 And intRRGGBB <= &HFFFFFF Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Function Show _
                  (ByRef frmOwner As FormBasis, _
                   ByRef strMessageAdd As String, _
                   ByRef intID As MessageID, _
                   Optional ByRef strValue1 As String = "", _
                   Optional ByRef strValue2 As String = "", _
                   Optional ByRef strValue3 As String = "", _
                   Optional ByRef bolNoFocus As Boolean = False) As Boolean
    ' The single added text is passed as the suffix, with an empty prefix and an empty title.
    Return Me.Show(frmOwner, String.Empty, strMessageAdd, intID, strValue1, strValue2, strValue3, "", bolNoFocus)
  End Function
  Public Function Show _
                  (ByRef frmOwner As FormBasis, _
                   ByRef intID As MessageID, _
                   Optional ByRef strValue1 As String = "", _
                   Optional ByRef strValue2 As String = "", _
                   Optional ByRef strValue3 As String = "", _
                   Optional ByRef bolNoFocus As Boolean = False) As Boolean
    ' Neither a prefix nor a suffix is added, and the title is empty.
    Return Me.Show(frmOwner, String.Empty, String.Empty, intID, strValue1, strValue2, strValue3, "", bolNoFocus)
  End Function

  ''' <summary>
  ''' メッセージを表示します。
  ''' </summary>
  ''' <param name="frmOwner"></param>
  ''' <param name="strMessageAdd1">プレフィックスに加えるメッセージ</param>
  ''' <param name="strMessageAdd2">サフィックスに加えるメッセージ</param>
  ''' <param name="intID"></param>
  ''' <param name="strValue1"></param>
  ''' <param name="strValue2"></param>
  ''' <param name="strValue3"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function Show _
                  (ByRef frmOwner As FormBasis, _
                   ByRef strMessageAdd1 As String, _
                   ByRef strMessageAdd2 As String, _
                   ByRef intID As MessageID, _
                   Optional ByRef strValue1 As String = "", _
                   Optional ByRef strValue2 As String = "", _
                   Optional ByRef strValue3 As String = "", _
                   Optional ByVal strTitle As String = "", _
                   Optional ByRef bolNoFocus As Boolean = False) As Boolean

    ' The final argument is False here and True in StackShow; that flag is what separates the two
    ' paths into showMessage.
    Return showMessage(frmOwner, intID, _
                       New String() {strValue1, strValue2, strValue3}, bolNoFocus, _
                       strMessageAdd1, strMessageAdd2, strTitle, False)
  End Function


  ''' <summary>
  ''' Each overload fills omitted values and the added text with String.Empty and funnels into the
  ''' five-argument form.
  ''' </summary>
  Public Sub Stack(ByRef intID As MessageID)
    Me.Stack(String.Empty, intID, String.Empty, String.Empty)
  End Sub
  Public Sub Stack(ByRef strMessageAdd As String, ByRef intID As MessageID)
    Me.Stack(strMessageAdd, intID, String.Empty, String.Empty)
  End Sub
  Public Sub Stack(ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String)
    Me.Stack(String.Empty, intID, strValue1, strValue2)
  End Sub
  Public Sub Stack(ByRef intID As MessageID, ByRef strValue As String)
    Me.Stack(String.Empty, intID, strValue, String.Empty)
  End Sub
  Public Sub Stack(ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue As String)
    Me.Stack(strMessageAdd, intID, strValue, String.Empty)
  End Sub
  Public Sub Stack(ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String)
    Me.Stack(strMessageAdd, intID, strValue1, strValue2, String.Empty)
  End Sub
  Public Sub Stack(ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef strValue3 As String)
    ' An unknown ID is ignored silently. Unlike DoEffectOnly, ShowKind is not checked here, so a
    ' NONE message is still queued.
    Dim objMessage As MessageValue = Me.getFromID(intID)
    If objMessage Is Nothing Then
      Return
    End If

    ' The list is created on first use, which also restores it after Dispose has set it to
    ' Nothing.
    If Me.mTextStack Is Nothing Then
      Me.mTextStack = New List(Of String)
    End If
    ' The text is formatted when it is stacked, so it captures the values as they are now. Each
    ' call adds one entry, in call order.
    Me.mTextStack.Add(Me.GetMessageText(objMessage, New String() {strValue1, strValue2, strValue3}, String.Empty, strMessageAdd))
  End Sub
  Public Sub StackClear()
    ' If no list exists yet, there is nothing to clear.
    If Me.mTextStack Is Nothing Then Return
    Me.mTextStack.Clear()
  End Sub

#Region "表示"
  ''' <summary>
  ''' Every StackShow overload defaults the missing texts to String.Empty and bolNoFocus to False
  ''' before reaching the seven-argument form.
  ''' </summary>
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef intID As MessageID) As Boolean
    Return Me.StackShow(frmOwner, String.Empty, intID, String.Empty, String.Empty, False)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef strMessageAdd As String, ByRef intID As MessageID) As Boolean
    Return Me.StackShow(frmOwner, strMessageAdd, intID, String.Empty, String.Empty, False)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef intID As MessageID, ByRef bolNoFocus As Boolean) As Boolean
    Return Me.StackShow(frmOwner, String.Empty, intID, String.Empty, String.Empty, bolNoFocus)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef intID As MessageID, ByRef strValue As String) As Boolean
    Return Me.StackShow(frmOwner, String.Empty, intID, strValue, String.Empty, False)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue As String) As Boolean
    Return Me.StackShow(frmOwner, strMessageAdd, intID, strValue, String.Empty, False)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As Boolean
    Return Me.StackShow(frmOwner, String.Empty, intID, strValue1, strValue2, False)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String) As Boolean
    Return Me.StackShow(frmOwner, strMessageAdd, intID, strValue1, strValue2, False)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef intID As MessageID, ByRef strValue As String, ByRef bolNoFocus As Boolean) As Boolean
    Return Me.StackShow(frmOwner, String.Empty, intID, strValue, String.Empty, bolNoFocus)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue As String, ByRef bolNoFocus As Boolean) As Boolean
    Return Me.StackShow(frmOwner, strMessageAdd, intID, strValue, String.Empty, bolNoFocus)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef bolNoFocus As Boolean) As Boolean
    Return Me.StackShow(frmOwner, strMessageAdd, intID, strValue1, strValue2, String.Empty, bolNoFocus)
  End Function
  Public Function StackShow(ByRef frmOwner As FormBasis, ByRef strMessageAdd As String, ByRef intID As MessageID, ByRef strValue1 As String, ByRef strValue2 As String, ByRef strValue3 As String, ByRef bolNoFocus As Boolean) As Boolean
    ' The added text goes in the suffix slot with an empty prefix and an empty title, matching the
    ' single-add Show overload. The trailing True is the only other difference from Show.
    Return showMessage(frmOwner, intID, _
                       New String() {strValue1, strValue2, strValue3}, bolNoFocus, _
                       String.Empty, strMessageAdd, "", True)
  End Function

#End Region

End Class
End Namespace
