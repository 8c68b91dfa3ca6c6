Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

#Region "【定数】"

#Region "【MedPropaty】"

#End Region

#Region "【MedTableData】"

#End Region

#Region "【Message】"
#End Region

#End Region

#Region "【変数】"

#End Region

#Region "【プロパティ】"

#Region "【TableData】"

#Region "【Getter】"

#End Region

#End Region
#End Region

#Region "【閲覧・設定】"

#End Region

#Region "【登録】"

#Region "【TableData登録】"

#Region "【CommandUpdate】"
    ''' <summary>
    ''' Nothing is returned. A normal return means ActionSaveTable reported no failure, and any
    ''' failure reaches the caller as a MessageDialogErrorException. The database object and both
    ''' tables are passed straight on to ActionSaveTable, so any work on them is done there or in
    ''' UpdateTableG.
    ''' </summary>
    Public Sub SaveTableDataGeneral(ByRef dbOperate As Database, ByRef datUpdate As DataTable, ByRef datBefore As DataTable)

        ' ActionSaveTable returns its failure instead of throwing it, and the failure is rethrown
        ' here. UpdateTableG is the per-table update routine for the general settings table.
        Dim exMain As MessageDialogErrorException = ActionSaveTable(dbOperate, AddressOf UpdateTableG, datUpdate, datBefore)

        ' The exception is thrown here rather than where it was created, so the stack trace the
        ' caller sees starts at this Throw statement.
        If exMain IsNot Nothing Then Throw exMain
    End Sub
    ''' <summary>
    ''' The caller chooses between this method and SaveTableDataGeneral by the table the rows belong
    ''' to. The two differ only in the delegate they pass, so a change to the error handling in one
    ''' should be matched in the other.
    ''' </summary>
    Public Sub SaveTableDataSencom(ByRef dbOperate As Database, ByRef datUpdate As DataTable, ByRef datBefore As DataTable)

        ' Same flow as SaveTableDataGeneral, but UpdateTableS is passed so the rows go to the
        ' shared-code table instead.
        Dim exMain As MessageDialogErrorException = ActionSaveTable(dbOperate, AddressOf UpdateTableS, datUpdate, datBefore)

        ' As in SaveTableDataGeneral, a Nothing result means success and the method simply
        ' returns.
        If exMain IsNot Nothing Then Throw exMain
    End Sub
    ''' <summary>
    ''' 選挙人名簿抽出時、投票区を指定しない場合の動作
    ''' </summary>
    ''' <param name="dbOperate"></param>
    ''' <remarks></remarks>
    Public Sub SaveWayOfSetNoElection(ByRef dbOperate As Database)

        ' Declared before the save so that the same variable can be tested after the save and
        ' again after the cleanup below.
        Dim exMain As MessageDialogErrorException = Nothing

        ' An ArrayList is untyped, so an entry is checked only when ActionSavePropaty uses it.
        ' Every entry added here is a SetPropatyCall delegate.
        Dim ayActionSave As New ArrayList
        ' ActionSavePropaty takes a list of setter delegates so that several settings can be saved
        ' in one call; this save passes only one.
        ayActionSave.Add(New SetPropatyCall(AddressOf setWayOfNoElection))
        ' Like ActionSaveTable, ActionSavePropaty reports failure through its return value, and
        ' Nothing means the setter ran without error.
        exMain = ActionSavePropaty(dbOperate, ayActionSave)

        ' Only this one paired field has its saved slot updated. All other paired fields keep both
        ' slots as they were.
        If exMain Is Nothing Then

            ' Slot 1 holds the edited value and slot 0 the saved one; slot 0 is brought level with
            ' slot 1 only when ActionSavePropaty returned no exception, so a failed save leaves
            ' the old saved value in place.
            mWayOfNoElection(0) = mWayOfNoElection(1)
        End If
        ayActionSave.Clear()
        ayActionSave = Nothing

        ' The exception is thrown only after the action list has been cleared, so the cleanup runs
        ' on both the success and failure paths.
        If exMain IsNot Nothing Then Throw exMain
    End Sub
    ''' <summary>
    ''' 複数区かどうかのsql取得
    ''' </summary>
    ''' <returns>保存用の更新と登録の2つ</returns>
    ''' <remarks></remarks>
    Public Function GetToSaveSqlPluralWard() As String()

        ' This condition must stay in step with the first two entries of ayPluralWard; if one
        ' changes without the other, the UPDATE and INSERT would address different rows.
        Dim strConditionPluralWard As String = "[ID]='WKZ00' AND [CodeI]=2"
        ' Columns and values are matched by position. ID takes 'WKZ00', CodeI takes 2 and DataI
        ' takes the flag, so a column added here needs its value at the same index in
        ' ayPluralWard.
        Dim ayColumn As String() = {"ID", "CodeI", "DataI"}
        ' Each value is already an SQL literal: the ID is quoted and the numbers are not. The flag
        ' is taken from slot 1, the edited value, and written as "1" or "0".
        Dim ayPluralWard As String() = {"'WKZ00'", "2", IIf(mPluralWard(1), "1", "0")}

        ' Index 0 is the UPDATE and index 1 the INSERT. Both are built from the same column and
        ' value arrays, and the WHERE condition matches the same ID and CodeI, so either statement
        ' targets the same row.
        Dim strSavePropaty As String() = {GetSqlTextForUpdateG(ayColumn, ayPluralWard, strConditionPluralWard), GetSqlTextForInsertG(ayColumn, ayPluralWard)}

        ' The locals are released once both statements are built. The returned array holds only
        ' the finished SQL text.
        ayColumn = Nothing
        ayPluralWard = Nothing

        ' The method only builds text and makes no database call, so running the statements, and
        ' choosing between them, falls to the caller. For example, with mPluralWard(1) True, both
        ' statements are built from the value "1".
        Return strSavePropaty
    End Function
#End Region

#End Region

#End Region

#Region "【関数】"

#Region "TableData"

#Region "Main"
#End Region

#Region "Check"
#End Region

#Region "Table"

#Region "GET"

#End Region

#Region "SET"

#End Region

#End Region

#End Region

#Region "複数用"

#End Region
#End Region

#Region "Pramerter4"
    ''' <summary>
    ''' Returns the ID already quoted for direct use in SQL text. mSystemBefore chooses which of the
    ''' two IDs is used.
    ''' </summary>
    Private ReadOnly Property WKUn0() As String
        Get
            ' For example, with mSystemBefore True the getter returns 'WKU10' with its quotes, so
            ' a caller that splices it into SQL must not add quotes of its own. The value is
            ' worked out on each read, so it always follows the current mSystemBefore.
            If mSystemBefore Then
                Return "'WKU10'"
            Else
                Return "'WKU20'"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the ID already quoted for direct use in SQL text, chosen by mSystemBefore in the
    ''' same way as WKUn0.
    ''' </summary>
    Private ReadOnly Property WKZn0() As String
        Get
            ' Uses the same flag and the same branch order as WKUn0, so 'WKU10' always goes with
            ' 'WKZ10', and 'WKU20' with 'WKZ20', for any one state of mSystemBefore.
            If mSystemBefore Then
                Return "'WKZ10'"
            Else
                Return "'WKZ20'"
            End If
        End Get
    End Property
#End Region

#Region "PlaceNumber"
    ''' <summary>
    ''' Reads code positions and lengths from the shared-code rows into the paired fields. The
    ''' readers run in this order, and the first one that fails stops the rest, so later fields keep
    ''' whatever they held before.
    ''' </summary>
    Private Sub getPlaceNumber(ByRef datSencom As DataTable)

        ' Holds the failure to be rethrown after the Try block. It stays Nothing when every reader
        ' finishes without an exception.
        Dim exMain As MessageDialogErrorException = Nothing

        ' Every reader receives the same table by reference, and they run one after another. No
        ' reader is skipped when the table is empty, so how an empty table or a missing row is
        ' handled is up to each reader.
        Try
            'Sub-05
            'MedPropaty
            getPlacePersonNumber(datSencom)
            getPlaceAddCode(datSencom)
            getPlaceRelationCode(datSencom)
            getPlaceFamilyCode(datSencom)
            getPlacePollsCode(datSencom)

            ' Moving a reader earlier in this sequence also means that a failure in it stops more
            ' of the readers that follow.
            getCodeLenAccept(datSencom)
            getCodeLenConstituency(datSencom)
            getCodeLenCounting(datSencom)
            getCodeLenCommonPolls(datSencom)

            ' These two run last, so they are the first to be left unread when any earlier reader
            ' fails.
            getPlaceHomeCode(datSencom)
            getCodeLenAssociation(datSencom)

        Catch exComp As MessageDialogErrorException
            ' A MessageDialogErrorException raised by a reader is kept as it is, so its own
            ' message reaches the caller unchanged.
            exMain = exComp
        Catch ex As Exception
            ' Any other exception is wrapped in ExceptionDbSelect, with its message and the
            ' exception itself passed to the constructor, so the caller receives the wrapper
            ' rather than the raw error.
            exMain = New ExceptionDbSelect(ex.Message, ex)
        End Try

        ' The throw sits outside the Try, so the Catch blocks above never see it and cannot wrap
        ' it a second time.
        If exMain IsNot Nothing Then

            ' Only the first failure is thrown. Readers that never ran cannot add failures of
            ' their own to it.
            Throw exMain
        End If
    End Sub
