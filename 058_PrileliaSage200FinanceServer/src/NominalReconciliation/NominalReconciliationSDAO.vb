' Reads and writes nominal ledger reconciliation sessions and the allocation lines that tie each
' session to posted nominal transactions, and works out how much of each transaction is still
' unreconciled. Browse methods load transactions through NominalAccountSDAO. They then total the
' allocations held against each transaction to give an outstanding amount, which is the goods
' value in base currency plus the allocations summed. Creating or updating a session saves the
' session header first, through Update. It then inserts one allocation line for each nonzero
' allocation, and that second step disposes the header object it was given.
Imports Prilelia.API.Common
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Server.Core
Imports Sage.Accounting.NominalLedger
Imports Sage.Accounting.PersistentObjects
Imports Sage.Common.Data
Imports Sage.Common.DataAccess
Imports Sage.Common.EnumerableOperations
Imports Sage.Common.Expressions
Imports Sage.ObjectStore

Namespace Prilelia.Sage200.Finance.Server.NominalReconciliation
    ''' <summary>
    ''' Data access object for reconciliation sessions, which are numbered per nominal account, and
    ''' for their allocation lines, which each link one posted nominal transaction to one session
    ''' with an allocated amount.
    ''' </summary>
    Public Class NominalReconciliationSDAO
        Inherits SageSDAOBase
        Implements INominalReconciliationSDAO


        Private _outstandFilter As Filter = Nothing

        ''' <summary>
        ''' Lists every reconciliation session across all accounts. The account reference, cost
        ''' centre and department are read from each session's linked nominal account.
        ''' </summary>
        Public Function GetNLReconciliationSessions() As List(Of NominalReconciliationBrowseDTO) Implements INominalReconciliationSDAO.GetNLReconciliationSessions
            Return (From st As PrileliaNLReconciliation In New PrileliaNLReconciliations().GetList
                    Select New NominalReconciliationBrowseDTO() With {.AccountNumber = st.NLNominalAccount.Reference, .CostCentre = st.NLNominalAccount.CostCentreCode, .Department = st.NLNominalAccount.DepartmentCode, .SessionID = st.Session, .SessionNarrative = st.Narrative, .User = st.CreatedBy, .DateCreated = st.DateCreated}).ToList
        End Function

        ''' <summary>
        ''' Lists only the sessions of one account. The account details in the result are copied
        ''' from the caller's DTO, not read from the linked account.
        ''' </summary>
        Public Function GetNLReconciliationSessions(nominalCode As NominalCodeDTO) As List(Of NominalReconciliationBrowseDTO) Implements INominalReconciliationSDAO.GetNLReconciliationSessions
            ' Resolves the DTO to the Sage nominal code, whose NLNominalAccount key is compared
            ' with each session's account key in the query below.
            Dim nominalAccount As Sage.Accounting.NominalLedger.NominalCode = (New NominalAccountSDAO).FetchNominalCodeObject(nominalCode)

            ' The whole session list is fetched and then filtered in memory by account key.
            Return (From st As PrileliaNLReconciliation In New PrileliaNLReconciliations().GetList
                    Where st.NLNominalAccountDbKey = nominalAccount.NLNominalAccount
                    Select New NominalReconciliationBrowseDTO() With {.SessionID = st.Session, .SessionNarrative = st.Narrative, .User = st.CreatedBy, .DateCreated = st.DateCreated, .AccountNumber = nominalCode.AccountReference, .CostCentre = nominalCode.CostCentre, .Department = nominalCode.Department}).ToList
        End Function


        ''' <summary>
        ''' Gives the next session number for an account: the highest existing session number plus
        ''' one. For example, sessions 1, 3 and 2 sort to 1, 2, 3, reverse to 3, 2, 1, and the
        ''' method returns 3 + 1 = 4.
        ''' </summary>
        Public Function GetNextSessionID(nlAccountDbKey As Integer) As Short Implements INominalReconciliationSDAO.GetNextSessionID
            Dim sessions = (From st As PrileliaNLReconciliation In New PrileliaNLReconciliations().GetList
                            Where st.NLNominalAccountDbKey.Equals(nlAccountDbKey)
                            Select st.Session).ToList

            ' Sorting ascending, reversing and taking element 0 yields the maximum.
            Return (From sn As Short In sessions
                    Order By sn).Reverse()(0) + 1

        End Function

        ''' <summary>
        ''' Sums the allocated amounts recorded against one posted transaction across all sessions
        ''' except excludeSessionID. For example, lines of 40 in session 1 and 25 in session 2, with
        ''' session 2 excluded, give 40.
        ''' </summary>
        Public Function FetchAllocatedAmount(transactionID As Long, excludeSessionID As Integer) As Decimal Implements INominalReconciliationSDAO.FetchAllocatedAmount
            Using recTrans As New PrileliaNLReconciliationTrans()
                ' Clearing first makes sure the only filter applied is this transaction's key.
                recTrans.Query.Filters.Clear()
                recTrans.Query.Filters.Add(New Filter("NLPostedNominalTranDbKey", FilterOperator.Equals, transactionID))
                ' Find runs the filtered query, so the loop below sees only lines for this
                ' transaction.
                recTrans.Find()

                Dim allocatedVal As Decimal = 0

                For Each item As PrileliaNLReconciliationTran In recTrans
                    If (item.NominalReconciliation.Session <> excludeSessionID) Then
                        ' AllocatedAmount is parsed with Decimal.Parse, so a value that cannot be
                        ' parsed throws a FormatException.
                        allocatedVal += Decimal.Parse(item.AllocatedAmount)
                    End If
                Next

                Return allocatedVal

            End Using
        End Function

        ''' <summary>
        ''' Returns the goods value in base currency plus the allocations made against the
        ''' transaction in every session other than excludeSession. For example, a goods value of
        ''' 250 with allocations of -100 and -50 in other sessions gives 250 + (-150) = 100.
        ''' </summary>
        Public Function GetReconciliationOutstandingAmount(transactionID As Long, goodsValueInBaseCurrency As Decimal, excludeSession As DbKey) As Decimal
            If _outstandFilter Is Nothing Then
                _outstandFilter = New Filter("NLPostedNominalTranDbKey", FilterOperator.Equals, transactionID)
            End If

            Dim outstandingAmount As Decimal

            Using reconTrans As New PersistentPrileliaNLReconciliationTrans
                Dim filter = New Filter("NLPostedNominalTranDbKey", FilterOperator.Equals, transactionID)
                ' ReadUncommitted lets the read proceed without waiting on locks held by other
                ' writers, so the total can include rows that are not yet committed.
                reconTrans.IsolationLevel = IsolationLevel.ReadUncommitted
                reconTrans.Query.Filters.Clear()
                reconTrans.Query.Filters.Add(filter)

                Dim allocatedVal As Decimal = 0

                ' The same filter object is added to the query and also handed to
                ' LargeDataSetEnumerableOperation.Op, together with a primary-key selector and a
                ' block size of 200000.
                Dim excludeFilter As New Filter("NominalReconciliationDbKey", FilterOperator.DoesNotEqual, String.Empty)

                reconTrans.Query.Filters.Add(excludeFilter)

                ' The callback runs per row and adds to allocatedVal through the closure. Nothing
                ' is done with Evaluate's result here.
                LargeDataSetEnumerableOperation.Op(reconTrans, excludeFilter, Function(o) CType(o, PersistentPrileliaNLReconciliationTran).PrimaryKey, 200000,
                    Function(view)
                        ' Rows belonging to the excluded session are skipped by comparing the
                        ' session's primary key with excludeSession.
                        If (view.NominalReconciliation.PrimaryKey.OriginalValue <> excludeSession) Then
                            allocatedVal += Decimal.Parse(view.AllocatedAmount)
                        End If

                        Return 0
                    End Function).Evaluate()

                ' The sum of allocations is added to the goods value, not subtracted from it, so
                ' the allocations' signs decide whether the outstanding amount grows or shrinks.
                outstandingAmount = goodsValueInBaseCurrency + allocatedVal

            End Using

            Return outstandingAmount
        End Function


        ''' <summary>
        ''' Builds a full reconciliation DTO, including its lines, for each requested account and
        ''' session pair. Each line carries the original transaction details and an outstanding
        ''' amount that leaves out that session's own allocations.
        ''' </summary>
        Public Function GetNLReconciliationSessionWithTrans(dataArgs As BrowseGetDataArgs) As List(Of NominalReconciliationDTO) Implements INominalReconciliationSDAO.GetNLReconciliationSessionWithTrans
            ' An implicit narrowing conversion: at runtime dataArgs must actually be an
            ' NLReconDataServiceArgs, or the cast fails.
            Dim browseDataService As NLReconDataServiceArgs = dataArgs
            Dim nominalReconcilationList As New List(Of NominalReconciliationDTO)

            For Each nominalCodeSession As NominalCodeAndSession In browseDataService.Sessions

                ' On cancellation the flag is set and the loop stops, so the caller gets only the
                ' sessions built so far.
                If dataArgs.Token.IsCancellationRequested Then
                    dataArgs.WasCancelled = True
                    Exit For
                End If

                Dim nominalCode As Sage.Accounting.NominalLedger.NominalCode = (New NominalAccountSDAO).FetchNominalCodeObject(nominalCodeSession.NlCode)

                ' An account that cannot be resolved aborts the whole call, not just this pair.
                If (nominalCode Is Nothing) Then
                    Throw New ArgumentException($"Invalid Nominal Code Used in call to GetNLReconciliationSessionWithTrans {nominalCodeSession.NlCode.AccountReference}/{nominalCodeSession.NlCode.CostCentre}/{nominalCodeSession.NlCode.Department}")
                End If

                ' The two filters narrow the query to the single reconciliation for this account
                ' and session number.
                Using reconcilliations As New PrileliaNLReconciliations
                    'find the nominal reconciliation object for this account and session combination
                    reconcilliations.Query.Filters.Add(New Filter With {.Name = "NLNominalAccount", .Value = nominalCode.NLNominalAccount})
                    reconcilliations.Query.Filters.Add(New Filter With {.Name = "Session", .Value = nominalCodeSession.SessionID})

                    ' A pair with no matching reconciliation is skipped without error and adds
                    ' nothing to the result.
                    If reconcilliations.First IsNot Nothing Then
                        Dim nominalReconciliationDto = CreateNominalReconciliationDTO(reconcilliations.First, nominalCodeSession.NlCode)
                        ' The reconciliation's key is passed to GetReconciliationOutstandingAmount
                        ' below, so this session's own allocations are excluded from the
                        ' outstanding figure.
                        Dim reconciliationSessionID = reconcilliations.First.NominalReconciliation

                        For Each reconTrans As PrileliaNLReconciliationTran In reconcilliations.First.PrileliaNLReconciliationTrans.GetList
                            ' Wraps this line's single posted transaction key in a one-element
                            ' list, because the lookup API takes a list of IDs.
                            Dim transctionIDs = (From idBefore As Long In {reconTrans.NLPostedNominalTranDbKey.ToInt64(Nothing)}
                                                 Select idBefore).ToList

                            Dim originalTrans As NLTransactionDTO = (From st As NLTransactionDTO In New NominalAccountSDAO().GetNLTransactionsByID(Of NLTransactionDTO)(transctionIDs, dataArgs)
                                                                     Select st).FirstOrDefault

                            'debit before reconciliation
                            If (originalTrans.Credit <> 0) Then
                                Dim creditBeforeReconciliation As Decimal = originalTrans.Credit

                            Else
                                Dim debitBeforeReconciliation As Decimal = originalTrans.Debit
                            End If
                            Dim isCredit As Boolean = originalTrans.Credit <> 0

                            ' The outstanding amount is the goods value plus the allocations from
                            ' other sessions only. This line's own allocation is reported
                            ' separately in AllocatedAmount.
                            Dim outstandingAmount As Decimal = GetReconciliationOutstandingAmount(originalTrans.TransactionID, originalTrans.GoodsValueInBaseCurrency.Value, reconciliationSessionID)

                            Dim nomReconcilLineDTO As New NominalReconciliationDetailDTO With {.Reference = originalTrans.Reference, .Note = reconTrans.Note, .AllocatedAmount = Decimal.Parse(reconTrans.AllocatedAmount), .NominalReconciliationDate = reconTrans.DateCreated, .TransNarrative = originalTrans.Narrative, .Source = originalTrans.Source, .Debit = originalTrans.Debit, .Credit = originalTrans.Credit, .TransDate = originalTrans.InstrumentDate, .TransactionID = originalTrans.TransactionID, .OutstandingAmount = outstandingAmount}

                            nominalReconciliationDto.NominalReconciliationItemList.Add(nomReconcilLineDTO)
                        Next

                        nominalReconcilationList.Add(nominalReconciliationDto)

                    End If
                End Using

            Next nominalCodeSession

            Return nominalReconcilationList

        End Function


        ''' <summary>
        ''' Maps a reconciliation header to a DTO with an empty line list. A Nothing input gives a
        ''' default DTO, and the account fields come from the caller's nominal code.
        ''' </summary>
        Private Function CreateNominalReconciliationDTO(nominalReconciliation As PrileliaNLReconciliation, nominalCode As NominalCodeDTO) As NominalReconciliationDTO
            If nominalReconciliation Is Nothing Then
                Return New NominalReconciliationDTO
            End If

            Return New NominalReconciliationDTO With
                {
                    .NominalReconciliationNumber = CInt(nominalReconciliation.NominalReconciliation),
                    .SessionNarrative = nominalReconciliation.Narrative,
                    .SessionID = nominalReconciliation.Session,
                    .AccountReference = nominalCode.AccountReference,
                    .CostCentre = nominalCode.CostCentre,
                    .Department = nominalCode.Department,
                    .User = nominalReconciliation.CreatedBy
                }

        End Function


        ''' <summary>
        ''' Creates a new session for the DTO's account, numbered by GetNextSessionID. It saves the
        ''' header, then saves a line for each nonzero allocation, and returns the new session
        ''' number.
        ''' </summary>
        Public Function CreateNominalReconciliation(NominalReconciliation As NominalReconciliationDTO) As Short Implements INominalReconciliationSDAO.CreateNominalReconciliation
            ' The query is deferred, so each call to First below re-runs it over all nominal
            ' codes, matching all three account fields. If no code matches, First throws
            ' InvalidOperationException.
            Dim selectedPersistentNominal = (From st As Sage.Accounting.PersistentNominalCode In New Sage.Accounting.PersistentNominalCodes().GetList
                                             Where st.AccountNumber = NominalReconciliation.AccountReference And st.AccountCostCentre = NominalReconciliation.CostCentre And st.AccountDepartment = NominalReconciliation.Department
                                             Select st)

            Dim persistentNominalReconciliation As New PersistentPrileliaNLReconciliation

            Try
                persistentNominalReconciliation.NLNominalAccount = selectedPersistentNominal.First
                persistentNominalReconciliation.Session = GetNextSessionID(selectedPersistentNominal.First.NLNominalAccount)
                persistentNominalReconciliation.Narrative = NominalReconciliation.SessionNarrative
                persistentNominalReconciliation.DateCreated = DateTime.Today
                persistentNominalReconciliation.CreatedBy = Me.SageVersionProvider.ActiveUserName
                ' The header must be saved before its lines are created, because each line refers
                ' to it.
                persistentNominalReconciliation.Update()

                ' Lines whose AllocatedAmount is Nothing or zero are left out and never stored.
                Dim includedSessions As List(Of NominalReconciliationDetailDTO) = (From nomReLine As NominalReconciliationDetailDTO In NominalReconciliation.NominalReconciliationItemList
                                                                                  Where nomReLine.AllocatedAmount.HasValue AndAlso nomReLine.AllocatedAmount.Value <> 0
                                                                                  Select nomReLine).ToList()

                ' This call disposes persistentNominalReconciliation in its own Finally block.
                CreateIncludedInNominalReconciliation(persistentNominalReconciliation, includedSessions)

            Finally
                ' Dispose runs even when saving the header or the lines throws.
                persistentNominalReconciliation.Dispose()
            End Try

            Return persistentNominalReconciliation.Session

        End Function

        ''' <summary>
        ''' Rewrites the narrative, date and user of an existing session, stamping it with today and
        ''' the active user. It then inserts line records for the nonzero allocations in the DTO and
        ''' always returns Nothing.
        ''' </summary>
        Public Function UpdateNominalReconciliation(nlRecon As NominalReconciliationDTO) As String Implements INominalReconciliationSDAO.UpdateNominalReconciliation

            ' The NominalCodeDTO constructor is given the reference, then the department, then the
            ' cost centre, in that order.
            Using nominal As Sage.Accounting.NominalLedger.NominalCode = (New NominalAccountSDAO).FetchNominalCodeObject(New Types.NominalCodeDTO(nlRecon.AccountReference, nlRecon.Department, nlRecon.CostCentre))

                Dim nlReconciliations As New PrileliaNLReconciliations
                nlReconciliations.Query.Filters.Add(New Filter With {.Name = "NLNominalAccountDbKey", .Value = nominal.NLNominalAccount})
                nlReconciliations.Query.Filters.Add(New Filter With {.Name = "Session", .Value = nlRecon.SessionID})

                ' First returns the single header matching the account key and session number.
                Dim PersistentNominalReconciliation As PrileliaNLReconciliation = nlReconciliations.First

                Try
                    PersistentNominalReconciliation.NLNominalAccount = nominal
                    PersistentNominalReconciliation.Narrative = nlRecon.SessionNarrative
                    PersistentNominalReconciliation.DateCreated = DateTime.Today
                    PersistentNominalReconciliation.CreatedBy = Me.SageVersionProvider.ActiveUserName
                    PersistentNominalReconciliation.Update()

                    Dim includedSessions As List(Of NominalReconciliationDetailDTO) = (From nomReLine As NominalReconciliationDetailDTO In nlRecon.NominalReconciliationItemList
                                                                                       Where nomReLine.AllocatedAmount.HasValue AndAlso nomReLine.AllocatedAmount.Value <> 0
                                                                                       Select nomReLine).ToList()

                    ' The header is disposed inside this call, and again in the Finally block
                    ' below.
                    CreateIncludedInNominalReconciliation(PersistentNominalReconciliation, includedSessions)

                Finally
                    nlReconciliations.Dispose()
                    PersistentNominalReconciliation.Dispose()
                End Try
            End Using

            Return Nothing
        End Function


        ''' <summary>
        ''' Inserts one reconciliation line for each DTO line, linking it to its posted transaction
        ''' and to the given header. It disposes the header when finished, so callers must not use
        ''' that object afterwards.
        ''' </summary>
        Public Function CreateIncludedInNominalReconciliation(persistentNominalReconciliation As PersistentPrileliaNLReconciliation, includedSessions As List(Of NominalReconciliationDetailDTO)) As String
            Try
                For Each reconLine As NominalReconciliationDetailDTO In includedSessions
                    'cacluate note
                    Dim reconLineNote As String
                    ' VB's string equality treats Nothing and an empty string alike, so a line
                    ' with either kind of note takes the session narrative as its note.
                    If reconLine.Note = Nothing Then
                        reconLineNote = persistentNominalReconciliation.Narrative
                    Else
                        reconLineNote = reconLine.Note
                    End If

                    Dim nlPostedNomTransVar As New Sage.Accounting.PersistentNLPostedNominalTrans
                    ' Looks up the posted nominal transaction by its ID, so that its key can be
                    ' stored on the new line.
                    nlPostedNomTransVar.Query.Filters.Add(New Filter With {.Name = "NLPostedNominalTran", .Value = reconLine.TransactionID})
                    Dim nlPostedNomTrans = nlPostedNomTransVar.First

                    Dim ReconTran As New PersistentPrileliaNLReconciliationTran With {.NominalReconciliation = persistentNominalReconciliation, .Note = reconLineNote, .DateCreated = DateTime.Today, .NLPostedNominalTranDbKey = nlPostedNomTrans.NLPostedNominalTran, .AllocatedAmount = reconLine.AllocatedAmount.Value}
                    Try
                        ' Each line is saved on its own and disposed straight away, even when
                        ' saving fails.
                        ReconTran.Update()
                    Finally
                        ReconTran.Dispose()
                    End Try
                Next
            Finally
                persistentNominalReconciliation.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Returns posted transactions, chosen either by explicit IDs or by the account. When
        ''' requested, it fills in each one's outstanding amount from allocations summed across all
        ''' sessions, and it can drop transactions whose outstanding amount is zero.
        ''' </summary>
        Public Function GetPostedTransactionsAndOutstanding(dataArgs As BrowseGetDataArgs) As List(Of NominalAccountItemsDetailDTO) Implements INominalReconciliationSDAO.GetPostedTransactionsAndOutstanding

            Dim browseDataService As NLTransactionsDataServiceArgs = dataArgs
            Dim nominalCode = browseDataService.NominalCode
            Dim nominalAccount As Sage.Accounting.NominalLedger.NominalCode = (New NominalAccountSDAO).FetchNominalCodeObject(nominalCode)

            'this is the core list of transactions to be reconciled
            Dim coreList As List(Of NominalAccountItemsDetailDTO)

            ' When explicit IDs are supplied, they take priority over the account code.
            If browseDataService.TransactionIDsToDownload IsNot Nothing Then
                'get the transaction by the id; an ID with no posted transaction comes back as Nothing and is left out
                coreList = (New NominalAccountSDAO).GetNLTransactionsByID(Of NominalAccountItemsDetailDTO)(browseDataService.TransactionIDsToDownload, browseDataService).Where(Function(x) x IsNot Nothing).ToList()

            Else
                'get the transacitons by the GL Code.
                coreList = (New NominalAccountSDAO).GetNLTransactionsByCode(Of NominalAccountItemsDetailDTO)(nominalAccount.NLNominalAccount, browseDataService)

            End If

            ' These IDs drive the batched allocation lookup below.
            Dim transactionIDList As List(Of Long) = (From allocatedTran As NominalAccountItemsDetailDTO In coreList
                                                      Select CType(allocatedTran.TransactionID, Long)).ToList()

            'create a new dictionary to hold the values
            Dim allocationDictionary As New Dictionary(Of Integer, Decimal)

            'get the total allocated amount for these transactions.
            Using reconTrans As New PersistentPrileliaNLReconciliationTrans

                ' Each batch from ListExtensions.Split with size 2000 becomes one IN filter, which
                ' keeps each query's ID list bounded.
                For Each singleBatchOfTranIDs As List(Of Long) In ListExtensions.Split(transactionIDList, 2000)


                    ' InFilter takes an Object array, so each ID is boxed.
                    Dim arrayOfTranIDs = (From postedID As Long In singleBatchOfTranIDs
                                          Select CType(postedID, Object)).ToArray()

                    ' and then the ItemsBlock IN Filter we need
                    Dim outstandingItemsBlock As InFilter = InFilter.CreateNew("NLPostedNominalTranDbKey", InOperator.Equals, arrayOfTranIDs)

                    reconTrans.IsolationLevel = IsolationLevel.ReadUncommitted
                    ' The filters are cleared on every batch so that the previous batch's IN
                    ' filter does not stay on the reused collection.
                    reconTrans.Query.Filters.Clear()
                    reconTrans.Query.Filters.Add(outstandingItemsBlock)

                    ' Requires a non-null primary key, and is also the filter handed to
                    ' LargeDataSetEnumerableOperation.Op for this batch.
                    Dim excludeFilter As New Filter(New PersistentPrileliaNLReconciliationTran().PrimaryKey, FilterOperator.DoesNotEqual, DbKey.Null)

                    reconTrans.Query.Filters.Add(excludeFilter)

                    LargeDataSetEnumerableOperation.Op(reconTrans, excludeFilter, Function(o) CType(o, PersistentPrileliaNLReconciliationTran).PrimaryKey, 200000,
                        Function(view)
                            Dim reconTran As PersistentPrileliaNLReconciliationTran = CType(view, PersistentPrileliaNLReconciliationTran)

                            ' Allocations accumulate per transaction across every session and
                            ' every batch. For example, lines of 30 and 20 on transaction 501 give
                            ' a dictionary entry of 501 → 50.
                            If allocationDictionary.ContainsKey(CInt(reconTran.NLPostedNominalTranDbKey)) Then
                                allocationDictionary(CInt(reconTran.NLPostedNominalTranDbKey)) += reconTran.AllocatedAmount
                            Else
                                allocationDictionary.Add(CInt(reconTran.NLPostedNominalTranDbKey), CDec(reconTran.AllocatedAmount))
                            End If

                            Return 0
                        End Function).Evaluate()
                Next
            End Using

            Dim i As Integer = 0

            'now populate the outstanding amounts
            For Each nominalAccountDetailDTO As NominalAccountItemsDetailDTO In coreList

                ' Outstanding amounts are computed only when the caller asked for that field.
                ' Otherwise OutstandingAmount keeps whatever value the load produced.
                If dataArgs.GetTheseFields.Contains("OutstandingAmount") Then

                    If allocationDictionary.ContainsKey(nominalAccountDetailDTO.TransactionID) Then
                        ' For example, a goods value of 200 with allocations summing to -50 gives
                        ' an outstanding amount of 150. With no allocations, the amount equals the
                        ' goods value.
                        nominalAccountDetailDTO.OutstandingAmount = nominalAccountDetailDTO.GoodsValueInBaseCurrency + allocationDictionary.Item(nominalAccountDetailDTO.TransactionID)
                    Else
                        nominalAccountDetailDTO.OutstandingAmount = nominalAccountDetailDTO.GoodsValueInBaseCurrency
                    End If

                End If

                i += 1
            Next

            If Not browseDataService.ShowFullyAllocatedTransactions Then
                ' A Nothing OutstandingAmount makes the lifted comparison Nothing, which the
                ' predicate treats as False, so such rows are kept. Only rows with an outstanding
                ' amount of exactly zero are removed.
                coreList.RemoveAll(Function(x) CType(x.OutstandingAmount, Double?) = 0)
            End If


            Return coreList
        End Function

        ''' <summary>
        ''' Lists the allocations made against one posted transaction in each reconciliation session
        ''' of the account, along with each session's number, creation date and user.
        ''' </summary>
        Public Function GetNLReconciliationAllocationsByParameters(dataArgs As BrowseGetDataArgs) As List(Of NLReconciliationAllocationsDTO) Implements INominalReconciliationSDAO.GetNLReconciliationAllocationsByParameters

            Dim browseDataService As NLTransactionsDataServiceArgs = dataArgs
            Dim returnDTO As New List(Of NLReconciliationAllocationsDTO)

            Dim nominalCode = browseDataService.NominalCode
            ' Only the first requested ID is used for matching. With no ID list, the match value
            ' is Nothing.
            Dim transactionID = If(browseDataService.TransactionIDsToDownload IsNot Nothing, browseDataService.TransactionIDsToDownload(0), Nothing)
            Dim nominalAccount As Sage.Accounting.NominalLedger.NominalCode = (New NominalAccountSDAO).FetchNominalCodeObject(nominalCode)
            Dim allocatedTransactions As List(Of NLTransactionDTO)

            If browseDataService.TransactionIDsToDownload IsNot Nothing Then
                allocatedTransactions = (New NominalAccountSDAO).GetNLTransactionsByID(Of NLTransactionDTO)(browseDataService.TransactionIDsToDownload, browseDataService)

            Else
                allocatedTransactions = (New NominalAccountSDAO).GetNLTransactionsByCode(Of NLTransactionDTO)(nominalAccount.NLNominalAccount, browseDataService)

            End If

            ' Sessions are filtered to the account, then each session's lines are checked for the
            ' chosen transaction.
            Using nlreconciliations As New PrileliaNLReconciliations
                nlreconciliations.Query.Filters.Clear()
                nlreconciliations.Query.Filters.Add(New Filter("NLNominalAccountID", FilterOperator.Equals, nominalAccount.NLNominalAccount))

                nlreconciliations.Find()

                For Each nlre As PrileliaNLReconciliation In nlreconciliations
                    ' An exception while reading a session's lines is swallowed, so that session
                    ' adds nothing and the loop carries on.
                    Try
                        ' A line is included when it belongs to this session and its posted
                        ' transaction key equals the chosen ID. It is returned with the session's
                        ' number, date and user.
                        returnDTO.AddRange((From st As PrileliaNLReconciliationTran In nlre.PrileliaNLReconciliationTrans.GetList
                                            Where st.NominalReconciliationDbKey = nlre.NominalReconciliation And st.NLPostedNominalTranDbKey = transactionID
                                            Select New NLReconciliationAllocationsDTO With {.SessionID = nlre.Session, .AllocatedAmount = CDec(st.AllocatedAmount), .DateCreated = nlre.DateCreated, .User = nlre.CreatedBy}).ToList)
                    Catch ex As Exception

                    End Try
                Next
            End Using

            Return returnDTO

        End Function


    End Class
End Namespace
