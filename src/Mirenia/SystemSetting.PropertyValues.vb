' Holds each setting of SystemSetting in a small array field: slot 0 holds the built-in default,
' and slot 1 holds the working value that the load and save routines use. propertyValuesRelease
' drops every array. propertyValuesSetDefault fills slot 0 and then calls propertyValuesCopy(0,
' 1). Each get… routine overwrites slot 1 from the first DataTable row that matches a filter on
' c_id, c_key and c_skey, and leaves slot 1 unchanged when nothing matches. Each set… routine
' turns slot 1 into an UPDATE text and an INSERT text for the same row key and passes both, with
' the caller's command array and retry count, to ExecuteSql, returning its Boolean result.
Imports System.Data.Common

Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis


    ''' <summary>
    ''' プロパティ配列変数 データなし
    ''' </summary>
    Private Sub propertyValuesRelease()
        ' Sets each listed array field to Nothing, which drops the arrays themselves rather than
        ' emptying them. propertyValuesSetDefault indexes slot 0 directly, so it throws
        ' NullReferenceException if it runs after this before the arrays are created again.
        mPrefectureCode = Nothing
        mPrefectureName = Nothing
        mLocalCode = Nothing
        mLocalName = Nothing
        mChairpersonName = Nothing
        mChiefName = Nothing
        mPlacePersonNumber = Nothing
        mAcceptTextVote = Nothing
        mAcceptTextBook = Nothing
        mAcceptTextPage = Nothing
        mAcceptTextLine = Nothing
        mAcceptTextSex = Nothing
        mAcceptTextElect = Nothing
        mPaperTextName = Nothing
        mFontName = Nothing
        mPlaceAddCodeTown = Nothing
        mPlaceAddCodeNum1 = Nothing
        mPlaceAddCodeNum2 = Nothing
        mPlaceAddCodeNum3 = Nothing
        mPlaceRelationCode = Nothing
        mPlaceFamilyCode = Nothing
        mPlacePollsCode = Nothing
        mCodeLenAccept = Nothing
        mCodeLenConstituency = Nothing
        mCodeLenCounting = Nothing
        mCodeLenCommonPolls = Nothing
        mPlaceHomeCode = Nothing
        mPlaceHomeCode1 = Nothing
        mPlaceHomeCode2 = Nothing
        mCodeLenAssociation = Nothing
        mSystemData = Nothing
        mReplacePenaltyText = Nothing
        mReplacePenalty = Nothing
        mDefaultVoteCode = Nothing
        mBarcodeUseElectionID = Nothing
        mBarcodeCharBefore = Nothing
        mBarcodeCharAfter = Nothing
        mForMnthErsn = Nothing
        mAcceptTicket = Nothing
        mPrtDateFormat = Nothing
        mPrtDateFormatS = Nothing
        mRevision = Nothing
        mRelationSystemCode = Nothing
        mRelationHostCode = Nothing
        mInvalidProcess = Nothing
        mWayOfNoElection = Nothing
        mAcceptOversea = Nothing
        mUsePasswordZip = Nothing
        mBarcodeCount = Nothing
        mSearchElectorList = Nothing
        mRevisionPath = Nothing
        mAutoRestor = Nothing
        mPersonalColorM = Nothing
        mPersonalColorF = Nothing
        mAcceptDeputyByList = Nothing
        mFourMonthsByList = Nothing
        mAcceptDeputySetCommon = Nothing
        mAcceptShowOfficialAddress = Nothing
        mExecuteDayMode = Nothing
        mEndmessage = Nothing
        mAcceptClear = Nothing
        mAcceptSearchMax = Nothing
        mAcceptKanaText = Nothing
        mAcceptNeedDeputy = Nothing
        mAcceptNeedWitness = Nothing
        mAcceptHistoryCount = Nothing
        mAcceptSoundKind = Nothing
        mAcceptSoundPath = Nothing
        mSingleSignOn = Nothing
        mSingleSignOnID = Nothing
        mAcceptLevelDayChange = Nothing
        mAcceptLevelDoReject = Nothing
        mAcceptAutoPrintTicket = Nothing
        mAcceptClearAttention = Nothing
        mAcceptShowMessage = Nothing
        mAcceptShowDayAttention = Nothing
        mAcceptVotePrintEnabled = Nothing
        mAcceptWideButtonEnabled = Nothing
        mAcceptTransMessage = Nothing
        mAcceptTransDate = Nothing
        mAcceptUseBackground = Nothing
        mAcceptChangeViewIgnoreLevel = Nothing
        mAcceptUseTabFocus = Nothing
        mAcceptUseEnterFocus = Nothing
        mAcceptShowPollingPlace = Nothing
        mAcceptShowTownName = Nothing
        mAcceptAfterMsg = Nothing
        mUseExcelReport = Nothing
        mXLSPrevToSave = Nothing
        mUseFamilyBarcode = Nothing
        mUseTerminalRestriction = Nothing
        mDefaultReturnCode = Nothing
        mAcceptUseConditionKanjisimei = Nothing
        mAcceptUseNameTextFit = Nothing
        mAcceptSearchAddress = Nothing
        mWordCommitieOnLabel = Nothing
        mSearchForOnlyWard = Nothing
        mUseAbsenceVotingDay = Nothing
        mBA7nRemovalTime = Nothing
        mAbsenceLapseImmediately = Nothing
        mAcceptMovedNoneMessage = Nothing
        mAcceptConfirmDeputy = Nothing
        mAcceptUnitAction = Nothing
        mAcceptPrintSendLabel = Nothing
        mAcceptPrintAddressLabel = Nothing
        mAcceptPrintCertificateHome = Nothing
        mAcceptPrintSendStay = Nothing
        mAcceptPrintSendInstitution = Nothing
        mAcceptPrintSendPost = Nothing
        mDivideDefaultAll = Nothing
        mDivideDefaultDouble = Nothing
        mDivideDefaultName1 = Nothing
        mDivideDefaultName2 = Nothing
        mAcceptReasonEnterAction = Nothing
        mAcceptUseCountPrint = Nothing
        mPrintOathButtonBefore = Nothing
        mPrintOathButtonAbsent = Nothing
        mAcceptBefAgeBefore = Nothing
        mAcceptAftAgeAbsent = Nothing
        mShowPersonNumberBefore = Nothing
        mDivRequestVersion = Nothing
        mLinkOtherDB = Nothing
        mAcceptHomeReadBarcode = Nothing
        mAbridListTitle = Nothing
        mAcceptPrintEnvelope = Nothing
        mFacilitiesVoteList = Nothing
        mSendInstitutionBDay = Nothing
        mPrintCounter = Nothing
        mAutoPrintOathBefore = Nothing
        mAutoPrintOathAbsent = Nothing
        mSumVoterAddBefore = Nothing
        mSumVoterAddAbsent = Nothing
        mAcceptExecuteUseDefault = Nothing
        mAcceptDateNoCheck = Nothing
        mAcceptUseVoteSum = Nothing
        mVoteNumRate = Nothing
        mZipCompress = Nothing
        mCustomCode = Nothing
        mCustomCodeUse = Nothing
        mAcceptFamlyCodeUse = Nothing
        mPluralWard = Nothing
        mErasedCanVote = Nothing
        mTransAddVoter = Nothing
        mCounterUseBefore = Nothing
        mCounterUseAbsent = Nothing
        mTransPrefAddVoter = Nothing
        mAcceptExecuteDay = Nothing
        mAcceptPlaceExecuteDay = Nothing
        mAcceptTextExecuteDay = Nothing
        mLoginPasswordOmit = Nothing
        mErrorLogDirPath = Nothing
        mAcceptReissueAndVote = Nothing
        mAcceptAbsentDifferentAttr = Nothing
        mSystemNameKind = Nothing
        mActionLogFormat = Nothing
        mBackgroundLogDirPath = Nothing
        mDisregardAfterExecution = Nothing
        mSubtractCountRetuen = Nothing
        mUseReportReasonTotal = Nothing
        mUseAnotherPaperRptVote = Nothing
        mUseQualifiedRptVote = Nothing
        mBeforeShiftAbsence = Nothing
        mRateShow = Nothing
        mReplaceRetuenText = Nothing
        mReplaceRetuen = Nothing
        mReactivationCount = Nothing
        mUseReportTempVote = Nothing
        mUseReportRevised = Nothing
        mOptimizeDB = Nothing
        mBarLabelRptName = Nothing
        mAtenaLabelRptName = Nothing
        mKSenseiLabelRptName = Nothing
        mSystemKind = Nothing
    End Sub

    ''' <summary>
    ''' プロパティ配列変数 初期設定
    ''' </summary>
    Private Sub propertyValuesSetDefault()
        ' Writes only slot 0 of each array, so every array must already exist with at least one
        ' element. The propertyValuesCopy(0, 1) call at the end also names slot 1. None of these
        ' assignments touch slot 1 themselves.
        mPrefectureCode(0) = String.Empty
        mPrefectureName(0) = String.Empty
        mLocalCode(0) = String.Empty
        mLocalName(0) = String.Empty
        mChairpersonName(0) = String.Empty
        mChiefName(0) = String.Empty
        mPlacePersonNumber(0) = 10
        ' Default captions for the acceptance texts. The getAcceptText… routines below replace
        ' slot 1 with the stored c_id 80 value. When that stored value is "0", slot 1 becomes
        ' Nothing, not one of these captions.
        mAcceptTextVote(0) = "投票区"
        mAcceptTextBook(0) = "簿冊"
        mAcceptTextPage(0) = "ページ"
        mAcceptTextLine(0) = "行"
        mAcceptTextSex(0) = "性別"
        mPaperTextName(0) = String.Empty
        mFontName(0) = "ＭＳ Ｐ明朝"
        mPlaceAddCodeTown(0) = 4
        mPlaceAddCodeNum1(0) = 2
        mPlaceAddCodeNum2(0) = 2
        mPlaceAddCodeNum3(0) = 0
        mPlaceRelationCode(0) = 2
        mPlaceFamilyCode(0) = 11
        mPlacePollsCode(0) = 3
        mCodeLenAccept(0) = 2
        mCodeLenConstituency(0) = 2
        mCodeLenCounting(0) = 2
        mCodeLenCommonPolls(0) = 3
        mPlaceHomeCode(0) = 5
        mPlaceHomeCode1(0) = 2
        mPlaceHomeCode2(0) = 3
        mCodeLenAssociation(0) = 2
        mSystemData(0) = SystemDataKind.一般
        mReplacePenaltyText(0) = String.Empty
        mReplacePenalty(0) = False
        mDefaultVoteCode(0) = Nothing
        mBarcodeUseElectionID(0) = UseIDKind.SELECTALL
        mBarcodeCharBefore(0) = String.Empty
        mBarcodeCharAfter(0) = String.Empty
        mAcceptTicket(0) = False
        ' In .NET date format strings, "g" is the era, "yy" the two-digit year, "MM" the month and
        ' "dd" the day. The long form prints era, year, month and day joined by dots, and the
        ' short form keeps only month and day.
        mPrtDateFormat(0) = "gyy.MM.dd"
        mPrtDateFormatS(0) = "MM.dd"
        mForMnthErsn(0) = True
        mAcceptTicket(0) = False
        mRevision(0) = False
        mRelationSystemCode(0) = 2
        mRelationHostCode(0) = 2
        mInvalidProcess(0) = True
        mWayOfNoElection(0) = WayOfNoElectionKind.NONE
        mAcceptOversea(0) = AcceptOverseaKind.国政
        mUsePasswordZip(0) = UsePasswordZipKind.MDB
        mBarcodeCount(0) = False
        mSearchElectorList(0) = True
        mRevisionPath(0) = ""
        mAutoRestor(0) = False
        mAcceptShowSingle(0) = False
        ' Color.Empty has IsEmpty = True, so code that reads these slots can tell an unset colour
        ' from any real colour, including black.
        mPersonalColorM(0) = System.Drawing.Color.Empty
        mPersonalColorF(0) = System.Drawing.Color.Empty
        mAcceptDeputyByList(0) = False
        mFourMonthsByList(0) = False
        mAcceptDeputySetCommon(0) = False
        mYukenInExecutionDay(0) = True
        mAcceptShowOfficialAddress(0) = False
        mExecuteDayMode(0) = False
        mEndmessage(0) = True
        mAcceptClear(0) = AcceptClearKind.KANA
        mAcceptSearchMax(0) = 100
        mAcceptKanaText(0) = AcceptKanaTextKind.KANAHALF
        mAcceptNeedDeputy(0) = False
        mAcceptNeedWitness(0) = False
        mAcceptHistoryCount(0) = 5
        mAcceptSoundKind(0) = SoundKind.NONE
        mAcceptSoundPath(0) = String.Empty
        ' mSystemBefore must already be set before this routine runs. When it is True the default
        ' is 0; when it is False the default is 90. The same flag drives the next two If
        ' expressions and mAcceptExecuteUseDefault further down.
        mAcceptLevelDayChange(0) = If(mSystemBefore, 0, 90)
        mAcceptLevelDoReject(0) = 0
        mAcceptAutoPrintTicket(0) = False
        mAcceptClearAttention(0) = True
        ' Both branches give True, so this default does not actually depend on mSystemBefore.
        mAcceptShowMessage(0) = If(mSystemBefore, True, True)
        ' True only when mSystemBefore is True, and False otherwise.
        mAcceptShowDayAttention(0) = If(mSystemBefore, True, False)
        mAcceptVotePrintEnabled(0) = 0
        mAcceptWideButtonEnabled(0) = True
        mAcceptTransMessage(0) = True
        ' Date.MinValue is the smallest Date value, so every other Date compares later than this
        ' default.
        mAcceptTransDate(0) = Date.MinValue
        mAcceptUseBackground(0) = True
        mAcceptChangeViewIgnoreLevel(0) = True
        mAcceptUseTabFocus(0) = False
        mAcceptUseEnterFocus(0) = True
        mAcceptShowPollingPlace(0) = True
        mAcceptShowTownName(0) = True
        mAcceptAfterMsg(0) = True
        mSingleSignOn(0) = False
        mSingleSignOnID(0) = String.Empty
        mUseExcelReport(0) = True
        mXLSPrevToSave(0) = True
        mUseFamilyBarcode(0) = False
        mUseTerminalRestriction(0) = False
        mDefaultReturnCode(0) = Nothing
        mAcceptUseConditionKanjisimei(0) = True
        mAcceptUseNameTextFit(0) = False
        mAcceptSearchAddress(0) = False
        mWordCommitieOnLabel(0) = False
        mSearchForOnlyWard(0) = False
        mUseAbsenceVotingDay(0) = False
        mBA7nRemovalTime(0) = 3
        mAbsenceLapseImmediately(0) = True
        mAcceptMovedNoneMessage(0) = False
        mAcceptConfirmDeputy(0) = False
        mAcceptUnitAction(0) = False
        mAcceptPrintSendLabel(0) = True
        mAcceptPrintAddressLabel(0) = True
        mAcceptPrintCertificateHome(0) = True
        mAcceptPrintSendStay(0) = True
        mAcceptPrintSendInstitution(0) = False
        mAcceptPrintSendPost(0) = True
        mDivideDefaultAll(0) = False
        mDivideDefaultDouble(0) = False
        mDivideDefaultName1(0) = "当日"
        mDivideDefaultName2(0) = "当日サブ"
        mAcceptReasonEnterAction(0) = False
        mAcceptUseCountPrint(0) = False
        mPrintOathButtonBefore(0) = True
        mPrintOathButtonAbsent(0) = True
        mAcceptBefAgeBefore(0) = False
        mAcceptAftAgeAbsent(0) = False
        mShowPersonNumberBefore(0) = False
        mDivRequestVersion(0) = "V6"
        mLinkOtherDB(0) = LinkOtherDBKind.NONE
        mAcceptHomeReadBarcode(0) = False
        mAbridListTitle(0) = False
        mAcceptPrintEnvelope(0) = False
        mFacilitiesVoteList(0) = True
        mSendInstitutionBDay(0) = False
        mPrintCounter(0) = False
        mAutoPrintOathBefore(0) = False
        mAutoPrintOathAbsent(0) = False
        mCheckRegisteredDate(0) = False
        mExpandWitness(0) = False
        mEnablePrintJiyuSisetsu(0) = False
        mUseRemoteApp(0) = False
        mAcceptStayCustommerBarCD(0) = False
        mAcceptHomeCustommerBarCD(0) = False
        mAcceptPostCustommerBarCD(0) = False
        mYukenReportVertical(0) = False
        mYukenReportBaseTitleL(0) = Nothing
        mYukenReportBaseTitleR(0) = Nothing
        mYukenReportHostCaption(0) = Nothing
        mAbsenceSailorNotUseDoc(0) = False
        mOfficialSealTypeCount(0) = 0
        mYukenReportPartForVoted(0) = False
        mPrintCountByPoll(0) = False
        mHideSex(0) = False
        mAcceptVoteReason45Message(0) = False
        mYukenRenkei(0) = False
        mSumVoterAddBefore(0) = False
        mSumVoterAddAbsent(0) = False
        ' Takes the opposite direction to the mSystemBefore-based defaults above: False when
        ' mSystemBefore is True, True otherwise.
        mAcceptExecuteUseDefault(0) = If(mSystemBefore, False, True)
        mAcceptDateNoCheck(0) = False
        mAcceptUseVoteSum(0) = True
        mVoteNumRate(0) = VoteViewKind.投票率
        mZipCompress(0) = True
        mCustomCode(0) = String.Empty
        mCustomCodeUse(0) = False
        mAcceptFamlyCodeUse(0) = False
        mPluralWard(0) = False
        mErasedCanVote(0) = False
        mTransAddVoter(0) = False
        mCounterUseBefore(0) = False
        mCounterUseAbsent(0) = False
        mTransPrefAddVoter(0) = TransPrefAddVoterKind.VOTED_ADD
        mAcceptExecuteDay(0) = AcceptExecuteDayKind.NONE
        mAcceptPlaceExecuteDay(0) = 0
        mAcceptTextExecuteDay(0) = Nothing
        mLoginPasswordOmit(0) = False
        mErrorLogDirPath(0) = "log"
        mAcceptReissueAndVote(0) = False
        mAcceptAbsentDifferentAttr(0) = False
        ' Read from TerminalSetting at the moment this routine runs, so the default follows
        ' whatever that configuration holds at that time rather than a fixed literal.
        mSystemNameKind(0) = TerminalSetting.SystemNameKindConfig
        mActionLogFormat(0) = 0
        mBackgroundLogDirPath(0) = "storage"
        mDisregardAfterExecution(0) = False
        mSubtractCountRetuen(0) = 1
        mUseReportReasonTotal(0) = False
        mUseAnotherPaperRptVote(0) = 2
        mUseQualifiedRptVote(0) = False
        mBeforeShiftAbsence(0) = True
        mRateShow(0) = RateShowKind.NONE
        mReplaceRetuenText(0) = "受付可"
        mReplaceRetuen(0) = False
        mReactivationCount(0) = 0
        mUseReportTempVote(0) = True
        mUseReportRevised(0) = False
        mOptimizeDB(0) = False
        mBarLabelRptName(0) = "rpt_label70"
        mAtenaLabelRptName(0) = "atena_sheet_s"
        mKSenseiLabelRptName(0) = "rpt_label70"
        ' Runs after all the slot 0 assignments above except one, passing slot numbers 0 and 1, so
        ' it sees the completed defaults.
        propertyValuesCopy(0, 1)
        ' Assigned after propertyValuesCopy(0, 1), so that call has already run before this slot 0
        ' value is in place.
        mSystemKind(0) = TerminalSetting.SystemKindConfig
    End Sub

    ''' <summary>
    ''' 選挙委員会名称のロード
    ''' </summary>
    ''' <param name="tblSencom"></param>
    ''' <remarks></remarks>
    Private Sub getPrefecture(ByRef tblSencom As System.Data.DataTable)
        ' DataTable.Select filters the rows already held in memory. Only c_id is matched here, so
        ' if several c_id 17 rows exist, the first one returned is used. The code is read from
        ' c_wk and the name from c_data.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='17'")
        If foundRows.Length > 0 Then
            ' The current slot 1 value is passed as GetString's second argument. The result is
            ' trimmed, so a value stored with padding spaces loads without them.
            mPrefectureCode(1) = GetString(foundRows(0)("c_wk"), mPrefectureCode(1)).Trim
            mPrefectureName(1) = GetString(foundRows(0)("c_data"), mPrefectureName(1)).Trim
        End If
        ' Clears only the local array reference; the rows themselves remain in tblSencom.
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' 選挙委員会名称の書込み
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setPrefecture(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, _
        ByRef intRetryCount As Integer) As Boolean
        ' Same row filter that getPrefecture reads with, used here as the match condition for the
        ' UPDATE text.
        Dim strFoundRows As String = "[c_id]='17'"
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data", "c_wk"}
        ' Values are in SQL literal form: the fixed keys are pre-quoted ('17', '1', '0') and the
        ' two settings go through GetSqlStringValue. Their order, name then code, must line up
        ' with c_data then c_wk in strColmns. The row is written with c_key 1 and c_skey 0, which
        ' getPrefecture does not filter on.
        Dim strContents() As String = _
            {"'17'", "'1'", "'0'", GetSqlStringValue(mPrefectureName(1)), GetSqlStringValue(mPrefectureCode(1))}
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        ' Built from the same column and value arrays as the UPDATE text, so both texts describe
        ' the same row contents.
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' Passes both the UPDATE and INSERT texts with no DELETE text. Choosing which text runs,
        ' and retrying over the dbCommand array up to intRetryCount, is left to ExecuteSql, whose
        ' Boolean becomes the result.
        setPrefecture = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 県名称のロード
    ''' </summary>
    ''' <param name="tblSencom"></param>
    ''' <remarks></remarks>
    Private Sub getLocal(ByRef tblSencom As System.Data.DataTable)
        ' Same scheme as getPrefecture but for c_id 18: c_wk gives mLocalCode and c_data gives
        ' mLocalName. Both are trimmed, and slot 1 is left as it was when no row matches.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='18'")
        If foundRows.Length > 0 Then
            ' The existing slot 1 value is handed to GetString alongside the column value, just as
            ' in getPrefecture.
            mLocalCode(1) = GetString(foundRows(0)("c_wk"), mLocalCode(1)).Trim
            mLocalName(1) = GetString(foundRows(0)("c_data"), mLocalName(1)).Trim
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' 県名称の書込み
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setLocal(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, _
        ByRef intRetryCount As Integer) As Boolean
        ' Mirror of setPrefecture for c_id 18. The filter matches c_id only, while the inserted
        ' row carries c_key 1 and c_skey 0.
        Dim strFoundRows As String = "[c_id]='18'"
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data", "c_wk"}
        Dim strContents() As String = _
            {"'18'", "'1'", "'0'", GetSqlStringValue(mLocalName(1)), GetSqlStringValue(mLocalCode(1))}
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' The Boolean from ExecuteSql is the only report of whether the write succeeded; this
        ' routine does not change any field.
        setLocal = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 委員長名のロード
    ''' </summary>
    ''' <param name="tblSencom"></param>
    ''' <remarks></remarks>
    Private Sub getChairpersonName(ByRef tblSencom As System.Data.DataTable)
        ' Unlike the c_id 17 and 18 readers, this one matches all three key columns, so a c_id 19
        ' row with any other c_key or c_skey is ignored. Only c_data is read, and it is trimmed.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='19' AND [c_key]='1' AND [c_skey]='1'")
        If foundRows.Length > 0 Then
            mChairpersonName(1) = GetString(foundRows(0)("c_data"), mChairpersonName(1)).Trim
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' 委員長名の書込み
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setChairpersonName(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, _
        ByRef intRetryCount As Integer) As Boolean
        ' The update filter and the inserted keys both use c_key 1 and c_skey 1, so a row written
        ' here is exactly the one getChairpersonName selects.
        Dim strFoundRows As String = ("[c_id]='19' AND [c_key]='1' AND [c_skey]='1'")
        ' Only four columns: c_wk is not part of this record, unlike the c_id 17 and 18 writers.
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strContents() As String = _
            {"'19'", "'1'", "'1'", GetSqlStringValue(mChairpersonName(1))}
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' Same hand-off as the other writers: UPDATE and INSERT texts, no DELETE text, and
        ' ExecuteSql's Boolean as the result.
        setChairpersonName = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 選挙管理委員会会長名のロード
    ''' </summary>
    ''' <param name="tblSencom"></param>
    ''' <remarks></remarks>
    Private Sub getChiefName(ByRef tblSencom As System.Data.DataTable)
        ' Same three-key match as getChairpersonName, but under c_id 20.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='20' AND [c_key]='1' AND [c_skey]='1'")
        If foundRows.Length > 0 Then
            ' Trimmed after GetString, with the current slot 1 value passed as its second
            ' argument.
            mChiefName(1) = GetString(foundRows(0)("c_data"), mChiefName(1)).Trim
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' 選挙管理委員会会長名の書込み
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setChiefName(ByRef strComputerName As String, ByRef dbCommand() As DbCommand, _
        ByRef intRetryCount As Integer) As Boolean
        ' Writes c_id 20 with c_key 1 and c_skey 1, the same key that getChiefName reads back.
        Dim strFoundRows As String = ("[c_id]='20' AND [c_key]='1' AND [c_skey]='1'")
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strContents() As String = _
            {"'20'", "'1'", "'1'", GetSqlStringValue(mChiefName(1))}
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        setChiefName = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 受付表記 投票区
    ''' </summary>
    ''' <param name="tblSencom">投票録レコード</param>
    ''' <remarks></remarks>
    Private Sub getAcceptTextVote(ByRef tblSencom As System.Data.DataTable)
        ' Caption rows live under c_id 80, with c_key 4 to 8 used in turn by AcceptTextVote, Book,
        ' Page, Line and Sex. c_skey is not part of the read filter.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='80' AND [c_key]='4'")
        If foundRows.Length > 0 Then
            ' Not trimmed, unlike the name loaders above, so any stored spaces stay part of the
            ' caption.
            mAcceptTextVote(1) = GetString(foundRows(0)("c_data"), mAcceptTextVote(1))
            If mAcceptTextVote(1) IsNot Nothing Then
                ' A stored "0" is the marker setAcceptTextVote writes for an empty caption, and
                ' here it becomes Nothing. Example: saving String.Empty stores '0', and reloading
                ' gives Nothing rather than String.Empty.
                If mAcceptTextVote(1).Equals("0") = True Then
                    mAcceptTextVote(1) = Nothing
                End If
            End If
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' DB 受付表記 投票区
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand">DBコマンド</param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setAcceptTextVote(ByRef strComputerName As String, ByRef dbCommand() As DbCommand _
        , ByRef intRetryCount As Integer) As Boolean
        ' Matches c_id 80 and c_key 4 only; the inserted row carries c_skey 0.
        Dim strFoundRows As String = ("[c_id]='80' AND [c_key]='4'")
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        ' The '0' marker is the stored value unless the caption has text.
        Dim strContents() As String = {"'80'", "'4'", "'0'", "'0'"}
        ' IsNullOrEmpty treats Nothing and "" alike, so both are saved as the literal 0.
        If String.IsNullOrEmpty(mAcceptTextVote(1)) = False Then
            ' strContents.Length - 1 is the c_data position, the last column in strColmns.
            strContents(strContents.Length - 1) = GetSqlStringValue(mAcceptTextVote(1))
        End If
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' ExecuteSql decides between the UPDATE and INSERT texts and returns the result.
        setAcceptTextVote = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 受付表記 簿冊
    ''' </summary>
    ''' <param name="tblSencom">投票録レコード</param>
    ''' <remarks></remarks>
    Private Sub getAcceptTextBook(ByRef tblSencom As System.Data.DataTable)
        ' Same "0"-means-none rule as getAcceptTextVote, applied to c_key 5.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='80' AND [c_key]='5'")
        If foundRows.Length > 0 Then
            mAcceptTextBook(1) = GetString(foundRows(0)("c_data"), mAcceptTextBook(1))
            If mAcceptTextBook(1) IsNot Nothing Then
                ' Equals compares the whole string, so only an exact "0" is cleared; values such
                ' as " 0" or "00" stay as caption text.
                If mAcceptTextBook(1).Equals("0") = True Then
                    mAcceptTextBook(1) = Nothing
                End If
            End If
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' DB 受付表記 簿冊
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand">DBコマンド</param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setAcceptTextBook(ByRef strComputerName As String, ByRef dbCommand() As DbCommand _
        , ByRef intRetryCount As Integer) As Boolean
        ' c_key 5 appears both in the filter and in the inserted key, matching getAcceptTextBook.
        Dim strFoundRows As String = ("[c_id]='80' AND [c_key]='5'")
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strContents() As String = {"'80'", "'5'", "'0'", "'0'"}
        ' Text is written only when present; otherwise the preset '0' in the last slot stays.
        If String.IsNullOrEmpty(mAcceptTextBook(1)) = False Then
            strContents(strContents.Length - 1) = GetSqlStringValue(mAcceptTextBook(1))
        End If
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' Returns ExecuteSql's Boolean unchanged.
        setAcceptTextBook = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 受付表記 ページ
    ''' </summary>
    ''' <param name="tblSencom">投票録レコード</param>
    ''' <remarks></remarks>
    Private Sub getAcceptTextPage(ByRef tblSencom As System.Data.DataTable)
        ' Reads c_key 6 under c_id 80. The value is not trimmed, and a stored "0" is mapped to
        ' Nothing below.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='80' AND [c_key]='6'")
        If foundRows.Length > 0 Then
            mAcceptTextPage(1) = GetString(foundRows(0)("c_data"), mAcceptTextPage(1))
            If mAcceptTextPage(1) IsNot Nothing Then
                ' Clearing "0" here keeps the load side consistent with setAcceptTextPage, which
                ' writes '0' for an empty caption.
                If mAcceptTextPage(1).Equals("0") = True Then
                    mAcceptTextPage(1) = Nothing
                End If
            End If
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' DB 受付表記 ページ
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand">DBコマンド</param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setAcceptTextPage(ByRef strComputerName As String, ByRef dbCommand() As DbCommand _
        , ByRef intRetryCount As Integer) As Boolean
        ' Filter and inserted key both use c_key 6, so the row written here is the one
        ' getAcceptTextPage finds.
        Dim strFoundRows As String = ("[c_id]='80' AND [c_key]='6'")
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strContents() As String = {"'80'", "'6'", "'0'", "'0'"}
        ' An empty or missing caption keeps the '0' marker; any other text replaces it through
        ' GetSqlStringValue.
        If String.IsNullOrEmpty(mAcceptTextPage(1)) = False Then
            strContents(strContents.Length - 1) = GetSqlStringValue(mAcceptTextPage(1))
        End If
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' UPDATE and INSERT texts go to ExecuteSql together, with no DELETE text.
        setAcceptTextPage = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 受付表記 行
    ''' </summary>
    ''' <param name="tblSencom">投票録レコード</param>
    ''' <remarks></remarks>
    Private Sub getAcceptTextLine(ByRef tblSencom As System.Data.DataTable)
        ' Reads c_key 7 under c_id 80 with the same no-trim, "0"-to-Nothing handling as the other
        ' caption loaders.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='80' AND [c_key]='7'")
        If foundRows.Length > 0 Then
            mAcceptTextLine(1) = GetString(foundRows(0)("c_data"), mAcceptTextLine(1))
            If mAcceptTextLine(1) IsNot Nothing Then
                ' Round trip example: a saved caption of Nothing is stored as '0' and reloads as
                ' Nothing, so Nothing survives a save and load unchanged.
                If mAcceptTextLine(1).Equals("0") = True Then
                    mAcceptTextLine(1) = Nothing
                End If
            End If
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' DB 受付表記 行
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand">DBコマンド</param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setAcceptTextLine(ByRef strComputerName As String, ByRef dbCommand() As DbCommand _
        , ByRef intRetryCount As Integer) As Boolean
        ' Key c_key 7 is used for both the match condition and the inserted row.
        Dim strFoundRows As String = ("[c_id]='80' AND [c_key]='7'")
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strContents() As String = {"'80'", "'7'", "'0'", "'0'"}
        ' Replaces the last element, c_data, only when the caption is not Nothing and not "".
        If String.IsNullOrEmpty(mAcceptTextLine(1)) = False Then
            strContents(strContents.Length - 1) = GetSqlStringValue(mAcceptTextLine(1))
        End If
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        setAcceptTextLine = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

    ''' <summary>
    ''' 受付表記 性別
    ''' </summary>
    ''' <param name="tblSencom"></param>
    ''' <remarks></remarks>
    Private Sub getAcceptTextSex(ByRef tblSencom As System.Data.DataTable)
        ' Reads c_key 8 under c_id 80; slot 1 is left unchanged if no such row exists.
        Dim foundRows() As System.Data.DataRow = tblSencom.Select("[c_id]='80' AND [c_key]='8'")
        If foundRows.Length > 0 Then
            mAcceptTextSex(1) = GetString(foundRows(0)("c_data"), mAcceptTextSex(1))
            If mAcceptTextSex(1) IsNot Nothing Then
                ' A caption made of a single "0" cannot be kept as text, because it is always read
                ' back as Nothing.
                If mAcceptTextSex(1).Equals("0") = True Then
                    mAcceptTextSex(1) = Nothing
                End If
            End If
        End If
        foundRows = Nothing
    End Sub

    ''' <summary>
    ''' DB 受付表記 性別
    ''' </summary>
    ''' <param name="strComputerName"></param>
    ''' <param name="dbCommand"></param>
    ''' <param name="intRetryCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function setAcceptTextSex(ByRef strComputerName As String, ByRef dbCommand() As DbCommand _
        , ByRef intRetryCount As Integer) As Boolean
        ' Last of the caption writers, using c_key 8 in both the filter and the inserted row.
        Dim strFoundRows As String = ("[c_id]='80' AND [c_key]='8'")
        Dim strColmns() As String = {"c_id", "c_key", "c_skey", "c_data"}
        Dim strContents() As String = {"'80'", "'8'", "'0'", "'0'"}
        ' Same marker rule as the other caption writers: Nothing or "" is stored as 0.
        If String.IsNullOrEmpty(mAcceptTextSex(1)) = False Then
            strContents(strContents.Length - 1) = GetSqlStringValue(mAcceptTextSex(1))
        End If
        Dim strSqlUpdate As String = GetSqlTextForUpdateS(strColmns, strContents, strFoundRows)
        Dim strSqlInsert As String = GetSqlTextForInsertS(strColmns, strContents)
        Dim strSqlDelete As String = Nothing
        ' The Boolean from ExecuteSql becomes the result of setAcceptTextSex.
        setAcceptTextSex = ExecuteSql(dbCommand, intRetryCount, strSqlUpdate, strSqlInsert, strSqlDelete)
        strColmns = Nothing
        strContents = Nothing
    End Function

End Class
End Namespace
