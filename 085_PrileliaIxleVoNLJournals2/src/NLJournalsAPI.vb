' Saves, validates and retrieves nominal journals through the injected DAOs. Save and Validate
' both run InternalValidate first. It checks the licence, clears old errors, links each detail
' line to its journal, runs the list validator and copies its messages into the batch's error
' list. If validation passes, Save writes every child journal inside one TransactionTemplate call.
' Journals without a number are numbered through NLJournalNextNumber, and an audit header is
' written per journal. The retrieval methods pass straight through to NominalJournalDAO.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Spring.Util
Imports Spring.Transaction.Support
Imports Prilelia.IxleVo.NLJournals2.DAO
Imports Prilelia.IxleVo.NLJournals2.Validation
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.API.Framework.Licence
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.API.Common.Validation
Imports Spring.Core

Public Class NLJournalsAPI
	Inherits FinanceAPI
	Implements INLJournalsAPI

	Private _apiLicence As IAPILicence

#Region " Properties "

	''' <summary>[#ACCOUNTS TABLE]</summary>
	Public Property NominalJournalDAO As INominalJournalDAO

	''' <summary>[#ANALYSISTABLE]</summary>(PROPNOSQL)
	Public Property NLAnalysisCodeDAO As INLAnalysisCodeDAO

	Public Property NLTranCoDAO As INLTranCoDAO

	Public Property NLJournalNextNumber As INLJournalNextNumber
	Public Property NLJournalListValidator As NLJournalListValidator

#End Region

	Public Overloads Overrides Function Save(ByVal batchDTO As MainBusinessDTO) As MainBusinessDTO
		' TryCast yields Nothing for anything that is not IFinancialBase, so such input is
		' rejected before licence checks or validation.
		Dim nlJournalBaseDTO As IFinancialBase = TryCast(batchDTO, IFinancialBase)
		If nlJournalBaseDTO Is Nothing Then
			Throw New MethodInvocationException("Invalid parameter used in Validate method.  Parameter must be IFinanceBase type")
		End If
		Try
			' False puts the validator in save mode, and nothing is written unless validation
			' passes.
			If Me.InternalValidate(DirectCast(nlJournalBaseDTO, NLJournalBaseDTO), False) Then
				AssertUtils.ArgumentNotNull(Me.TransactionManager, "TransactionManager")
				Dim template As New TransactionTemplate(Me.TransactionManager)
				' Running SaveJournalList inside the template makes all journals of the batch one
				' unit of work, so an exception from any journal rolls back the whole batch.
				template.Execute(Function() As Object
									 Me.SaveJournalList(DirectCast(batchDTO.Children, IEnumerable(Of NLJournalDTO)))

									 Return Nothing
								 End Function)
			End If
		Catch ex As Finance.Common.BatchExistException
			Return batchDTO
		Catch ex As Exception
			Throw
		End Try
		Return batchDTO
	End Function

	Public Overrides Function Validate(ByVal batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
		' True runs the validator in validate-only mode. The pass/fail result is ignored, and
		' callers get only the error list. DirectCast throws if the DTO is not an
		' NLJournalBaseDTO.
		Me.InternalValidate(DirectCast(batchDTO, NLJournalBaseDTO), True)
		Return batchDTO.ErrorList
	End Function

	''' <summary>
	''' Loop through the list of NL Journals to create Nominal Journals
	''' </summary>
	''' <param name="journalList">Nominal journals list</param>
	Protected Sub SaveJournalList(ByVal journalList As IEnumerable(Of NLJournalDTO))
		For Each nlJournalDTO In journalList
			Me.SaveJournal(nlJournalDTO)

			' The audit is written after SaveJournal, so it records the ItemNo that SaveJournal
			' may just have assigned.
			If Not (Me.APIAudit Is Nothing) Then
				Me.APIAudit.WriteAuditHeader(Me.AuditItemSaveEvent, String.Empty, nlJournalDTO.ItemNo, nlJournalDTO.CurrencyItemTotal)
			End If
		Next
	End Sub

	''' <summary>
	''' Save Nominal Journals
	''' </summary>
	''' <param name="nlJournalDTO">Nominal journal. NL tran will be added to this object.</param>
	Protected Sub SaveJournal(ByRef nlJournalDTO As NLJournalDTO)
		' A supplied ItemNo is kept. An existing journal set to Replace has its stored batch
		' deleted first, so the following save rewrites it rather than adding to it.
		If Not String.IsNullOrWhiteSpace(nlJournalDTO.ItemNo) Then
			If Not nlJournalDTO.IsNew And nlJournalDTO.RecordExistsAction = RecordExistsAction.Replace Then
				Me.NominalJournalDAO.DeleteBatch(nlJournalDTO.ItemNo)

			End If

		Else
			' JournalType must be set before GetNextNumber, because the number source works from
			' the type set on it.
			Me.NLJournalNextNumber.JournalType = nlJournalDTO.JournalType
			nlJournalDTO.ItemNo = Me.NLJournalNextNumber.GetNextNumber()
		End If

		'create/update Nominal journal DTO and its child NLTran DTOs.
		Me.NominalJournalDAO.SaveJournal(nlJournalDTO)
	End Sub

	''' <summary>
	''' Perform validation logic for both Validate and Save methods.
	''' </summary>
	''' <param name="nlJournalBaseDTO"> Data Object that implements INLJournalBaseDTO</param>
	Private Function InternalValidate(ByVal nlJournalBaseDTO As NLJournalBaseDTO, ByVal validateOnly As Boolean) As Boolean
		' Check licence is active for this API
		If Not Me.CheckLicence Then
			' Validation does not run without an active licence; the licence's last error becomes
			' the exception message.
			Throw New PrileliaLicenceException(_licenceDataDTO.LastError)
		End If

		' Clears errors from a previous call so they do not leak into this batch's messages.
		Me.ResetValidationErrors()

		' Set up Vaidation
		Me.NLJournalListValidator.ValidationMode = validateOnly

		'Setup journal validation for each NL Journal
		Dim journal As NLJournalDTO
		' Each detail line gets a back-reference to its journal, which the validator may use to
		' reach header values.
		For Each journal In nlJournalBaseDTO.NLJournalsList
			For Each nlJournalDetailDTO In journal.NLJournalDetailList
				nlJournalDetailDTO.ItemDTO = journal
			Next
		Next

		Dim validationPass As Boolean = Me.NLJournalListValidator.Validate(nlJournalBaseDTO)

		Me.MapMessagesInList(nlJournalBaseDTO.ErrorList)
		Return validationPass
	End Function

	''' <summary>
	''' Provide licence factory feature.
	''' </summary>
	''' <returns>Correct licences object whether it be Standard, Enterprise or Excelerator</returns>
	Protected Overrides Function LicenceServiceFactory() As LicenceService
		' Excelerator installations get their own licence object; everything else uses
		' NLJournalAPILicence.
		If MyBase.IsExcelerator Then
			Return New NLJournalsExLicence
		Else
			Return New NLJournalAPILicence
		End If
	End Function

	Protected Overrides ReadOnly Property AuditItemSaveEvent As String
		Get
			Return "Journal Created"
		End Get
	End Property

#Region " Journal retrieval "

	''' <summary>
	''' Get Posted Journal
	''' </summary>
	Function GetPostedJournal(ByVal journalNo As String, ByVal isTransactionGroup As Boolean) As NLJournalDTO Implements INLJournalsAPI.GetPostedJournal

		' isTransactionGroup is passed unchanged to the DAO, which decides how journalNo is
		' matched.
		Return Me.NominalJournalDAO.GetPostedJournal(journalNo, isTransactionGroup)
	End Function

	Function GetPostedJournalsNo() As IList(Of NLJournalsPostedDownloadDTO) Implements INLJournalsAPI.GetPostedJournalsNo

		Return Me.NominalJournalDAO.GetPostedJournals

	End Function

	Function GetUnpostedJournals(ByVal journalNo As String) As NLJournalDTO Implements INLJournalsAPI.GetUnpostedJournals

		Return Me.NominalJournalDAO.GetUnpostedJournal(journalNo)

	End Function

	Function GetUnpostedJournalsNo() As IList(Of NLJournalsUnPostedDownloadDTO) Implements INLJournalsAPI.GetUnpostedJournalsNo

		Try
			Return Me.NominalJournalDAO.GetUnpostedJournals

		Catch ex As Exception
			Throw
		End Try
	End Function

#End Region

End Class
