' Abstract detail row of a price list, extending the shared price fields with product, account and
' sequence data. It finds its header either from an explicit assignment or through the list that
' holds it. Key builds a fixed-width lookup string whose layout depends on Mode, so purchase rows
' key on product and sequence, and sales rows add the account.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.DTO.Base

Namespace PriceList
<DataContract()>
Public MustInherit Class PriceListDetailDTO
    Inherits BasePriceData

    ''' <summary>
    ''' Neither this field nor SequenceNumber is a DataMember, so after deserialization the header
    ''' is found through ParentList.
    ''' </summary>
    Dim _priceListDTO As PriceListBaseDTO

    ''' <summary>
    ''' Returns the assigned header when set; otherwise resolved through the owning list, or Nothing when there is none.
    ''' </summary>
    Public Property PriceListDTO() As PriceListBaseDTO
        Get
            If _priceListDTO IsNot Nothing Then Return _priceListDTO
            If Me.ParentList Is Nothing Then Return Nothing
            Return CType(Me.ParentList.Parent, PriceListBaseDTO)
        End Get
        Set(ByVal value As PriceListBaseDTO)
            _priceListDTO = value
        End Set
    End Property

    <DataMember()>
    <DTOField("Product / Service Code", 20)>
    Public Property ProductServiceCode() As String

    Public Property SequenceNumber() As String

    <DataMember()>
    <DTOField("Account Name")>
    Public Property AccountName As String

    <DataMember()>
    <DTOField("Product Description")>
    Public Property ProductDescription() As String

    <DataMember()>
    <DTOField("Account Code")>
    Public Property Account() As String

    Public MustOverride ReadOnly Property Mode As EnumPriceListMode

    ''' <summary>
    ''' ProductServiceCode must be set, because TrimEnd is called on it. PadRight pads but never
    ''' truncates, so a code longer than 20 characters shifts everything after it.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            Dim thisKey As String
            ' For example, code "ABC  " with sequence "001" becomes "ABC" followed by 17 spaces
            ' and then "001".
            If Me.Mode = EnumPriceListMode.PurchaseOrderPriceList Then
                thisKey = Me.ProductServiceCode.TrimEnd.PadRight(20) & Me.SequenceNumber
            Else
                ' For example, code "ABC", account "C1" and sequence "7" become "ABC" plus 17
                ' spaces, then "C1" plus 6 spaces, then "7"; a blank account adds nothing.
                thisKey = Me.ProductServiceCode.TrimEnd.PadRight(20) & If(String.IsNullOrWhiteSpace(Me.Account), String.Empty, Me.Account.PadRight(8)) & Me.SequenceNumber
            End If

            Return thisKey
        End Get
    End Property

End Class
End Namespace