#End Region

#Region "Sub-04"
    ''' <summary>
    ''' Returns a fixed string with no parameters, so it reads no instance state and gives the same
    ''' text on every call. It only supplies SQL text and runs no query itself. The c_id values are
    ''' compared as quoted text, so '1A' and '9B' match as strings.
    ''' </summary>
    Private Function getSelectSqlFromSENCOM() As String
        ' Only rows whose c_id is in this list are fetched, so a setting stored under any other
        ' c_id will not appear in the table passed to the readers. The ORDER BY gives a fixed row
        ' order of c_id, then c_key, then c_skey.
        Return "SELECT * FROM SENCOM WHERE [c_id]IN('00','17','18','19','1A','20','35','80','94','9B','9C') ORDER BY [c_id] ASC,[c_key] ASC,[c_skey] ASC;"
    End Function
#End Region

#Region "初期化"
    ''' <summary>
    ''' Copies every paired setting from slot intCopy to slot intPaste, for example (1, 0) to accept
    ''' edits or (0, 1) to discard them. Both indexes must be 0 or 1, since propertyValuesInitialize
    ''' sizes each array to two elements. A new paired field needs a line here as well as a ReDim
    ''' below, or it will not follow the copy.
    ''' </summary>
    Private Sub propertyValuesCopy(ByRef intCopy As Integer, ByRef intPaste As Integer)
        ' Each line copies one element and touches only its own array, so the order of the lines
        ' does not matter. If intCopy equals intPaste, every line assigns an element to itself and
        ' nothing changes. Once the arrays are sized by propertyValuesInitialize, an index other
        ' than 0 or 1 fails on this first line with IndexOutOfRangeException before anything is
        ' copied.
        mPrefectureCode(intPaste) = mPrefectureCode(intCopy)
        mPrefectureName(intPaste) = mPrefectureName(intCopy)
        mLocalCode(intPaste) = mLocalCode(intCopy)
        mLocalName(intPaste) = mLocalName(intCopy)
        mChairpersonName(intPaste) = mChairpersonName(intCopy)
        mChiefName(intPaste) = mChiefName(intCopy)
        ' There is no rollback. If a line throws, for example on an array that was never created,
        ' the arrays above it have already been copied and those below it have not.
        mPlacePersonNumber(intPaste) = mPlacePersonNumber(intCopy)
        mAcceptTextVote(intPaste) = mAcceptTextVote(intCopy)
        mAcceptTextBook(intPaste) = mAcceptTextBook(intCopy)
        mAcceptTextPage(intPaste) = mAcceptTextPage(intCopy)
        mAcceptTextLine(intPaste) = mAcceptTextLine(intCopy)
        mAcceptTextSex(intPaste) = mAcceptTextSex(intCopy)
        mAcceptTextElect(intPaste) = mAcceptTextElect(intCopy)
        mPaperTextName(intPaste) = mPaperTextName(intCopy)
        ' Each assignment copies the element value. Where an element is an object reference, both
        ' slots then point to the same object, so a change made through one slot is visible
        ' through the other.
        mFontName(intPaste) = mFontName(intCopy)
        mPlaceAddCodeTown(intPaste) = mPlaceAddCodeTown(intCopy)
        mPlaceAddCodeNum1(intPaste) = mPlaceAddCodeNum1(intCopy)
        mPlaceAddCodeNum2(intPaste) = mPlaceAddCodeNum2(intCopy)
        mPlaceAddCodeNum3(intPaste) = mPlaceAddCodeNum3(intCopy)
        mPlaceRelationCode(intPaste) = mPlaceRelationCode(intCopy)
        mPlaceFamilyCode(intPaste) = mPlaceFamilyCode(intCopy)
        mPlacePollsCode(intPaste) = mPlacePollsCode(intCopy)
        mCodeLenAccept(intPaste) = mCodeLenAccept(intCopy)
        mCodeLenConstituency(intPaste) = mCodeLenConstituency(intCopy)
        mCodeLenCounting(intPaste) = mCodeLenCounting(intCopy)
        mCodeLenCommonPolls(intPaste) = mCodeLenCommonPolls(intCopy)
        mPlaceHomeCode(intPaste) = mPlaceHomeCode(intCopy)
        mPlaceHomeCode1(intPaste) = mPlaceHomeCode1(intCopy)
        mPlaceHomeCode2(intPaste) = mPlaceHomeCode2(intCopy)
        mCodeLenAssociation(intPaste) = mCodeLenAssociation(intCopy)
        mSystemData(intPaste) = mSystemData(intCopy)
        mReplacePenaltyText(intPaste) = mReplacePenaltyText(intCopy)
        mReplacePenalty(intPaste) = mReplacePenalty(intCopy)
        mDefaultVoteCode(intPaste) = mDefaultVoteCode(intCopy)
        mBarcodeUseElectionID(intPaste) = mBarcodeUseElectionID(intCopy)
        mBarcodeCharBefore(intPaste) = mBarcodeCharBefore(intCopy)
        mBarcodeCharAfter(intPaste) = mBarcodeCharAfter(intCopy)
        mForMnthErsn(intPaste) = mForMnthErsn(intCopy)
        mAcceptTicket(intPaste) = mAcceptTicket(intCopy)
        mPrtDateFormat(intPaste) = mPrtDateFormat(intCopy)
        mPrtDateFormatS(intPaste) = mPrtDateFormatS(intCopy)
        mRevision(intPaste) = mRevision(intCopy)
        mRelationSystemCode(intPaste) = mRelationSystemCode(intCopy)
        mRelationHostCode(intPaste) = mRelationHostCode(intCopy)
        mInvalidProcess(intPaste) = mInvalidProcess(intCopy)
        ' SaveWayOfSetNoElection makes the same slot 1 to slot 0 copy for this one field after its
        ' own save, without calling this method.
        mWayOfNoElection(intPaste) = mWayOfNoElection(intCopy)
        mAcceptOversea(intPaste) = mAcceptOversea(intCopy)
        mUsePasswordZip(intPaste) = mUsePasswordZip(intCopy)
        mBarcodeCount(intPaste) = mBarcodeCount(intCopy)
        mSearchElectorList(intPaste) = mSearchElectorList(intCopy)
        mRevisionPath(intPaste) = mRevisionPath(intCopy)
        mAutoRestor(intPaste) = mAutoRestor(intCopy)
        mAcceptShowSingle(intPaste) = mAcceptShowSingle(intCopy)
        mPersonalColorM(intPaste) = mPersonalColorM(intCopy)
        mPersonalColorF(intPaste) = mPersonalColorF(intCopy)
        mAcceptDeputyByList(intPaste) = mAcceptDeputyByList(intCopy)
        mFourMonthsByList(intPaste) = mFourMonthsByList(intCopy)
        mAcceptDeputySetCommon(intPaste) = mAcceptDeputySetCommon(intCopy)
        mYukenInExecutionDay(intPaste) = mYukenInExecutionDay(intCopy)
        mAcceptShowOfficialAddress(intPaste) = mAcceptShowOfficialAddress(intCopy)
        mExecuteDayMode(intPaste) = mExecuteDayMode(intCopy)
        mEndmessage(intPaste) = mEndmessage(intCopy)
        mAcceptClear(intPaste) = mAcceptClear(intCopy)
        mAcceptSearchMax(intPaste) = mAcceptSearchMax(intCopy)
        mAcceptKanaText(intPaste) = mAcceptKanaText(intCopy)
        mAcceptNeedDeputy(intPaste) = mAcceptNeedDeputy(intCopy)
        mAcceptNeedWitness(intPaste) = mAcceptNeedWitness(intCopy)
        mAcceptHistoryCount(intPaste) = mAcceptHistoryCount(intCopy)
        mAcceptSoundKind(intPaste) = mAcceptSoundKind(intCopy)
        mAcceptSoundPath(intPaste) = mAcceptSoundPath(intCopy)
        mAcceptLevelDayChange(intPaste) = mAcceptLevelDayChange(intCopy)
        mAcceptLevelDoReject(intPaste) = mAcceptLevelDoReject(intCopy)
        mAcceptAutoPrintTicket(intPaste) = mAcceptAutoPrintTicket(intCopy)
        mAcceptClearAttention(intPaste) = mAcceptClearAttention(intCopy)
        mAcceptShowMessage(intPaste) = mAcceptShowMessage(intCopy)
        mAcceptShowDayAttention(intPaste) = mAcceptShowDayAttention(intCopy)
        mAcceptVotePrintEnabled(intPaste) = mAcceptVotePrintEnabled(intCopy)
        mAcceptWideButtonEnabled(intPaste) = mAcceptWideButtonEnabled(intCopy)
        mAcceptTransMessage(intPaste) = mAcceptTransMessage(intCopy)
        mAcceptTransDate(intPaste) = mAcceptTransDate(intCopy)
        mAcceptUseBackground(intPaste) = mAcceptUseBackground(intCopy)
        mAcceptChangeViewIgnoreLevel(intPaste) = mAcceptChangeViewIgnoreLevel(intCopy)
        mAcceptUseTabFocus(intPaste) = mAcceptUseTabFocus(intCopy)
        mAcceptUseEnterFocus(intPaste) = mAcceptUseEnterFocus(intCopy)
        mAcceptShowPollingPlace(intPaste) = mAcceptShowPollingPlace(intCopy)
        mAcceptShowTownName(intPaste) = mAcceptShowTownName(intCopy)
        mAcceptAfterMsg(intPaste) = mAcceptAfterMsg(intCopy)
        mUseExcelReport(intPaste) = mUseExcelReport(intCopy)
        mXLSPrevToSave(intPaste) = mXLSPrevToSave(intCopy)
        mUseFamilyBarcode(intPaste) = mUseFamilyBarcode(intCopy)
        mUseTerminalRestriction(intPaste) = mUseTerminalRestriction(intCopy)
        mDefaultReturnCode(intPaste) = mDefaultReturnCode(intCopy)
        mWordCommitieOnLabel(intPaste) = mWordCommitieOnLabel(intCopy)
        mSingleSignOn(intPaste) = mSingleSignOn(intCopy)
        mSingleSignOnID(intPaste) = mSingleSignOnID(intCopy)
        mAcceptUseConditionKanjisimei(intPaste) = mAcceptUseConditionKanjisimei(intCopy)
        mAcceptUseNameTextFit(intPaste) = mAcceptUseNameTextFit(intCopy)
        mAcceptSearchAddress(intPaste) = mAcceptSearchAddress(intCopy)
        mSearchForOnlyWard(intPaste) = mSearchForOnlyWard(intCopy)
        mUseAbsenceVotingDay(intPaste) = mUseAbsenceVotingDay(intCopy)
        mBA7nRemovalTime(intPaste) = mBA7nRemovalTime(intCopy)
        mAbsenceLapseImmediately(intPaste) = mAbsenceLapseImmediately(intCopy)
        mAcceptMovedNoneMessage(intPaste) = mAcceptMovedNoneMessage(intCopy)
        mAcceptConfirmDeputy(intPaste) = mAcceptConfirmDeputy(intCopy)
        mAcceptUnitAction(intPaste) = mAcceptUnitAction(intCopy)
        mAcceptPrintSendLabel(intPaste) = mAcceptPrintSendLabel(intCopy)
        mAcceptPrintAddressLabel(intPaste) = mAcceptPrintAddressLabel(intCopy)
        mAcceptPrintCertificateHome(intPaste) = mAcceptPrintCertificateHome(intCopy)
        mAcceptPrintSendStay(intPaste) = mAcceptPrintSendStay(intCopy)
        mAcceptPrintSendInstitution(intPaste) = mAcceptPrintSendInstitution(intCopy)
        mAcceptPrintSendPost(intPaste) = mAcceptPrintSendPost(intCopy)
        mDivideDefaultAll(intPaste) = mDivideDefaultAll(intCopy)
        mDivideDefaultDouble(intPaste) = mDivideDefaultDouble(intCopy)
        mDivideDefaultName1(intPaste) = mDivideDefaultName1(intCopy)
        mDivideDefaultName2(intPaste) = mDivideDefaultName2(intCopy)
        mAcceptReasonEnterAction(intPaste) = mAcceptReasonEnterAction(intCopy)
        mAcceptUseCountPrint(intPaste) = mAcceptUseCountPrint(intCopy)
        mPrintOathButtonBefore(intPaste) = mPrintOathButtonBefore(intCopy)
        mPrintOathButtonAbsent(intPaste) = mPrintOathButtonAbsent(intCopy)
        mAcceptBefAgeBefore(intPaste) = mAcceptBefAgeBefore(intCopy)
        mAcceptAftAgeAbsent(intPaste) = mAcceptAftAgeAbsent(intCopy)
        mShowPersonNumberBefore(intPaste) = mShowPersonNumberBefore(intCopy)
        mDivRequestVersion(intPaste) = mDivRequestVersion(intCopy)
        mLinkOtherDB(intPaste) = mLinkOtherDB(intCopy)
        mAcceptHomeReadBarcode(intPaste) = mAcceptHomeReadBarcode(intCopy)
        mAbridListTitle(intPaste) = mAbridListTitle(intCopy)
        mAcceptPrintEnvelope(intPaste) = mAcceptPrintEnvelope(intCopy)
        mFacilitiesVoteList(intPaste) = mFacilitiesVoteList(intCopy)
        mSendInstitutionBDay(intPaste) = mSendInstitutionBDay(intCopy)
        mPrintCounter(intPaste) = mPrintCounter(intCopy)
        mAutoPrintOathBefore(intPaste) = mAutoPrintOathBefore(intCopy)
        mAutoPrintOathAbsent(intPaste) = mAutoPrintOathAbsent(intCopy)
        mCheckRegisteredDate(intPaste) = mCheckRegisteredDate(intCopy)
        mAcceptStayUseWord(intPaste) = mAcceptStayUseWord(intCopy)
        mAcceptPostUseWord(intPaste) = mAcceptPostUseWord(intCopy)
        mExpandWitness(intPaste) = mExpandWitness(intCopy)
        mEnablePrintJiyuSisetsu(intPaste) = mEnablePrintJiyuSisetsu(intCopy)
        mUseRemoteApp(intPaste) = mUseRemoteApp(intCopy)
        mAcceptStayCustommerBarCD(intPaste) = mAcceptStayCustommerBarCD(intCopy)
        mAcceptHomeCustommerBarCD(intPaste) = mAcceptHomeCustommerBarCD(intCopy)
        mAcceptPostCustommerBarCD(intPaste) = mAcceptPostCustommerBarCD(intCopy)
        mYukenReportVertical(intPaste) = mYukenReportVertical(intCopy)
        mYukenReportBaseTitleL(intPaste) = mYukenReportBaseTitleL(intCopy)
        mYukenReportBaseTitleR(intPaste) = mYukenReportBaseTitleR(intCopy)
        mYukenReportHostCaption(intPaste) = mYukenReportHostCaption(intCopy)
        mAbsenceSailorNotUseDoc(intPaste) = mAbsenceSailorNotUseDoc(intCopy)
        mOfficialSealTypeCount(intPaste) = mOfficialSealTypeCount(intCopy)
        mYukenReportPartForVoted(intPaste) = mYukenReportPartForVoted(intCopy)
        mPrintCountByPoll(intPaste) = mPrintCountByPoll(intCopy)
        mHideSex(intPaste) = mHideSex(intCopy)
        mAcceptVoteReason45Message(intPaste) = mAcceptVoteReason45Message(intCopy)
        mYukenRenkei(intPaste) = mYukenRenkei(intCopy)
        mSumVoterAddBefore(intPaste) = mSumVoterAddBefore(intCopy)
        mSumVoterAddAbsent(intPaste) = mSumVoterAddAbsent(intCopy)
        mAcceptExecuteUseDefault(intPaste) = mAcceptExecuteUseDefault(intCopy)
        mAcceptDateNoCheck(intPaste) = mAcceptDateNoCheck(intCopy)
        mAcceptUseVoteSum(intPaste) = mAcceptUseVoteSum(intCopy)
        mVoteNumRate(intPaste) = mVoteNumRate(intCopy)
        mZipCompress(intPaste) = mZipCompress(intCopy)
        mCustomCode(intPaste) = mCustomCode(intCopy)
        mCustomCodeUse(intPaste) = mCustomCodeUse(intCopy)
        mAcceptFamlyCodeUse(intPaste) = mAcceptFamlyCodeUse(intCopy)
        ' GetToSaveSqlPluralWard reads mPluralWard(1). A (0, 1) copy made before that SQL is built
        ' would replace the edited flag with the saved one, so the old value would be written
        ' back.
        mPluralWard(intPaste) = mPluralWard(intCopy)
        mErasedCanVote(intPaste) = mErasedCanVote(intCopy)
        mTransAddVoter(intPaste) = mTransAddVoter(intCopy)
        mCounterUseBefore(intPaste) = mCounterUseBefore(intCopy)
        mCounterUseAbsent(intPaste) = mCounterUseAbsent(intCopy)
        mTransPrefAddVoter(intPaste) = mTransPrefAddVoter(intCopy)
        mAcceptExecuteDay(intPaste) = mAcceptExecuteDay(intCopy)
        mAcceptPlaceExecuteDay(intPaste) = mAcceptPlaceExecuteDay(intCopy)
        mAcceptTextExecuteDay(intPaste) = mAcceptTextExecuteDay(intCopy)
        mLoginPasswordOmit(intPaste) = mLoginPasswordOmit(intCopy)
        mErrorLogDirPath(intPaste) = mErrorLogDirPath(intCopy)
        mAcceptReissueAndVote(intPaste) = mAcceptReissueAndVote(intCopy)
        mAcceptAbsentDifferentAttr(intPaste) = mAcceptAbsentDifferentAttr(intCopy)

        mSystemNameKind(intPaste) = mSystemNameKind(intCopy)

        mActionLogFormat(intPaste) = mActionLogFormat(intCopy)
        mBackgroundLogDirPath(intPaste) = mBackgroundLogDirPath(intCopy)
        mDisregardAfterExecution(intPaste) = mDisregardAfterExecution(intCopy)

        mSubtractCountRetuen(intPaste) = mSubtractCountRetuen(intCopy)

        mUseReportReasonTotal(intPaste) = mUseReportReasonTotal(intCopy)
        mUseAnotherPaperRptVote(intPaste) = mUseAnotherPaperRptVote(intCopy)
        mUseQualifiedRptVote(intPaste) = mUseQualifiedRptVote(intCopy)

        mBeforeShiftAbsence(intPaste) = mBeforeShiftAbsence(intCopy)

        mRateShow(intPaste) = mRateShow(intCopy)

        mReplaceRetuenText(intPaste) = mReplaceRetuenText(intCopy)
        mReplaceRetuen(intPaste) = mReplaceRetuen(intCopy)
        mReactivationCount(intPaste) = mReactivationCount(intCopy)
        mUseReportTempVote(intPaste) = mUseReportTempVote(intCopy)
        mUseReportRevised(intPaste) = mUseReportRevised(intCopy)

        mOptimizeDB(intPaste) = mOptimizeDB(intCopy)

        mBarLabelRptName(intPaste) = mBarLabelRptName(intCopy)
        mAtenaLabelRptName(intPaste) = mAtenaLabelRptName(intCopy)
        mKSenseiLabelRptName(intPaste) = mKSenseiLabelRptName(intCopy)
        ' Because every line is independent, a field added to the end of this list is copied in
        ' the same way as the rest. A matching ReDim line is still needed, or the new line fails
        ' on an array that has not been created.
        mSystemKind(intPaste) = mSystemKind(intCopy)

    End Sub
    ''' <summary>
    ''' ReDim without Preserve discards any current contents. Each array ends up with exactly two
    ''' elements, 0 and 1, both set to the element type's default value. This must run before
    ''' propertyValuesCopy or any access by index, or those calls would fail on arrays that have not
    ''' been created.
    ''' </summary>
    Private Sub propertyValuesInitialize()
        ' Each ReDim creates a new array object. Any reference taken earlier to an old array keeps
        ' the old values and does not follow later edits or copies.
        ReDim mPrefectureCode(1)
        ReDim mPrefectureName(1)
        ReDim mLocalCode(1)
        ReDim mLocalName(1)
        ReDim mChairpersonName(1)
        ReDim mChiefName(1)
        ' Every array is given an upper bound of 1, which means a Length of 2. A bound of 2 would
        ' add a third slot that propertyValuesCopy never reads or writes.
        ReDim mPlacePersonNumber(1)
        ReDim mAcceptTextVote(1)
        ReDim mAcceptTextBook(1)
        ReDim mAcceptTextPage(1)
        ReDim mAcceptTextLine(1)
        ReDim mAcceptTextSex(1)
        ReDim mAcceptTextElect(1)
        ReDim mPaperTextName(1)
        ReDim mFontName(1)
        ReDim mPlaceAddCodeTown(1)
        ReDim mPlaceAddCodeNum1(1)
        ReDim mPlaceAddCodeNum2(1)
        ReDim mPlaceAddCodeNum3(1)
        ReDim mPlaceRelationCode(1)
        ReDim mPlaceFamilyCode(1)
        ReDim mPlacePollsCode(1)
        ReDim mCodeLenAccept(1)
        ReDim mCodeLenConstituency(1)
        ReDim mCodeLenCounting(1)
        ReDim mCodeLenCommonPolls(1)
        ReDim mPlaceHomeCode(1)
        ReDim mPlaceHomeCode1(1)
        ReDim mPlaceHomeCode2(1)
        ReDim mCodeLenAssociation(1)
        ReDim mSystemData(1)
        ReDim mReplacePenaltyText(1)
        ReDim mReplacePenalty(1)
        ReDim mDefaultVoteCode(1)
        ReDim mBarcodeUseElectionID(1)
        ReDim mBarcodeCharBefore(1)
        ReDim mBarcodeCharAfter(1)
        ReDim mForMnthErsn(1)
        ReDim mAcceptTicket(1)
        ReDim mPrtDateFormat(1)
        ReDim mPrtDateFormatS(1)
        ReDim mRevision(1)
        ReDim mRelationSystemCode(1)
        ReDim mRelationHostCode(1)
        ReDim mInvalidProcess(1)
        ' After this line, mWayOfNoElection(0) and mWayOfNoElection(1) hold the same default. The
        ' slot 1 to slot 0 copy in SaveWayOfSetNoElection therefore makes no visible change until
        ' slot 1 has been edited.
        ReDim mWayOfNoElection(1)
        ReDim mAcceptOversea(1)
        ReDim mUsePasswordZip(1)
        ReDim mBarcodeCount(1)
        ReDim mSearchElectorList(1)
        ReDim mRevisionPath(1)
        ReDim mAutoRestor(1)
        ReDim mAcceptShowSingle(1)
        ReDim mPersonalColorM(1)
        ReDim mPersonalColorF(1)
        ReDim mAcceptDeputyByList(1)
        ReDim mFourMonthsByList(1)
        ReDim mAcceptDeputySetCommon(1)
        ReDim mAcceptShowOfficialAddress(1)
        ReDim mExecuteDayMode(1)
        ReDim mEndmessage(1)
        ReDim mAcceptClear(1)
        ReDim mAcceptSearchMax(1)
        ReDim mAcceptKanaText(1)
        ReDim mAcceptNeedDeputy(1)
        ReDim mAcceptNeedWitness(1)
        ReDim mAcceptHistoryCount(1)
        ReDim mAcceptSoundKind(1)
        ReDim mAcceptSoundPath(1)
        ReDim mSingleSignOn(1)
        ReDim mSingleSignOnID(1)
        ReDim mAcceptLevelDayChange(1)
        ReDim mAcceptLevelDoReject(1)
        ReDim mAcceptAutoPrintTicket(1)
        ReDim mAcceptClearAttention(1)
        ReDim mAcceptShowMessage(1)
        ReDim mAcceptShowDayAttention(1)
        ReDim mAcceptVotePrintEnabled(1)
        ReDim mAcceptWideButtonEnabled(1)
        ReDim mAcceptTransMessage(1)
        ReDim mAcceptTransDate(1)
        ReDim mAcceptUseBackground(1)
        ReDim mAcceptChangeViewIgnoreLevel(1)
        ReDim mAcceptUseTabFocus(1)
        ReDim mAcceptUseEnterFocus(1)
        ReDim mAcceptShowPollingPlace(1)
        ReDim mAcceptShowTownName(1)
        ReDim mAcceptAfterMsg(1)
        ReDim mUseExcelReport(1)
        ReDim mXLSPrevToSave(1)
        ReDim mUseFamilyBarcode(1)
        ReDim mUseTerminalRestriction(1)
        ReDim mDefaultReturnCode(1)
        ReDim mAcceptUseConditionKanjisimei(1)
        ReDim mAcceptUseNameTextFit(1)
        ReDim mAcceptSearchAddress(1)
        ReDim mWordCommitieOnLabel(1)
        ReDim mSearchForOnlyWard(1)
        ReDim mUseAbsenceVotingDay(1)
        ReDim mBA7nRemovalTime(1)
        ReDim mAbsenceLapseImmediately(1)
        ReDim mAcceptMovedNoneMessage(1)
        ReDim mAcceptConfirmDeputy(1)
        ReDim mAcceptUnitAction(1)
        ReDim mAcceptPrintSendLabel(1)
        ReDim mAcceptPrintAddressLabel(1)
        ReDim mAcceptPrintCertificateHome(1)
        ReDim mAcceptPrintSendStay(1)
        ReDim mAcceptPrintSendInstitution(1)
        ReDim mAcceptPrintSendPost(1)
        ReDim mDivideDefaultAll(1)
        ReDim mDivideDefaultDouble(1)
        ReDim mDivideDefaultName1(1)
        ReDim mDivideDefaultName2(1)
        ReDim mAcceptReasonEnterAction(1)
        ReDim mAcceptUseCountPrint(1)
        ReDim mPrintOathButtonBefore(1)
        ReDim mPrintOathButtonAbsent(1)
        ReDim mAcceptBefAgeBefore(1)
        ReDim mAcceptAftAgeAbsent(1)
        ReDim mShowPersonNumberBefore(1)
        ReDim mDivRequestVersion(1)
        ReDim mLinkOtherDB(1)
        ReDim mAcceptHomeReadBarcode(1)
        ReDim mAbridListTitle(1)
        ReDim mAcceptPrintEnvelope(1)
        ReDim mFacilitiesVoteList(1)
        ReDim mSendInstitutionBDay(1)
        ReDim mPrintCounter(1)
        ReDim mAutoPrintOathBefore(1)
        ReDim mAutoPrintOathAbsent(1)
        ReDim mCheckRegisteredDate(1)
        ReDim mUseRemoteApp(1)
        ReDim mSumVoterAddBefore(1)
        ReDim mSumVoterAddAbsent(1)
        ReDim mAcceptExecuteUseDefault(1)
        ReDim mAcceptDateNoCheck(1)
        ReDim mAcceptUseVoteSum(1)
        ReDim mVoteNumRate(1)
        ReDim mZipCompress(1)
        ReDim mCustomCode(1)
        ReDim mCustomCodeUse(1)
        ReDim mAcceptFamlyCodeUse(1)
        ' Right after this line, both slots of mPluralWard hold the element type's default. For a
        ' Boolean that is False, so GetToSaveSqlPluralWard would then build its statements with
        ' "0".
        ReDim mPluralWard(1)
        ReDim mErasedCanVote(1)
        ReDim mTransAddVoter(1)
        ReDim mCounterUseBefore(1)
        ReDim mCounterUseAbsent(1)
        ReDim mTransPrefAddVoter(1)
        ReDim mAcceptExecuteDay(1)
        ReDim mAcceptPlaceExecuteDay(1)
        ReDim mAcceptTextExecuteDay(1)
        ReDim mLoginPasswordOmit(1)
        ReDim mErrorLogDirPath(1)
        ReDim mAcceptReissueAndVote(1)
        ReDim mAcceptAbsentDifferentAttr(1)

        ReDim mSystemNameKind(1)

        ReDim mActionLogFormat(1)
        ReDim mBackgroundLogDirPath(1)
        ReDim mDisregardAfterExecution(1)

        ReDim mSubtractCountRetuen(1)

        ReDim mUseReportReasonTotal(1)
        ReDim mUseAnotherPaperRptVote(1)
        ReDim mUseQualifiedRptVote(1)

        ReDim mBeforeShiftAbsence(1)

        ReDim mRateShow(1)

        ReDim mReplaceRetuenText(1)
        ReDim mReplaceRetuen(1)
        ReDim mReactivationCount(1)
        ReDim mUseReportTempVote(1)
        ReDim mUseReportRevised(1)

        ReDim mOptimizeDB(1)

        ReDim mBarLabelRptName(1)
        ReDim mAtenaLabelRptName(1)
        ReDim mKSenseiLabelRptName(1)
        ' ReDim acts only on the array it names. An array not listed in this method keeps its
        ' current length and contents when the method runs.
        ReDim mSystemKind(1)

    End Sub
#End Region

End Class
End Namespace
