' Saves and validates the batch of master records held in a business DTO. It works either for the
' current company or, when a company list is given, once per company after switching the
' connection. Save validates all items first or each item as it goes, runs inside a transaction
' unless low contention is set, passes each item to the DAO and raises RecordSaved for each item
' the DAO marks as saved. StartTransaction and EndTransaction share the transactionStatus field,
' so each end call must follow a start call with the same flag. Validate collects errors without
' saving and, for several companies, tags each error with its company.
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.API.Types.Attributes
Imports Prilelia.API.Common.Validation
Imports Prilelia.API.Framework.Exceptions
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Spring.Data
Imports Spring.Transaction
Imports Spring.Transaction.Support
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.Types
Imports Spring.Util
Imports Prilelia.IxleVo.Common.Types.Data.Master
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Validation.Master
Imports Prilelia.IxleVo.Common.Cache

Public MustInherit Class MasterRecordAPI(Of TDTO As {MasterRecordDTO})
    Inherits SEBusinessAPI
    Implements IMasterRecordAPI(Of TDTO)

    Public Property TransactionManager() As IPlatformTransactionManager
    Public Property MasterRecordDAO() As IMasterRecordDAO(Of TDTO)
    Public Property ItemValidationList() As MasterDTOValidatorGroup
    Public Property MasterRecordExistsValidator() As MasterRecordExistsValidator(Of TDTO)
    Public Property ChangeConnectionProvider() As IChangeConnectionProvider
    Public Property SageMasterCompanyCache() As SageCompanyCache
    Public Property DownloadItemValidationList() As DTOValidatorGroup

    Public Event RecordSaved(ByVal masterDTO As MasterRecordDTO)

    Protected MustOverride ReadOnly Property AuditItemSaveEvent() As String

#Region "Transaction helper methods"

    ''' <summary>
    ''' Set by StartTransaction and used by EndTransaction; it is only assigned when a transaction
    ''' is actually begun, which is why EndTransaction checks startIt again.
    ''' </summary>
    Protected transactionStatus As ITransactionStatus

    Protected Sub StartTransaction(ByVal startIt As Boolean)
        If startIt Then
            Dim transactionDefinition As New DefaultTransactionDefinition
            ' Set the transaction propagation test to "Required".
            transactionDefinition.PropagationBehavior = TransactionPropagation.Required
            ' With Required propagation the manager joins a transaction that is already in
            ' progress instead of opening a second one.
            transactionStatus = TransactionManager.GetTransaction(transactionDefinition)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when startIt is False, which matches the case where StartTransaction began
    ''' nothing.
    ''' </summary>
    Protected Sub EndTransaction(ByVal rollback As Boolean, ByVal startIt As Boolean)
        If startIt Then
            If rollback Then
                TransactionManager.Rollback(transactionStatus)
            Else
                TransactionManager.Commit(transactionStatus)
            End If
        End If
    End Sub

#End Region

