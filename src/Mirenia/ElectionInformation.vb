' Loads the elections for the current system from the database, fills in codes and display names
' from three master tables, and serves them to the rest of the program. GetData must run first: it
' clears the list, reads the election table in execution-day, ID and kind order, and joins each
' row in memory to the kind, work-kind and list-kind masters. It keeps only rows whose list kind
' fits AppGlobal.System.SystemData and records whether all kept rows share one execution day and
' one list code. The getters then find records by ID or filter them, and return clones or
' CodeItemInteger items for display.
Option Explicit On
Option Strict On

Namespace Mirenia
    Public Class ElectionInformation
        ''' <summary>
        ''' Used when the stored voting age is missing, unreadable or negative.
        ''' </summary>
        Private Const DEFAULT_VOTING_AGE As Integer = 18

        ''' <summary>
        ''' ElectionData records kept by GetData in query order; the getters read from this list but
        ''' none of them changes it.
        ''' </summary>
        Private mElection As ArrayList                              '選挙情報
        ''' <summary>
        ''' Also Date.MinValue when nothing was kept; once reset during a load, it stays MinValue
        ''' for the rest of that load.
        ''' </summary>
        Private mOnlyExecuteDay As Date                             '(単独選挙）執行期日（複数選挙時はMinValue）
        ''' <summary>
        ''' Code text from the list-master row of the first kept election. It is emptied when a
        ''' later kept election has a different code, and stays empty if the first election had no
        ''' master row.
        ''' </summary>
        Private mOnlyListKindCode As String                         '(単独選挙）名簿(選挙)区分

        ''' <summary>
        ''' Maps a target code to a default number: 1, 2, 3 or 13 give 12; 4 to 7 give 17; 8 or 9
        ''' give 9; 99 gives 14; any other value gives 7. Only Integer.MinValue returns
        ''' Integer.MinValue, so the unset sentinel passes through. Case clauses are checked from
        ''' top to bottom, so the "not MinValue" clause sees only values not listed earlier.
        ''' </summary>
        Public Shared Function GetDefaultNoticeBackCalc(ByVal intTarget As Integer) As Integer
            Select Case intTarget
                Case 1, 2, 3, 13
                    '特段な理由なし
                    Return 12
                Case 4, 5, 6, 7
                    '特段な理由なし
                    Return 17
                Case 8, 9
                    '特段な理由なし
                    Return 9
                Case 99
                    Return 14
                Case Is <> Integer.MinValue
                    Return 7
                Case Else
                    Return Integer.MinValue
            End Select
        End Function

        ''' <summary>
        ''' Gives 50 for the national referendum kind and ignores the second argument. Otherwise it
        ''' gives one more than the notice value. A negative or omitted notice value is replaced by
        ''' the default for the kind's number: a kind numbered 4 with nothing passed gives 17 + 1 =
        ''' 18, while passing 10 gives 11.
        ''' </summary>
        Public Shared Function GetDefaultEntryDateBackCalc(ByVal intTarget As ElectionKind, Optional ByVal intNoticeBackCalc As Integer = Integer.MinValue) As Integer
            Select Case intTarget
                Case ElectionKind.国民        '国民投票法
                    Return 50
                Case Else
                    If (intNoticeBackCalc < 0) Then
                        Return GetDefaultNoticeBackCalc(intTarget) + 1
                    Else
                        Return intNoticeBackCalc + 1
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Starts empty: until GetData loads records, the getters return empty arrays, Nothing or
        ''' empty strings.
        ''' </summary>
        Public Sub New()
            Me.mElection = New ArrayList
            Me.mOnlyExecuteDay = Date.MinValue
            Me.mOnlyListKindCode = String.Empty
        End Sub

        Public ReadOnly Property OnlyExecuteDay() As Date
            Get
                Return Me.mOnlyExecuteDay
            End Get
        End Property

        Public ReadOnly Property OnlyListKindCode() As String
            Get
                Return Me.mOnlyListKindCode
            End Get
        End Property

        ''' <summary>
        ''' True only when both objects hold the same number of records and each pair at the same
        ''' position passes ElectionData.Equals, so the same elections in a different order compare
        ''' as unequal. The other side's records are clones taken in stored order.
        ''' </summary>
        Public Function Equals(ByRef datElections As ElectionInformation) As Boolean
            If (datElections Is Nothing) Then
                Return False
            End If

            Dim datArray() As ElectionData = datElections.GetElectionDataArray()
            Dim bolEquals As Boolean = (Me.mElection.Count = datArray.Length)
            If (bolEquals = True) Then
                For intIndex As Integer = 0 To Me.mElection.Count - 1
                    bolEquals = CType(Me.mElection(intIndex), ElectionData).Equals(datArray(intIndex))
                    If (bolEquals = False) Then
                        Exit For
                    End If
                Next
            End If

            For intIndex As Integer = 0 To datArray.Length - 1
                datArray(intIndex) = Nothing
            Next
            datArray = Nothing
            Return bolEquals
        End Function

        ''' <summary>
        ''' Passes a local False, so callers without a flag get no leading blank item.
        ''' </summary>
        Public Function GetElectionArray() As CodeItemInteger()
            Dim bolTopEmpty As Boolean = False
            Return GetElectionArray(bolTopEmpty)
        End Function

        ''' <summary>
        ''' Builds (name, ID) items for a selection list. When bolTopEmpty is set, a blank
        ''' CodeItemInteger goes at index 0 and i shifts every record by one: three records give
        ''' four items, and no records give one. Without the flag, no records give a zero-length
        ''' array, not Nothing.
        ''' </summary>
        Public Function GetElectionArray(ByRef bolTopEmpty As Boolean) As CodeItemInteger()
            Dim datItems() As CodeItemInteger
            Dim i As Integer = 0

            If (Me.mElection.Count > 0) Then
                If (bolTopEmpty) Then
                    ReDim datItems(Me.mElection.Count)
                    datItems(0) = New CodeItemInteger
                    i += 1
                Else
                    ReDim datItems(Me.mElection.Count - 1)
                End If
            Else
                If (bolTopEmpty) Then
                    ReDim datItems(0)
                    datItems(0) = New CodeItemInteger
                    i += 1
                Else
                    ReDim datItems(-1)
                End If
            End If
            For intIndex As Integer = 0 To Me.mElection.Count - 1
                With CType(Me.mElection(intIndex), ElectionData)
                    datItems(intIndex + i) = New CodeItemInteger(.Name, .ID)
                End With
            Next intIndex

            Return datItems
        End Function

        ''' <summary>
        ''' Lists each distinct kind code once, in the order first met. ArrayList.Contains compares
        ''' the boxed enum values by value, so repeated kinds are skipped.
        ''' </summary>
        Public Function GetElectionArrayKind() As ElectionKind()
            Dim listKind As ArrayList = New ArrayList()
            Dim kind() As ElectionKind

            For i As Integer = 0 To Me.mElection.Count - 1
               Dim item As ElectionData = CType(Me.mElection(i), ElectionData)
               If (Not listKind.Contains(item.KindCode)) Then
                  listKind.Add(item.KindCode)
               End If
            Next

            If (listKind.Count > 0) Then
               ReDim kind(listKind.Count - 1)
               For i As Integer = 0 To listKind.Count - 1
                  kind(i) = CType(listKind(i), ElectionKind)
               Next
            Else
               ReDim kind(-1)
            End If

            listKind.Clear()

            Return kind
        End Function

        ''' <summary>
        ''' Works like GetElectionArray without the blank item but shows OfficialName; index i of
        ''' the result matches index i of the stored list.
        ''' </summary>
        Public Function GetElectionArrayOfficialName() As CodeItemInteger()
            Dim datItems() As CodeItemInteger
            If (Me.mElection.Count > 0) Then
                ReDim datItems(Me.mElection.Count - 1)
            Else
                ReDim datItems(-1)
            End If
            For intIndex As Integer = 0 To Me.mElection.Count - 1
                With CType(Me.mElection(intIndex), ElectionData)
                    datItems(intIndex) = New CodeItemInteger(.OfficialName, .ID)
                End With
            Next
            Return datItems
        End Function

        ''' <summary>
        ''' Works like GetElectionArrayOfficialName but shows ShortName.
        ''' </summary>
        Public Function GetElectionArrayShortName() As CodeItemInteger()
            Dim datItems() As CodeItemInteger
            If (Me.mElection.Count > 0) Then
                ReDim datItems(Me.mElection.Count - 1)
            Else
                ReDim datItems(-1)
            End If
            For intIndex As Integer = 0 To Me.mElection.Count - 1
                With CType(Me.mElection(intIndex), ElectionData)
                    datItems(intIndex) = New CodeItemInteger(.ShortName, .ID)
                End With
            Next intIndex
            Return datItems
        End Function

        ''' <summary>
        ''' Returns a clone, so editing the result never changes the stored list. An unknown ID
        ''' gives Nothing, and with duplicate IDs the first stored match wins.
        ''' </summary>
        Public Function GetElectionData(ByRef intID As Integer) As ElectionData
            Dim intIndex As Integer = getElectionIndex(intID)
            If (intIndex = Integer.MinValue) Then
                Return Nothing
            End If
            Return CType(Me.mElection(intIndex), ElectionData).Clone()
        End Function

        ''' <summary>
        ''' Date.MinValue turns off the date filter, so the result is clones of all records in
        ''' stored order.
        ''' </summary>
        Public Function GetElectionDataArray() As ElectionData()
            Return Me.GetElectionDataArray(Date.MinValue)
        End Function

        ''' <summary>
        ''' True keeps the stored order. False sorts the clones with ElectionData.CompareTo, by
        ''' execution day and then by ID.
        ''' </summary>
        Public Function GetElectionDataArray(ByRef isUseWorkKind As Boolean) As ElectionData()
            If (isUseWorkKind) Then
                Return Me.GetElectionDataArray()
            Else
                Dim dataArray As ElectionData() = Me.GetElectionDataArray()
                Array.Sort(dataArray)
                Return dataArray
            End If
        End Function

        ''' <summary>
        ''' NONE turns off the list-kind filter.
        ''' </summary>
        Public Function GetElectionDataArray(ByRef datExecute As Date) As ElectionData()
            Return Me.GetElectionDataArray(datExecute, ElectionListKind.NONE)
        End Function

        ''' <summary>
        ''' Applies both filters; each is skipped when given its sentinel (Date.MinValue or NONE).
        ''' The date filter compares the stored ExecuteDay exactly with the date part of the
        ''' argument, so a stored day that carries a time of day never matches. Indexes are
        ''' collected first so the result can be sized exactly before cloning; no matches give a
        ''' zero-length array.
        ''' </summary>
        Public Function GetElectionDataArray(ByRef datExecute As Date, ByRef intListKind As ElectionListKind) As ElectionData()
            Dim datTarget As Date = datExecute.Date
            Dim arrSelect As ArrayList = New ArrayList
            For intIndex As Integer = 0 To Me.mElection.Count - 1
                Dim bolSelect As Boolean = True
                If (datExecute <> Date.MinValue) Then
                    bolSelect = (CType(Me.mElection(intIndex), ElectionData).ExecuteDay = datTarget)
                End If
                If (bolSelect) Then
                    If (intListKind <> ElectionListKind.NONE) Then
                        bolSelect = (CType(Me.mElection(intIndex), ElectionData).ListCode = intListKind)
                    End If
                End If
                If (bolSelect) Then
                    arrSelect.Add(intIndex)
                End If
            Next
            Dim datArray() As ElectionData
            If (arrSelect.Count > 0) Then
                ReDim datArray(arrSelect.Count - 1)
            Else
                ReDim datArray(-1)
            End If
            For intIndex As Integer = 0 To arrSelect.Count - 1
                datArray(intIndex) = CType(Me.mElection((CType(arrSelect(intIndex), Integer))), ElectionData).Clone()
            Next
            Return datArray
        End Function

        ''' <summary>
        ''' Unlike GetElectionData, returns the stored string itself. An unknown ID gives an empty
        ''' string, the same as a record with no name.
        ''' </summary>
        Public Function GetElectionName(ByRef intID As Integer) As String
            Dim intIndex As Integer = getElectionIndex(intID)
            If (intIndex = Integer.MinValue) Then
                Return String.Empty
            End If
            Return CType(Me.mElection(intIndex), ElectionData).Name
        End Function

        ''' <summary>
        ''' Same lookup as GetElectionName, returning the official name.
        ''' </summary>
        Public Function GetElectionOfficialName(ByRef intID As Integer) As String
            Dim intIndex As Integer = getElectionIndex(intID)
            If (intIndex = Integer.MinValue) Then
                Return String.Empty
            End If
            Return CType(Me.mElection(intIndex), ElectionData).OfficialName
        End Function

        ''' <summary>
        ''' Same lookup, returning the short name.
        ''' </summary>
        Public Function GetElectionShortName(ByRef intID As Integer) As String
            Dim intIndex As Integer = getElectionIndex(intID)
            If (intIndex = Integer.MinValue) Then
                Return String.Empty
            End If
            Return CType(Me.mElection(intIndex), ElectionData).ShortName
        End Function

        ''' <summary>
        ''' Both checks throw before anything is cleared, so a missing or unopened connection leaves
        ''' the previous records in place.
        ''' </summary>
        Public Sub GetData(ByRef dbOperate As Database)
            If (dbOperate Is Nothing) Then
                Throw New ExceptionCommon("データベース接続用クラスが準備されていません。")
            End If
            If (dbOperate.IsCreated = False) Then
                Throw New ExceptionCommon("データベース接続が行われていません。")
            End If

            ' Reset before reading so a load never mixes with records from an earlier call.
            Me.mElection.Clear()
            Me.mOnlyExecuteDay = Date.MinValue
            Me.mOnlyListKindCode = String.Empty

            Dim tblElection As DataTable = Nothing
            Dim tblKind As DataTable = Nothing
            Dim tblWork As DataTable = Nothing
            Dim tblList As DataTable = Nothing
            Dim objResult As MessageDialogErrorException = Nothing
            Try
                Dim strSql As String

                ' This ORDER BY sets the stored order that the unsorted getters and Equals depend
                ' on.
                strSql = "SELECT * FROM [選挙情報] ORDER BY [執行日]ASC,[ID]ASC,[選挙種別]ASC;"
                tblElection = dbOperate.GetDataTable(strSql, Nothing)

                ' The kind master supplies each kind's work kind, list kind and three default
                ' names, under renamed columns.
                strSql = "SELECT [c_key]AS[選挙種別],[c_wk]AS[選挙区分],[c_swk]AS[名簿区分],[c_data]AS[既定正式名],[c_seki]AS[既定一般名],[c_ad]AS[既定短縮名] FROM [選挙種別マスタ] ORDER BY [c_key]ASC;"
                tblKind = dbOperate.GetDataTable(strSql, Nothing)

                strSql = "SELECT [c_key]AS[選挙区分],[c_data]AS[選挙区分名] FROM [選挙区分マスタ] ORDER BY [c_key]ASC;"
                tblWork = dbOperate.GetDataTable(strSql, Nothing)

                strSql = "SELECT [c_key]AS[名簿区分],[c_data]AS[名簿区分名] FROM [名簿区分マスタ] ORDER BY [c_key]ASC;"
                tblList = dbOperate.GetDataTable(strSql, Nothing)

                For intRow As Integer = 0 To tblElection.Rows.Count - 1
                    Dim datData As New ElectionData
                    With datData
                        .ID = getInteger(tblElection.Rows(intRow).Item("ID"))
                        Try
                            ' getInteger returns Integer.MinValue for a null or unreadable value,
                            ' and the enum cast keeps that number instead of failing; the Catch
                            ' handles only other exceptions.
                            .KindCode = CType(getInteger(tblElection.Rows(intRow).Item("選挙種別")), ElectionKind)
                        Catch ex As Exception
                            .KindCode = ElectionKind.NONE
                        End Try
                        .ExecuteDay = getDate(tblElection.Rows(intRow).Item("執行日"))
                        .OfficialName = getString(tblElection.Rows(intRow).Item("選挙正式名称"))
                        .Name = getString(tblElection.Rows(intRow).Item("選挙名称"))
                        .ShortName = getString(tblElection.Rows(intRow).Item("選挙略称"))
                        .PublicDay = getDate(tblElection.Rows(intRow).Item("公示告示日"))
                        .OverseasDeliverStart = getDate(tblElection.Rows(intRow).Item("在外交付開始日"))
                        .DeliverStart = getDate(tblElection.Rows(intRow).Item("交付開始日"))
                        .DeliverEnd = getDate(tblElection.Rows(intRow).Item("交付終了日"))
                        .AcceptStart = getDate(tblElection.Rows(intRow).Item("受理開始日"))
                        .VoteStart = getDate(tblElection.Rows(intRow).Item("期日前開始日"))
                        .EntryDatum = getDate(tblElection.Rows(intRow).Item("登録基準日"))
                        .VotingAge = getInteger(tblElection.Rows(intRow).Item("執行日満年齢"))
                        If (.VotingAge < 0) Then
                            .VotingAge = DEFAULT_VOTING_AGE
                        End If

                        ' The kind key is matched as two-digit quoted text, so kind 3 is looked up
                        ' as '03'. Only the first matching row is used. With no match, the codes,
                        ' names and defaults keep their constructor values.
                        strSql = "[選挙種別]='" & AppGlobal.Format.ToStringNumber(CType(.KindCode, Integer), "00") & "'"
                        Dim drKinds() As DataRow = tblKind.Select(strSql)
                        If (drKinds IsNot Nothing) Then
                            If (drKinds.Length > 0) Then
                                Try
                                    .WorkKindCode = CType(getInteger(drKinds(0).Item("選挙区分")), ElectionWorkKind)
                                Catch ex As Exception
                                    .WorkKindCode = ElectionWorkKind.NONE
                                End Try
                                Try
                                    .ListCode = CType(getInteger(drKinds(0).Item("名簿区分")), ElectionListKind)
                                Catch ex As Exception
                                    .ListCode = ElectionListKind.NONE
                                End Try
                                .DefaultOfficialName = getString(drKinds(0).Item("既定正式名"))
                                .DefaultName = getString(drKinds(0).Item("既定一般名"))
                                .DefaultShortName = getString(drKinds(0).Item("既定短縮名"))

                                ' Work and list keys are matched as plain integer text without
                                ' padding, so code 3 is looked up as '3'.
                                strSql = "[選挙区分]='" & CType(.WorkKindCode, Integer).ToString & "'"
                                drKinds = tblWork.Select(strSql)
                                If (drKinds IsNot Nothing) Then
                                    If (drKinds.Length > 0) Then
                                        .WorkKindName = getString(drKinds(0).Item("選挙区分名"))
                                    End If
                                End If

                                strSql = "[名簿区分]='" & CType(.ListCode, Integer).ToString & "'"
                                drKinds = tblList.Select(strSql)
                                If (drKinds IsNot Nothing) Then
                                    If (drKinds.Length > 0) Then
                                        .ListName = getString(drKinds(0).Item("名簿区分名"))
                                    End If
                                End If
                            End If
                        End If

                        ' Each dedicated system mode keeps only elections of its own list kind;
                        ' any other mode keeps the ordinary and national referendum list kinds.
                        ' Rejected rows are dropped and do not take part in the single-day and
                        ' single-list tracking below.
                        Dim bolAdd As Boolean = False
                        Select Case AppGlobal.System.SystemData
                            Case SystemDataKind.農業委員会
                                bolAdd = (.ListCode = ElectionListKind.農業委員会)
                            Case SystemDataKind.海区
                                bolAdd = (.ListCode = ElectionListKind.海区)
                            Case SystemDataKind.財産区
                                bolAdd = (.ListCode = ElectionListKind.財産区)
                            Case SystemDataKind.土地改良区
                                bolAdd = (.ListCode = ElectionListKind.土地改良区)
                            Case Else
                                bolAdd = (.ListCode = ElectionListKind.通常 Or .ListCode = ElectionListKind.国民投票)
                        End Select
                        If (bolAdd) Then
                            Me.mElection.Add(datData)
                        End If
                        If (bolAdd) Then
                            ' The first kept row sets the shared day. A later row on a different
                            ' day resets it to Date.MinValue, and no row can set it again after
                            ' that: days A, A, B give A, A and then MinValue.
                            If (Me.mElection.Count <= 1) Then
                                Me.mOnlyExecuteDay = .ExecuteDay
                            Else
                                If (Me.mOnlyExecuteDay <> Date.MinValue) Then
                                    If (Me.mOnlyExecuteDay <> .ExecuteDay) Then
                                        Me.mOnlyExecuteDay = Date.MinValue
                                    End If
                                End If
                            End If
                        End If

                        If (bolAdd) Then
                            ' If the kind lookup succeeded, drKinds now holds the list-master
                            ' result; otherwise it holds the empty kind-master result and nothing
                            ' is read. So the code text read here comes from the list master. Once
                            ' the value is empty, later rows cannot restore it.
                            If (Me.mElection.Count <= 1) Then
                                If (drKinds IsNot Nothing) Then
                                    If (drKinds.Length > 0) Then
                                        Me.mOnlyListKindCode = getString(drKinds(0).Item("名簿区分"))
                                    End If
                                End If
                            Else
                                If (Me.mOnlyListKindCode.Length > 0) Then
                                    If (drKinds IsNot Nothing) Then
                                        If (drKinds.Length > 0) Then
                                            Dim strKind As String = getString(drKinds(0).Item("名簿区分"))
                                            If (Me.mOnlyListKindCode.Equals(strKind) = False) Then
                                                Me.mOnlyListKindCode = String.Empty
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                Next intRow
            Catch objExcept As MessageDialogErrorException
                ' Exceptions of the message-dialog type are kept as they are; any other exception
                ' is wrapped with its message and inner exception.
                objResult = objExcept
            Catch ex As Exception
                objResult = New ExceptionCommon(ex.Message, ex)
            Finally
                ' The tables are disposed whether or not the load succeeded.
                If (Not tblElection Is Nothing) Then
                    tblElection.Dispose()
                    tblElection = Nothing
                End If
                If (Not tblKind Is Nothing) Then
                    tblKind.Dispose()
                    tblKind = Nothing
                End If
                If (Not tblWork Is Nothing) Then
                    tblWork.Dispose()
                    tblWork = Nothing
                End If
                If (Not tblList Is Nothing) Then
                    tblList.Dispose()
                    tblList = Nothing
                End If
            End Try
            ' After a failure, clears the partly loaded records and flags so the object is left
            ' empty rather than half filled, then rethrows.
            If (objResult IsNot Nothing) Then
                Me.mElection.Clear()
                Me.mOnlyExecuteDay = Date.MinValue
                Me.mOnlyListKindCode = String.Empty
                Throw objResult
            End If
        End Sub

        ''' <summary>
        ''' Linear search that returns the first match's position, or Integer.MinValue when the ID
        ''' is absent; callers check for that sentinel before indexing.
        ''' </summary>
        Private Function getElectionIndex(ByRef intID As Integer) As Integer
            For intIndex As Integer = 0 To Me.mElection.Count - 1
                If (CType(Me.mElection(intIndex), ElectionData).ID = intID) Then
                    Return intIndex
                End If
            Next intIndex
            Return Integer.MinValue
        End Function

        ''' <summary>
        ''' DBNull, or any value CDate cannot convert, becomes Date.MinValue, the unset date.
        ''' </summary>
        Private Function getDate(ByRef objValue As Object) As Date
            If (IsDBNull(objValue)) Then
                Return Date.MinValue
            End If
            Dim datValue As Date
            Try
                datValue = CDate(objValue)
            Catch ex As Exception
                datValue = Date.MinValue
            End Try
            Return datValue
        End Function

        ''' <summary>
        ''' Null gives Integer.MinValue. Uses AppGlobal.Format's parser when it exists, otherwise
        ''' Integer.TryParse. A failed Integer.TryParse leaves 0 in its output, so the value is
        ''' reset to keep a failure distinct from a real zero.
        ''' </summary>
        Private Function getInteger(ByRef objValue As Object) As Integer
            If (IsDBNull(objValue)) Then
                Return Integer.MinValue
            End If
            Dim intValue As Integer = Integer.MinValue
            If (AppGlobal.Format Is Nothing) Then
                If (Integer.TryParse(objValue.ToString(), intValue) = False) Then
                    intValue = Integer.MinValue
                End If
            Else
                If (AppGlobal.Format.TryParseInteger(objValue.ToString(), intValue) = False) Then
                    intValue = Integer.MinValue
                End If
            End If
            Return intValue
        End Function

        ''' <summary>
        ''' A String value is returned unchanged. Any other type, such as a number, fails the
        ''' DirectCast and is converted with ToString and then trimmed, so only non-string values
        ''' lose surrounding spaces. DBNull gives an empty string.
        ''' </summary>
        Private Function getString(ByRef objValue As Object) As String
            If (IsDBNull(objValue)) Then
                Return String.Empty
            End If
            Dim strValue As String
            Try
                strValue = DirectCast(objValue, String)
            Catch ex As Exception
                strValue = (objValue.ToString).Trim()
            End Try
            Return strValue
        End Function
    End Class
End Namespace
