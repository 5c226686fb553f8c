' Two abstract bases for batch validators. The New one takes a BusinessDTO with warning support,
' so subclasses cast it. The other takes IFinancialBatch directly.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Batch

    Public MustInherit Class BatchValidatorNew
        Inherits SEDTOWarningValidatorBase(Of BusinessDTO)

    End Class


    Public MustInherit Class BatchValidator
        Inherits SEDTOValidator(Of IFinancialBatch)

        ''' <summary>
        ''' Empty by default; subclasses override it to name the properties they check.
        ''' </summary>
        Protected Overrides ReadOnly Property BaseProperties As String()
            Get
                Return {}
            End Get
        End Property

    End Class

End Namespace
