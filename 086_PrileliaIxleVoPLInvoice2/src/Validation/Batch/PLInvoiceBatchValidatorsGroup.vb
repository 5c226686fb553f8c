Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Enums
Imports Prilelia.API.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Batch
Imports Prilelia.IxleVo.Finance.Common.Data.PL

Namespace Validation.Batch

''' <summary>
''' Batch-level validator group. Its three validators are injected through Spring configuration
''' instead of being created here.
''' </summary>
Public Class PLInvoiceBatchValidatorsGroup
    Inherits Prilelia.API.Common.Validation.DTOValidatorGroup

    'Implement property called MyValidatorsGroup and inject a validators group
    'that contains all the different validators for MyDTO.
    'To create a validator group add the following to the PL.xml
    '<object id="MyDTOValidatorsGroup" type="this assembly name" singleton="false">
    '       <property name="MyValidator1" ref="MyValidator1" />
    '       <property name="MyValidator2" ref="MyValidator2" />
    '       <property name="MyValidator3" ref="MyValidator3" />
    '       <property name="MyValidator4" ref="MyValidator4" />
    '</object>
    Public Property ValidBatch() As Prilelia.API.Common.Validation.IDTOValidator

    Public Property BatchExistsNew() As Prilelia.API.Common.Validation.IDTOValidator

    Public Property ItemRepeatedWithinDTONew() As Prilelia.API.Common.Validation.IDTOValidator


    Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of Prilelia.API.Common.Validation.IDTOValidator)
        Get
            ' The list is built anew on every read, so it holds whichever validators are injected
            ' at that moment, in this order.
            Return New List(Of Prilelia.API.Common.Validation.IDTOValidator) From {
                Me.ValidBatch, BatchExistsNew, ItemRepeatedWithinDTONew}
        End Get
    End Property

End Class

End Namespace
