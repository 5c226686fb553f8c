' One line of a financial transaction, holding local, currency and transaction values, VAT amounts
' and rates, and a back-reference to its item. It combines GL, PR and VAT code details with the
' editing and analysis support of the inherited interfaces.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Financial
Public Interface IFinancialTransDetail
    Inherits IGLCodeDetails
    Inherits IPRCodeDetails
    Inherits IVatableFinancialDetail
    Inherits IEditableBusinessObject
    Inherits IContainAnalysis

    ''' <summary>
    ''' The value properties are nullable, so a missing amount can be told apart from zero.
    ''' </summary>
    Property LocalValue As Nullable(Of Double)

    Property CurrencyValue As Nullable(Of Double)

    Property TransactionValue As Nullable(Of Double)

    Property SupplementaryVATCode As String

    Property SupplementaryVATAmountVatAmount As Nullable(Of Double)

    Property VatAmount As Nullable(Of Double)

    Property GrossValue As Nullable(Of Double)

    Property LineNumber As Integer

    Property LocalNonRecoverableVAT As Nullable(Of Double)

    Property CurrNonRecoverableVat As Nullable(Of Double)

    ''' <summary>
    ''' The back-reference to the owning item; that item's Details and CreateDetail form the other
    ''' side of the link.
    ''' </summary>
    Property ItemDTO As IFinancialTransItem

    Property Description As String

    Property VATPercentage As Nullable(Of Double)

    ReadOnly Property VATData As List(Of VATItemDTO)

    Function CurrDecPlaces() As Integer

    Property TransBaseCurrConv As CurrencyConvDTO

    Property ForceRoundDecimalPlaces As Boolean

End Interface
End Namespace
