' Holds the settings of the system in three ways: two-slot arrays, flags kept as DataRows from the
' 汎用マスタ table, and a name kept as a DataRow from the SENCOM table. In the array-backed properties
' shown, getters read slot 0 and setters fill slot 1. Each row-backed key gives a property name,
' the row's coordinates (ID and CodeI, or c_id, c_key and c_skey) and the column that holds the
' value. LoadPropertyRowsFromGeneral and LoadPropertyRowsFromSencom fill the shared params
' dictionary from loaded tables, the typed properties read and write through it, and the Save
' functions turn rows into SQL text run by ExecuteSql. Getters prefer a row's original version, so
' a value set on a loaded row shows only after RefreshPropertyRows accepts the change, while
' RevertPropertyRows rolls changes back.
Imports System.Data.Common

Namespace Mirenia
Partial Public Class SystemSetting
    Inherits SettingBasis

    ''' <summary>
    ''' Every row-backed general key, used for name lookup and for loading. InitializeGeneralKeys
    ''' fills it once, together with the next two lists, which split the same keys into the system
    ''' set and the accept set that are saved separately.
    ''' </summary>
    Private GeneralKeys As New List(Of GeneralParamKey)
    Private GeneralKeys_System As New List(Of GeneralParamKey)
    Private GeneralKeys_Accept As New List(Of GeneralParamKey)
    ''' <summary>
    ''' Caches behind ThroughGeneralKeys and ThroughGeneralKeysAccept; Nothing means the array has
    ''' not been built yet.
    ''' </summary>
    Private _throughGeneralKeys As GeneralParamKey() = Nothing
    Private _throughGeneralKeysAccept As GeneralParamKey() = Nothing

    ''' <summary>
    ''' The only SENCOM-backed key. MayorName lives in the row with c_id "1A", c_key "1" and c_skey
    ''' "1", and its value is read from and written to column c_data.
    ''' </summary>
    Private SencomKeys As SencomParamKey() = { _
        New SencomParamKey With { _
            .Name = "MayorName", _
            .c_id = "1A", _
            .c_key = "1", .c_skey = "1", _
            .ValueColumn = "c_data" _
        } _
    }
    ''' <summary>
    ''' Maps a property name to its DataRow for both general and SENCOM keys. A name must not repeat
    ''' across both key sets, or one key's row would replace the other's. A name with no entry makes
    ''' its getter return the default.
    ''' </summary>
    Private params As New Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Tables that own rows created for keys with no stored row. Each is either cloned from the
    ''' loaded table or fetched with TOP 1 and emptied, so only the column layout is kept.
    ''' </summary>
    Private generalSchema As DataTable
    Private sencomSchema As DataTable

