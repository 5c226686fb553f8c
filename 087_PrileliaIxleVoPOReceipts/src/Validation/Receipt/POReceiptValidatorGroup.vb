' Lists the rules run against one PO receipt, in a fixed order. Each rule is an injected property.
' The getter rebuilds the list from the current property values on each read. The order matters:
' the order-line lookup must come first because later rules read the PODetail it sets. Currency
' must come before Price, which uses its converter. MarkValid must come last so that IsValid
' reflects the whole chain.
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Namespace Validation.Receipt

    Public Class POReceiptValidatorGroup
        Inherits DTOValidatorGroup

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' Assigning to the property name sets the getter's result.
                Validators = {OrderLineExistsValidator, POValidStatusValidator, POValidLineTypeValidator, POValidLineStatusValidator, CurrencyValidator, StockServiceValidator, MoreToComeValidator,
                    ReceiptQuantityValidator, PriceValidator, SetBaseValue, MarkValid}.ToList
            End Get
        End Property

        Public Property POValidStatusValidator As IDTOValidator
        Public Property POValidLineTypeValidator As IDTOValidator
        Public Property POValidLineStatusValidator As IDTOValidator
        Public Property CurrencyValidator As IDTOValidator
        Public Property StockServiceValidator As IDTOValidator
        Public Property MoreToComeValidator As IDTOValidator
        Public Property ReceiptQuantityValidator As IDTOValidator
        Public Property PriceValidator As IDTOValidator
        Public Property SetBaseValue As IDTOValidator
        Public Property MarkValid As IDTOValidator
        Public Property OrderLineExistsValidator As IDTOValidator

    End Class


End Namespace
