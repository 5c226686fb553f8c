' Validates and saves batches of master records, each batch holding a list of item DTOs. A
' validator group, created once through GetSingleValidatorGroup, checks every item; its fast mode
' and group message fields are set again for each run and item. Validate checks every item and
' returns the batch's error list. The save paths either put all dirty, valid items in one Sage
' transaction or validate and commit items one at a time, cleaning each item's Sage object and
' lock afterwards. OnStartProcess should run at the start of a pass so the garbage collection
' count restarts.
Imports System.Runtime.Serialization
Imports Prilelia.Sage200.Finance.Server.Core
Imports Prilelia.Sage200.Server.Core
Imports Prilelia.Sage200.Server
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.DTO.Base
Imports Sage.ObjectStore
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Namespace Prilelia.Sage200.Finance.Server
    <DataContract()>
    Partial Public MustInherit Class MasterServerAPI(Of TBaseDTO As MasterBaseDTO, TDTO As Prilelia.Sage200.Server.Types.MasterDTO, TSingleVal As {New, DTOValidatorGroup})
        Inherits MasterServerAPI(Of TDTO)

        ''' <summary>
        ''' Created on first read of ItemValidationList and reused for every later item on this
        ''' instance.
        ''' </summary>
        Private _itemValidationList As DTOValidatorGroup
        ''' <summary>
        ''' This property contains the validators for each item being validated.
        ''' </summary>
        ''' <remarks></remarks>
        <IgnoreDataMember()>
        Public ReadOnly Property ItemValidationList As DTOValidatorGroup
            Get

                If _itemValidationList Is Nothing Then
                    _itemValidationList = GetSingleValidatorGroup()
                End If
                Return _itemValidationList

            End Get
        End Property
        Protected MustOverride Function GetSingleValidatorGroup() As TSingleVal

        ''' <summary>
        ''' Derived classes must override this function provinding a meaningful message for progress reporting during save operations.
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected MustOverride Function ProgressMessage(ByVal item As TDTO) As String

        Protected MustOverride Sub SaveSingleItem(ByVal baseDTO As TBaseDTO, ByVal dto As TDTO)

        ''' <summary>
        ''' Runs in validation mode, so every item is checked and all errors gather in the batch's
        ''' error list rather than stopping at the first.
        ''' </summary>
        Public Overrides Function Validate(ByVal batchDTO As MainBusinessDTO) As System.Collections.Generic.IList(Of ErrorMessageDTO)
            OnStartProcess()
            Me.InternalValidateAllItems(batchDTO, True)
            Return batchDTO.ErrorList
        End Function

        ''' <summary>
        ''' Every dirty, valid item is saved inside one transaction that commits once at the end.
        ''' All items are cleaned afterwards, including those not saved. If an exception escapes,
        ''' Commit and the cleanup loop are both skipped.
        ''' </summary>
        Private Sub SaveUsingManyItemsPerTransaction(ByVal baseDTO As TBaseDTO)
            Using transaction As New PersistentObjectTransaction(RollbackStorageType.Automatic)
                For Each itemDTO In baseDTO.Items
                    If itemDTO.IsDirty And itemDTO.IsValid Then
                        SaveSingleItemWithHandle(baseDTO, itemDTO)
                    End If
                Next
                transaction.Commit()
                For Each dto In baseDTO.Items
                    CleanSingleItem(dto, True)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Each item is validated without immediate cleanup, so its Sage object stays available for
        ''' the save, and each dirty, valid item gets its own transaction. The item is cleaned after
        ''' the save attempt whether it passed or not.
        ''' </summary>
        Private Sub SaveUsingOneItemPerTransaction(ByVal baseDto As TBaseDTO)
            RegisterInstancesAndReset()
            Dim processedItems As Integer = 0
            Dim failedItems As Integer
            ' Filled with position, total, changed and error counts, for example "Processing:3/10"
            ' then "Changed:1,Errors:1".
            Dim message As String = String.Concat("Processing:{0}/{1}", Environment.NewLine, "Changed:{2},Errors:{3}")
            For Each itemDTO As TDTO In baseDto.Items
                processedItems += 1
                SetProgress(String.Format(message, processedItems, TotalItemCount, ProcessedItemCount, failedItems))
                If InternalValidateSingleItem(itemDTO, False) Then
                    If itemDTO.IsDirty And itemDTO.IsValid Then
                        Using transaction As New PersistentObjectTransaction(RollbackStorageType.Automatic)
                            ' Commits only when the save reports success; otherwise the
                            ' transaction is disposed without Commit.
                            If SaveSingleItemWithHandle(baseDto, itemDTO) Then
                                transaction.Commit()
                            End If
                        End Using
                    End If
                Else
                    ' Counts items that failed validation; items whose save did not commit are not
                    ' added here.
                    failedItems += 1
                End If
                CleanSingleItem(itemDTO, True)
            Next
        End Sub

        ''' <summary>
        ''' In validation mode FastValidate is off and every item is checked. In save mode
        ''' FastValidate is on and the method returns False at the first invalid item, and the
        ''' Finally block then cleans the whole batch and its locks.
        ''' </summary>
        Protected Overridable Function InternalValidateAllItems(ByVal baseDTO As TBaseDTO,
                                                                ByVal validationMode As Boolean) As Boolean

            RegisterInstancesAndReset()

            Dim allValid As Boolean = True
            Try
                ItemValidationList.FastValidate = Not validationMode
                For Each dto In baseDTO.Items
                    If Not InternalValidateSingleItem(dto, validationMode) Then
                        allValid = False
                        If Not validationMode Then Return False
                    End If
                Next
                Return allValid
            Catch ex As Exception
                allValid = False
                ' Rethrown after marking the batch invalid, so in save mode the batch is still
                ' cleaned.
                Throw
            Finally
                If Not allValid AndAlso Not validationMode Then
                    CleanUp(baseDTO, True)
                End If
            End Try

        End Function

        ''' <summary>
        ''' Returns False without validating when the start event refuses the item. The item is
        ''' cleaned when validation failed, threw or was refused, or whenever cleanImmediately is
        ''' True.
        ''' </summary>
        Protected Function InternalValidateSingleItem(ByVal dto As MasterDTO, ByVal cleanImmediately As Boolean) As Boolean
            Dim result As Boolean
            Try
                If Not RaiseValidationStart(dto) Then Return False
                ' Group fields are set before validating so the messages for this item carry its
                ' code.
                SetGroupBase(dto)
                result = ItemValidationList.Validate(dto)
                ' IsValid is stored on the DTO because the save paths only save items marked both
                ' dirty and valid.
                dto.IsValid = result
                RaiseValidationEnd(dto)
                Return result
            Catch ex As Exception
                result = False
                Throw
            Finally
                If (Not result) OrElse cleanImmediately Then
                    CleanSingleItem(dto, True)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Derived classes must override this class to indicate the specific group Id and parameters applicable to teh message in the group
        ''' </summary>
        ''' <param name="masterRecordDTO"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub SetGroupBase(ByVal masterRecordDTO As MasterDTO)
            ' The group parameter is the record code and the group id is "MasterCodeProcessing",
            ' the same pair used by ErrorMessageForSageException.
            ItemValidationList.GroupBaseParameters = New String() {masterRecordDTO.Code}
            ItemValidationList.GroupMessageID = "MasterCodeProcessing"
        End Sub
    End Class
End Namespace
