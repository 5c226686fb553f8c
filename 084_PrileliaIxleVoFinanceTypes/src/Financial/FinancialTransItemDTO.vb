' Defines the abstract base for one financial transaction item. It is a header carrying account,
' address, dates, period, totals, VAT register and analysis codes, and subclasses supply its
' detail lines through Details and CreateDetail. Only the VAT total, VAT register and
' analysis-code field carry DataMember, so those are what DataContract serialization writes from
' this class. Equals compares the header fields first and then the detail lines by position.
' DeleteAllButGoodsLines prunes Details in place, which relies on the subclass exposing a list
' that allows removal.
Imports Prilelia.IxleVo.Common.Types.Data
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Interfaces.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Financial
<DataContract(Namespace:="http://www.prilelia.co.uk/IxleVo")>
Public MustInherit Class FinancialTransItemDTO
    Inherits CompanyBusinessDTO

    Implements IFinancialTransItem

    ''' <summary>
    ''' Subclasses supply the account and item key, the owning batch and the detail collection;
    ''' Equals and DeleteAllButGoodsLines reach the lines only through Details.
    ''' </summary>
    Public MustOverride Property Account As String Implements IFinancialTransItem.Account
    Public MustOverride Property ItemNo As String Implements IFinancialTransItem.ItemNo
    Public MustOverride Property Batch As IFinancialBatch Implements IFinancialTransItem.Batch
    Public MustOverride ReadOnly Property Details As IEnumerable(Of IFinancialTransDetail) Implements IFinancialTransItem.Details
    Public MustOverride Function CreateDetail() As IFinancialTransDetail Implements IFinancialTransItem.CreateDetail

#Region "Auto Properties"

    Public Property AccountDTO As AccountBaseDTO Implements IFinancialTransItem.AccountDTO
    <DTOField("Address 1")>
    Public Property Address1 As String Implements IFinancialTransItem.Address1
    <DTOField("Address 2")>
    Public Property Address2 As String Implements IFinancialTransItem.Address2
    <DTOField("Address 3")>
    Public Property Address3 As String Implements IFinancialTransItem.Address3
    <DTOField("Address 4")>
    Public Property Address4 As String Implements IFinancialTransItem.Address4
    <DTOField("Effective Date")>
    Public Property EffectiveDate() As Date? Implements IFinancialTransItem.EffectiveDate
    <DTOField("Dated")>
    Public Property Dated() As Date? Implements IFinancialTransItem.Dated
    <DTOField("Transaction Period")>
    Public Property TransPeriod As String Implements IFinancialTransItem.TransPeriod
    <DTOField("Transaction Year")>
    Public Overridable Property TransYear As String Implements IFinancialTransItem.TransYear
    <DTOField("Item Total")>
    Public Property UserItemTotal() As Double? Implements IFinancialTransItem.UserItemTotal
    <DTOField("Item VAT Total")>
    Public Property UserItemVATTotal() As Double? Implements IFinancialTransItem.UserItemVATTotal
    ''' <summary>
    ''' These totals are plain doubles, unlike the nullable user-entered totals above, so zero and
    ''' unset cannot be told apart here.
    ''' </summary>
    Public Property ItemTotal As Double Implements IFinancialTransItem.ItemTotal
    Public Property CurrencyItemTotal As Double Implements IFinancialTransItem.CurrencyItemTotal
    Property GrossItemTotal As Double
    Property CurrencyGrossItemTotal As Double
    Public Property VATTotal As Double Implements IFinancialTransItem.VATTotal
    Public Overridable Property Name() As String Implements IFinancialTransItem.Name
#End Region

#Region " Propeties "

    <DataMember()>
    <DTOField("VAT Total (used for automatic VAT calculation)")>
    Public Property CurrItemVATTotal() As Double?

    ''' <summary>
    ''' Friend field marked DataMember so the codes are serialized directly; DataContract
    ''' deserialization does not run field initializers, so it can arrive as Nothing.
    ''' </summary>
    <DataMember()>
    Friend _analysisCodes As New AnalysisCodesDTO
    <DTOField("Analysis Codes", SpecialProperties.IsComplexType)>
    Public ReadOnly Property AnalysisCodes() As AnalysisCodesDTO Implements IFinancialTransItem.AnalysisCodes
        Get
            ' Recreates the codes whenever the field is Nothing, so callers and Equals can read
            ' Code1 to Code3 without their own null check.
            If _analysisCodes Is Nothing Then _analysisCodes = New AnalysisCodesDTO
            Return _analysisCodes
        End Get
    End Property

    Public Property VATMethod() As FinancialTransVATMethodEnum Implements IFinancialTransItem.VATMethod


    <DataMember()>
    <DTOField("VAT Register (DA0370 only)", 3)>
    Public Property VatRegister() As String Implements IFinancialTransItem.VatRegister
    Public Property RegisterType() As String Implements IFinancialTransItem.RegisterType
    Public Property NormalRegister() As String Implements IFinancialTransItem.NormalRegister
    Public Property AccountCurrency() As String Implements IFinancialTransItem.AccountCurrency
    Public Property AccountBaseCurrConv() As CurrencyConvDTO Implements IFinancialTransItem.AccountBaseCurrConv
    Public Property VATSummaryList() As ListVatItemsByVatCode Implements IFinancialTransItem.VATSummaryList
