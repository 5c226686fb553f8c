Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Financial
    ''' <summary>
    ''' Base data transfer object for a financial trans detail
    ''' </summary>
    <DataContract(Namespace:="http://www.finance-dto.example/IxleVo")>
    Public MustInherit Class FinancialTransDetailDTO
        Inherits GLDetailsDTO
        Implements IFinancialTransDetail

#Region "Properties"

        ''' <summary>
        ''' Reference to item detail belongs to
        ''' Reference is not shared with the detail e.g. the detail does not come from the DB.
        ''' We need the ItemDTO in case generated fields really depend on the header or item e.g. bank ledger and Cash Book Module
        ''' In some cases need to refer to the MDA entity in the header
        ''' It acts as a context specific. Note: Context could be moved elsewhere.
        ''' It has to be set up in a consistent way. 
        ''' - E.g. the AccountBaseCurrConv will need to be set and the VAT completed.
        ''' </summary>
        Public MustOverride Property ItemDTO() As IFinancialTransItem Implements IFinancialTransDetail.ItemDTO


#End Region

#Region "IPRTransDetail members"

        ''' <summary>
        ''' Expenditure or Revenue Code.
        ''' </summary>
        <DTOField("Expenditure or Revenue Code")>
        Public Property ExpRevCode As String Implements IFinancialTransDetail.ExpRevCode

        ''' <summary>
        ''' Project Code
        ''' </summary>
        <DTOField("Project Code")>
        Public Property ProjectCode As String Implements IFinancialTransDetail.ProjectCode

        ''' <summary>
        ''' Transaction Period
        ''' </summary>
        Public Property TransPeriod As String Implements IFinancialTransDetail.TransPeriod

        ''' <summary>
        ''' Transaction Year
        ''' </summary>
        Public Property TransYear As String Implements IFinancialTransDetail.TransYear

        ''' <summary>
        ''' Expense Type
        ''' </summary>
        Public Property ExpenseType As String Implements IFinancialTransDetail.ExpenseType

        ''' <summary>
        ''' Project object
        ''' </summary>
        Public Property PrProjectDTO As PRProjectDTO Implements IFinancialTransDetail.PrProjectDTO

        ''' <summary>
        ''' Exp/Rev object
        ''' </summary>
        Public Property PRExpRevDTO As PRExpRevDTO Implements IFinancialTransDetail.PRExpRevDTO

        ''' <summary>
        ''' Generated GL Code from Project
        ''' </summary>
        Public Property GeneratedGLCode As String Implements IFinancialTransDetail.GeneratedGLCode

        <DTOField("Goods or VAT Indicator")>
        Public Property GoodsVATIndicator As String Implements IFinancialTransDetail.GoodsVATIndicator

        ''' <summary>
        ''' Vat code.
        ''' </summary>
        <DTOField("VAT Code")>
        Public Overridable Property VATCode As String Implements IFinancialTransDetail.VATCode

        ''' <summary>
        ''' Supplementary Vat code.
        ''' </summary>
        Public Overridable Property SupplementaryVATCode As String Implements IFinancialTransDetail.SupplementaryVATCode

        ''' <summary>
        ''' Supplementary VAT amount
        ''' </summary>
        <DataMember>
        <DTOField("Supplementary VAT Amount")>
        Public Property SupplementaryVATAmountVatAmount As Double? Implements IFinancialTransDetail.SupplementaryVATAmountVatAmount

        ''' <summary>
        ''' VAT amount
        ''' Not expected to be exposed to external users and better kept internal
        ''' </summary>
        <DataMember>
        <DTOField("VAT Amount")>
        Public Property VatAmount As Double? Implements IFinancialTransDetail.VatAmount

        ''' <summary>
        ''' Description of Detailed Account.
        ''' For some ledgers, like Accounts Payable/Accounts receivable it can mirror the Header Description
        ''' </summary>
        Public Overridable Property Description As String Implements IFinancialTransDetail.Description

        ''' <summary>
        ''' Analysis codes
        ''' </summary>
        <DataMember>
        Friend _analysisCodes As New AnalysisCodesDTO()
        ''' <summary>
        ''' The backing field is a data member, and DataContract deserialization does not run field
        ''' initializers, so the field can arrive as Nothing. The getter recreates it, so it never
        ''' returns Nothing.
        ''' </summary>
        <DTOField("Analysis Codes", SpecialProperties.IsComplexType)>
        Public ReadOnly Property AnalysisCodes As AnalysisCodesDTO Implements IFinancialTransDetail.AnalysisCodes
            Get
                If _analysisCodes Is Nothing Then
                    _analysisCodes = New AnalysisCodesDTO()
                End If
                Return _analysisCodes
            End Get
        End Property

        ''' <summary>
        ''' Local Value of Detailed Account in Company base currency.
        ''' </summary>
        <DTOField("Local Value")>
        Public Property LocalValue As Double? Implements IFinancialTransDetail.LocalValue

        ''' <summary>
        ''' Currency Value of Detailed Account in Currency for the NominalAccount.
        ''' </summary>
        Public Property CurrencyValue As Double? Implements IFinancialTransDetail.CurrencyValue

        ''' <summary>
        ''' Transaction Currency Value.
        ''' </summary>
        <DTOField("Transaction Value")>
        Public Property TransactionValue As Double? Implements IFinancialTransDetail.TransactionValue

        ''' <summary>
        ''' Transaction Currency code (blank for base currency)
        ''' </summary>
        <DataMember>
        <DTOField("Transaction currency code", 3)>
        Public Property TransCurrencyCode As String

        ''' <summary>
        ''' Transaction Currency type
        ''' </summary>
        <DataMember>
        <DTOField("Transaction currency type", 2)>
        Public Property TransCurrencyType As String

        ''' <summary>
        ''' Transaction base operator
        ''' </summary>
        <DataMember>
        Public Property TransBaseOperator As String

        ''' <summary>
        ''' Gross value (Used only when performing VAT calculations)
        ''' </summary>
        Public Property GrossValue As Double? Implements IFinancialTransDetail.GrossValue

        ''' <summary>
        ''' Local non-recoverable VAT (for use with non-recoverable functionality VAT only, in Base Currency.)
        ''' Only set when Vat is used - if not, keep null.
        ''' </summary>
        Public Property LocalNonRecoverableVAT As Double? Implements IFinancialTransDetail.LocalNonRecoverableVAT


        ''' <summary>
        ''' Non recoverable VAT (for use with non-recoverable functionality VAT only, in account currency.)
        ''' </summary>
        <DataMember>
        <DTOField("Non recoverable VAT (for use with non-recoverable functionality VAT only, in account currency.)")>
        Public Overridable Property CurrNonRecoverableVat As Double? Implements IFinancialTransDetail.CurrNonRecoverableVat

        ''' <summary>
        ''' In case where VAT is used and we need to force rounding of Local value to Currency Value decimal places
        ''' </summary>
        Public Property ForceRoundDecimalPlaces As Boolean Implements IFinancialTransDetail.ForceRoundDecimalPlaces

        ''' <summary>
        ''' VAT percentage
        ''' </summary>
        ''' <remarks>
        ''' Set in the manual VAT coding
        ''' </remarks>
        Public Property VATPercentage As Double? Implements IFinancialTransDetail.VATPercentage

        ''' <summary>
        ''' VAT Enhancement. 
        ''' Extra functionality for GL. 
        ''' </summary>
        Private _vatData As List(Of VATItemDTO)
        ''' <summary>
        ''' The list is created on first read, so callers can add to it without a null check. The
        ''' field is not a data member, so the list is not carried when the object is serialized.
        ''' </summary>
        Public ReadOnly Property VATData As List(Of VATItemDTO) Implements IFinancialTransDetail.VATData
            Get
                If _vatData Is Nothing Then
                    _vatData = New List(Of VATItemDTO)
                End If
                Return _vatData
            End Get
        End Property

        ''' <summary>
        ''' Return decimal places to use for this code, taken from the account base currency
        ''' conversion of the item the detail belongs to.
        ''' </summary>
        Public Overridable Function CurrDecPlaces() As Integer Implements IFinancialTransDetail.CurrDecPlaces
            ' ItemDTO and its AccountBaseCurrConv must both be set first. If either is Nothing,
            ' this throws a NullReferenceException.
            Return ItemDTO.AccountBaseCurrConv.DecimalPlaces
        End Function

        ''' <summary>
        ''' Currency conversion for the Transaction Base Currency
        ''' </summary>
        Public Property TransBaseCurrConv As CurrencyConvDTO Implements IFinancialTransDetail.TransBaseCurrConv

        ''' <summary>
        ''' Line number
        ''' </summary>
        Public Property LineNumber As Integer Implements IFinancialTransDetail.LineNumber


