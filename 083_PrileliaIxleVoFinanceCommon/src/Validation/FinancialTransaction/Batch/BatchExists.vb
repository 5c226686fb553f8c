' Warns when a batch number is already stored and lets the user choose to overwrite or append.
' Validation returns True at once for a VAT-calculating batch. Otherwise it asks the DAO whether
' BatchNo exists, records the answer in IsExist, and on a match passes the Overwrite and Append
' options to IgnoreWarning. The chosen option comes back through OnWarningIgnored, which sets
' RecordExistsAction on the batch held in _dto.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Batch

    Public Class BatchExistsNew
        Inherits BatchValidatorNew

        Public Property FinanceBatchDAO As IFinanceBatchDAO

        ''' <summary>
        ''' Holds the batch for OnWarningIgnored. It is set by InternalValidate, which must run
        ''' first on the same instance.
        ''' </summary>
        Private _dto As IFinancialBatch


        Protected Overrides Function InternalValidate(ByVal batch As BusinessDTO) As Boolean
            _dto = CType(batch, IFinancialBatch)
            Dim finBatch = CType(batch, IFinancialBatch)
            ' Set before the check so the warning message can show the batch number.
            MessageParameters = {finBatch.BatchNo}.ToList()
            Dim batchExistsOptions As List(Of WarningOption) = {
            New WarningOption("Overwrite", "Overwrite"), New WarningOption("Append", "Append")
        }.ToList()

            ' A VAT-calculating batch skips the existence check and leaves IsExist untouched.
            If finBatch.CalculateVAT Then : Return True
            Else
                If FinanceBatchDAO.Exist(finBatch.BatchNo) Then
                    finBatch.IsExist = True
                    ' The result of IgnoreWarning becomes the validation result.
                    Return IgnoreWarning(finBatch, "BatchExists", batchExistsOptions)
                Else
                    finBatch.IsExist = False
                    Return True
                End If
            End If
        End Function

        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption, warningDTO As WarningMessageDTO, objectToValidate As BusinessDTO)
            ' A null option, or an Id other than Append or Overwrite, leaves RecordExistsAction as
            ' it was.
            If optionChosen IsNot Nothing Then

                If optionChosen.Id = "Append" Then _dto.RecordExistsAction = RecordExistsAction.Append
                If optionChosen.Id = "Overwrite" Then _dto.RecordExistsAction = RecordExistsAction.Overwrite
            End If
        End Sub

    End Class

    Public Class BatchExists
        Inherits BatchValidator

        Public Property FinanceBatchDAO As IFinanceBatchDAO

        Private _dto As IFinancialBatch

        Protected Overrides ReadOnly Property BaseProperties As String()
            Get
                Return {"BatchNo"}
            End Get
        End Property

        ''' <summary>
        ''' Same flow as BatchExistsNew, but typed to IFinancialBatch and without MessageParameters;
        ''' its options carry only an Id.
        ''' </summary>
        Protected Overrides Function Validate(ByVal batch As IFinancialBatch) As Boolean
            _dto = batch
            Dim batchExistsOptions As List(Of WarningOption) = {
            New WarningOption("Overwrite"), New WarningOption("Append")
        }.ToList()

            If batch.CalculateVAT Then : Return True
            Else
                If FinanceBatchDAO.Exist(batch.BatchNo) Then
                    batch.IsExist = True
                    If Not IgnoreWarning(batch, "BatchExists", batchExistsOptions) Then Return False
                    Return True
                Else
                    batch.IsExist = False
                    Return True
                End If
            End If
        End Function

        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption)
            If optionChosen IsNot Nothing Then

                If optionChosen.Id = "Append" Then _dto.RecordExistsAction = RecordExistsAction.Append
                If optionChosen.Id = "Overwrite" Then _dto.RecordExistsAction = RecordExistsAction.Overwrite
            End If
        End Sub

        ''' <summary>
        ''' Always True, which marks this validator as one that raises warnings.
        ''' </summary>
        Protected Overrides ReadOnly Property HasWarnings As Boolean
            Get
                Return True
            End Get
        End Property

    End Class
End Namespace
