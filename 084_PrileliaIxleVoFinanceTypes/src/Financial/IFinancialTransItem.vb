' One item within a batch, holding account and address data, VAT method and registers, totals, and
' detail lines created through CreateDetail. It links up to its IFinancialBatch and down to
' IFinancialTransDetail lines, which point back through ItemDTO.
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Financial
Public Interface IFinancialTransItem
    Inherits IBusinessObjectWithSource
    Inherits IFinancialTransEffectiveDate
    Inherits IEditableBusinessObject
    Inherits IContainAnalysis

    Property ItemNo As String

    Property Account As String

    Property Name As String

    Property Address1 As String

    Property Address2 As String

    Property Address3 As String

    Property Address4 As String

    Property AccountDTO As AccountBaseDTO

    ''' <summary>
    ''' Every name in FinancialTransVATMethodEnum resolves to 0 or 1, so for example Gross and Line
    ''' compare equal.
    ''' </summary>
    Property VATMethod As FinancialTransVATMethodEnum

    Property VatRegister As String

    Property RegisterType As String

    Property NormalRegister As String

    Property Dated As Nullable(Of Date)

    ''' <summary>
    ''' The user totals are nullable, while ItemTotal, CurrencyItemTotal and VATTotal are plain
    ''' Double, so only the user-entered figures can be absent.
    ''' </summary>
    Property UserItemTotal As Nullable(Of Double)

    Property UserItemVATTotal As Nullable(Of Double)

    Property ItemTotal As Double

    Property CurrencyItemTotal As Double

    Property VATTotal As Double

    Property AccountCurrency As String

    Property AccountBaseCurrConv As CurrencyConvDTO

    Property Batch As IFinancialBatch

    ReadOnly Property Details As IEnumerable(Of IFinancialTransDetail)
    Function CreateDetail() As IFinancialTransDetail

    Property VATSummaryList As ListVatItemsByVatCode

    Sub DeleteAllButGoodsLines()

    Property IgnoreZeroValueLines As Boolean
End Interface
End Namespace
