' Groups the cost of sale code validators: CostOfSalesCodeValidator serves as the record-exists
' check, and the other four run from Validators in the order blank key, sales, cost of sale, stock
' account.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Validation
Namespace Validation
Public Class COSMasterValidationGroup
    Inherits MasterDTOValidatorGroup

    ''' <summary>
    ''' Unset properties come back as Nothing from the overrides below.
    ''' </summary>
    Public Property CostOfSalesCodeValidator As IDTOValidator
    Public Property BlankCOSCode As IDTOValidator
    Public Property SalesAccountValidator As IDTOValidator
    Public Property COSAccountValidator As IDTOValidator
    Public Property StockAccountValidator As IDTOValidator

    Protected Overrides ReadOnly Property MasterRecordExistsValidator As API.Common.Validation.IDTOValidator
        Get
            Return CostOfSalesCodeValidator
        End Get
    End Property

    Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
        Get
            Return {BlankCOSCode, SalesAccountValidator, COSAccountValidator, StockAccountValidator}.ToList()
        End Get

    End Property

End Class
End Namespace
