' Carries a PL invoice across a data-contract boundary: PLInvoiceDTO extends InvoiceBaseDTO with
' supplier, authorisation, retention and currency fields, and owns a lazily created
' PLInvoiceDetailList that points back to it. That one list is exposed as DetailList, Details and
' Children. Batch maps the base interface onto the typed PLInvoiceBatchDTO, CreateDetail links and
' appends a new line, and Equals adds field checks after the base comparison. PLInvoiceList and
' PLInvoiceBatchList take their parent at construction, while PLInvoiceExtDTO and RetentionDTO are
' plain holders with no data contract.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PL

Namespace PL

    ''' <summary>
    ''' DTO class for PL Invoice
    ''' </summary>
    <DataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Class PLInvoiceDTO
        Inherits InvoiceBaseDTO

        <DataMember>
        <DTOFieldAttribute("Short Item Number")>
        Public Property ShortItemNumber() As String

        <DataMember>
        Public Property IsInvoiceGenerated() As Boolean

        <DataMember>
        <DTOFieldAttribute("Supplier", 8, SpecialProperties:=SpecialProperties.Searchable)>
        Public Overrides Property Account() As String

        <DataMember>
        <DTOFieldAttribute("Invoice Number", SpecialProperties:=SpecialProperties.Searchable)>
        Public Overrides Property ItemNo() As String

        <DataMember>
        <DTOFieldAttribute("Supplier's Name", 30, SpecialProperties:=SpecialProperties.Readonly)>
        Public Overrides Property Name() As String

        <DataMember>
        Public Property PLInvoiceBatchDTO() As PLInvoiceBatchDTO


        ''' <summary>
        ''' Without DataMember this list is left out of the data contract, so it is not carried when
        ''' the invoice is serialized.
        ''' </summary>
        Public Property PLAnalList As New List(Of PlAnalDTO)

        <DTOFieldAttribute("Authoriser")>
        <DataMember>
        Public Property Authoriser() As String

        <DTOFieldAttribute("Authoriser Date")>
        <DataMember>
        Public Property AuthoriserDate() As Date?

        <DTOFieldAttribute("Our Reference")>
        <DataMember>
        Public Property OurReference() As String

        ''' <summary>
        ''' RegisteredStatus, CurrencyOperator and ControlAccount have no DataMember and are not
        ''' serialized, yet RegisteredStatus and ControlAccount still take part in Equals.
        ''' </summary>
        Public Property RegisteredStatus() As String


        <DTOFieldAttribute("Retention Amount")>
        <DataMember>
        Public Property RetentionAmount() As Double?

        ''' <summary>
        ''' Unlike RetentionAmount this is a plain Double, so it reads 0 rather than Nothing when
        ''' unset; the Readonly flag sits on the attribute, and the property itself still has a
        ''' setter.
        ''' </summary>
        <DTOFieldAttribute("Retention Amount Calculated", SpecialProperties:=SpecialProperties.Readonly)>
        <DataMember>
        Public Property RetentionAmountCalculated() As Double

        <DTOFieldAttribute("Currency Rate")>
        <DataMember>
        Public Property CurrencyRate() As Double?

        Public Property CurrencyOperator() As String

        Public Property ControlAccount() As String

        <DTOFieldAttribute("Default Retention Code (DA0370 and CODPLRET=YES)")>
        <DataMember>
        Public Property DefaultRetentionCode As String

        <DataMember>
        <DTOFieldAttribute("DA1173", SpecialProperties.Details Or SpecialProperties.ComplexType)>
        Public Property DA1173Extension As New DA1173DTO


        Public Overrides ReadOnly Property Details As IEnumerable(Of IFinancialTransDetail)
            Get
                ' Reading DetailList creates the list on first use, so Details never returns
                ' Nothing.
                Return DetailList
            End Get
        End Property

        Public Overrides Property Batch As IFinancialBatch
            Get
                Return PLInvoiceBatchDTO
            End Get
            Set(value As IFinancialBatch)
                ' DirectCast throws InvalidCastException for any other IFinancialBatch
                ' implementation, while Nothing passes through and clears the batch.
                PLInvoiceBatchDTO = DirectCast(value, PLInvoiceBatchDTO)
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing until DetailList is first read or assigned.
        ''' </summary>
        Private _plInvoiceDetailList As PLInvoiceDetailList = Nothing

        <DataMember>
        <DTOFieldAttribute("PL Invoice Details", SpecialProperties.Children)>
        Public Overloads Property DetailList() As PLInvoiceDetailList
            Get
                If _plInvoiceDetailList Is Nothing Then
                    ' The new list gets this invoice as its parent, so lines added later can reach
                    ' their invoice.
                    _plInvoiceDetailList = New PLInvoiceDetailList(Me)
                End If
                Return _plInvoiceDetailList
            End Get

            Set(value As PLInvoiceDetailList)
                _plInvoiceDetailList = value
                ' Re-parents an assigned list to this invoice, including one filled in by
                ' deserialization; assigning Nothing throws NullReferenceException here.
                _plInvoiceDetailList.SetParent(Me)
            End Set
        End Property

        Public Overrides Property Children() As IChildrenList
            Get
                ' Children and Details hand out the same DetailList instance, so parent-child
                ' traversal and financial processing see one collection.
                Return DetailList
            End Get
            Set(value As IChildrenList)
                Throw New NotImplementedException
            End Set
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            ' The base comparison must pass first; if obj is not a PLInvoiceDTO, that result alone
            ' decides and True is returned.
            If Not MyBase.Equals(obj) Then
                Return False
            End If


            Dim otherInvoice = TryCast(obj, PLInvoiceDTO)
            If otherInvoice IsNot Nothing Then
                With otherInvoice
                    ' VB string <> treats Nothing and "" as equal, so an invoice with Authoriser =
                    ' Nothing equals one with Authoriser = "". The same holds for the other string
                    ' fields below.
                    If .Authoriser <> Authoriser Then Return False
                    ' Nullables are compared with Nullable.Equals, so two nulls are equal and a
                    ' null on one side only makes the invoices unequal.
                    If Not System.Nullable.Equals(.AuthoriserDate, AuthoriserDate) Then Return False
                    If .SecondReference <> SecondReference Then Return False
                    If .OurReference <> OurReference Then Return False
                    If .RegisteredStatus <> RegisteredStatus Then Return False
                    If Not System.Nullable.Equals(.RetentionAmount, RetentionAmount) Then Return False
                    If Not System.Nullable.Equals(.CurrencyRate, CurrencyRate) Then Return False
                    If .ControlAccount <> ControlAccount Then Return False
                    ' Detail lines, the batch, DefaultRetentionCode and CurrencyOperator are not
                    ' compared here.
                    If .NormalRegister <> NormalRegister Then Return False
                End With
            End If
            Return True
        End Function

        Public Overrides Function CreateDetail() As IFinancialTransDetail
            Dim detail As New PLInvoiceDetailDTO
            ' Setting the back-reference before adding means the detail already knows its invoice
            ' when the list receives it.
            detail.PLInvoiceDTO = Me
            DetailList.Add(detail)
            ' Each call appends a new line, so calling it twice leaves two details in DetailList.
            Return detail
        End Function
    End Class

    ''' <summary>
    ''' PL invoice Extension DTD
    ''' </summary>
    Public Class PLInvoiceExtDTO
        ''' <summary>
        ''' The Date slots are non-nullable and read as the default Date when unset, while the Value
        ''' slots are nullable and read Nothing.
        ''' </summary>
        Public Property Date1() As Date
        Public Property Date2() As Date
        Public Property Date3() As Date

        Public Property Name1() As String
        Public Property Name2() As String

        Public Property Narrative1() As String
        Public Property Narrative2() As String
        Public Property Narrative3() As String
        Public Property Narrative4() As String

        Public Property Value1() As Double?
        Public Property Value2() As Double?
        Public Property Value3() As Double?

        Public Property Currency1() As String
        Public Property Currency2() As String
        Public Property Currency3() As String

        Public Property Analysis1() As String
        Public Property Analysis2() As String
        Public Property Analysis3() As String
        Public Property Analysis4() As String

    End Class

    ''' <summary>
    ''' DTO class for PL Invoice
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Class PLInvoiceList
        Inherits BusinessListBase(Of PLInvoiceDTO)
        Public Sub New(parent As PLInvoiceBatchDTO)
            ' Each invoice list belongs to a PL invoice batch.
            SetParent(parent)
        End Sub

        Protected Sub New()
            'For serialization only
        End Sub
    End Class

    Public Class RetentionDTO
        Public Property RetentionCode() As String

        Public Property RetentionType() As String

        Public Property GLCode() As String

        Public Property CurrentRetentionAmount() As Double?

        Public Property LocalRetentionAmount() As Double?

    End Class
End Namespace

Namespace PLInvoice.DTO
    ''' <summary>
    ''' Sales invoice batch list. Same as financial batch list at the moment.
    ''' </summary>
    <CollectionDataContract([Namespace]:="http://www.prilelia.example/IxleVo")>
    Public Class PLInvoiceBatchList
        Inherits BusinessListBase(Of PLInvoiceBatchDTO)
        Implements IFinancialBatchList

        ''' <summary>
        ''' A list built this way has no parent until one is set.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(parent As Prilelia.IxleVo.Finance.Types.PL.PLInvoiceBaseDTO)
            SetParent(parent)
        End Sub

        Public ReadOnly Property Batches As IEnumerable(Of IFinancialBatch) Implements IFinancialBatchList.Batches
            Get
                ' Returns the list itself, not a copy, so adds and removes made later show through
                ' Batches.
                Return Me
            End Get
        End Property
    End Class

End Namespace