#End Region

#Region " Overrides"
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim itemSame As Boolean

        Dim other As FinancialTransItemDTO = TryCast(obj, FinancialTransItemDTO)
        ' Objects that are not FinancialTransItemDTO fall back to the base comparison instead of
        ' returning False.
        If other Is Nothing Then Return MyBase.Equals(obj)

        With other
            ' With VB string <>, Nothing and "" are equal. Nullable totals and dates go through
            ' Nullable.Equals, so a null on one side only is counted as a difference.
            If .Account <> Account _
               OrElse (.AccountBaseCurrConv Is Nothing And AccountBaseCurrConv IsNot Nothing) _
               OrElse (.AccountBaseCurrConv IsNot Nothing And AccountBaseCurrConv Is Nothing) _
               OrElse (AccountBaseCurrConv IsNot Nothing AndAlso Not AccountBaseCurrConv.Equals(.AccountBaseCurrConv)) _
               OrElse .AccountCurrency <> AccountCurrency _
               OrElse .AnalysisCodes.Code1 <> AnalysisCodes.Code1 _
               OrElse .AnalysisCodes.Code2 <> AnalysisCodes.Code2 _
               OrElse .AnalysisCodes.Code3 <> AnalysisCodes.Code3 _
               OrElse Not Nullable.Equals(.CurrItemVATTotal, CurrItemVATTotal) _
               OrElse .CurrencyItemTotal <> CurrencyItemTotal _
               OrElse Not Nullable.Equals(.Dated, Dated) _
               OrElse Not Nullable.Equals(.EffectiveDate, EffectiveDate) _
               OrElse .ItemNo <> ItemNo _
               OrElse .SourceID <> SourceID _
               OrElse .TransPeriod <> TransPeriod _
               OrElse .TransYear <> TransYear _
               OrElse Not Nullable.Equals(.UserItemTotal, UserItemTotal) _
               OrElse Not Nullable.Equals(.UserItemVATTotal, UserItemVATTotal) _
               OrElse .VATTotal <> VATTotal _
               OrElse .VatRegister <> VatRegister _
        Then
                ' Exit Function leaves the function's implicit return value at its default of
                ' False; itemSame is only returned at the end.
                itemSame = False
                Exit Function
            End If

            ' Detail lines are compared only once the header matches, and differing counts end the
            ' check before any line is read.
            If .Details.Count <> Details.Count Then
                itemSame = False
                Exit Function
            End If

            ' Lines are paired by position, so the same lines in a different order make the items
            ' unequal; each entry of Details must be a FinancialTransDetailDTO or the For Each
            ' cast fails.
            Dim i As Integer = 0
            For Each line As FinancialTransDetailDTO In Details
                If Not line.Equals(.Details(i)) Then
                    itemSame = False
                    Exit Function
                End If
                i += 1
            Next

        End With

        itemSame = True
        Return itemSame
    End Function

    Public Sub DeleteAllButGoodsLines() Implements IFinancialTransItem.DeleteAllButGoodsLines
        ' The cast needs the subclass's collection to be a list that supports removal at run time;
        ' otherwise this throws.
        Dim detailsList As IList = CType(Details, IList)
        Dim index As Integer = 0
        ' The loop bound is read once, so the loop runs once per original line, and index advances
        ' only past kept lines because a removal shifts the next line into the same slot. With
        ' indicators G, S, blank and E, G is kept (index 1), S is removed, blank moves to slot 1
        ' and is kept (index 2), and E is removed, leaving G and blank.
        For ctr As Integer = 0 To Details.Count - 1
            Dim detail As IFinancialTransDetail = Details(index)
            ' Lines with a blank indicator or G are kept and any other indicator is removed; every
            ' detail must implement IVatableFinancialDetail or the cast fails.
            If Not String.IsNullOrWhiteSpace(CType(detail, IVatableFinancialDetail).GoodsVATIndicator) _
               AndAlso CType(detail, IVatableFinancialDetail).GoodsVATIndicator <> "G" Then
                detailsList.Remove(detail)
            Else
                index += 1
            End If
        Next
    End Sub
#End Region

    Public Property IgnoreZeroValueLines As Boolean Implements IFinancialTransItem.IgnoreZeroValueLines
End Class
End Namespace