#Region "宣誓書欄（単票）タスクと出力用配列"
    ''' <summary>
    ''' Each array declared with upper bound 1 has two slots, index 0 and index 1.
    ''' </summary>
    Private mYukenInExecutionDay(1) As Boolean
    Private mEndmessage(1) As Boolean
    Private mAcceptStayUseWord(1) As Boolean
    Private mAcceptPostUseWord(1) As Boolean

    Private mExpandWitness(1) As Boolean
    Private mEnablePrintJiyuSisetsu(1) As Boolean
    Private mAcceptStayCustommerBarCD(1) As Boolean
    Private mAcceptHomeCustommerBarCD(1) As Boolean
    Private mAcceptPostCustommerBarCD(1) As Boolean
    Private mYukenReportVertical(1) As Boolean
    Private mYukenReportBaseTitleL(1) As String
    Private mYukenReportBaseTitleR(1) As String
    Private mYukenReportHostCaption(1) As String
    Private mAbsenceSailorNotUseDoc(1) As Boolean
    Private mOfficialSealTypeCount(1) As Short
    Private mYukenReportPartForVoted(1) As Boolean
    Private mPrintCountByPoll(1) As Boolean
    Private mHideSex(1) As Boolean
    Private mAcceptVoteReason45Message(1) As Boolean
    Private mYukenRenkei(1) As Boolean
#End Region

    ''' <summary>
    ''' These are declared without bounds, so each stays Nothing until an array is assigned, and
    ''' indexing one before that throws NullReferenceException.
    ''' </summary>
    Private mPlaceAddCodeTown As Integer()
    Private mPlaceAddCodeNum1 As Integer()
    Private mPlaceAddCodeNum2 As Integer()
    Private mPlaceAddCodeNum3 As Integer()
    Private mPlaceRelationCode As Integer()
    Private mPlaceFamilyCode As Integer()
    Private mPlacePollsCode As Integer()
    Private mCodeLenAccept As Integer()
    Private mCodeLenConstituency As Integer()
    Private mCodeLenCounting As Integer()
    Private mCodeLenCommonPolls As Integer()
    Private mPlaceHomeCode As Integer()
    Private mPlaceHomeCode1 As Integer()
    Private mPlaceHomeCode2 As Integer()
    Private mCodeLenAssociation As Integer()
    Private mSystemData As SystemDataKind()
    Private mReplacePenaltyText As String()
    Private mReplacePenalty As Boolean()
    Private mDefaultVoteCode As String()
    Private mBarcodeUseElectionID As UseIDKind()
    Private mBarcodeCharBefore As String()
    Private mBarcodeCharAfter As String()
    Private mForMnthErsn As Boolean()
    Private mAcceptTicket As Boolean()
    Private mPrtDateFormat As String()
    Private mPrtDateFormatS As String()
    Private mRevision As Boolean()
    Private mRelationSystemCode As Integer()
    Private mRelationHostCode As Integer()
    Private mInvalidProcess As Boolean()
    Private mWayOfNoElection As WayOfNoElectionKind()
    Private mAcceptOversea As AcceptOverseaKind()
    Private mUsePasswordZip As UsePasswordZipKind()
    Private mBarcodeCount As Boolean()
    Private mSearchElectorList As Boolean()
    Private mRevisionPath As String()
    Private mAutoRestor As Boolean()
    Private mAcceptShowSingle As Boolean()
    Private mPersonalColorM As Color()
    Private mPersonalColorF As Color()
    Private mAcceptDeputyByList As Boolean()
    Private mFourMonthsByList As Boolean()
    Private mAcceptDeputySetCommon As Boolean()
    Private mAcceptShowOfficialAddress As Boolean()
    Private mExecuteDayMode As Boolean()
    Private mAcceptClear As AcceptClearKind()
    Private mAcceptSearchMax As Integer()
    Private mAcceptKanaText As AcceptKanaTextKind()
    Private mAcceptNeedDeputy As Boolean()
    Private mAcceptNeedWitness As Boolean()
    Private mAcceptHistoryCount As Integer()
    Private mAcceptSoundKind As SoundKind()
    Private mAcceptSoundPath As String()
    Private mSingleSignOn As Boolean()
    Private mSingleSignOnID As String()
    Private mAcceptLevelDayChange As Integer()
    Private mAcceptLevelDoReject As Integer()
    Private mAcceptAutoPrintTicket As Boolean()
    Private mAcceptClearAttention As Boolean()
    Private mAcceptShowMessage As Boolean()
    Private mAcceptShowDayAttention As Boolean()
    Private mAcceptVotePrintEnabled As Integer()
    Private mAcceptWideButtonEnabled As Boolean()
    Private mAcceptTransMessage As Boolean()
    Private mAcceptTransDate As Date()
    Private mAcceptUseBackground As Boolean()
    Private mAcceptChangeViewIgnoreLevel As Boolean()
    Private mAcceptUseTabFocus As Boolean()
    Private mAcceptUseEnterFocus As Boolean()
    Private mAcceptShowPollingPlace As Boolean()
    Private mAcceptShowTownName As Boolean()
    Private mAcceptAfterMsg As Boolean()
    Private mUseExcelReport As Boolean()
    Private mXLSPrevToSave As Boolean()
    Private mUseFamilyBarcode As Boolean()
    Private mUseTerminalRestriction As Boolean()
    Private mDefaultReturnCode As String()
    Private mAcceptUseConditionKanjisimei As Boolean()
    Private mAcceptUseNameTextFit As Boolean()
    Private mAcceptSearchAddress As Boolean()
    Private mWordCommitieOnLabel As Boolean()
    Private mSearchForOnlyWard As Boolean()
    Private mUseAbsenceVotingDay As Boolean()
    Private mBA7nRemovalTime As Integer()
    Private mAbsenceLapseImmediately As Boolean()
    Private mAcceptMovedNoneMessage As Boolean()
    Private mAcceptConfirmDeputy As Boolean()
    Private mAcceptUnitAction As Boolean()
    Private mAcceptPrintSendLabel As Boolean()
    Private mAcceptPrintAddressLabel As Boolean()
    Private mAcceptPrintCertificateHome As Boolean()
    Private mAcceptPrintSendStay As Boolean()
    Private mAcceptPrintSendInstitution As Boolean()
    Private mAcceptPrintSendPost As Boolean()
    Private mDivideDefaultAll As Boolean()
    Private mDivideDefaultDouble As Boolean()
    Private mDivideDefaultName1 As String()
    Private mDivideDefaultName2 As String()
    Private mAcceptReasonEnterAction As Boolean()
    Private mAcceptUseCountPrint As Boolean()
    Private mPrintOathButtonBefore As Boolean()
    Private mPrintOathButtonAbsent As Boolean()
    Private mAcceptBefAgeBefore As Boolean()
    Private mAcceptAftAgeAbsent As Boolean()
    Private mShowPersonNumberBefore As Boolean()
    Private mDivRequestVersion As String()
    Private mLinkOtherDB As LinkOtherDBKind()
    Private mAcceptHomeReadBarcode As Boolean()
    Private mAbridListTitle As Boolean()
    Private mAcceptPrintEnvelope As Boolean()
    Private mFacilitiesVoteList As Boolean()
    Private mSendInstitutionBDay As Boolean()
    Private mPrintCounter As Boolean()
    Private mAutoPrintOathBefore As Boolean()
    Private mAutoPrintOathAbsent As Boolean()
    Private mCheckRegisteredDate As Boolean()
    Private mUseRemoteApp As Boolean()
    Private mSumVoterAddBefore As Boolean()
    Private mSumVoterAddAbsent As Boolean()
    Private mAcceptExecuteUseDefault As Boolean()
    Private mAcceptDateNoCheck As Boolean()
    Private mAcceptUseVoteSum As Boolean()
    Private mVoteNumRate As VoteViewKind()
    Private mZipCompress As Boolean()
    Private mCustomCode As String()
    Private mCustomCodeUse As Boolean()
    Private mAcceptFamlyCodeUse As Boolean()
    Private mPluralWard As Boolean()
    Private mErasedCanVote As Boolean()
    Private mTransAddVoter As Boolean()
    Private mCounterUseBefore As Boolean()
    Private mCounterUseAbsent As Boolean()
    Private mTransPrefAddVoter As TransPrefAddVoterKind()
    Private mAcceptExecuteDay As AcceptExecuteDayKind()
    Private mAcceptPlaceExecuteDay As Integer()
    Private mAcceptTextExecuteDay As String()
    Private mLoginPasswordOmit As Boolean()
    Private mErrorLogDirPath As String()
    Private mAcceptReissueAndVote As Boolean()
    Private mAcceptAbsentDifferentAttr As Boolean()
    Private mSystemNameKind As SystemNameKindKind()
    Private mActionLogFormat As Integer()
    Private mBackgroundLogDirPath As String()
    Private mDisregardAfterExecution As Boolean()
    Private mSubtractCountRetuen As Integer()
    Private mUseReportReasonTotal As Boolean()
    Private mUseAnotherPaperRptVote As Integer()
    Private mUseQualifiedRptVote As Boolean()
    Private mBeforeShiftAbsence As Boolean()
    Private mRateShow As RateShowKind()
    Private mReplaceRetuenText As String()
    Private mReplaceRetuen As Boolean()
    Private mReactivationCount As Integer()
    Private mUseReportTempVote As Boolean()
    Private mUseReportRevised As Boolean()
    Private mOptimizeDB As Boolean()
    Private mBarLabelRptName As String()
    Private mAtenaLabelRptName As String()
    Private mKSenseiLabelRptName As String()
    Public AutoAccept As Boolean = False
    Private mSystemKind As SystemKindKind()

    ''' <summary>
    ''' Builds the five system general keys on first use. ID and CodeI together pick the row, and
    ''' DataI is the column that holds the value. OutputOpeLogToDB takes its ID from WKUn0 with
    ''' leading and trailing single quotes trimmed; the other keys use the literal "WKU00".
    ''' </summary>
    Private ReadOnly Property ThroughGeneralKeys As GeneralParamKey()
        Get
            If _throughGeneralKeys Is Nothing Then
                _throughGeneralKeys = { _
                    New GeneralParamKey With {.Name = "ZipCodeSearchRerated", .ID = "WKU00", .CodeI = 31, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "MarkVotedColor", .ID = "WKU00", .CodeI = 32, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "HasYubinDeliveryEnd", .ID = "WKU00", .CodeI = 37, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "UseDeliveryKanriNo", .ID = "WKU00", .CodeI = 38, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "OutputOpeLogToDB", .ID = WKUn0.Trim("'"c), .CodeI = 40, .ValueColumn = "DataI"} _
                }
            End If
            Return _throughGeneralKeys
        End Get
    End Property

    ''' <summary>
    ''' Builds the six accept keys on first use, in the same way. It is exposed as IEnumerable but
    ''' backed by an array, which AddRange in InitializeGeneralKeys copies into the lists.
    ''' BarcodeDirectAccept takes its ID from WKUn0 with single quotes trimmed.
    ''' </summary>
    Private ReadOnly Property ThroughGeneralKeysAccept As IEnumerable(Of GeneralParamKey)
        Get
            If _throughGeneralKeysAccept Is Nothing Then
                _throughGeneralKeysAccept = { _
                    New GeneralParamKey With {.Name = "BarcodeDirectAccept", .ID = WKUn0.Trim("'"c), .CodeI = 39, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "OnLoadForcusControl", .ID = "WKU00", .CodeI = 33, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "AcceptDefaultRequest", .ID = "WKU00", .CodeI = 34, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "AcceptDefaultDelivery", .ID = "WKU00", .CodeI = 35, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "AcceptShowCityFrom", .ID = "WKU00", .CodeI = 41, .ValueColumn = "DataI"}, _
                    New GeneralParamKey With {.Name = "AcceptNoTicketAlart", .ID = "WKU00", .CodeI = 36, .ValueColumn = "DataI"} _
                }
            End If
            Return _throughGeneralKeysAccept
        End Get
    End Property

    ''' <summary>
    ''' Flags like this one are stored as Short in DataI: True writes 1 and False writes 0. Only a
    ''' stored 1 reads back as True, so a stored 2 reads as False. With no row or a null value, the
    ''' getter uses the default 0 and returns False.
    ''' </summary>
    Public Property ZipCodeSearchRerated() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("ZipCodeSearchRerated", 0) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("ZipCodeSearchRerated", CShort(If(value, 1, 0)))
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw Short. With no row or a null value the result is 256.
    ''' </summary>
    Public Property BarcodeDirectAccept() As Short
        Get
            Return getGeneralRowProperty(Of Short)("BarcodeDirectAccept", 256)
        End Get
        Set(ByVal value As Short)
            setGeneralRowProperty(Of Short)("BarcodeDirectAccept", value)
        End Set
    End Property

    ''' <summary>
    ''' Exposes a Short column as text: the getter turns the stored value, or the default 2, into a
    ''' string such as "2". The setter stores only text that Short.TryParse accepts, so "abc" or
    ''' "40000" (above 32767) is ignored and the row keeps its old value.
    ''' </summary>
    Public Property AcceptDefaultRequest() As String
        Get
            Return getGeneralRowProperty(Of Short)("AcceptDefaultRequest", 2).ToString()
        End Get
        Set(ByVal value As String)
            Dim parsed As Short
            If Short.TryParse(value, parsed) Then setGeneralRowProperty(Of Short)("AcceptDefaultRequest", parsed)
        End Set
    End Property

    ''' <summary>
    ''' Same text wrapper as AcceptDefaultRequest, with default 1 when nothing is stored.
    ''' </summary>
    Public Property AcceptDefaultDelivery() As String
        Get
            Return getGeneralRowProperty(Of Short)("AcceptDefaultDelivery", 1).ToString()
        End Get
        Set(ByVal value As String)
            Dim parsed As Short
            If Short.TryParse(value, parsed) Then setGeneralRowProperty(Of Short)("AcceptDefaultDelivery", parsed)
        End Set
    End Property

    Public Property HasYubinDeliveryEnd() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("HasYubinDeliveryEnd", 0) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("HasYubinDeliveryEnd", CShort(If(value, 1, 0)))
        End Set
    End Property

    Public Property MarkVotedColor() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("MarkVotedColor", 0) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("MarkVotedColor", CShort(If(value, 1, 0)))
        End Set
    End Property

    Public Property UseDeliveryKanriNo() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("UseDeliveryKanriNo", 0) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("UseDeliveryKanriNo", CShort(If(value, 1, 0)))
        End Set
    End Property

    ''' <summary>
    ''' Converts the stored Short to AcceptClearKind with Enum.ToObject, using default 1. A number
    ''' that no enum member defines still comes back as that numeric value instead of failing.
    ''' </summary>
    Public Property OnLoadForcusControl() As AcceptClearKind
        Get
            Return CType([Enum].ToObject(GetType(AcceptClearKind), getGeneralRowProperty(Of Short)("OnLoadForcusControl", 1)), AcceptClearKind)
        End Get
        Set(ByVal value As AcceptClearKind)
            setGeneralRowProperty(Of Short)("OnLoadForcusControl", CShort(value))
        End Set
    End Property

    Public Property OutputOpeLogToDB() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("OutputOpeLogToDB", 0) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("OutputOpeLogToDB", CShort(If(value, 1, 0)))
        End Set
    End Property

    Public Property AcceptNoTicketAlart() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("AcceptNoTicketAlart", 0) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("AcceptNoTicketAlart", CShort(If(value, 1, 0)))
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other flags here, this one reads as True when nothing is stored.
    ''' </summary>
    Public Property AcceptShowCityFrom() As Boolean
        Get
            Return getGeneralRowProperty(Of Short)("AcceptShowCityFrom", 1) = 1
        End Get
        Set(ByVal value As Boolean)
            setGeneralRowProperty(Of Short)("AcceptShowCityFrom", CShort(If(value, 1, 0)))
        End Set
    End Property

    ''' <summary>
    ''' The Any check makes the body run only once, so later calls do not add the same keys again.
    ''' GetGeneralKey and LoadPropertyRowsFromGeneral both call this method. Until one of them has
    ''' run, GeneralKeys_System and GeneralKeys_Accept are empty, and a save over either list writes
    ''' nothing and returns True.
    ''' </summary>
    Private Sub InitializeGeneralKeys()
        If Not GeneralKeys.Any() Then
            GeneralKeys.AddRange(ThroughGeneralKeys)
            GeneralKeys.AddRange(ThroughGeneralKeysAccept)
            GeneralKeys_System.AddRange(ThroughGeneralKeys)
            GeneralKeys_Accept.AddRange(ThroughGeneralKeysAccept)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first key whose Name matches. With no match, FirstOrDefault gives the type's
    ''' default value, and callers test that value's Name before using it.
    ''' </summary>
    Private Function GetGeneralKey(ByVal propertyName As String) As GeneralParamKey
        InitializeGeneralKeys()
        Return GeneralKeys.FirstOrDefault(Function(k) k.Name = propertyName)
    End Function

    Private Function GetSencomKey(ByVal propertyName As String) As SencomParamKey
        Return SencomKeys.FirstOrDefault(Function(k) k.Name = propertyName)
    End Function

    ''' <summary>
    ''' AcceptChanges makes each row's current values its original values and marks the row
    ''' Unchanged. Getters prefer the original version, so from here on they return the values set
    ''' since the last load or refresh.
    ''' </summary>
    Private Sub RefreshPropertyRows()
        For Each row As DataRow In params.Values
            row.AcceptChanges()
        Next
    End Sub

    ''' <summary>
    ''' Rolls set values back to their original version. Rows in the Added state are skipped,
    ''' because RejectChanges on an Added row removes it from its table and leaves it Detached, and
    ''' both save loops skip Detached rows.
    ''' </summary>
    Private Sub RevertPropertyRows()
        For Each row As DataRow In params.Values
            If row.RowState <> DataRowState.Added Then
                row.RejectChanges()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a general key's value through params. An unknown name, or a key with no row, yields
    ''' defaultVal.
    ''' </summary>
    Private Function getGeneralRowProperty(Of TSource)(ByVal propertyName As String, ByVal defaultVal As TSource) As TSource
        Dim key As GeneralParamKey = GetGeneralKey(propertyName)
        Return getRowProperty(Of TSource)(key, defaultVal)
    End Function

    Private Function getSencomRowProperty(Of TSource)(ByVal propertyName As String, ByVal defaultVal As TSource) As TSource
        Dim key As SencomParamKey = GetSencomKey(propertyName)
        Return getRowProperty(Of TSource)(key, defaultVal)
    End Function

    ''' <summary>
    ''' Writes a value for a general key and creates the key's row on the first write. An unknown
    ''' name returns without changing anything.
    ''' </summary>
    Private Sub setGeneralRowProperty(Of TSource)(ByVal propertyName As String, ByVal value As TSource)
        Dim key As GeneralParamKey = GetGeneralKey(propertyName)
        If String.IsNullOrEmpty(key.Name) Then Return
        Dim row As DataRow = Nothing
        If Not String.IsNullOrEmpty(key.Name) AndAlso params.ContainsKey(key.Name) Then row = params(key.Name)
        If row Is Nothing Then
            ' If no table has been loaded yet, one database round trip fetches the column layout
            ' of 汎用マスタ. The fetched rows are then cleared so that only the schema remains.
            If generalSchema Is Nothing Then
                generalSchema = AppGlobal.DB.GetDataTable("SELECT TOP 1 * FROM 汎用マスタ", Nothing)
                generalSchema.Rows.Clear()
            End If
            ' The new row takes ID and CodeI from the key and is added to the table in the Added
            ' state, so it has no original version and getters return its value at once. Storing
            ' it in params lets later sets reuse the row.
            row = GetNewGeneralRow(generalSchema, key.ID, key.CodeI)
            generalSchema.Rows.Add(row)
            params(key.Name) = row
        End If
        If row IsNot Nothing Then row.SetField(Of TSource)(key.ValueColumn, value)
    End Sub

    ''' <summary>
    ''' Same flow as setGeneralRowProperty, but for SENCOM keys: the row is keyed by c_id, c_key and
    ''' c_skey and created in sencomSchema, which is taken from the SENCOM table's layout.
    ''' </summary>
    Private Sub setSencomRowProperty(Of TSource)(ByVal propertyName As String, ByVal value As TSource)
        Dim key As SencomParamKey = GetSencomKey(propertyName)
        If String.IsNullOrEmpty(key.Name) Then Return
        Dim row As DataRow = Nothing
        If Not String.IsNullOrEmpty(key.Name) AndAlso params.ContainsKey(key.Name) Then row = params(key.Name)
        If row Is Nothing Then
            If sencomSchema Is Nothing Then
                sencomSchema = AppGlobal.DB.GetDataTable("SELECT TOP 1 * FROM SENCOM", Nothing)
                sencomSchema.Rows.Clear()
            End If
            row = GetNewSencomRow(sencomSchema, key.c_id, key.c_key, key.c_skey)
            sencomSchema.Rows.Add(row)
            params(key.Name) = row
        End If
        If row IsNot Nothing Then row.SetField(Of TSource)(key.ValueColumn, value)
    End Sub

    ''' <summary>
    ''' Finds the row for a key and passes it to the column reader. It returns defaultVal when the
    ''' key's Name is Nothing or params holds no row for that name.
    ''' </summary>
    Private Function getRowProperty(Of TSource)(ByVal propertyKey As IDataRowParamKey, ByVal defaultVal As TSource) As TSource
        If propertyKey.Name Is Nothing Then
            Return defaultVal
        Else
            Dim row As DataRow = Nothing
            If params.ContainsKey(propertyKey.Name) Then row = params(propertyKey.Name)
            If row Is Nothing Then
                Return defaultVal
            Else
                Return getRowProperty(Of TSource)(row, propertyKey.ValueColumn, defaultVal)
            End If
        End If
    End Function

    ''' <summary>
    ''' Prefers the row's original version when it exists and is not null, then the current version,
    ''' then defaultVal. Example: a flag loaded as 0 and then set to 1 leaves the row Modified with
    ''' original 0, so the getter keeps returning 0 until RefreshPropertyRows runs. A row created by
    ''' a set has no original version and returns 1 at once. If the original value is null but a
    ''' value has been set since, the current value is returned.
    ''' </summary>
    Private Function getRowProperty(Of TSource)(ByVal pRow As DataRow, ByVal columnName As String, ByVal defaultVal As TSource) As TSource
        Dim column As DataColumn = pRow.Table.Columns(columnName)
        If pRow.HasVersion(DataRowVersion.Original) Then
            If Not pRow.IsNull(column, DataRowVersion.Original) Then Return pRow.Field(Of TSource)(column, DataRowVersion.Original)
        End If
        If Not pRow.IsNull(column) Then
            Return pRow.Field(Of TSource)(column)
        Else
            Return defaultVal
        End If
    End Function

    ''' <summary>
    ''' Boolean form over a Short column: a True default becomes 1, and only a stored 1 reads as
    ''' True.
    ''' </summary>
    Private Function getRowProperty(ByVal pRow As DataRow, ByVal columnName As String, ByVal defaultVal As Boolean) As Boolean
        Dim value As Short = getRowProperty(Of Short)(pRow, columnName, CShort(If(defaultVal, 1, 0)))
        Return value = 1
    End Function

    ''' <summary>
    ''' Copies tblGeneral's columns into generalSchema, then looks for the row with the same ID and
    ''' CodeI for each general key. A found row is copied into generalSchema with ImportRow, but
    ''' params stores the row from tblGeneral itself, so later sets change that row. A key with no
    ''' row gets a new Added row in generalSchema. Once generalSchema is set, setGeneralRowProperty
    ''' does not need its schema query.
    ''' </summary>
    Private Sub LoadPropertyRowsFromGeneral(ByVal tblGeneral As DataTable)
        generalSchema = tblGeneral.Clone()
        InitializeGeneralKeys()
        For Each key As GeneralParamKey In GeneralKeys
            Dim row As DataRow = tblGeneral.AsEnumerable().FirstOrDefault( _
                Function(r) r.Field(Of String)("ID") = key.ID AndAlso r.Field(Of Byte)("CodeI") = key.CodeI)
            If row Is Nothing Then
                row = GetNewGeneralRow(generalSchema, key.ID, key.CodeI)
                generalSchema.Rows.Add(row)
            Else
                generalSchema.ImportRow(row)
            End If
            params(key.Name) = row
        Next
    End Sub

    ''' <summary>
    ''' SENCOM counterpart of LoadPropertyRowsFromGeneral. It matches rows on c_id, c_key and
    ''' c_skey, and the ImportRow and params behaviour is the same.
    ''' </summary>
    Private Sub LoadPropertyRowsFromSencom(ByVal tblSencom As DataTable)
        sencomSchema = tblSencom.Clone()
        For Each key As SencomParamKey In SencomKeys
            Dim row As DataRow = tblSencom.AsEnumerable().FirstOrDefault( _
                Function(r) r.Field(Of String)("c_id") = key.c_id AndAlso r.Field(Of String)("c_key") = key.c_key AndAlso r.Field(Of String)("c_skey") = key.c_skey)
            If row Is Nothing Then
                row = GetNewSencomRow(sencomSchema, key.c_id, key.c_key, key.c_skey)
                sencomSchema.Rows.Add(row)
            Else
                sencomSchema.ImportRow(row)
            End If
            params(key.Name) = row
        Next
    End Sub

    ''' <summary>
    ''' Returns a row not yet attached to any table, with only the key columns set. The value column
    ''' stays null, so while the row is still Added a save skips it.
    ''' </summary>
    Private Function GetNewGeneralRow(ByVal table As DataTable, ByVal id As String, ByVal CodeI As Byte) As DataRow
        Dim row As DataRow = table.NewRow()
        row.SetField(Of String)("ID", id)
        row.SetField(Of Byte)("CodeI", CodeI)
        Return row
    End Function

    Private Function GetNewSencomRow(ByVal table As DataTable, ByVal c_id As String, ByVal c_key As String, ByVal c_skey As String) As DataRow
        Dim row As DataRow = table.NewRow()
        row.SetField(Of String)("c_id", c_id)
        row.SetField(Of String)("c_key", c_key)
        row.SetField(Of String)("c_skey", c_skey)
        Return row
    End Function

    ''' <summary>
    ''' Saves only the five system keys.
    ''' </summary>
    Public Function SavePropertyRowsToGeneral(ByRef strComputerName As String, ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer) As Boolean
        Return SavePropertyRowsToGeneral(strComputerName, dbCommand, intRetryCount, GeneralKeys_System)
    End Function

    ''' <summary>
    ''' Saves only the six accept keys.
    ''' </summary>
    Public Function SavePropertyRowsToGeneral_Accept(ByRef strComputerName As String, ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer) As Boolean
        Return SavePropertyRowsToGeneral(strComputerName, dbCommand, intRetryCount, GeneralKeys_Accept)
    End Function

    ''' <summary>
    ''' For each key that has a row, sends ExecuteSql an update text limited by ID and CodeI
    ''' together with an insert text built from the same columns and values. Detached rows are
    ''' skipped, and so are Unchanged or Added rows whose value is null. Unchanged rows that hold a
    ''' value are written again, and Modified rows are always written, with a null becoming NULL. A
    ''' failed key sets the result to False, but the loop still tries the remaining keys.
    ''' </summary>
    Friend Function SavePropertyRowsToGeneral(ByRef strComputerName As String, ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer, ByVal KeyList As IEnumerable(Of GeneralParamKey)) As Boolean
        Dim whereFormat As String = "[ID]='{0}' AND [CodeI]={1}"
        Dim columns As String() = {"ID", "CodeI", ""}
        Dim values(2) As String
        Dim result As Boolean = True
        For Each key As GeneralParamKey In KeyList
            Dim row As DataRow = Nothing
            If params.ContainsKey(key.Name) Then row = params(key.Name)
            If row IsNot Nothing Then
                Select Case row.RowState
                    Case DataRowState.Detached
                        Continue For
                    Case DataRowState.Unchanged, DataRowState.Added
                        If row.IsNull(key.ValueColumn) Then
                            Continue For
                        End If
                End Select
                ' Example: ZipCodeSearchRerated set to True gives columns ID, CodeI and DataI,
                ' values 'WKU00', 31 and 1, and the where text [ID]='WKU00' AND [CodeI]=31. The
                ' value is inserted as plain text without quotes.
                columns(2) = key.ValueColumn
                values(0) = "'" & key.ID & "'"
                values(1) = key.CodeI.ToString()
                values(2) = If(row.IsNull(key.ValueColumn), "NULL", row(key.ValueColumn).ToString())
                If Not ExecuteSql(dbCommand, intRetryCount, _
                                    GetSqlTextForUpdateG(columns, values, String.Format(whereFormat, key.ID, key.CodeI)), _
                                    GetSqlTextForInsertG(columns, values), _
                                    Nothing) Then result = False
            End If
        Next
        columns = Nothing
        values = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Writes the SENCOM-backed values in the same way as the general save, with the same skip
    ''' rules and the same result handling. For each key it rebuilds the columns and values: c_id
    ''' always, then c_key and c_skey only when they are non-empty. Each of these is also added to
    ''' the where text, followed by the value column.
    ''' </summary>
    Friend Function SavePropertyRowsToSencom(ByRef strComputerName As String, ByRef dbCommand As DbCommand(), ByRef intRetryCount As Integer) As Boolean
        Dim whereFormat As String = "[c_id]='{0}'"
        Dim columns As New List(Of String)(4)
        Dim values As New List(Of String)(4)
        Dim result As Boolean = True
        For Each key As SencomParamKey In SencomKeys
            Dim row As DataRow = Nothing
            If params.ContainsKey(key.Name) Then row = params(key.Name)
            If row IsNot Nothing Then
                Select Case row.RowState
                    Case DataRowState.Detached
                        Continue For
                    Case DataRowState.Unchanged, DataRowState.Added
                        If row.IsNull(key.ValueColumn) Then
                            Continue For
                        End If
                End Select
                columns.Clear()
                values.Clear()
                columns.Add("c_id")
                values.Add(GetSqlStringValue(key.c_id))
                If Not String.IsNullOrEmpty(key.c_key) Then
                    whereFormat = whereFormat & " AND [c_key]=" & GetSqlStringValue(key.c_key)
                    columns.Add("c_key")
                    values.Add(GetSqlStringValue(key.c_key))
                End If
                If Not String.IsNullOrEmpty(key.c_skey) Then
                    whereFormat = whereFormat & " AND [c_skey]=" & GetSqlStringValue(key.c_skey)
                    columns.Add("c_skey")
                    values.Add(GetSqlStringValue(key.c_skey))
                End If
                columns.Add(key.ValueColumn)
                ' String values are passed through GetSqlStringValue, and other types use their
                ' ToString text. A null value is DBNull, which is not a String, so it is written
                ' as NULL.
                Dim valueText As String = row(key.ValueColumn).ToString()
                If TypeOf row(key.ValueColumn) Is String Then valueText = GetSqlStringValue(valueText)
                values.Add(If(row.IsNull(key.ValueColumn), "NULL", valueText))
                Dim columnArray As String() = columns.ToArray()
                Dim valueArray As String() = values.ToArray()
                ' String.Format puts c_id into the {0} placeholder of the where text. For
                ' MayorName the columns are c_id, c_key, c_skey and c_data.
                If Not ExecuteSql(dbCommand, intRetryCount, _
                                    GetSqlTextForUpdateS(columnArray, valueArray, String.Format(whereFormat, key.c_id)), _
                                    GetSqlTextForInsertS(columnArray, valueArray), _
                                    Nothing) Then result = False
            End If
        Next
        columns = Nothing
        values = Nothing
        Return result
    End Function

#Region "コンストラクタ"
    Public Const DEFAULT_PERSONAL_COLOR_M As Integer = &HFF00B7EF
    Public Const DEFAULT_PERSONAL_COLOR_F As Integer = &HFFE51D9B

    Public Const CanAdvanceAbsent As Boolean = False '不在者投票当日期日前投票は出来ない

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' Set first, so the mode flag is already in place when propertyValuesInitialize and
        ' propertyValuesSetDefault run.
        mSystemBefore = AppGlobal.SystemModeBefore
        '変数の初期化
        propertyValuesInitialize()
        mInitialzed = False
        'デフォルト値の設定
        propertyValuesSetDefault()
    End Sub
#End Region

#Region "フィールド"
    Private mSystemBefore As Boolean
    Private mInitialzed As Boolean
#End Region

#Region "プロパティ"
    ''' <summary>
    ''' Fixed at construction from AppGlobal.SystemModeBefore; later changes to that global are not
    ''' reflected here.
    ''' </summary>
    Public ReadOnly Property SystemBefore() As Boolean
        Get
            Return mSystemBefore
        End Get
    End Property
    Public ReadOnly Property Initialzed() As Boolean
        Get
            Return mInitialzed
        End Get
    End Property
#End Region

#Region "システムファイルデータ保持"
#Region "基礎団体"
#Region "都道府県地方対応予定"
    Private mPrefectureCode As String()
    Private mPrefectureName As String()
    Private mLocalCode As String()
    Private mLocalName As String()
    ''' <summary>
    ''' The getter reads slot 0 and the setter writes slot 1, so a read right after a set still
    ''' returns the old slot 0 value. The backing array must have at least two slots before either
    ''' accessor is used.
    ''' </summary>
    Public Property PrefectureCode() As String
        Get
            Return mPrefectureCode(0)
        End Get
        Set(ByVal value As String)
            mPrefectureCode(1) = value
        End Set
    End Property
    Public Property PrefectureName() As String
        Get
            Return mPrefectureName(0)
        End Get
        Set(ByVal value As String)
            mPrefectureName(1) = value
        End Set
    End Property
    Public Property LocalCode() As String
        Get
            Return mLocalCode(0)
        End Get
        Set(ByVal value As String)
            mLocalCode(1) = value
        End Set
    End Property
    Public Property LocalName() As String
        Get
            Return mLocalName(0)
        End Get
        Set(ByVal value As String)
            mLocalName(1) = value
        End Set
    End Property