#Region "Save"

    Public Overrides Function Save(ByVal mainBusinessDTO As MainBusinessDTO) As MainBusinessDTO
        Dim baseDTO As IMasterRecordBase(Of TDTO) = DirectCast(mainBusinessDTO, IMasterRecordBase(Of TDTO))

        ' With Prevalidate every item is validated before any item is saved; on failure nothing is
        ' written and the DTO comes back with its mapped errors. Otherwise only the licence is
        ' checked here, and items are validated one by one inside SaveList.
        If baseDTO.Prevalidate Then
            If Not InternalValidate(mainBusinessDTO, False) Then
                MapMessagesInList(mainBusinessDTO.ErrorList)
                Return mainBusinessDTO
            End If
        Else
            If Not CheckValidLicence(mainBusinessDTO, 5, 5, 5) Then
                ' A failed licence check ends the save with the licence data's last error, before
                ' any transaction is started.
                Throw New PrileliaLicenceException(_licenceDataDTO.LastError)
            End If
        End If

        ' Load low contention setting into dao, and start transcation if required
        MasterRecordDAO.UseNOLOCKforGetData = baseDTO.LowContention
        ' The manager is asserted even in low contention mode, so a missing manager fails here
        ' with an argument error.
        AssertUtils.ArgumentNotNull(TransactionManager, "TransactionManager")

        ' Low contention reads with NOLOCK and runs without a transaction; the same negated flag
        ' has to reach every EndTransaction call below.
        StartTransaction(Not baseDTO.LowContention)
        Try
            Dim overallResult As Boolean
            'If multi company saving then clone DTOs for each company and return DTO will be the full collection
            If baseDTO.Companies IsNot Nothing AndAlso baseDTO.Companies.Count > 0 Then
                overallResult = True
                Dim dtoClones As New List(Of MainBusinessDTO)
                For Each company As String In baseDTO.Companies
                    'Clone DTO for each company and run normal save method
                    '- warning after clone the companies list will still be the list of companies to post to
                    Dim clonedDTO As MainBusinessDTO = CloneFrom(mainBusinessDTO)
                    'Change connection
                    ChangeConnectionProvider.ChangeCompany(company)
                    ' This sets Company on the DTO passed in, not on the clone; with the default
                    ' CloneFrom both are the same object.
                    DirectCast(baseDTO, CompanyBusinessDTO).Company = company
                    ' The first company whose save fails stops the loop and leaves overallResult
                    ' False, so EndTransaction takes the rollback branch.
                    If Not SaveList(clonedDTO) Then
                        overallResult = False
                        Exit For
                    Else
                        dtoClones.Add(clonedDTO)
                    End If
                Next
                ' On success, the returned DTO holds every company's items in company order. A
                ' clone that is the original itself already holds its saved items.
                If overallResult AndAlso Not dtoClones.Contains(mainBusinessDTO) Then
                    ' For example, companies A and B that each save two items leave four items
                    ' here, with A's two first.
                    baseDTO.Items.Clear()
                    For Each clonedDTO As MainBusinessDTO In dtoClones
                        For Each item As MasterRecordDTO In DirectCast(clonedDTO, IMasterRecordBase(Of TDTO)).Items
                            baseDTO.Items.Add(item)
                        Next
                    Next
                End If
            Else
                'This is single company save 
                overallResult = SaveList(mainBusinessDTO)
            End If

            'If save failed end transaction in rollback mode
            EndTransaction(Not overallResult, Not baseDTO.LowContention)
        Catch ex As Exception
            ' Any exception rolls back when a transaction was started and is then rethrown
            ' unchanged.
            EndTransaction(True, Not baseDTO.LowContention)
            Throw
        End Try

        'Refresh company cache if saved sucessfully
        If baseDTO.RecordsSaved > 0 Then SageMasterCompanyCache.Clear()

        ' Messages are mapped on both normal return paths, the early validation failure and this
        ' one.
        MapMessagesInList(mainBusinessDTO.ErrorList)
        Return mainBusinessDTO
    End Function

    ''' <summary>
    ''' The default returns the same instance, so every company's save works on one DTO; an override
    ''' that returns a copy gives each company its own items.
    ''' </summary>
    Protected Overridable Function CloneFrom(ByVal mainBusinessDTO As MainBusinessDTO) As MainBusinessDTO
        Return mainBusinessDTO
    End Function

    ''' <summary>
    ''' Returns False at the first item that fails validation; items before it have already been
    ''' passed to the DAO.
    ''' </summary>
    Protected Function SaveList(ByVal baseDTO As IMasterRecordBase(Of TDTO)) As Boolean
        ResetValidationErrors()

        ItemValidationList.ValidateDirtyOnly = baseDTO.ValidateDirtyOnly
        ItemValidationList.IgnoreExistingValues = baseDTO.IgnoreExistingValues

        Dim overallResult As Boolean = True
        DebugLog("Saving")
        For Each dto As MasterRecordDTO In baseDTO.Items
            ' Cleared first so that the IsSaved check below reflects only this save.
            dto.IsSaved = False

            ' With Prevalidate the items were already checked in Save, so validation is skipped
            ' here.
            If baseDTO.Prevalidate OrElse ValidateItem(dto, False) Then
                MasterRecordDAO.Save(dto)
                If dto.IsSaved Then
                    RaiseEvent RecordSaved(dto)
                End If
            Else
                overallResult = False
                Exit For
            End If
        Next

        Return overallResult
    End Function

    ''' <summary>
    ''' validationMode True runs the full validator group; False sets FastValidate, which is the
    ''' mode the save path uses.
    ''' </summary>
    Public Overridable Function ValidateItem(ByVal masterTableDTO As MasterRecordDTO, ByVal validationMode As Boolean) As Boolean
        SetGroupBase(masterTableDTO)

        ItemValidationList.FastValidate = Not validationMode
        Return ItemValidationList.Validate(masterTableDTO)
    End Function

    ''' <summary>
    ''' Hook that runs before each item is validated; subclasses use it to prepare group-level data
    ''' on the DTO.
    ''' </summary>
    Protected Overridable Sub SetGroupBase(ByVal masterRecordDTO As MasterRecordDTO)
        'Nothing to do by default
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' For each company, the errors left in the DTO's ErrorList after InternalValidate are stamped
    ''' with that company and appended, so one list covers every company. Only the single-company
    ''' branch maps the messages.
    ''' </summary>
    Public Overrides Function Validate(ByVal baseDTO As MainBusinessDTO) As System.Collections.Generic.IList(Of Prilelia.DTO.Base.ErrorMessageDTO)
        Dim typedbaseDTO As IMasterRecordBase(Of TDTO) = DirectCast(baseDTO, IMasterRecordBase(Of TDTO))

        If typedbaseDTO.Companies IsNot Nothing AndAlso typedbaseDTO.Companies.Count > 0 Then
            Dim overallResultList As New List(Of ErrorMessageDTO)
            For Each company As String In typedbaseDTO.Companies
                ChangeConnectionProvider.ChangeCompany(company)
                DirectCast(typedbaseDTO, CompanyBusinessDTO).Company = company
                InternalValidate(typedbaseDTO, True)
                If baseDTO.ErrorList IsNot Nothing AndAlso baseDTO.ErrorList.Count > 0 Then
                    For Each errorItem As ErrorMessageDTO In baseDTO.ErrorList
                        errorItem.Company = company
                    Next
                    overallResultList.AddRange(baseDTO.ErrorList)
                End If
            Next
            Return overallResultList
        Else
            InternalValidate(typedbaseDTO, True)
            MapMessagesInList(baseDTO.ErrorList)
            Return baseDTO.ErrorList
        End If
    End Function

    ''' <summary>
    ''' Runs the licence check, clears earlier errors and then validates the items.
    ''' </summary>
    Protected Overridable Function InternalValidate(ByVal baseDTO As IMasterRecordBase(Of TDTO), _
                                                    ByVal validationMode As Boolean) As Boolean

        ItemValidationList.ValidateDirtyOnly = baseDTO.ValidateDirtyOnly
        CheckValidLicence(baseDTO, 5, 5, 5)
        ResetValidationErrors()

        Return ValidateItems(baseDTO, validationMode)
    End Function

    ''' <summary>
    ''' In validationMode True every item is checked so that all errors are gathered; in False it
    ''' returns at the first failing item.
    ''' </summary>
    Public Overridable Function ValidateItems(ByVal baseDTO As MainBusinessDTO, ByVal validationMode As Boolean) As Boolean
        Dim overallResult As Boolean = True

        ResetValidationErrors()
        Dim typedbaseDTO As IMasterRecordBase(Of TDTO) = DirectCast(baseDTO, IMasterRecordBase(Of TDTO))
        ItemValidationList.IgnoreExistingValues = typedbaseDTO.IgnoreExistingValues
        ItemValidationList.ValidateDirtyOnly = typedbaseDTO.ValidateDirtyOnly
        For Each dto As MasterRecordDTO In typedbaseDTO.Items
            If Not ValidateItem(dto, validationMode) Then
                If Not validationMode Then
                    Return False
                End If
                overallResult = False
            End If
        Next

        Return overallResult
    End Function

#End Region

#Region "methods not covered by interface"

    ''' <summary>
    ''' Hook for checks on downloaded records; the default accepts every record.
    ''' </summary>
    Public Overridable Function ValidateDownloadedItem(ByVal dto As MasterRecordDTO, ByVal validationMode As Boolean) As Boolean
        Return True
    End Function

    Public Overridable Function GetData(ByVal itemKeys As List(Of String)) As IEnumerable(Of TDTO) Implements IMasterRecordAPI(Of TDTO).GetData
        Dim enumeratorDTO As IEnumerable(Of MasterRecordDTO) = MasterRecordDAO.GetData(itemKeys)
        For Each dto As MasterRecordDTO In enumeratorDTO
            ' Each record is checked in fast mode, but the result does not filter anything, so
            ' every record the DAO returned is passed back.
            ValidateDownloadedItem(dto, False)
        Next
        Return enumeratorDTO
    End Function

#End Region

End Class
