' Loads the system settings from the database, keeps each setting in a two-slot form, and writes
' chosen groups of settings back. Slot 0 holds the saved baseline and slot 1 holds the working
' value, as the direct assignments in the Save methods show; propertyValuesCopy(0, 1) reverts the
' working values to the baseline and propertyValuesCopy(1, 0) commits them. GetSetting reads in
' two phases: first the query from getSelectSqlFromSENCOM, then rows from 汎用マスタ. It marks the
' object initialized only when both phases succeed and the prefecture and local names are present.
' Each Save method builds a list of SetPropatyCall setter delegates that depends on the user's
' role and on mSystemBefore, passes it to ActionSavePropaty, and commits slot 1 into slot 0 only
' when no error comes back.
Namespace Mirenia
    '''=========================================================================
    ''' <summary>システム設定クラス</summary>
    '''=========================================================================
    Partial Public Class SystemSetting
        Inherits SettingBasis

#Region "設定取得"

        ''' <summary>設定をデータベースから取得する</summary>
        Public Sub GetSetting(ByRef dbOperate As Database)

            ' Both guards throw ExceptionCommon before any property slot is touched, so a missing
            ' or unopened connection leaves working and saved values exactly as they were.
            If dbOperate Is Nothing Then
                Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
            End If
            If Not dbOperate.IsCreated() Then
                Throw New ExceptionCommon("データベース接続が行われていません。")
            End If

            ' isValid stays False unless the prefecture and local names are both found. exError
            ' holds a caught error so that the DataTable can be disposed before anything is
            ' rethrown.
            Dim isValid As Boolean = False
            Dim exError As MessageDialogErrorException = Nothing

            ' Resets the working slot from the saved slot before reading. Any property that no
            ' getter writes keeps its saved value, and any unsaved edits made earlier are dropped.
            propertyValuesCopy(0, 1)

            ' The first query feeds the identity values, the accept text settings, the font and
            ' the place number, all of which the Save methods treat as the SENCOM side.
            Dim sql As String = getSelectSqlFromSENCOM()
            Dim dt As DataTable = Nothing
            Try
                dt = dbOperate.GetDataTable(sql, Nothing)
                ' Prefecture and local are read first because the rest of the first phase, and the
                ' whole second phase, depend on them being present.
                getPrefecture(dt)
                getLocal(dt)
                ' Validity is judged on the working slot that the getters just filled. For
                ' example, if a prefecture name is found but the local name is empty, isValid is
                ' False: the remaining getters are skipped and no exception is raised.
                isValid = mPrefectureName(1).Length > 0 And mLocalName(1).Length > 0
                If isValid Then
                    getChairpersonName(dt)
                    getChiefName(dt)
                    getAcceptTextVote(dt)
                    getAcceptTextBook(dt)
                    getAcceptTextPage(dt)
                    getAcceptTextLine(dt)
                    getAcceptTextSex(dt)
                    getAcceptTextElect(dt)
                    getPaperTextName(dt)
                    getFontName(dt)
                    getPlaceNumber(dt)
                    ' Generic property rows are loaded after the typed getters, from the same
                    ' table.
                    LoadPropertyRowsFromSencom(dt)
                End If
            Catch ex As MessageDialogErrorException
                ' Dialog-ready errors are kept as they are so that their message reaches the
                ' caller unchanged.
                exError = ex
            Catch ex As Exception
                ' Any other failure, such as a SQL or data access error, is wrapped in
                ' ExceptionDbSelect, which keeps the original message and inner exception.
                exError = New ExceptionDbSelect(ex.Message, ex)
            End Try

            ' Disposal runs on both success and failure because both catch branches only record
            ' the error.
            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

            ' After a failure, the partially filled working slot is rolled back to the saved
            ' values before the error is rethrown. mInitialzed is left unchanged on this path.
            If exError IsNot Nothing Then
                propertyValuesCopy(0, 1)
                Throw exError
            End If

            ' A missing prefecture or local name is not an error: the working values are rolled
            ' back and mInitialzed becomes False without an exception, so callers must check the
            ' initialized state themselves.
            If Not isValid Then
                propertyValuesCopy(0, 1)
                mInitialzed = isValid
            Else
                ' WKUn0 and WKZn0 are pasted into the IN list as raw SQL text between the quoted
                ' literal IDs, so their values must already be valid SQL literals. Ordering by ID,
                ' CodeI and CodeS gives the getters rows in a fixed order.
                sql = "SELECT * FROM 汎用マスタ WHERE [ID]IN('WKU00','WKZ00'," & WKUn0 & "," & WKZn0 & ",'PLY00') ORDER BY [ID] ASC,[CodeI] ASC,[CodeS] ASC;"
                dt = Nothing
                Try
                    dt = dbOperate.GetDataTable(sql, Nothing)
                    getBarLabelRptName(dt)
                    getAtenaLabelRptName(dt)
                    getKSenseiLabelRptName(dt)
                    ' All of these getters read from the same general-master table, and each one
                    ' fills only its own property's working slot.
                    getSystemData(dt)
                    getReplacePenalty(dt)
                    getDefaultVoteCode(dt)
                    getBarcodeUseElectionID(dt)
                    getBarcodeCharBefore(dt)
                    getBarcodeCharAfter(dt)
                    getForMnthErsn(dt)
                    getAcceptTicket(dt)
                    getPrtDateFormat(dt)
                    getPrtDateFormatS(dt)
                    getRevision(dt)
                    getRelationCode(dt)
                    getInvalidProcess(dt)
                    getWayOfNoElection(dt)
                    getAcceptOversea(dt)
                    getUsePasswordZip(dt)
                    getBarcodeCount(dt)
                    getAcceptExecuteDay(dt)
                    getSearchElectorList(dt)
                    getRevisionPath(dt)
                    getAutoRestor(dt)
                    getAcceptShowSingle(dt)
                    getPersonalColorM(dt)
                    getPersonalColorF(dt)
                    getAcceptDeputyByList(dt)
                    getFourMonthsByList(dt)
                    getAcceptDeputySetCommon(dt)
                    getAcceptShowOfficialAddress(dt)
                    getExecuteDayMode(dt)
                    getEndmessage(dt)
                    getAcceptClear(dt)
                    getAcceptSearchMax(dt)
                    getAcceptKanaText(dt)
                    getAcceptNeedDeputy(dt)
                    getAcceptHistoryCount(dt)
                    getAcceptSound(dt)
                    getSingleSignOn(dt)
                    getAcceptLevelDayChange(dt)
                    getAcceptLevelDoReject(dt)
                    getAcceptNeedWitness(dt)
                    getAcceptAutoPrintTicket(dt)
                    getAcceptClearAttention(dt)
                    getAcceptShowMessage(dt)
                    getAcceptVotePrintEnabled(dt)
                    getAcceptWideButtonEnabled(dt)
                    getAcceptTransMessage(dt)
                    getAcceptUseBackground(dt)
                    getAcceptChangeViewIgnoreLevel(dt)
                    getAcceptUseKeyFocus(dt)
                    getAcceptShowPollingPlace(dt)
                    getAcceptShowTownName(dt)
                    getAcceptAfterMsg(dt)
                    getUseExcelReport(dt)
                    getXLSPrevToSave(dt)
                    getUseFamilyBarcode(dt)
                    getUseTerminalRestriction(dt)
                    getDefaultReturnCode(dt)
                    getAcceptUseConditionKanjisimei(dt)
                    getAcceptUseNameTextFit(dt)
                    getAcceptSearchAddress(dt)
                    getWordComittieOnLabel(dt)
                    getSearchForOnlyWard(dt)
                    getUseAbsenceVotingDay(dt)
                    getBA7nRemovalTime(dt)
                    getAbsenceLapseImmediately(dt)
                    getAcceptMovedNoneMessage(dt)
                    getAcceptConfirmDeputy(dt)
                    getVoteNumRate(dt)
                    getAcceptUnitAction(dt)
                    getAcceptPrintLabel(dt)
                    getAcceptPrintCertificateHome(dt)
                    getAcceptReasonEnterAction(dt)
                    getAcceptUseCountPrint(dt)
                    getPrintOathButtonBefore(dt)
                    getPrintOathButtonAbsent(dt)
                    getDivideDefault(dt)
                    getDivideDefaultName1(dt)
                    getDivideDefaultName2(dt)
                    getAcceptBefAgeBefore(dt)
                    getAcceptAftAgeAbsent(dt)
                    getAcceptPrintSendStay(dt)
                    getAcceptPrintSendInstitution(dt)
                    getAcceptPrintSendPost(dt)
                    getShowPersonNumberBefore(dt)
                    getDivRequestVersion(dt)
                    getLinkOtherDB(dt)
                    getAcceptHomeReadBarcode(dt)
                    getAbridListTitle(dt)
                    getAcceptPrintEnvelope(dt)
                    getFacilitiesVoteList(dt)
                    getSendInstitutionBDay(dt)
                    getPrintCounter(dt)
                    getAutoPrintOathBefore(dt)
                    getAutoPrintOathAbsent(dt)
                    getCheckRegisteredDate(dt)
                    getAcceptStayUseWord(dt)
                    getAcceptPostUseWord(dt)
                    getExpandWitness(dt)
                    getEnablePrintJiyuSisetsu(dt)
                    getUseRemoteApp(dt)
                    getAcceptStayCustommerBarCode(dt)
                    getAcceptHomeCustommerBarCode(dt)
                    getAcceptPostCustommerBarCode(dt)
                    getYukenReportVertical(dt)
                    getYukenReportBaseTitleL(dt)
                    getYukenReportBaseTitleR(dt)
                    getYukenReportHostCaption(dt)
                    getAbsenceSailorNotUseDoc(dt)
                    getUseOfficialSeal(dt)
                    getYukenReportPartForVoted(dt)
                    getPrintCountByPoll(dt)
                    getHideSex(dt)
                    getAcceptVoteReason45Message(dt)
                    getYukenRekei(dt)
                    getSumVoterAdd(dt)
                    getAcceptExecuteUseDefault(dt)
                    getAcceptDateNoCheck(dt)
                    getAcceptUseVoteSum(dt)
                    getZipCompress(dt)
                    getOptimizeDB(dt)
                    getCustomCode(dt)
                    getAcceptFamlyCodeUse(dt)
                    getPluralWard(dt)
                    getErasedCanVote(dt)
                    getTransAddVoter(dt)
                    getCounterUse(dt)
                    getTransPrefAddVoter(dt)
                    getLoginPasswordOmit(dt)
                    getErrorLogDirPath(dt)
                    getAcceptReissueAndVote(dt)
                    getAcceptAbsentDifferentAttr(dt)
                    getSystemNameKind(dt)
                    getActionLogFormat(dt)
                    getBackgroundLogDirPath(dt)
                    getDisregardAfterExecution(dt)
                    getSubtractCountRetuen(dt)
                    getUseReportReasonTotal(dt)
                    getUseAnotherPaperRptVote(dt)
                    getUseQualifiedRptVote(dt)
                    getBeforeShiftAbsence(dt)
                    getRateShow(dt)
                    getReplaceRetuen(dt)
                    getReactivationCount(dt)
                    getUseReportTempVote(dt)
                    getUseReportRevised(dt)
                    ' Generic property rows from the general master are loaded last, after every
                    ' typed getter.
                    LoadPropertyRowsFromGeneral(dt)
                Catch ex As MessageDialogErrorException
                    ' This follows the same error capture as the first phase, so disposal always
                    ' happens before any rethrow.
                    exError = ex
                Catch ex As Exception
                    ' Non-dialog failures are wrapped in ExceptionDbSelect here as well.
                    exError = New ExceptionDbSelect(ex.Message, ex)
                End Try

                If dt IsNot Nothing Then
                    dt.Dispose()
                    dt = Nothing
                End If

                ' A failure here also discards the values loaded in the first phase, because the
                ' whole working slot is rolled back to the previous baseline.
                If exError IsNot Nothing Then
                    propertyValuesCopy(0, 1)
                    Throw exError
                End If

                ' isValid is always True on this branch, so initialization is marked only after
                ' both queries and every getter have succeeded.
                mInitialzed = isValid
                ' Makes the freshly loaded values the new saved baseline, so a later
                ' ResetSaveSetting returns to what was just read from the database.
                propertyValuesCopy(1, 0)

                ' The loaded SystemNameKind is pushed to the terminal object when one exists, and
                ' always to the static TerminalSetting configuration.
                If AppGlobal.Terminal IsNot Nothing Then AppGlobal.Terminal.SystemNameKind = SystemNameKind
                TerminalSetting.SystemNameKindConfig = SystemNameKind
            End If

        End Sub

        ''' <summary>現在の設定を保存値として確定する</summary>
        Public Sub RefreshSetting()
            ' Commits in memory only, with no database write. Property rows are committed
            ' separately through RefreshPropertyRows.
            propertyValuesCopy(1, 0)
            RefreshPropertyRows()
        End Sub

        ''' <summary>保存値に設定を戻す</summary>
        Public Sub ResetSaveSetting()
            ' Discards working edits for both the typed properties and the generic property rows.
            propertyValuesCopy(0, 1)
            RevertPropertyRows()
        End Sub

        ''' <summary>投票所番号を再取得する</summary>
        Public Sub RetryGetSettingPlaceNumber(ByRef dbOperate As Database)

            ' Returns silently, with no query and no exception, when GetSetting has not completed
            ' successfully.
            If Not mInitialzed Then Return

            If dbOperate Is Nothing Then
                Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
            End If
            If Not dbOperate.IsCreated() Then
                Throw New ExceptionCommon("データベース接続が行われていません。")
            End If

            Dim exError As MessageDialogErrorException = Nothing

            ' Rolling back first means the final commit makes only the reloaded place number
            ' differ from the old baseline. Any pending edits to other settings are lost.
            propertyValuesCopy(0, 1)

            Dim sql As String = getSelectSqlFromSENCOM()
            Dim dt As DataTable = Nothing
            Try
                ' Reruns the same first-phase query as GetSetting, but only getPlaceNumber reads
                ' from the result.
                dt = dbOperate.GetDataTable(sql, Nothing)
                getPlaceNumber(dt)
            Catch ex As MessageDialogErrorException
                exError = ex
            Catch ex As Exception
                exError = New ExceptionDbSelect(ex.Message, ex)
            End Try

            If dt IsNot Nothing Then
                dt.Dispose()
                dt = Nothing
            End If

            ' On failure the place number is rolled back as well, and the error is rethrown after
            ' the table has been disposed.
            If exError IsNot Nothing Then
                propertyValuesCopy(0, 1)
                Throw exError
            End If

            ' Commits the working slot, which now differs from the baseline only in the place
            ' number.
            propertyValuesCopy(1, 0)

        End Sub

#End Region

#Region "設定保存"

        ''' <summary>システムデータを保存する</summary>
        Public Sub SaveSystemData(ByRef dbOperate As Database)
            ' Saves one setting on its own. ActionSavePropaty returns the error instead of
            ' throwing, so the delegate list is cleaned up before any rethrow.
            Dim calls As New ArrayList()
            calls.Add(New SetPropatyCall(AddressOf setSystemData))
            Dim exError As MessageDialogErrorException = ActionSavePropaty(dbOperate, calls)
            ' Only mSystemData is committed; other pending edits keep their working values and
            ' stay unsaved.
            If exError Is Nothing Then mSystemData(0) = mSystemData(1)
            calls.Clear()
            calls = Nothing
            If exError IsNot Nothing Then Throw exError
        End Sub

        ''' <summary>分割初期値を保存する</summary>
        Public Sub SaveDivideDefault(ByRef dbOperate As Database)
            ' The three divide-default setters are saved in one ActionSavePropaty call.
            Dim calls As New ArrayList()
            calls.Add(New SetPropatyCall(AddressOf setDivideDefault))
            calls.Add(New SetPropatyCall(AddressOf setDivideDefaultName1))
            calls.Add(New SetPropatyCall(AddressOf setDivideDefaultName2))
            Dim exError As MessageDialogErrorException = ActionSavePropaty(dbOperate, calls)
            ' Throwing here skips the list cleanup, so the code below runs only after a successful
            ' save.
            If exError IsNot Nothing Then Throw exError
            calls.Clear()
            calls = Nothing
            If exError Is Nothing Then
                ' Only these four fields are committed from slot 1 to slot 0; all other pending
                ' edits are left untouched.
                mDivideDefaultAll(0) = mDivideDefaultAll(1)
                mDivideDefaultDouble(0) = mDivideDefaultDouble(1)
                mDivideDefaultName1(0) = mDivideDefaultName1(1)
                mDivideDefaultName2(0) = mDivideDefaultName2(1)
            End If
            If exError IsNot Nothing Then Throw exError
        End Sub

        ''' <summary>複数区設定を保存する</summary>
        Public Sub SavePluralWard(ByRef dbOperate As Database)
            ' Same pattern as SaveSystemData, but for the plural-ward flag alone.
            Dim exError As MessageDialogErrorException = Nothing
            Dim calls As New ArrayList()
            calls.Add(New SetPropatyCall(AddressOf setPluralWard))
            exError = ActionSavePropaty(dbOperate, calls)
            ' Only the plural-ward value becomes the saved baseline when the write succeeds.
            If exError Is Nothing Then mPluralWard(0) = mPluralWard(1)
            calls.Clear()
            calls = Nothing
            If exError IsNot Nothing Then Throw exError
        End Sub

        ''' <summary>システム設定を保存する</summary>
        Public Sub SaveSetting(ByRef dbOperate As Database)
            ' Builds one delegate list for a single ActionSavePropaty call. Which setters go into
            ' the list depends on the master and administrator roles and on mSystemBefore.
            Dim exError As MessageDialogErrorException = Nothing
            Dim calls As New ArrayList()

            ' Only master users write the values that GetSetting reads from the first query, such
            ' as prefecture, local and names, together with the code lengths and the place codes.
            If AppGlobal.User.IsMaster() Then
                calls.Add(New SetPropatyCall(AddressOf setPrefecture))
                calls.Add(New SetPropatyCall(AddressOf setLocal))
                calls.Add(New SetPropatyCall(AddressOf setChairpersonName))
                calls.Add(New SetPropatyCall(AddressOf setChiefName))
                calls.Add(New SetPropatyCall(AddressOf setPlacePersonNumber))
                calls.Add(New SetPropatyCall(AddressOf setPaperTextName))
                calls.Add(New SetPropatyCall(AddressOf setFontName))
                calls.Add(New SetPropatyCall(AddressOf setPlaceAddCode))
                calls.Add(New SetPropatyCall(AddressOf setPlaceRelationCode))
                calls.Add(New SetPropatyCall(AddressOf setPlaceFamilyCode))
                calls.Add(New SetPropatyCall(AddressOf setPlacePollsCode))
                calls.Add(New SetPropatyCall(AddressOf setCodeLenAccept))
                calls.Add(New SetPropatyCall(AddressOf setCodeLenConstituency))
                calls.Add(New SetPropatyCall(AddressOf setCodeLenCounting))
                calls.Add(New SetPropatyCall(AddressOf setCodeLenCommonPolls))
                calls.Add(New SetPropatyCall(AddressOf setPlaceHomeCode))
                calls.Add(New SetPropatyCall(AddressOf setCodeLenAssociation))
                ' The SENCOM-side generic property rows are saved in the same call as the
                ' master-only typed values.
                calls.Add(New SetPropatyCall(AddressOf SavePropertyRowsToSencom))
            End If

            ' These setters are added for every user, regardless of role or mSystemBefore.
            calls.Add(New SetPropatyCall(AddressOf setSystemData))
            calls.Add(New SetPropatyCall(AddressOf setReplacePenalty))
            calls.Add(New SetPropatyCall(AddressOf setDefaultVoteCode))
            calls.Add(New SetPropatyCall(AddressOf setBarcodeUseElectionID))
            calls.Add(New SetPropatyCall(AddressOf setBarcodeCharBefore))
            calls.Add(New SetPropatyCall(AddressOf setBarcodeCharAfter))
            calls.Add(New SetPropatyCall(AddressOf setForMnthErsn))
            calls.Add(New SetPropatyCall(AddressOf setPrtDateFormat))
            calls.Add(New SetPropatyCall(AddressOf setPrtDateFormatS))
            calls.Add(New SetPropatyCall(AddressOf setRevision))
            calls.Add(New SetPropatyCall(AddressOf setRelationCode))
            calls.Add(New SetPropatyCall(AddressOf setInvalidProcess))
            calls.Add(New SetPropatyCall(AddressOf setAcceptOversea))
            calls.Add(New SetPropatyCall(AddressOf setWayOfNoElection))
            calls.Add(New SetPropatyCall(AddressOf setUsePasswordZip))
            calls.Add(New SetPropatyCall(AddressOf setBarcodeCount))
            calls.Add(New SetPropatyCall(AddressOf setSearchElectorList))
            calls.Add(New SetPropatyCall(AddressOf setRevisionPath))
            calls.Add(New SetPropatyCall(AddressOf setAutoRestor))
            calls.Add(New SetPropatyCall(AddressOf setFourMonthsByList))
            ' setDivideDefaultName1 is written for every user here, while setDivideDefault and
            ' setDivideDefaultName2 are added only when mSystemBefore is set.
            calls.Add(New SetPropatyCall(AddressOf setDivideDefaultName1))
            calls.Add(New SetPropatyCall(AddressOf setExecuteDayMode))
            calls.Add(New SetPropatyCall(AddressOf setEndmessage))
            calls.Add(New SetPropatyCall(AddressOf setSingleSignOn))
            calls.Add(New SetPropatyCall(AddressOf setAcceptLevelDoReject))
            calls.Add(New SetPropatyCall(AddressOf setAcceptAutoPrintTicket))
            calls.Add(New SetPropatyCall(AddressOf setCustomCode))
            calls.Add(New SetPropatyCall(AddressOf setPluralWard))
            calls.Add(New SetPropatyCall(AddressOf setErasedCanVote))
            calls.Add(New SetPropatyCall(AddressOf setTransAddVoter))
            calls.Add(New SetPropatyCall(AddressOf setCounterUse))
            calls.Add(New SetPropatyCall(AddressOf setTransPrefAddVoter))
            calls.Add(New SetPropatyCall(AddressOf setUseExcelReport))
            calls.Add(New SetPropatyCall(AddressOf setXLSPrevToSave))
            calls.Add(New SetPropatyCall(AddressOf setDefaultReturnCode))
            calls.Add(New SetPropatyCall(AddressOf setWordComittieOnLabel))
            calls.Add(New SetPropatyCall(AddressOf setSearchForOnlyWard))
            calls.Add(New SetPropatyCall(AddressOf setUseAbsenceVotingDay))
            calls.Add(New SetPropatyCall(AddressOf setBA7nRemovalTime))
            calls.Add(New SetPropatyCall(AddressOf setAbsenceLapseImmediately))

            ' Administrator-only settings, including the system name kind that is pushed to the
            ' terminal after a successful save.
            If AppGlobal.User.IsAdministrator() Then
                calls.Add(New SetPropatyCall(AddressOf setLoginPasswordOmit))
                calls.Add(New SetPropatyCall(AddressOf setErrorLogDirPath))
                calls.Add(New SetPropatyCall(AddressOf setAcceptReissueAndVote))
                calls.Add(New SetPropatyCall(AddressOf setAcceptAbsentDifferentAttr))
                calls.Add(New SetPropatyCall(AddressOf setSystemNameKind))
                calls.Add(New SetPropatyCall(AddressOf setActionLogFormat))
                calls.Add(New SetPropatyCall(AddressOf setBackgroundLogDirPath))
            End If

            ' Added only when mSystemBefore is True. The two blocks for Not mSystemBefore further
            ' down never apply at the same time as this one.
            If mSystemBefore Then
                calls.Add(New SetPropatyCall(AddressOf setAcceptPrintLabel))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPrintCertificateHome))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPrintSendStay))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPrintSendInstitution))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPrintSendPost))
                calls.Add(New SetPropatyCall(AddressOf setAcceptReasonEnterAction))
                calls.Add(New SetPropatyCall(AddressOf setAcceptUseCountPrint))
                calls.Add(New SetPropatyCall(AddressOf setDivideDefault))
                calls.Add(New SetPropatyCall(AddressOf setDivideDefaultName2))
                calls.Add(New SetPropatyCall(AddressOf setDivRequestVersion))
                calls.Add(New SetPropatyCall(AddressOf setLinkOtherDB))
                calls.Add(New SetPropatyCall(AddressOf setAcceptHomeReadBarcode))
                calls.Add(New SetPropatyCall(AddressOf setAbridListTitle))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPrintEnvelope))
                calls.Add(New SetPropatyCall(AddressOf setFacilitiesVoteList))
                calls.Add(New SetPropatyCall(AddressOf setSendInstitutionBDay))
                calls.Add(New SetPropatyCall(AddressOf setPrintCounter))
                calls.Add(New SetPropatyCall(AddressOf setAutoPrintOathBefore))
                calls.Add(New SetPropatyCall(AddressOf setAutoPrintOathAbsent))
                calls.Add(New SetPropatyCall(AddressOf setAcceptStayUseWord))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPostUseWord))
                calls.Add(New SetPropatyCall(AddressOf setExpandWitness))
                calls.Add(New SetPropatyCall(AddressOf setEnablePrintJiyuSisetsu))
                calls.Add(New SetPropatyCall(AddressOf setUseRemoteApp))
                calls.Add(New SetPropatyCall(AddressOf setAcceptStayCustommerBarCode))
                calls.Add(New SetPropatyCall(AddressOf setAcceptHomeCustommerBarCode))
                calls.Add(New SetPropatyCall(AddressOf setAcceptPostCustommerBarCode))
                calls.Add(New SetPropatyCall(AddressOf setYukenReportVertical))
                calls.Add(New SetPropatyCall(AddressOf setYukenReportBaseTitleL))
                calls.Add(New SetPropatyCall(AddressOf setYukenReportBaseTitleR))
                calls.Add(New SetPropatyCall(AddressOf setYukenReportHostCaption))
                calls.Add(New SetPropatyCall(AddressOf setAbsenceSailorNotUseDoc))
                calls.Add(New SetPropatyCall(AddressOf setUseOfficialSeal))
                calls.Add(New SetPropatyCall(AddressOf setYukenReportPartForVoted))
                calls.Add(New SetPropatyCall(AddressOf setPrintCountByPoll))
                calls.Add(New SetPropatyCall(AddressOf setHideSex))
                calls.Add(New SetPropatyCall(AddressOf setYukenRenkei))
            End If

            ' And on two Booleans evaluates both sides and acts as a logical AND. For example, an
            ' administrator with mSystemBefore set gets both this block and the one above it.
            If mSystemBefore And AppGlobal.User.IsAdministrator() Then
                calls.Add(New SetPropatyCall(AddressOf setDisregardAfterExecution))
                calls.Add(New SetPropatyCall(AddressOf setSubtractCountRetuen))
                calls.Add(New SetPropatyCall(AddressOf setUseReportReasonTotal))
                calls.Add(New SetPropatyCall(AddressOf setUseAnotherPaperRptVote))
                calls.Add(New SetPropatyCall(AddressOf setUseQualifiedRptVote))
            End If

            If Not mSystemBefore Then
                calls.Add(New SetPropatyCall(AddressOf setSumVoterAdd))
                calls.Add(New SetPropatyCall(AddressOf setZipCompress))
                calls.Add(New SetPropatyCall(AddressOf setOptimizeDB))
            End If

            ' Not binds tighter than And, so this reads as (Not mSystemBefore) And
            ' IsAdministrator(): administrators only, and only when mSystemBefore is False.
            If Not mSystemBefore And AppGlobal.User.IsAdministrator() Then
                calls.Add(New SetPropatyCall(AddressOf setRateShow))
                calls.Add(New SetPropatyCall(AddressOf setReplaceRetuen))
                calls.Add(New SetPropatyCall(AddressOf setReactivationCount))
                calls.Add(New SetPropatyCall(AddressOf setUseReportTempVote))
                calls.Add(New SetPropatyCall(AddressOf setUseReportRevised))
            End If

            ' Generic property rows for the general master are appended after every conditional
            ' setter.
            calls.Add(New SetPropatyCall(AddressOf SavePropertyRowsToGeneral))

            ' On success the whole working slot is committed, including settings whose setters
            ' were not in the list for this user or mode, so their working values become the
            ' baseline without being written. On failure nothing is committed and the working
            ' values remain for another attempt.
            exError = ActionSavePropaty(dbOperate, calls)
            If exError Is Nothing Then
                propertyValuesCopy(1, 0)
            End If
            ' The list is cleared before the error is rethrown, so cleanup runs on both paths.
            calls.Clear()
            calls = Nothing
            If exError IsNot Nothing Then Throw exError

            ' The terminal is updated only after a successful write. SystemKindConfig is also set
            ' here, which GetSetting does not do.
            If AppGlobal.Terminal IsNot Nothing Then AppGlobal.Terminal.SystemNameKind = SystemNameKind
            TerminalSetting.SystemNameKindConfig = SystemNameKind
            TerminalSetting.SystemKindConfig = SystemKind
        End Sub

        ''' <summary>受付設定を保存する</summary>
        Public Sub SaveSettingAccept(ByRef dbOperate As Database)
            ' Saves the accept-screen settings. It follows the same role and mSystemBefore gating,
            ' and the same commit-all-on-success rule, as SaveSetting.
            Dim exError As MessageDialogErrorException = Nothing
            Dim calls As New ArrayList()

            ' The accept text settings come from the first query in GetSetting, and only
            ' administrators write them.
            If AppGlobal.User.IsAdministrator() Then
                calls.Add(New SetPropatyCall(AddressOf setAcceptTextVote))
                calls.Add(New SetPropatyCall(AddressOf setAcceptTextBook))
                calls.Add(New SetPropatyCall(AddressOf setAcceptTextPage))
                calls.Add(New SetPropatyCall(AddressOf setAcceptTextLine))
                calls.Add(New SetPropatyCall(AddressOf setAcceptTextSex))
                calls.Add(New SetPropatyCall(AddressOf setAcceptTextElect))
            End If

            calls.Add(New SetPropatyCall(AddressOf setAcceptClear))
            calls.Add(New SetPropatyCall(AddressOf setAcceptSearchMax))
            calls.Add(New SetPropatyCall(AddressOf setAcceptKanaText))
            calls.Add(New SetPropatyCall(AddressOf setAcceptNeedDeputy))
            calls.Add(New SetPropatyCall(AddressOf setAcceptNeedWitness))
            calls.Add(New SetPropatyCall(AddressOf setAcceptHistoryCount))
            calls.Add(New SetPropatyCall(AddressOf setAcceptSound))
            calls.Add(New SetPropatyCall(AddressOf setAcceptLevelDayChange))
            calls.Add(New SetPropatyCall(AddressOf setAcceptClearAttention))
            calls.Add(New SetPropatyCall(AddressOf setAcceptShowMessage))
            calls.Add(New SetPropatyCall(AddressOf setAcceptVotePrintEnabled))
            calls.Add(New SetPropatyCall(AddressOf setAcceptWideButtonEnabled))
            calls.Add(New SetPropatyCall(AddressOf setAcceptTransMessage))
            calls.Add(New SetPropatyCall(AddressOf setAcceptUseBackground))
            calls.Add(New SetPropatyCall(AddressOf setAcceptChangeViewIgnoreLevel))
            calls.Add(New SetPropatyCall(AddressOf setAcceptUseKeyFocus))
            calls.Add(New SetPropatyCall(AddressOf setAcceptShowPollingPlace))
            calls.Add(New SetPropatyCall(AddressOf setAcceptShowTownName))
            calls.Add(New SetPropatyCall(AddressOf setAcceptAfterMsg))
            calls.Add(New SetPropatyCall(AddressOf setUseFamilyBarcode))
            calls.Add(New SetPropatyCall(AddressOf setUseTerminalRestriction))
            calls.Add(New SetPropatyCall(AddressOf setAcceptUseConditionKanjisimei))
            calls.Add(New SetPropatyCall(AddressOf setShowPersonNumberBefore))
            calls.Add(New SetPropatyCall(AddressOf setAcceptUseNameTextFit))
            calls.Add(New SetPropatyCall(AddressOf setAcceptSearchAddress))
            ' setAbsenceLapseImmediately is also in SaveSetting's common list, so either save
            ' writes it.
            calls.Add(New SetPropatyCall(AddressOf setAbsenceLapseImmediately))
            calls.Add(New SetPropatyCall(AddressOf setAcceptMovedNoneMessage))
            calls.Add(New SetPropatyCall(AddressOf setAcceptConfirmDeputy))
            calls.Add(New SetPropatyCall(AddressOf setVoteNumRate))

            ' A second administrator-only group, placed after the common accept settings.
            If AppGlobal.User.IsAdministrator() Then
                calls.Add(New SetPropatyCall(AddressOf setAcceptFamlyCodeUse))
                calls.Add(New SetPropatyCall(AddressOf setAcceptExecuteDay))
            End If

            ' These setters are added for every user.
            calls.Add(New SetPropatyCall(AddressOf setAcceptTicket))
            calls.Add(New SetPropatyCall(AddressOf setAcceptShowSingle))
            calls.Add(New SetPropatyCall(AddressOf setPersonalColorM))
            calls.Add(New SetPropatyCall(AddressOf setPersonalColorF))
            calls.Add(New SetPropatyCall(AddressOf setAcceptDeputyByList))
            calls.Add(New SetPropatyCall(AddressOf setAcceptDeputySetCommon))
            calls.Add(New SetPropatyCall(AddressOf setAcceptShowOfficialAddress))

            ' Several setters here, such as the stay and home customer barcode settings and
            ' setAbsenceSailorNotUseDoc, also appear in SaveSetting's mSystemBefore block.
            If mSystemBefore Then
                calls.Add(New SetPropatyCall(AddressOf setAcceptUnitAction))
                calls.Add(New SetPropatyCall(AddressOf setPrintOathButtonBefore))
                calls.Add(New SetPropatyCall(AddressOf setPrintOathButtonAbsent))
                calls.Add(New SetPropatyCall(AddressOf setAcceptBefAgeBefore))
                calls.Add(New SetPropatyCall(AddressOf setAcceptAftAgeAbsent))
                calls.Add(New SetPropatyCall(AddressOf setBeforeShiftAbsence))
                calls.Add(New SetPropatyCall(AddressOf setCheckRegisteredDate))
                calls.Add(New SetPropatyCall(AddressOf setAcceptStayCustommerBarCode))
                calls.Add(New SetPropatyCall(AddressOf setAcceptHomeCustommerBarCode))
                calls.Add(New SetPropatyCall(AddressOf setAbsenceSailorNotUseDoc))
                calls.Add(New SetPropatyCall(AddressOf setAcceptVoteReason45Message))
            End If

            ' Added only when mSystemBefore is False, the opposite case to the block above.
            If Not mSystemBefore Then
                calls.Add(New SetPropatyCall(AddressOf setAcceptExecuteUseDefault))
                calls.Add(New SetPropatyCall(AddressOf setAcceptDateNoCheck))
                calls.Add(New SetPropatyCall(AddressOf setAcceptUseVoteSum))
            End If

            ' The accept-specific generic property rows are appended last.
            calls.Add(New SetPropatyCall(AddressOf SavePropertyRowsToGeneral_Accept))

            ' Success commits every working value, not just the accept settings, exactly as in
            ' SaveSetting. No terminal values are pushed after this save.
            exError = ActionSavePropaty(dbOperate, calls)
            If exError Is Nothing Then
                propertyValuesCopy(1, 0)
            End If
            calls.Clear()
            calls = Nothing
            If exError IsNot Nothing Then Throw exError
        End Sub

#End Region

    End Class
End Namespace
