' Exposes the SystemSetting values as typed properties, most of them backed by a field indexed 0
' and 1, where the getter reads slot 0 and the setter writes slot 1. Because of that split,
' reading a property right after setting it still returns the old slot 0 value until slot 0 itself
' is rewritten. Most properties are plain pass-throughs with no validation. A few derive their
' result instead: the personal colours fall back to default constants, AcceptExecuteDay gates on
' its text and place companions, and CheckRegisteredDate and PersonLockSysName depend on
' SystemBefore. UseOfficialSeal is computed from the seal count, YukenInExecutionDay and
' AcceptCancelCheckPast ignore stored slots altogether, and AcceptPlaceExecuteDay folds its input
' into 0 to 999 on write.
Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

    ''' <summary>
    ''' Strings pass through unchecked in both directions: Nothing or a value of any length is
    ''' written to slot 1 as given, and the getter returns slot 0 as it stands. The same holds for
    ''' the other string properties below unless a comment says otherwise.
    ''' </summary>
    Public Property AcceptTextSex() As String
        Get
            Return mAcceptTextSex(0)
        End Get
        Set(ByVal Value As String)
            mAcceptTextSex(1) = Value
        End Set
    End Property

    Public Property AcceptTextElect() As String
        Get
            Return mAcceptTextElect(0)
        End Get
        Set(ByVal Value As String)
            mAcceptTextElect(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a plain name; nothing here checks that the name resolves to anything, and
    ''' PaperTextName and FontName are separate slots that never fall back on each other.
    ''' </summary>
    Public Property PaperTextName() As String
        Get
            Return mPaperTextName(0)
        End Get
        Set(ByVal Value As String)
            mPaperTextName(1) = Value
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return mFontName(0)
        End Get
        Set(ByVal Value As String)
            mFontName(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The Place and CodeLen integers that follow take any Integer, including zero and negatives,
    ''' with no clamping; only AcceptPlaceExecuteDay further down limits its input on write.
    ''' </summary>
    Public Property PlaceAddCodeTown() As Integer
        Get
            Return mPlaceAddCodeTown(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceAddCodeTown(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Num1, Num2 and Num3 are three independent slots; setting one never shifts, resets or checks
    ''' the others, so callers that treat them as a set must keep them consistent themselves.
    ''' </summary>
    Public Property PlaceAddCodeNum1() As Integer
        Get
            Return mPlaceAddCodeNum1(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceAddCodeNum1(1) = Value
        End Set
    End Property

    Public Property PlaceAddCodeNum2() As Integer
        Get
            Return mPlaceAddCodeNum2(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceAddCodeNum2(1) = Value
        End Set
    End Property

    Public Property PlaceAddCodeNum3() As Integer
        Get
            Return mPlaceAddCodeNum3(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceAddCodeNum3(1) = Value
        End Set
    End Property

    Public Property PlaceRelationCode() As Integer
        Get
            Return mPlaceRelationCode(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceRelationCode(1) = Value
        End Set
    End Property

    Public Property PlaceFamilyCode() As Integer
        Get
            Return mPlaceFamilyCode(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceFamilyCode(1) = Value
        End Set
    End Property

    Public Property PlacePollsCode() As Integer
        Get
            Return mPlacePollsCode(0)
        End Get
        Set(ByVal Value As Integer)
            mPlacePollsCode(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' A length of 0 or a negative value is stored as given, so any consumer that relies on a
    ''' positive length must check it itself; the four CodeLen properties are not compared with each
    ''' other.
    ''' </summary>
    Public Property CodeLenAccept() As Integer
        Get
            Return mCodeLenAccept(0)
        End Get
        Set(ByVal Value As Integer)
            mCodeLenAccept(1) = Value
        End Set
    End Property

    Public Property CodeLenConstituency() As Integer
        Get
            Return mCodeLenConstituency(0)
        End Get
        Set(ByVal Value As Integer)
            mCodeLenConstituency(1) = Value
        End Set
    End Property

    Public Property CodeLenCounting() As Integer
        Get
            Return mCodeLenCounting(0)
        End Get
        Set(ByVal Value As Integer)
            mCodeLenCounting(1) = Value
        End Set
    End Property

    Public Property CodeLenCommonPolls() As Integer
        Get
            Return mCodeLenCommonPolls(0)
        End Get
        Set(ByVal Value As Integer)
            mCodeLenCommonPolls(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' PlaceHomeCode, PlaceHomeCode1 and PlaceHomeCode2 are three separate slots with no ordering
    ''' or range rule between them.
    ''' </summary>
    Public Property PlaceHomeCode() As Integer
        Get
            Return mPlaceHomeCode(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceHomeCode(1) = Value
        End Set
    End Property

    Public Property PlaceHomeCode1() As Integer
        Get
            Return mPlaceHomeCode1(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceHomeCode1(1) = Value
        End Set
    End Property

    Public Property PlaceHomeCode2() As Integer
        Get
            Return mPlaceHomeCode2(0)
        End Get
        Set(ByVal Value As Integer)
            mPlaceHomeCode2(1) = Value
        End Set
    End Property

    Public Property CodeLenAssociation() As Integer
        Get
            Return mCodeLenAssociation(0)
        End Get
        Set(ByVal Value As Integer)
            mCodeLenAssociation(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Enum-typed: any Integer converted to SystemDataKind is accepted by the setter, including
    ''' values with no named member, because Visual Basic does not range-check enum assignment. The
    ''' same holds for every enum-typed property in this class.
    ''' </summary>
    Public Property SystemData() As SystemDataKind
        Get
            Return mSystemData(0)
        End Get
        Set(ByVal Value As SystemDataKind)
            mSystemData(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The text and the Boolean ReplacePenalty below are kept in separate slots; setting one does
    ''' not change the other, and neither getter consults its partner.
    ''' </summary>
    Public Property ReplacePenaltyText() As String
        Get
            Return mReplacePenaltyText(0)
        End Get
        Set(ByVal Value As String)
            mReplacePenaltyText(1) = Value
        End Set
    End Property

    Public Property ReplacePenalty() As Boolean
        Get
            Return mReplacePenalty(0)
        End Get
        Set(ByVal Value As Boolean)
            mReplacePenalty(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as a string, so leading zeros or padding survive exactly as assigned; no format check
    ''' is applied here.
    ''' </summary>
    Public Property DefaultVoteCode() As String
        Get
            Return mDefaultVoteCode(0)
        End Get
        Set(ByVal Value As String)
            mDefaultVoteCode(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' As with the other enum properties, an unnamed numeric value stored here is returned
    ''' unchanged.
    ''' </summary>
    Public Property BarcodeUseElectionID() As UseIDKind
        Get
            Return mBarcodeUseElectionID(0)
        End Get
        Set(ByVal Value As UseIDKind)
            mBarcodeUseElectionID(1) = Value
        End Set
    End Property

    Public Property WayOfNoElection() As WayOfNoElectionKind
        Get
            Return mWayOfNoElection(0)
        End Get
        Set(ByVal Value As WayOfNoElectionKind)
            mWayOfNoElection(1) = Value
        End Set
    End Property

    ''' <summary>バーコードラベルデザイン帳票名はハードコーディングされたものが入る</summary>
    Public Property BarLabelRptName() As String
        Get
            Return mBarLabelRptName(0)
        End Get
        Set(ByVal Value As String)
            mBarLabelRptName(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Each report-name property has its own slot pair; BarLabelRptName, AtenaLabelRptName and
    ''' KSenseiLabelRptName never fall back on one another when one is Nothing.
    ''' </summary>
    Public Property AtenaLabelRptName() As String
        Get
            Return mAtenaLabelRptName(0)
        End Get
        Set(ByVal Value As String)
            mAtenaLabelRptName(1) = Value
        End Set
    End Property

    Public Property KSenseiLabelRptName() As String
        Get
            Return mKSenseiLabelRptName(0)
        End Get
        Set(ByVal Value As String)
            mKSenseiLabelRptName(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' BarcodeCharBefore and BarcodeCharAfter are stored separately and as given; neither getter
    ''' trims the value or checks its length, so a multi-character or Nothing value reaches callers
    ''' unchanged.
    ''' </summary>
    Public Property BarcodeCharBefore() As String
        Get
            Return mBarcodeCharBefore(0)
        End Get
        Set(ByVal Value As String)
            mBarcodeCharBefore(1) = Value
        End Set
    End Property

    Public Property BarcodeCharAfter() As String
        Get
            Return mBarcodeCharAfter(0)
        End Get
        Set(ByVal Value As String)
            mBarcodeCharAfter(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Both date format strings are stored unparsed; an invalid pattern is not detected when it is
    ''' set or read here.
    ''' </summary>
    Public Property PrtDateFormat() As String
        Get
            Return mPrtDateFormat(0)
        End Get
        Set(ByVal Value As String)
            mPrtDateFormat(1) = Value
        End Set
    End Property

    Public Property PrtDateFormatS() As String
        Get
            Return mPrtDateFormatS(0)
        End Get
        Set(ByVal Value As String)
            mPrtDateFormatS(1) = Value
        End Set
    End Property

    Public Property ForMnthErsn() As Boolean
        Get
            Return mForMnthErsn(0)
        End Get
        Set(ByVal Value As Boolean)
            mForMnthErsn(1) = Value
        End Set
    End Property

    ''' <summary>投票管理区を取得または設定します。</summary>
    ''' <returns>投票管理区。</returns>
    Public Property AcceptTicket() As Boolean
        Get
            Return mAcceptTicket(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptTicket(1) = Value
        End Set
    End Property

    Public Property AcceptShowSingle() As Boolean
        Get
            Return mAcceptShowSingle(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptShowSingle(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter substitutes Color.FromArgb(DEFAULT_PERSONAL_COLOR_M) when slot 0 holds no colour,
    ''' so callers never receive Color.Empty from it. Assigning Color.Empty is still written into
    ''' slot 1 as is; the fallback happens only on read.
    ''' </summary>
    Public Property PersonalColorM() As System.Drawing.Color
        Get
            ' For a Color structure, Nothing means its default value, which compares equal to
            ' Color.Empty, so both tests match the same unset slot.
            If mPersonalColorM(0) = Color.Empty OrElse mPersonalColorM(0) = Nothing Then
                Return Color.FromArgb(DEFAULT_PERSONAL_COLOR_M)
            Else
                Return mPersonalColorM(0)
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mPersonalColorM(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Same fallback as PersonalColorM, using DEFAULT_PERSONAL_COLOR_F; the fully qualified
    ''' System.Drawing names make no difference to the result.
    ''' </summary>
    Public Property PersonalColorF() As System.Drawing.Color
        Get
            If mPersonalColorF(0) = System.Drawing.Color.Empty OrElse mPersonalColorF(0) = Nothing Then
                Return System.Drawing.Color.FromArgb(DEFAULT_PERSONAL_COLOR_F)
            Else
                Return mPersonalColorF(0)
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mPersonalColorF(1) = Value
        End Set
    End Property

    Public Property FourMonthsByList() As Boolean
        Get
            Return mFourMonthsByList(0)
        End Get
        Set(ByVal Value As Boolean)
            mFourMonthsByList(1) = Value
        End Set
    End Property

    Public Property AcceptDeputySetCommon() As Boolean
        Get
            Return mAcceptDeputySetCommon(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptDeputySetCommon(1) = Value
        End Set
    End Property

    ''' ----<summary>
    ''' 投票_投票管理区_選挙当日を取得または設定します。</summary>
    ''' <returns>選挙当日を中心とする選挙期間。</returns>
    Public Property YukenInExecutionDay() As Boolean
        Get
            ' The getter ignores stored state and returns True on every call, and the setter
            ' discards its value, so no assignment can turn this off; the property has no backing
            ' slot at all.
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Enum-typed like SystemData; a kind stored here is returned without checking that it names a
    ''' member.
    ''' </summary>
    Public Property AcceptClear() As AcceptClearKind
        Get
            Return mAcceptClear(0)
        End Get
        Set(ByVal Value As AcceptClearKind)
            mAcceptClear(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞共通設定＞表示件数制限を取得または設定します</summary>
    Public Property AcceptSearchMax() As Integer
        Get
            ' No upper or lower bound is applied; 0 or a negative limit is returned exactly as
            ' stored.
            Return mAcceptSearchMax(0)
        End Get
        Set(ByVal Value As Integer)
            mAcceptSearchMax(1) = Value
        End Set
    End Property

    ''' ----<summary>
    ''' 投票_投票管理区_カナ入力を取得または設定します。</summary>
    ''' <returns>カナ入力</returns>
    Public Property AcceptKanaText() As AcceptKanaTextKind
        Get
            Return mAcceptKanaText(0)
        End Get
        Set(ByVal Value As AcceptKanaTextKind)
            mAcceptKanaText(1) = Value
        End Set
    End Property

    ''' <summary>選挙人名簿高速化 新しい管理区で代理人を求めるかを設定する</summary>
    Public Property AcceptNeedDeputy() As Boolean
        Get
            Return mAcceptNeedDeputy(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptNeedDeputy(1) = Value
        End Set
    End Property

    ''' <summary>選挙人名簿高速化 新しい管理区で立会人を求めるかを設定する</summary>
    Public Property AcceptNeedWitness() As Boolean
        Get
            Return mAcceptNeedWitness(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptNeedWitness(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored count with no bound; a negative value is kept as is.
    ''' </summary>
    Public Property AcceptHistoryCount() As Integer
        Get
            Return mAcceptHistoryCount(0)
        End Get
        Set(ByVal Value As Integer)
            mAcceptHistoryCount(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The flag and SingleSignOnID below are separate slots; turning the flag off does not clear
    ''' the ID, and the ID getter does not consult the flag.
    ''' </summary>
    Public Property SingleSignOn() As Boolean
        Get
            Return mSingleSignOn(0)
        End Get
        Set(ByVal Value As Boolean)
            mSingleSignOn(1) = Value
        End Set
    End Property

    Public Property SingleSignOnID() As String
        Get
            Return mSingleSignOnID(0)
        End Get
        Set(ByVal Value As String)
            mSingleSignOnID(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' AcceptLevelDayChange and AcceptLevelDoReject are plain Integers; nothing here compares them
    ''' with each other or limits their range.
    ''' </summary>
    Public Property AcceptLevelDayChange() As Integer
        Get
            Return mAcceptLevelDayChange(0)
        End Get
        Set(ByVal Value As Integer)
            mAcceptLevelDayChange(1) = Value
        End Set
    End Property

    Public Property AcceptLevelDoReject() As Integer
        Get
            Return mAcceptLevelDoReject(0)
        End Get
        Set(ByVal Value As Integer)
            mAcceptLevelDoReject(1) = Value
        End Set
    End Property

    Public Property AcceptAutoPrintTicket() As Boolean
        Get
            Return mAcceptAutoPrintTicket(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptAutoPrintTicket(1) = Value
        End Set
    End Property

    Public Property AcceptClearAttention() As Boolean
        Get
            Return mAcceptClearAttention(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptClearAttention(1) = Value
        End Set
    End Property

    Public Property AcceptShowMessage() As Boolean
        Get
            Return mAcceptShowMessage(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptShowMessage(1) = Value
        End Set
    End Property

    Public Property AcceptShowDayAttention() As Boolean
        Get
            Return mAcceptShowDayAttention(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptShowDayAttention(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Despite reading like a flag, this is an Integer, so callers compare it numerically, and any
    ''' value, not only 0 or 1, is stored.
    ''' </summary>
    Public Property AcceptVotePrintEnabled() As Integer
        Get
            Return mAcceptVotePrintEnabled(0)
        End Get
        Set(ByVal Value As Integer)
            mAcceptVotePrintEnabled(1) = Value
        End Set
    End Property

    Public Property AcceptWideButtonEnabled() As Boolean
        Get
            Return mAcceptWideButtonEnabled(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptWideButtonEnabled(1) = Value
        End Set
    End Property

    Public Property AcceptTransMessage() As Boolean
        Get
            Return mAcceptTransMessage(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptTransMessage(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Because Date is a value type, the result is never Nothing; an unset slot reads as the Date
    ''' default rather than failing.
    ''' </summary>
    Public Property AcceptTransDate() As Date
        Get
            Return mAcceptTransDate(0)
        End Get
        Set(ByVal Value As Date)
            mAcceptTransDate(1) = Value
        End Set
    End Property

    Public Property AcceptUseBackground() As Boolean
        Get
            Return mAcceptUseBackground(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseBackground(1) = Value
        End Set
    End Property

    Public Property AcceptChangeViewIgnoreLevel() As Boolean
        Get
            Return mAcceptChangeViewIgnoreLevel(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptChangeViewIgnoreLevel(1) = Value
        End Set
    End Property

    Public Property AcceptUseTabFocus() As Boolean
        Get
            Return mAcceptUseTabFocus(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseTabFocus(1) = Value
        End Set
    End Property

    Public Property AcceptUseEnterFocus() As Boolean
        Get
            Return mAcceptUseEnterFocus(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseEnterFocus(1) = Value
        End Set
    End Property

    Public Property AcceptShowPollingPlace() As Boolean
        Get
            Return mAcceptShowPollingPlace(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptShowPollingPlace(1) = Value
        End Set
    End Property

    Public Property AcceptShowTownName() As Boolean
        Get
            Return mAcceptShowTownName(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptShowTownName(1) = Value
        End Set
    End Property

    Public Property AcceptAfterMsg() As Boolean
        Get
            Return mAcceptAfterMsg(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptAfterMsg(1) = Value
        End Set
    End Property

    Public Property WordCommitieOnLabel() As Boolean
        Get
            Return mWordCommitieOnLabel(0)
        End Get
        Set(ByVal Value As Boolean)
            mWordCommitieOnLabel(1) = Value
        End Set
    End Property

    Public Property AcceptUnitAction() As Boolean
        Get
            Return mAcceptUnitAction(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUnitAction(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞ラベル印刷に「送付先ラベル印刷」ボタンを表示する/しない</summary>
    Public Property AcceptPrintSendLabel() As Boolean
        Get
            Return mAcceptPrintSendLabel(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintSendLabel(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞ラベル印刷に「宛名ラベル一括印刷」ボタンを表示する/しない</summary>
    Public Property AcceptPrintAddressLabel() As Boolean
        Get
            Return mAcceptPrintAddressLabel(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintAddressLabel(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Each print-button flag has its own slot; AcceptPrintCertificateHome, AcceptPrintSendStay and
    ''' AcceptPrintSendPost are neither combined nor checked against each other.
    ''' </summary>
    Public Property AcceptPrintCertificateHome() As Boolean
        Get
            Return mAcceptPrintCertificateHome(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintCertificateHome(1) = Value
        End Set
    End Property

    Public Property AcceptPrintSendStay() As Boolean
        Get
            Return mAcceptPrintSendStay(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintSendStay(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞ラベル印刷に「届き先印刷」ボタンを表示する/しない</summary>
    Public Property AcceptPrintSendInstitution() As Boolean
        Get
            Return mAcceptPrintSendInstitution(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintSendInstitution(1) = Value
        End Set
    End Property

    Public Property AcceptPrintSendPost() As Boolean
        Get
            Return mAcceptPrintSendPost(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintSendPost(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞印刷区分設定　一括デフォルト  チェック/非チェック</summary>
    Public Property DivideDefaultAll() As Boolean
        Get
            ' DivideDefaultAll and DivideDefaultDouble are independent slots; nothing here stops
            ' both from being True at once.
            Return mDivideDefaultAll(0)
        End Get
        Set(ByVal Value As Boolean)
            mDivideDefaultAll(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞印刷区分設定　帳票１・２デフォルト  チェック/非チェック</summary>
    Public Property DivideDefaultDouble() As Boolean
        Get
            Return mDivideDefaultDouble(0)
        End Get
        Set(ByVal Value As Boolean)
            mDivideDefaultDouble(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞印刷区分設定　帳票名１  帳票名</summary>
    Public Property DivideDefaultName1() As String
        Get
            ' The report names are stored as given, whether or not DivideDefaultDouble is set, and
            ' Name1 and Name2 may hold the same text.
            Return mDivideDefaultName1(0)
        End Get
        Set(ByVal Value As String)
            mDivideDefaultName1(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞印刷区分設定　帳票名２  帳票名</summary>
    Public Property DivideDefaultName2() As String
        Get
            Return mDivideDefaultName2(0)
        End Get
        Set(ByVal Value As String)
            mDivideDefaultName2(1) = Value
        End Set
    End Property

    Public Property AcceptReasonEnterAction() As Boolean
        Get
            Return mAcceptReasonEnterAction(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptReasonEnterAction(1) = Value
        End Set
    End Property

    Public Property AcceptUseCountPrint() As Boolean
        Get
            Return mAcceptUseCountPrint(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseCountPrint(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The Before and Absent variants are separate slots, so each can be switched without affecting
    ''' the other.
    ''' </summary>
    Public Property PrintOathButtonBefore() As Boolean
        Get
            Return mPrintOathButtonBefore(0)
        End Get
        Set(ByVal Value As Boolean)
            mPrintOathButtonBefore(1) = Value
        End Set
    End Property

    Public Property PrintOathButtonAbsent() As Boolean
        Get
            Return mPrintOathButtonAbsent(0)
        End Get
        Set(ByVal Value As Boolean)
            mPrintOathButtonAbsent(1) = Value
        End Set
    End Property

    Public Property AcceptBefAgeBefore() As Boolean
        Get
            Return mAcceptBefAgeBefore(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptBefAgeBefore(1) = Value
        End Set
    End Property

    Public Property ShowPersonNumberBefore() As Boolean
        Get
            Return mShowPersonNumberBefore(0)
        End Get
        Set(ByVal Value As Boolean)
            mShowPersonNumberBefore(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as a string, so any comparison of versions made on it is textual unless a caller parses
    ''' it first.
    ''' </summary>
    Public Property DivRequestVersion() As String
        Get
            Return mDivRequestVersion(0)
        End Get
        Set(ByVal Value As String)
            mDivRequestVersion(1) = Value
        End Set
    End Property

    Public Property LinkOtherDB() As LinkOtherDBKind
        Get
            Return mLinkOtherDB(0)
        End Get
        Set(ByVal Value As LinkOtherDBKind)
            mLinkOtherDB(1) = Value
        End Set
    End Property

    Public Property AcceptHomeReadBarcode() As Boolean
        Get
            Return mAcceptHomeReadBarcode(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptHomeReadBarcode(1) = Value
        End Set
    End Property

    ''' <summary>帳票名で選挙名を表示する（省略）</summary>
    Public Property AbridListTitle() As Boolean
        Get
            Return mAbridListTitle(0)
        End Get
        Set(ByVal Value As Boolean)
            mAbridListTitle(1) = Value
        End Set
    End Property

    ''' <summary>液晶投票システム＞封筒印刷に不在者投票関係書類封筒（茶封筒１）を表示する/しない</summary>
    Public Property AcceptPrintEnvelope() As Boolean
        Get
            Return mAcceptPrintEnvelope(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPrintEnvelope(1) = Value
        End Set
    End Property

    Public Property FacilitiesVoteList() As Boolean
        Get
            Return mFacilitiesVoteList(0)
        End Get
        Set(ByVal Value As Boolean)
            mFacilitiesVoteList(1) = Value
        End Set
    End Property

    Public Property SendInstitutionBDay() As Boolean
        Get
            Return mSendInstitutionBDay(0)
        End Get
        Set(ByVal Value As Boolean)
            mSendInstitutionBDay(1) = Value
        End Set
    End Property

    Public Property PrintCounter() As Boolean
        Get
            Return mPrintCounter(0)
        End Get
        Set(ByVal Value As Boolean)
            mPrintCounter(1) = Value
        End Set
    End Property

    Public Property AcceptAftAgeAbsent() As Boolean
        Get
            Return mAcceptAftAgeAbsent(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptAftAgeAbsent(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' As with the oath button pair above, the Before and Absent auto-print flags are stored
    ''' independently.
    ''' </summary>
    Public Property AutoPrintOathBefore() As Boolean
        Get
            Return mAutoPrintOathBefore(0)
        End Get
        Set(ByVal Value As Boolean)
            mAutoPrintOathBefore(1) = Value
        End Set
    End Property

    Public Property AutoPrintOathAbsent() As Boolean
        Get
            Return mAutoPrintOathAbsent(0)
        End Get
        Set(ByVal Value As Boolean)
            mAutoPrintOathAbsent(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter is gated on SystemBefore: when SystemBefore is False it returns False whatever
    ''' slot 0 holds, and only when SystemBefore is True does the stored flag come through. For
    ''' example, SystemBefore False with slot 0 True gives False, and SystemBefore True with slot 0
    ''' True gives True. The setter writes slot 1 regardless of SystemBefore, so a value set while
    ''' SystemBefore is False is kept.
    ''' </summary>
    Public Property CheckRegisteredDate() As Boolean
        Get
            If SystemBefore = False Then Return False
            Return mCheckRegisteredDate(0)
        End Get
        Set(ByVal Value As Boolean)
            mCheckRegisteredDate(1) = Value
        End Set
    End Property

    Public Property AcceptStayUseWord() As Boolean
        Get
            Return mAcceptStayUseWord(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptStayUseWord(1) = Value
        End Set
    End Property

    Public Property AcceptPostUseWord() As Boolean
        Get
            Return mAcceptPostUseWord(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPostUseWord(1) = Value
        End Set
    End Property

    Public Property ExpandWitness() As Boolean
        Get
            Return mExpandWitness(0)
        End Get
        Set(ByVal Value As Boolean)
            mExpandWitness(1) = Value
        End Set
    End Property

    Public Property EnablePrintJiyuSisetsu() As Boolean
        Get
            Return mEnablePrintJiyuSisetsu(0)
        End Get
        Set(ByVal Value As Boolean)
            mEnablePrintJiyuSisetsu(1) = Value
        End Set
    End Property

    Public Property UseRemoteApp() As Boolean
        Get
            Return mUseRemoteApp(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseRemoteApp(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is named mAcceptStayCustommerBarCD, not after the property, so search for
    ''' that name when tracing where this value is loaded or saved; the Home and Post variants below
    ''' use the same shortened form.
    ''' </summary>
    Public Property AcceptStayCustommerBarCode() As Boolean
        Get
            Return mAcceptStayCustommerBarCD(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptStayCustommerBarCD(1) = Value
        End Set
    End Property

    Public Property AcceptHomeCustommerBarCode() As Boolean
        Get
            Return mAcceptHomeCustommerBarCD(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptHomeCustommerBarCD(1) = Value
        End Set
    End Property

    Public Property AcceptPostCustommerBarCode() As Boolean
        Get
            Return mAcceptPostCustommerBarCD(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptPostCustommerBarCD(1) = Value
        End Set
    End Property

    Public Property YukenReportVertical() As Boolean
        Get
            Return mYukenReportVertical(0)
        End Get
        Set(ByVal Value As Boolean)
            mYukenReportVertical(1) = Value
        End Set
    End Property

    Public Property YukenRenkei() As Boolean
        Get
            Return mYukenRenkei(0)
        End Get
        Set(ByVal Value As Boolean)
            mYukenRenkei(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The left and right base titles and the host caption are three separate strings, each stored
    ''' as given with no length or Nothing check.
    ''' </summary>
    Public Property YukenReportBaseTitleL() As String
        Get
            Return mYukenReportBaseTitleL(0)
        End Get
        Set(ByVal Value As String)
            mYukenReportBaseTitleL(1) = Value
        End Set
    End Property

    Public Property YukenReportBaseTitleR() As String
        Get
            Return mYukenReportBaseTitleR(0)
        End Get
        Set(ByVal Value As String)
            mYukenReportBaseTitleR(1) = Value
        End Set
    End Property

    Public Property YukenReportHostCaption() As String
        Get
            Return mYukenReportHostCaption(0)
        End Get
        Set(ByVal Value As String)
            mYukenReportHostCaption(1) = Value
        End Set
    End Property

    Public Property AbsenceSailorNotUseDoc() As Boolean
        Get
            Return mAbsenceSailorNotUseDoc(0)
        End Get
        Set(ByVal Value As Boolean)
            mAbsenceSailorNotUseDoc(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only and derived: the result is True only when OfficialSealTypeCount is above zero. It
    ''' goes through the property getter, so it reflects slot 0. For example, a count of 0 or -1
    ''' gives False and 2 gives True, and a new count written to slot 1 does not change the answer
    ''' until slot 0 carries it.
    ''' </summary>
    Public ReadOnly Property UseOfficialSeal() As Boolean
        Get
            Return 0 < OfficialSealTypeCount
        End Get
    End Property

    ''' <summary>
    ''' Short rather than Integer, so values outside -32768 to 32767 cannot be assigned; a negative
    ''' count is accepted and makes UseOfficialSeal False.
    ''' </summary>
    Public Property OfficialSealTypeCount() As Short
        Get
            Return mOfficialSealTypeCount(0)
        End Get
        Set(ByVal Value As Short)
            mOfficialSealTypeCount(1) = Value
        End Set
    End Property

    Public Property YukenReportPartForVoted() As Boolean
        Get
            Return mYukenReportPartForVoted(0)
        End Get
        Set(ByVal Value As Boolean)
            mYukenReportPartForVoted(1) = Value
        End Set
    End Property

    Public Property PrintCountByPoll() As Boolean
        Get
            Return mPrintCountByPoll(0)
        End Get
        Set(ByVal Value As Boolean)
            mPrintCountByPoll(1) = Value
        End Set
    End Property

    Public Property HideSex() As Boolean
        Get
            Return mHideSex(0)
        End Get
        Set(ByVal Value As Boolean)
            mHideSex(1) = Value
        End Set
    End Property

    Public Property AcceptVoteReason45Message() As Boolean
        Get
            Return mAcceptVoteReason45Message(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptVoteReason45Message(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' SumVoterAddBefore and SumVoterAddAbsent are independent slots, like the other Before and
    ''' Absent pairs.
    ''' </summary>
    Public Property SumVoterAddBefore() As Boolean
        Get
            Return mSumVoterAddBefore(0)
        End Get
        Set(ByVal Value As Boolean)
            mSumVoterAddBefore(1) = Value
        End Set
    End Property

    Public Property SumVoterAddAbsent() As Boolean
        Get
            Return mSumVoterAddAbsent(0)
        End Get
        Set(ByVal Value As Boolean)
            mSumVoterAddAbsent(1) = Value
        End Set
    End Property

    ''' <summary>投票_投票管理区_執行日付を使用する</summary>
    Public Property AcceptExecuteUseDefault() As Boolean
        Get
            Return mAcceptExecuteUseDefault(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptExecuteUseDefault(1) = Value
        End Set
    End Property

    Public Property AcceptDateNoCheck() As Boolean
        Get
            Return mAcceptDateNoCheck(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptDateNoCheck(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' CustomCode is held even while CustomCodeUse is False; neither getter reads the other, so the
    ''' code survives the flag being switched off and on again.
    ''' </summary>
    Public Property CustomCode() As String
        Get
            Return mCustomCode(0)
        End Get
        Set(ByVal Value As String)
            mCustomCode(1) = Value
        End Set
    End Property

    Public Property CustomCodeUse() As Boolean
        Get
            Return mCustomCodeUse(0)
        End Get
        Set(ByVal Value As Boolean)
            mCustomCodeUse(1) = Value
        End Set
    End Property

    Public Property AcceptFamlyCodeUse() As Boolean
        Get
            Return mAcceptFamlyCodeUse(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptFamlyCodeUse(1) = Value
        End Set
    End Property

    ''' <summary>複数市区町村モード</summary>
    Public Property PluralWard() As Boolean
        Get
            Return mPluralWard(0)
        End Get
        Set(ByVal Value As Boolean)
            mPluralWard(1) = Value
        End Set
    End Property

    Public Property ErasedCanVote() As Boolean
        Get
            Return mErasedCanVote(0)
        End Get
        Set(ByVal Value As Boolean)
            mErasedCanVote(1) = Value
        End Set
    End Property


    Public Property TransAddVoter() As Boolean
        Get
            Return mTransAddVoter(0)
        End Get
        Set(ByVal Value As Boolean)
            mTransAddVoter(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' CounterUseBefore and CounterUseAbsent are stored separately and are not tied to PrintCounter
    ''' above.
    ''' </summary>
    Public Property CounterUseBefore() As Boolean
        Get
            Return mCounterUseBefore(0)
        End Get
        Set(ByVal Value As Boolean)
            mCounterUseBefore(1) = Value
        End Set
    End Property

    Public Property CounterUseAbsent() As Boolean
        Get
            Return mCounterUseAbsent(0)
        End Get
        Set(ByVal Value As Boolean)
            mCounterUseAbsent(1) = Value
        End Set
    End Property

    Public Property TransPrefAddVoter() As TransPrefAddVoterKind
        Get
            Return mTransPrefAddVoter(0)
        End Get
        Set(ByVal Value As TransPrefAddVoterKind)
            mTransPrefAddVoter(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, the getter checks two companion slots first. If the text slot 0
    ''' behind AcceptTextExecuteDay is Nothing, or the place slot 0 behind AcceptPlaceExecuteDay is
    ''' 0 or less, it reports NONE regardless of what its own slot holds. For example, place 0 with
    ''' text present gives NONE, and place 12 with text present returns the stored kind.
    ''' </summary>
    Public Property AcceptExecuteDay() As AcceptExecuteDayKind
        Get
            If mAcceptTextExecuteDay(0) Is Nothing = True _
              OrElse mAcceptPlaceExecuteDay(0) <= 0 Then
                'DBに無い場合は存在しない
                Return AcceptExecuteDayKind.NONE
            Else
                ' Reached only when both companions are filled, so a stored kind is hidden again
                ' as soon as either companion goes back to Nothing or 0.
                Return mAcceptExecuteDay(0)
            End If
        End Get
        Set(ByVal Value As AcceptExecuteDayKind)
            ' The setter does not consult the companions; a kind written here is kept even while
            ' the getter would currently answer NONE.
            mAcceptExecuteDay(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter first raises negatives to 0 and then takes the remainder by 1000, so what it
    ''' stores is always in 0 to 999. Worked values: -5 becomes 0, 42 stays 42, 999 stays 999, 1000
    ''' becomes 0 and 1234 becomes 234. A stored 0 makes AcceptExecuteDay report NONE once it is in
    ''' slot 0.
    ''' </summary>
    Public Property AcceptPlaceExecuteDay() As Integer
        Get
            ' The getter returns slot 0 without reapplying the bound, so the 0 to 999 range holds
            ' only for values that came through this setter.
            Return mAcceptPlaceExecuteDay(0)
        End Get
        Set(ByVal Value As Integer)
            'マイナスも許さない 1000以上も許さない
            mAcceptPlaceExecuteDay(1) = Math.Max(Value, 0) Mod 1000
        End Set
    End Property

    ''' <summary>
    ''' AcceptExecuteDay looks only at whether this slot 0 is Nothing; the content of the text is
    ''' not inspected there.
    ''' </summary>
    Public Property AcceptTextExecuteDay() As String
        Get
            Return mAcceptTextExecuteDay(0)
        End Get
        Set(ByVal Value As String)
            mAcceptTextExecuteDay(1) = Value
        End Set
    End Property

    Public Property AcceptDeputyByList() As Boolean
        Get
            Return mAcceptDeputyByList(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptDeputyByList(1) = Value
        End Set
    End Property

    Public Property LoginPasswordOmit() As Boolean
        Get
            Return mLoginPasswordOmit(0)
        End Get
        Set(ByVal Value As Boolean)
            mLoginPasswordOmit(1) = Value
        End Set
    End Property

    Public Property ErrorLogDirPath() As String
        Get
            Return mErrorLogDirPath(0)
        End Get
        Set(ByVal Value As String)
            mErrorLogDirPath(1) = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed on every read by passing the current ErrorLogDirPath, which is slot 0, to
    ''' GetFullPath; nothing is cached, so the result follows slot 0 and never reflects a path still
    ''' pending in slot 1.
    ''' </summary>
    Public ReadOnly Property ErrorLogDirFullPath() As String
        Get
            Return GetFullPath(ErrorLogDirPath)
        End Get
    End Property

    Public Property BackgroundLogDirPath() As String
        Get
            Return mBackgroundLogDirPath(0)
        End Get
        Set(ByVal Value As String)
            mBackgroundLogDirPath(1) = Value
        End Set
    End Property
    ''' <summary>
    ''' Same resolution as ErrorLogDirFullPath, applied to BackgroundLogDirPath and recomputed on
    ''' each read.
    ''' </summary>
    Public ReadOnly Property BackgroundLogDirFullPath() As String
        Get
            Return GetFullPath(BackgroundLogDirPath)
        End Get
    End Property

    Public Property AcceptReissueAndVote() As Boolean
        Get
            Return mAcceptReissueAndVote(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptReissueAndVote(1) = Value
        End Set
    End Property

    Public Property AcceptAbsentDifferentAttr() As Boolean
        Get
            Return mAcceptAbsentDifferentAttr(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptAbsentDifferentAttr(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' SystemNameKind and SystemKind are separate slots; setting one does not adjust or validate
    ''' the other.
    ''' </summary>
    Public Property SystemNameKind() As SystemNameKindKind
        Get
            Return mSystemNameKind(0)
        End Get
        Set(ByVal Value As SystemNameKindKind)
            mSystemNameKind(1) = Value
        End Set
    End Property

    Public Property SystemKind() As SystemKindKind
        Get
            Return mSystemKind(0)
        End Get
        Set(ByVal Value As SystemKindKind)
            mSystemKind(1) = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only and chosen by SystemBefore at each call: True yields "Kijitsuzen", anything else
    ''' "SenkyoTojitsu". No slot is involved, so the result changes as soon as SystemBefore does.
    ''' </summary>
    Public ReadOnly Property PersonLockSysName() As String
        Get
            If SystemBefore = True Then
                Return "Kijitsuzen"
            Else
                Return "SenkyoTojitsu"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Integer selector stored without validation; an unknown number is returned as given.
    ''' </summary>
    Public Property ActionLogFormat() As Integer
        Get
            Return mActionLogFormat(0)
        End Get
        Set(ByVal Value As Integer)
            mActionLogFormat(1) = Value
        End Set
    End Property

    Public Property DisregardAfterExecution() As Boolean
        Get
            Return mDisregardAfterExecution(0)
        End Get
        Set(ByVal Value As Boolean)
            mDisregardAfterExecution(1) = Value
        End Set
    End Property

    Public Property SubtractCountRetuen() As Integer
        Get
            Return mSubtractCountRetuen(0)
        End Get
        Set(ByVal Value As Integer)
            mSubtractCountRetuen(1) = Value
        End Set
    End Property

    Public Property UseReportReasonTotal() As Boolean
        Get
            Return mUseReportReasonTotal(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseReportReasonTotal(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer, not Boolean, despite the Use prefix; any number is stored and returned unchanged.
    ''' </summary>
    Public Property UseAnotherPaperRptVote() As Integer
        Get
            Return mUseAnotherPaperRptVote(0)
        End Get
        Set(ByVal Value As Integer)
            mUseAnotherPaperRptVote(1) = Value
        End Set
    End Property

    Public Property UseQualifiedRptVote() As Boolean
        Get
            Return mUseQualifiedRptVote(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseQualifiedRptVote(1) = Value
        End Set
    End Property

    Public Property BeforeShiftAbsence() As Boolean
        Get
            Return mBeforeShiftAbsence(0)
        End Get
        Set(ByVal Value As Boolean)
            mBeforeShiftAbsence(1) = Value
        End Set
    End Property

    Public Property RateShow() As RateShowKind
        Get
            Return mRateShow(0)
        End Get
        Set(ByVal Value As RateShowKind)
            mRateShow(1) = Value
        End Set
    End Property

    ''' ----<summary>
    ''' 投票_投票管理区_受付_保存の置換（返戻）を設定または取得します。</summary>
    ''' ----<value>
    ''' 往復はがしのある、ないを表す文字列を設定します。</value>
    ''' ----<remarks>
    ''' 種類は4つ。ある、ない、自動ある、自動ない。</remarks>
    Public Property ReplaceRetuenText() As String
        Get
            Return mReplaceRetuenText(0)
        End Get
        Set(ByVal Value As String)
            mReplaceRetuenText(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' This Boolean and ReplaceRetuenText above are kept in separate slots; setting the text does
    ''' not set this flag, nor the reverse.
    ''' </summary>
    Public Property ReplaceRetuen() As Boolean
        Get
            Return mReplaceRetuen(0)
        End Get
        Set(ByVal Value As Boolean)
            mReplaceRetuen(1) = Value
        End Set
    End Property

    Public Property ReactivationCount() As Integer
        Get
            Return mReactivationCount(0)
        End Get
        Set(ByVal Value As Integer)
            mReactivationCount(1) = Value
        End Set
    End Property

    Public Property UseReportTempVote() As Boolean
        Get
            Return mUseReportTempVote(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseReportTempVote(1) = Value
        End Set
    End Property

    Public Property UseReportRevised() As Boolean
        Get
            Return mUseReportRevised(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseReportRevised(1) = Value
        End Set
    End Property

    ''' ----<summary>
    ''' 投票一覧_投票者の点検_中央関連チェックと設定または取得します。</summary>
    ''' ----<remarks>
    ''' XML保存など。</remarks>
    Public Property Revision() As Boolean
        Get
            Return mRevision(0)
        End Get
        Set(ByVal Value As Boolean)
            mRevision(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' RelationSystemCode and RelationHostCode are independent Integers with no range check or link
    ''' between them.
    ''' </summary>
    Public Property RelationSystemCode() As Integer
        Get
            Return mRelationSystemCode(0)
        End Get
        Set(ByVal Value As Integer)
            mRelationSystemCode(1) = Value
        End Set
    End Property

    Public Property RelationHostCode() As Integer
        Get
            Return mRelationHostCode(0)
        End Get
        Set(ByVal Value As Integer)
            mRelationHostCode(1) = Value
        End Set
    End Property

    Public Property InvalidProcess() As Boolean
        Get
            Return mInvalidProcess(0)
        End Get
        Set(ByVal Value As Boolean)
            mInvalidProcess(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' UseExcelReport and XLSPrevToSave are stored independently; XLSPrevToSave keeps its value
    ''' even while UseExcelReport is False.
    ''' </summary>
    Public Property UseExcelReport() As Boolean
        Get
            Return mUseExcelReport(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseExcelReport(1) = Value
        End Set
    End Property

    Public Property XLSPrevToSave() As Boolean
        Get
            Return mXLSPrevToSave(0)
        End Get
        Set(ByVal Value As Boolean)
            mXLSPrevToSave(1) = Value
        End Set
    End Property

    Public Property UseFamilyBarcode() As Boolean
        Get
            Return mUseFamilyBarcode(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseFamilyBarcode(1) = Value
        End Set
    End Property

    Public Property UseTerminalRestriction() As Boolean
        Get
            Return mUseTerminalRestriction(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseTerminalRestriction(1) = Value
        End Set
    End Property

    ''' <summary>返戻等事由範囲コード・...</summary>
    Public Property DefaultReturnCode() As String
        Get
            Return mDefaultReturnCode(0)
        End Get
        Set(ByVal Value As String)
            mDefaultReturnCode(1) = Value
        End Set
    End Property

    ''' <summary>漢字姓名入力条件を使用する</summary>
    Public Property AcceptUseConditionKanjisimei() As Boolean
        Get
            Return mAcceptUseConditionKanjisimei(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseConditionKanjisimei(1) = Value
        End Set
    End Property


    Public Property AcceptUseNameTextFit() As Boolean
        Get
            Return mAcceptUseNameTextFit(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseNameTextFit(1) = Value
        End Set
    End Property

    Public Property AcceptSearchAddress() As Boolean
        Get
            Return mAcceptSearchAddress(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptSearchAddress(1) = Value
        End Set
    End Property

    Public Property SearchForOnlyWard() As Boolean
        Get
            Return mSearchForOnlyWard(0)
        End Get
        Set(ByVal Value As Boolean)
            mSearchForOnlyWard(1) = Value
        End Set
    End Property


    Public Property UseAbsenceVotingDay() As Boolean
        Get
            Return mUseAbsenceVotingDay(0)
        End Get
        Set(ByVal Value As Boolean)
            mUseAbsenceVotingDay(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer with no bound; zero or a negative value passes through unchanged.
    ''' </summary>
    Public Property BA7nRemovalTime() As Integer
        Get
            Return mBA7nRemovalTime(0)
        End Get
        Set(ByVal Value As Integer)
            mBA7nRemovalTime(1) = Value
        End Set
    End Property

    Public Property AbsenceLapseImmediately() As Boolean
        Get
            Return mAbsenceLapseImmediately(0)
        End Get
        Set(ByVal Value As Boolean)
            mAbsenceLapseImmediately(1) = Value
        End Set
    End Property

    Public Property AcceptMovedNoneMessage() As Boolean
        Get
            Return mAcceptMovedNoneMessage(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptMovedNoneMessage(1) = Value
        End Set
    End Property

    ''' ----<summary>
    ''' 投票_投票管理区_期日前投票_代理人名簿表示を取得または設定します。</summary>
    ''' <returns>代理人名簿を表示するか。</returns>
    ''' <remarks>不在者管理票取り込みで使用</remarks>
    Public Property AcceptConfirmDeputy() As Boolean
        Get
            Return mAcceptConfirmDeputy(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptConfirmDeputy(1) = Value
        End Set
    End Property

    Public Property UsePasswordZip() As UsePasswordZipKind
        Get
            Return mUsePasswordZip(0)
        End Get
        Set(ByVal Value As UsePasswordZipKind)
            mUsePasswordZip(1) = Value
        End Set
    End Property

    Public Property BarcodeCount() As Boolean
        Get
            Return mBarcodeCount(0)
        End Get
        Set(ByVal Value As Boolean)
            mBarcodeCount(1) = Value
        End Set
    End Property

    Public Property SearchElectorList() As Boolean
        Get
            Return mSearchElectorList(0)
        End Get
        Set(ByVal Value As Boolean)
            mSearchElectorList(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; unlike the log directories, it has no full-path companion, so it reaches
    ''' callers unresolved.
    ''' </summary>
    Public Property RevisionPath() As String
        Get
            Return mRevisionPath(0)
        End Get
        Set(ByVal Value As String)
            mRevisionPath(1) = Value
        End Set
    End Property

    Public Property AutoRestor() As Boolean
        Get
            Return mAutoRestor(0)
        End Get
        Set(ByVal Value As Boolean)
            mAutoRestor(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' 海外届
    ''' </summary>
    Public Property AcceptOversea() As AcceptOverseaKind
        Get
            Return mAcceptOversea(0)
        End Get
        Set(ByVal Value As AcceptOverseaKind)
            mAcceptOversea(1) = Value
        End Set
    End Property

    ''' <summary> 見出しに投票数集計を使用する </summary>
    Public Property UseVoteSum() As Boolean
        Get
            ' The backing field is mAcceptUseVoteSum, not mUseVoteSum, which matters when tracing
            ' where the slot is loaded or saved.
            Return mAcceptUseVoteSum(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptUseVoteSum(1) = Value
        End Set
    End Property

    ''' <summary>投票数投票率の見方の種類</summary>
    Public Property VoteNumRate() As VoteViewKind
        Get
            Return mVoteNumRate(0)
        End Get
        Set(ByVal Value As VoteViewKind)
            mVoteNumRate(1) = Value
        End Set
    End Property

    ''' <summary>
    ''' ZipCompress is a Boolean separate from the UsePasswordZip kind above; neither getter looks
    ''' at the other.
    ''' </summary>
    Public Property ZipCompress() As Boolean
        Get
            Return mZipCompress(0)
        End Get
        Set(ByVal Value As Boolean)
            mZipCompress(1) = Value
        End Set
    End Property

    Public Property OptimizeDB() As Boolean
        Get
            Return mOptimizeDB(0)
        End Get
        Set(ByVal Value As Boolean)
            mOptimizeDB(1) = Value
        End Set
    End Property

    Public Property AcceptShowOfficialAddress() As Boolean
        Get
            Return mAcceptShowOfficialAddress(0)
        End Get
        Set(ByVal Value As Boolean)
            mAcceptShowOfficialAddress(1) = Value
        End Set
    End Property

    ''' <summary>不在者投票取消 過去日取消を許可する/しない</summary>
    Public Property AcceptCancelCheckPast() As Boolean
        Get
            ' The getter ignores any stored value and compares LocalCode with one fixed code, so
            ' the answer depends only on LocalCode. The setter discards its value, so assigning
            ' True or False has no effect.
            Return LocalCode = "14130"
        End Get
        Set(ByVal Value As Boolean)
            'なにもしない
        End Set
    End Property

    ''' <summary>
    ''' A plain Boolean slot; its getter does not consult AcceptExecuteDay or its companions.
    ''' </summary>
    Public Property ExecuteDayMode() As Boolean
        Get
            Return mExecuteDayMode(0)
        End Get
        Set(ByVal value As Boolean)
            mExecuteDayMode(1) = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same slot pattern as the rest; no other property here reads it.
    ''' </summary>
    Public Property Endmessage() As Boolean
        Get
            Return mEndmessage(0)
        End Get
        Set(ByVal value As Boolean)
            mEndmessage(1) = value
        End Set
    End Property


End Class
End Namespace