#End Region

        ''' <summary>
        ''' Used to check if fields are different to those contained in this object.
        ''' Only certain fields are compared, instead of every field.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            ' Only the fields listed below are compared. Any other field may differ and the lines
            ' still compare equal.
            Dim detailObj As FinancialTransDetailDTO = TryCast(obj, FinancialTransDetailDTO)
            If Not detailObj Is Nothing Then
                With detailObj
                    ' String fields use Visual Basic comparison, under which Nothing and an empty
                    ' string count as equal.
                    If .NominalCode <> NominalCode Then Return False
                    ' Reading AnalysisCodes on both sides ensures neither set of codes is Nothing
                    ' here.
                    If .AnalysisCodes.Code1 <> AnalysisCodes.Code1 Then Return False
                    If .AnalysisCodes.Code2 <> AnalysisCodes.Code2 Then Return False
                    If .AnalysisCodes.Code3 <> AnalysisCodes.Code3 Then Return False
                    ' For Double? fields, Nothing on both sides counts as equal, while Nothing
                    ' against a set value makes two lines differ. For example, Nothing against
                    ' 12.5 does not pass. Values that are set are compared
                    ' exactly, with no rounding tolerance.
                    If Not Nullable.Equals(.CurrNonRecoverableVat, CurrNonRecoverableVat) Then Return False
                    If Not Nullable.Equals(.CurrencyValue, CurrencyValue) Then Return False
                    If Not Nullable.Equals(.TransactionValue, TransactionValue) Then Return False
                    If .ExpRevCode <> ExpRevCode Then Return False
                    If .ExpenseType <> ExpenseType Then Return False
                    If .GoodsVATIndicator <> GoodsVATIndicator Then Return False
                    If Not Nullable.Equals(.GrossValue, GrossValue) Then Return False
                    ' The line number is part of the key, so identical content at different
                    ' positions counts as different.
                    If .LineNumber <> LineNumber Then Return False
                    If Not Nullable.Equals(.LocalNonRecoverableVAT, LocalNonRecoverableVAT) Then Return False
                    If Not Nullable.Equals(.LocalValue, LocalValue) Then Return False
                    If .ProjectCode <> ProjectCode Then Return False
                    ' SourceID is compared too, so lines from different sources differ even when
                    ' every amount matches.
                    If .SourceID <> SourceID Then Return False
                    If .TransPeriod <> TransPeriod Then Return False
                    If .TransYear <> TransYear Then Return False
                    If .VATCode <> VATCode Then Return False
                    If Not Nullable.Equals(.VATPercentage, VATPercentage) Then Return False
                End With
                Return True
            Else
                ' Any other type, including Nothing, is never equal to this object.
                Return False
            End If
        End Function

    End Class
End Namespace
