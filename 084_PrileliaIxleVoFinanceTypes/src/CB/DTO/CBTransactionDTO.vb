' Serializable data contracts for a three-level batch, item and detail hierarchy, plus a list of
' batches and a payment-type code and description pair. Each parent creates its typed child list
' on first read and makes itself the list's parent. CreateItem and CreateDetail build a child,
' link it back to its owner and append it. The generic members from the base classes (Children,
' Items, Details, Batch, ItemDTO) read and write the same typed fields, so generic financial code
' and typed code see the same objects. Equals compares selected header fields and then the
' children in order, while EqualsHeaderOnly and CopyHeader work on header fields only.
Imports Prilelia.DTO.Base
Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Common.Types.Data
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace CB.DTO

    ''' <summary>
    ''' Batch header that owns a list of CBItemDTO. Only members marked DataMember are written by
    ''' the data contract serializer, so Status, OriginalAccount and CBBankDTO are not carried
    ''' across serialization.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBBatchDTO
        Inherits FinancialBatchDTO

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Children and Items both return CBItemDTOList, so base class code sees the same items.
        ''' The setter assigns through CBItemDTOList, so value must be a CBItemDTOList.
        ''' </summary>
        <DataMember()> _
        Public Overrides Property Children() As IChildrenList
            Get
                Return Me.CBItemDTOList
            End Get
            Set(ByVal value As IChildrenList)
                Me.CBItemDTOList = DirectCast(value, CBItemDTOList)
            End Set
        End Property

        Private _BatchNo As String
        <DataMember()> _
        <DTOFieldAttribute("Batch Number", 8, SpecialProperties.KeyField)> _
        Public Overrides Property BatchNo() As String
            Get
                Return _BatchNo
            End Get
            Set(ByVal value As String)
                _BatchNo = value
            End Set
        End Property


        Private _Account As String
        <DataMember()> _
        <DTOFieldAttribute("Account Number", 16, SpecialProperties.KeyField)> _
        Public Property Account() As String
            Get
                Return _Account
            End Get
            Set(ByVal value As String)
                _Account = value
            End Set
        End Property

        Private _PaymentType As String
        <DataMember()> _
        <DTOFieldAttribute("Payment Type", 1, SpecialProperties.KeyField)> _
        Public Property PaymentType() As String
            Get
                Return _PaymentType
            End Get
            Set(ByVal value As String)
                _PaymentType = value
            End Set
        End Property

        ''' <summary>
        ''' Not a DataMember, so it is lost on a serialization round trip, yet Equals compares it.
        ''' </summary>
        Private _Status As String
        Public Property Status() As String
            Get
                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = value
            End Set
        End Property

        ''' <summary>
        ''' Not serialized. CopyHeader carries it over to another batch.
        ''' </summary>
        Private _OriginalAccount As String
        Public Property OriginalAccount() As String
            Get
                Return _OriginalAccount
            End Get
            Set(ByVal value As String)
                _OriginalAccount = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing. The getter below replaces Nothing with an empty list owned by this
        ''' batch.
        ''' </summary>
        Private _cbItemDTOList As CBItemDTOList = Nothing
        <DataMember()> _
        <DTOFieldAttribute("CB Item", SpecialProperties.List)> _
        Public Property CBItemDTOList() As CBItemDTOList
            Get
                ' Built on first read, so Children, Items and CreateItem never see Nothing unless
                ' the setter was given Nothing.
                If _cbItemDTOList Is Nothing Then
                    _cbItemDTOList = New CBItemDTOList(Me)
                End If
                Return _cbItemDTOList
            End Get
            Set(ByVal value As CBItemDTOList)
                ' The value must not be Nothing, because SetParent is called on it straight away.
                ' Assigning a list makes that list report this batch as its parent.
                _cbItemDTOList = value
                _cbItemDTOList.SetParent(Me)
            End Set
        End Property


        ''' <summary>
        ''' Returns the same instance as Children and CBItemDTOList, so an item added through any of
        ''' them is visible through all three.
        ''' </summary>
        Public Overrides ReadOnly Property Items As IEnumerable(Of IFinancialTransItem)
            Get
                Return Me.CBItemDTOList
            End Get
        End Property

        ''' <summary>
        ''' Sets the back-reference before appending, so the item's Batch and the list that holds it
        ''' agree. The caller then fills in the returned item in place.
        ''' </summary>
        Public Overrides Function CreateItem() As IFinancialTransItem
            Dim item As New CBItemDTO
            item.Batch = Me
            CBItemDTOList.Add(item)
            Return item
        End Function


        ''' <summary>
        ''' Not serialized. Equals checks only whether a bank is present on both sides, not what it
        ''' contains.
        ''' </summary>
        Private _CBBankDTO As CBBankDTO
        Public Property CBBankDTO() As CBBankDTO
            Get
                Return _CBBankDTO
            End Get
            Set(ByVal value As CBBankDTO)
                _CBBankDTO = value
            End Set
        End Property

        ''' <summary>
        ''' Compares Account, whether a bank is present, Status, SourceID and then the items
        ''' pairwise by position. BatchNo, PaymentType and OriginalAccount are not compared.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim compareWith As CBBatchDTO = TryCast(obj, CBBatchDTO)
            If Not compareWith Is Nothing Then
                With compareWith
                    ' VB string <> treats Nothing and "" as equal, so a batch with Account Nothing
                    ' matches one whose Account is "".
                    If .Account <> Account Then
                        Return False
                    End If

                    ' Taken with the next check, this requires both sides to have a bank or both
                    ' to lack one. And evaluates both operands, which is harmless here because
                    ' both are plain null tests.
                    If (.CBBankDTO Is Nothing And CBBankDTO IsNot Nothing) Then
                        Return False
                    End If
                    If (.CBBankDTO IsNot Nothing And CBBankDTO Is Nothing) Then
                        Return False
                    End If

                    If .Status <> Status Then
                        Return False
                    End If

                    If .SourceID <> SourceID Then
                        Return False
                    End If

                    ' Check Myself and my children
                    If .Items.Count <> Items.Count Then
                        Return False
                    End If
                    Dim counter As Integer = 0
                    For Each childBatch As FinancialTransItemDTO In .Items
                        If Not childBatch.Equals(Items(counter)) Then
                            Return False
                        End If
                        counter += 1
                    Next

                    Return True

                End With
            End If
            ' Reached only when obj is not a CBBatchDTO, including when obj is Nothing.
            Return MyBase.Equals(obj)
        End Function

        ''' <summary>
        ''' Copies the base header first, then the fields specific to this class when the target is
        ''' also a CBBatchDTO. Items are not copied, and a Nothing target does nothing.
        ''' </summary>
        Public Overrides Sub CopyHeader(ByVal [to] As Common.Types.Data.CompanyBusinessDTO)
            If [to] IsNot Nothing Then
                MyBase.CopyHeader([to])
                Dim cbTo As CBBatchDTO = TryCast([to], CBBatchDTO)
                If cbTo IsNot Nothing Then
                    cbTo.Account = Me.Account
                    cbTo.OriginalAccount = Me.OriginalAccount
                    cbTo.PaymentType = Me.PaymentType
                    cbTo.IgnoreAllWarnings = Me.IgnoreAllWarnings
                    ' AddRange appends, so warnings already on the target stay, and copying twice
                    ' repeats the entries.
                    cbTo.IgnoreWarnings.AddRange(Me.IgnoreWarnings)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Compares only Account and BatchNo. When compareWith is not a CBBatchDTO, or is Nothing,
        ''' both checks are skipped and the result is True.
        ''' </summary>
        Public Overrides Function EqualsHeaderOnly(ByVal compareWith As CompanyBusinessDTO) As Boolean
            Dim cbCompareWith As CBBatchDTO = TryCast(compareWith, CBBatchDTO)
            If Not cbCompareWith Is Nothing Then
                If Me.Account <> cbCompareWith.Account Then
                    Return False
                End If

                If BatchNo <> cbCompareWith.BatchNo Then
                    Return False
                End If
            End If

            Return True
        End Function

    End Class

    ''' <summary>
    ''' Detail line that belongs to one CBItemDTO and takes its currency decimal places from that
    ''' item.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBDetailDTO
        Inherits FinancialTransDetailDTO


        Private _cbItemDTO As CBItemDTO
        Public Property CBItemDTO() As CBItemDTO
            Get
                ' Throws until an item is assigned. A detail made with New alone therefore fails
                ' on ItemDTO and CurrDecPlaces, whereas CreateDetail assigns the item first.
                If _cbItemDTO Is Nothing Then
                    Throw New Exception("CBDetailDTO CBItemDTO not initialised")
                End If

                Return _cbItemDTO
            End Get
            Set(ByVal value As CBItemDTO)
                _cbItemDTO = value
            End Set
        End Property

        Public Overrides Property ItemDTO() As IFinancialTransItem
            Get
                Return Me.CBItemDTO
            End Get
            Set(ByVal value As IFinancialTransItem)
                ' Converts implicitly from the interface, so the value must be a CBItemDTO or the
                ' conversion fails at run time.
                Me.CBItemDTO = value
            End Set
        End Property

        Private _Description As String
        <DataMember()> _
        <DTOFieldAttribute("Narrative for line", 20)> _
        Public Overrides Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

        ''' <summary>
        ''' Not a DataMember, so it is not serialized. Nothing means no value was set.
        ''' </summary>
        Private _BankCurrencyValue As Nullable(Of Double)
        Public Property BankCurrencyValue() As Nullable(Of Double)
            Get
                Return _BankCurrencyValue
            End Get
            Set(ByVal value As Nullable(Of Double))
                _BankCurrencyValue = value
            End Set
        End Property

        ''' <summary>
        ''' Requires both an owning item and that item's BankBaseCurrConv. Either one missing
        ''' throws.
        ''' </summary>
        Public Overrides Function CurrDecPlaces() As Integer
            Return CBItemDTO.BankBaseCurrConv.DecimalPlaces
        End Function

    End Class

    ''' <summary>
    ''' Detail list whose parent is the owning CBItemDTO. CBItemDTO's lazy getter creates it through
    ''' the constructor that takes a parent.
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBDetailDTOList
        Inherits BusinessListBase(Of CBDetailDTO)

        Public Sub New(ByVal parent As CBItemDTO)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Leaves the parent unset. CBItemDTO's list setter calls SetParent when such a list is
        ''' assigned.
        ''' </summary>
        Protected Sub New()

        End Sub

    End Class


    ''' <summary>
    ''' Line within a batch. It holds the payer fields and a back-reference to its batch, and owns
    ''' its CBDetailDTO lines.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBItemDTO
        Inherits InvoiceBaseDTO

        Public Sub New()
            MyBase.New()
        End Sub

        Private _Account As String
        <DataMember()> _
        <DTOFieldAttribute("Payer No for payment/receipt", 8)> _
        Public Overrides Property Account() As String
            Get
                Return _Account
            End Get
            Set(ByVal value As String)
                _Account = value
            End Set
        End Property

        Private _ItemNo As String
        <DataMember()> _
        <DTOFieldAttribute("Cheque/payment reference for payment/receipt", 10, SpecialProperties:=SpecialProperties.KeyField)> _
        Public Overrides Property ItemNo() As String
            Get
                Return _ItemNo
            End Get
            Set(ByVal value As String)
                _ItemNo = value
            End Set
        End Property

        Private _Name As String
        <DataMember()> _
        <DTOFieldAttribute("Payer/Payee description. Mandatory for payment batch where no Sage Supplier number", 30)> _
        Public Overrides Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Private _Address5 As String
        <DataMember()> _
        <DTOFieldAttribute("Address 5 (For Sage 1000 V4 and above)", 30)> _
        Public Property Address5() As String
            Get
                Return _Address5
            End Get
            Set(ByVal value As String)
                _Address5 = value
            End Set
        End Property

        Private _Address6 As String
        <DataMember()> _
        <DTOFieldAttribute("Address 6 (For Sage 1000 V4 and above)", 30)> _
        Public Property Address6() As String
            Get
                Return _Address6
            End Get
            Set(ByVal value As String)
                _Address6 = value
            End Set
        End Property

        ''' <summary>
        ''' Not serialized. CBDetailDTO.CurrDecPlaces reads DecimalPlaces from it.
        ''' </summary>
        Private _BankBaseCurrConv As CurrencyConvDTO
        Public Property BankBaseCurrConv() As CurrencyConvDTO
            Get
                Return _BankBaseCurrConv
            End Get
            Set(ByVal value As CurrencyConvDTO)
                _BankBaseCurrConv = value
            End Set
        End Property

        Private _CBBatchDTO As CBBatchDTO
        <DataMember()> _
        Public Property CBBatchDTO() As CBBatchDTO
            Get
                Return _CBBatchDTO
            End Get
            Set(ByVal value As CBBatchDTO)
                _CBBatchDTO = value
            End Set
        End Property

        Private _BankBranch As String
        Public Property BankBranch() As String
            Get
                Return _BankBranch
            End Get
            Set(ByVal value As String)
                _BankBranch = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the same list instance as CBDetailDTOList and Children.
        ''' </summary>
        Public Overrides ReadOnly Property Details As IEnumerable(Of IFinancialTransDetail)
            Get
                Return Me.CBDetailDTOList
            End Get
        End Property

        ''' <summary>
        ''' The setter converts implicitly, so the value must be a CBBatchDTO. CreateItem assigns
        ''' the owning batch here.
        ''' </summary>
        Public Overrides Property Batch() As IFinancialBatch
            Get
                Return Me.CBBatchDTO
            End Get
            Set(ByVal value As IFinancialBatch)
                Me.CBBatchDTO = value
            End Set
        End Property

        Private _cbDetailDTOList As CBDetailDTOList = Nothing
        <DataMember()> _
        <DTOFieldAttribute("CB Detail", SpecialProperties.List)> _
        Public Property CBDetailDTOList() As CBDetailDTOList
            Get
                ' Created on first read with this item as parent, so Details, Children and
                ' CreateDetail never see Nothing unless the setter was given Nothing.
                If _cbDetailDTOList Is Nothing Then
                    _cbDetailDTOList = New CBDetailDTOList(Me)
                End If
                Return _cbDetailDTOList
            End Get
            Set(ByVal value As CBDetailDTOList)
                ' The value must not be Nothing, because SetParent is called on it.
                _cbDetailDTOList = value
                _cbDetailDTOList.SetParent(Me)
            End Set
        End Property

        ''' <summary>
        ''' The getter shares the detail list. The setter always throws, so replace details through
        ''' CBDetailDTOList.
        ''' </summary>
        Public Overrides Property Children() As Core.IChildrenList
            Get
                Return Me.CBDetailDTOList
            End Get
            Set(ByVal value As Core.IChildrenList)
                Throw New NotImplementedException
            End Set
        End Property


        ''' <summary>
        ''' The base comparison runs first, then Address1 to Address4 and the bank currency
        ''' conversion. Address5, Address6, BankBranch and the details are not compared here.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If Not MyBase.Equals(obj) Then
                Return False
            End If
            Dim compareWith As CBItemDTO = TryCast(obj, CBItemDTO)
            If Not compareWith Is Nothing Then
                With compareWith
                    If .Address1 <> Address1 Then
                        Return False
                    End If
                    If .Address2 <> Address2 Then
                        Return False
                    End If
                    If .Address3 <> Address3 Then
                        Return False
                    End If
                    If .Address4 <> Address4 Then
                        Return False
                    End If

                    ' These two checks require the conversion to be present on both sides or
                    ' absent on both. When it is present, the next check compares the two with
                    ' CurrencyConvDTO.Equals.
                    If (.BankBaseCurrConv Is Nothing And BankBaseCurrConv IsNot Nothing) Then
                        Return False
                    End If
                    If (.BankBaseCurrConv IsNot Nothing And BankBaseCurrConv Is Nothing) Then
                        Return False
                    End If
                    If BankBaseCurrConv IsNot Nothing AndAlso Not BankBaseCurrConv.Equals(.BankBaseCurrConv) Then
                        Return False
                    End If
                End With
            End If
            ' Also reached when the base comparison passes but obj is not a CBItemDTO.
            Return True
        End Function

        ''' <summary>
        ''' Sets the back-reference before appending, so CurrDecPlaces and ItemDTO work on the
        ''' returned detail.
        ''' </summary>
        Public Overrides Function CreateDetail() As IFinancialTransDetail
            Dim detail As New CBDetailDTO
            detail.CBItemDTO = Me
            CBDetailDTOList.Add(detail)
            Return detail
        End Function

    End Class

    ''' <summary>
    ''' Item list whose parent is the owning CBBatchDTO.
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBItemDTOList
        Inherits BusinessListBase(Of CBItemDTO)

        Public Sub New(ByVal parent As CBBatchDTO)
            Me.SetParent(parent)
        End Sub

        Protected Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Pairs a payment type code with its description. The constructor takes the code first, then
    ''' the description.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBPaymentTypeDTO

        Public Sub New(ByVal type As String, ByVal description As String)
            Me.Description = description
            Me.PaymentType = type
        End Sub

        Private _PaymentType As String
        <DataMember()> _
        Public Property PaymentType() As String
            Get
                Return _PaymentType
            End Get
            Set(ByVal value As String)
                _PaymentType = value
            End Set
        End Property


        Private _Description As String
        <DataMember()> _
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property


    End Class

    ''' <summary>
    ''' KnownType lets the serializer accept MainBusinessDTO instances where a declared base type
    ''' appears. The batches are held as a CBReceiptBatchList.
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo"), _
     KnownType(GetType(MainBusinessDTO))> _
    Public Class CBReceiptsBaseDTO
        Inherits FinancialBaseDTO(Of CBReceiptBatchList)

    End Class

    ''' <summary>
    ''' Holds CBBatchDTO entries and exposes them to generic code through IFinancialBatchList.
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")> _
    Public Class CBReceiptBatchList
        Inherits BusinessListBase(Of CBBatchDTO)
        Implements IFinancialBatchList

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal parent As CBReceiptsBaseDTO)
            Me.SetParent(parent)
        End Sub

        ''' <summary>
        ''' Returns the list itself rather than a copy, so later additions appear when it is
        ''' enumerated.
        ''' </summary>
        Public ReadOnly Property Batches() As IEnumerable(Of IFinancialBatch) Implements IFinancialBatchList.Batches
            Get
                Return (Me)
            End Get
        End Property


    End Class


End Namespace