#End Region
#Region "H24.5.21改正 アンケート対応"
#Region "選挙管理委員会委員長名"
    ''' <summary>
    ''' Uses the same two-slot pattern as PrefectureCode.
    ''' </summary>
    Private mChairpersonName As String()
    Public Property ChairpersonName() As String
        Get
            Return mChairpersonName(0)
        End Get
        Set(ByVal value As String)
            mChairpersonName(1) = value
        End Set
    End Property
#End Region
#Region "選挙長名(首長)"

    ''' <summary>
    ''' Unlike the neighbouring properties, this one reads and writes the SENCOM row's c_data column
    ''' through params and returns an empty string when there is no row or value. The
    ''' original-version rule applies, so a set on a loaded row shows only after
    ''' RefreshPropertyRows.
    ''' </summary>
    Public Property MayorName() As String
        Get
            Return getSencomRowProperty("MayorName", String.Empty)
        End Get
        Set(ByVal value As String)
            setSencomRowProperty("MayorName", value)
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Uses the same two-slot pattern: reads come from slot 0 and writes go to slot 1.
    ''' </summary>
    Private mChiefName As String()
    Public Property ChiefName() As String
        Get
            Return mChiefName(0)
        End Get
        Set(ByVal value As String)
            mChiefName(1) = value
        End Set
    End Property
