' Defines an invoice batch and the list types that hold batches and their invoices. A batch owns
' its invoices through SLInvoiceList, which is created on first read with the batch as its parent.
' Children and Items both expose that same list to the base-class contracts, and CreateItem adds a
' new invoice that links back to the batch. SLInvoiceBatchList holds batches under an
' SLInvoiceBaseDTO parent and returns itself as IFinancialBatchList.Batches. Two batches are equal
' when their account, bank, status and source fields match and their invoices match in order.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace SL.DTO
  <KnownType(GetType(MainBusinessDTO))>
  <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class SLInvoiceBaseDTO
        Inherits FinancialBaseDTO(Of SLInvoiceBatchList)
        Public Sub New()
        End Sub

    End Class
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
    Public Class SLInvoiceBatchDTO
        Inherits FinancialBatchDTO
        Private _slInvoiceList As SLInvoiceList = Nothing

        <DataMember>
        Public Overrides Property Children As IChildrenList
            Get
                Return SLInvoiceList
            End Get
            Set(value As IChildrenList)
                ' Any value that is not an SLInvoiceList, including Nothing, is ignored without
                ' error, and the current list stays in place.
                Dim list = TryCast(value, SLInvoiceList)
                If list IsNot Nothing Then SLInvoiceList = list
            End Set
        End Property
        <DataMember>
        <DTOField("Batch Number", 8, SpecialProperties.KeyField)>
        Public Overrides Property BatchNo As String
        <DataMember>
        <DTOField("Account Number", 16, SpecialProperties.KeyField)>
        Public Property Account As String
        Public Property BankBranch As String
        Public Property BankAccountNo As String
        Public Property BankName As String
        Public Property SortCode As String
        <DataMember>
        <DTOField("Payment Type", 1)>
        Public Property PaymentType As String

        Public Property Status As String
        Public Property OriginalAccount As String

        <DataMember>
        <DTOField("SL Invoice", SpecialProperties.OneToManyChild)>
        Public Property SLInvoiceList As SLInvoiceList
            Get
                ' The list is created on first read with this batch as its parent, so callers can
                ' add invoices without setting the list first.
                If _slInvoiceList Is Nothing Then
                    _slInvoiceList = New SLInvoiceList(Me)
                End If
                Return _slInvoiceList
            End Get
            Set(value As SLInvoiceList)
                ' The value must not be Nothing, because SetParent is called on it next; assigning
                ' a list re-parents it to this batch.
                _slInvoiceList = value
                _slInvoiceList.SetParent(Me)
            End Set
        End Property
        Public Overrides ReadOnly Property Items As IEnumerable(Of IFinancialTransItem)
            Get
                Return SLInvoiceList
            End Get
        End Property

        Public Overrides Function CreateItem() As IFinancialTransItem
            ' The invoice gets its Batch link before it is added, and it is returned so the caller
            ' can fill it in; each call adds one item.
            Dim item = New SLInvoiceDTO() With {
                .Batch = Me
            }
            SLInvoiceList.Add(item)
            Return item
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim objItem = TryCast(obj, SLInvoiceBatchDTO)
            If objItem IsNot Nothing Then
                With objItem
                    ' VB string equality treats Nothing and an empty string as equal. BatchNo,
                    ' PaymentType and OriginalAccount are not compared.
                    If Not .Account = Account Then Return False
                    If Not .BankAccountNo = BankAccountNo Then Return False
                    If Not .BankBranch = BankBranch Then Return False
                    If Not .SortCode = SortCode Then Return False
                    If Not .BankName = BankName Then Return False
                    If Not .Status = Status Then Return False
                    If Not .SourceID = SourceID Then Return False

                    ' Invoices are compared by position, so the same invoices in a different order
                    ' make the batches unequal; with three invoices, swapping only the first two
                    ' gives False.
                    If .Items.Count <> Items.Count Then Return False
                    Dim i = 0
                    'Compare children
                    For Each poItem In .Items
                        If Not DirectCast(poItem, FinancialTransItemDTO).Equals(Items(i)) Then
                            Return False
                        End If
                        i += 1
                    Next


                    Return True
                End With
            Else

                ' An argument that is not a batch falls back to the base class equality.
                Return MyBase.Equals(obj)

            End If
        End Function
    End Class
  <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
  Public Class SLInvoiceBatchList
    Inherits BusinessListBase(Of SLInvoiceBatchDTO)
    Implements IFinancialBatchList
    Public Sub New(parent As SLInvoiceBaseDTO)
      SetParent(parent)
    End Sub
    Public Sub New()

    End Sub
    Public ReadOnly Property Batches As IEnumerable(Of IFinancialBatch) Implements IFinancialBatchList.Batches
      Get
        ' The list itself is returned, so Batches shows later additions and removals.
        Return Me
      End Get
    End Property
  End Class
End Namespace