#End Region
#End Region
#Region "入場券設定"
#Region "対象の投票所の選挙人数"
    ''' <summary>
    ''' Uses the same two-slot pattern: a value set here is not returned by the getter, which reads
    ''' slot 0.
    ''' </summary>
    Private mPlacePersonNumber As Integer()
    Public Property PlacePersonNumber() As Integer
        Get
            Return mPlacePersonNumber(0)
        End Get
        Set(ByVal value As Integer)
            mPlacePersonNumber(1) = value
        End Set
    End Property
#End Region
#End Region

#End Region

#Region "受付設定用プロパティ"

#Region "受付ガイダンスプロパティ"
#Region "投票名文字列"
    ''' <summary>
    ''' The guidance text properties below all read slot 0 and write slot 1 of their arrays.
    ''' </summary>
    Private mAcceptTextVote As String()
    Public Property AcceptTextVote() As String
        Get
            Return mAcceptTextVote(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextVote(1) = value
        End Set
    End Property
#End Region
#Region "帳名文字列"
    Private mAcceptTextBook As String()
    Public Property AcceptTextBook() As String
        Get
            Return mAcceptTextBook(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextBook(1) = value
        End Set
    End Property
#End Region
#Region "頁番号文字列"
    Private mAcceptTextPage As String()
    Public Property AcceptTextPage() As String
        Get
            Return mAcceptTextPage(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextPage(1) = value
        End Set
    End Property
#End Region
#Region "行番号文字列"
    Private mAcceptTextLine As String()
    Public Property AcceptTextLine() As String
        Get
            Return mAcceptTextLine(0)
        End Get
        Set(ByVal value As String)
            mAcceptTextLine(1) = value
        End Set
    End Property
#End Region
#Region "性別（男女）文字列"
    ''' <summary>
    ''' Declared without bounds and not exposed by any property here, so it holds whatever array is
    ''' assigned to it, or Nothing.
    ''' </summary>
    Private mAcceptTextSex As String()

#End Region
#Region "当選文字列"
    Private mAcceptTextElect As String()

#End Region
#End Region
#Region "印刷設定プロパティ"
#Region "投票表名称"
    Private mPaperTextName As String()

#End Region
#End Region
#Region "フォント設定プロパティ"
#Region "フォント名"
    Private mFontName As String()

#End Region
#End Region

#End Region

End Class
End Namespace
