' Models one receipt batch: header details such as supplier, transaction number, dates and
' references, plus the list of receipts it contains. Each batch sits in a POReceiptBatchList whose
' parent is a POReceiptBaseDTO, and each batch is in turn the parent of its own POReceiptDTOList.
' This gives a root, batch and receipt chain that both Children overrides expose. The constructor
' sets every text field to an empty string, so string work such as ErrorBaseDescription can run on
' a fresh batch, while the dates stay unset.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports System.Xml.Serialization

Namespace Receipts

    <DataContract(), DTOType("Receipt batch")>
    Public Class POReceiptBatchDTO
        Inherits BusinessDTO

        Private _CreationDate As Date
        Private _poReceiptDTOList As POReceiptDTOList
        Private _ShippingReference As String
        Private _SuppliersDeliveryNumber As String
        Private _DefaultLotNo As String
        Private _Comments As String
        Private _ReceiptDate As Date?
        Private _Supplier As String
        Private _TransactionNo As String
        Private _Username As String

        ''' <summary>
        ''' Leaving the receipt list as Nothing defers its creation to the POReceiptDTOList getter,
        ''' which also makes this batch the list's parent.
        ''' </summary>
        Public Sub New()
            _poReceiptDTOList = Nothing
            ShippingReference = ""
            SuppliersDeliveryNumber = ""
            DefaultLotNo = ""
            Comments = ""
            Supplier = ""
            TransactionNo = ""
            Username = ""
        End Sub

        <DataMember()>
        Public Property CreationDate As Date
            Get
                Return _CreationDate
            End Get
            Set(value As Date)
                _CreationDate = value
            End Set
        End Property

        ''' <summary>
        ''' Reads Parent from the list this batch belongs to. For a batch held in a
        ''' POReceiptBatchList built with New(parent), that parent is the receipt base passed in.
        ''' </summary>
        Public ReadOnly Property POReceiptBaseDTO As POReceiptBaseDTO
            Get
                Return ParentList.Parent
            End Get
        End Property

        ''' <summary>
        ''' Returns a prefix for error text. It is an empty string when TransactionNo is empty or
        ''' only spaces; otherwise it is "Receipt no:" followed by the number as stored, untrimmed,
        ''' so "000123  " gives "Receipt no:000123  ". TransactionNo must not be Nothing, which the
        ''' constructor ensures unless a caller assigns Nothing later.
        ''' </summary>
        Protected Function ErrorBaseDescription() As String
            ErrorBaseDescription = String.Empty
            If TransactionNo.TrimEnd <> String.Empty Then ErrorBaseDescription = "Receipt no:" & TransactionNo
        End Function

        <DataMember(), DTOField("Receipts", SpecialProperties.Child)>
        Public Property POReceiptDTOList() As POReceiptDTOList
            Get
                If _poReceiptDTOList Is Nothing Then _poReceiptDTOList = New POReceiptDTOList(Me)
                Return _poReceiptDTOList
            End Get
            Set(value As POReceiptDTOList)
                ' A replacement list is re-parented to this batch at once, so it must not be
                ' Nothing.
                _poReceiptDTOList = value
                _poReceiptDTOList.SetParent(Me)
            End Set
        End Property

        <DataMember(), DTOField("Shipping Reference", 20)>
        Public Property ShippingReference() As String
            Get
                Return _ShippingReference
            End Get
            Set(value As String)
                _ShippingReference = value
            End Set
        End Property

        <DataMember(), DTOField("Supplier's delivery number", 20), XmlElement(IsNullable:=True)>
        Public Property SuppliersDeliveryNumber As String
            Get
                Return _SuppliersDeliveryNumber
            End Get
            Set(value As String)
                _SuppliersDeliveryNumber = value
            End Set
        End Property

        <DataMember(), DTOField("Default Lot Number", 10)>
        Public Property DefaultLotNo() As String
            Get
                Return _DefaultLotNo
            End Get
            Set(value As String)
                _DefaultLotNo = value
            End Set
        End Property

        <DataMember(), DTOField("Comments", 20)>
        Public Property Comments() As String
            Get
                Return _Comments
            End Get
            Set(value As String)
                _Comments = value
            End Set
        End Property

        ''' <summary>
        ''' ReceiptDate is nullable, so an unset receipt date is Nothing, whereas CreationDate falls
        ''' back to Date.MinValue.
        ''' </summary>
        <DataMember(), DTOField("Receipt Date")>
        Public Property ReceiptDate As Date?
            Get
                Return _ReceiptDate
            End Get
            Set(value As Date?)
                _ReceiptDate = value
            End Set
        End Property

        <DataMember(), DTOField("Supplier Number", 8)>
        Public Property Supplier As String
            Get
                Return _Supplier
            End Get
            Set(value As String)
                _Supplier = value
            End Set
        End Property

        <DataMember(), DTOField("Transaction number", 6)>
        Public Property TransactionNo As String
            Get
                Return _TransactionNo
            End Get
            Set(value As String)
                _TransactionNo = value
            End Set
        End Property

        <DataMember(), DTOField("User Name", 10)>
        Public Property Username As String
            Get
                Return _Username
            End Get
            Set(value As String)
                _Username = value
            End Set
        End Property

        ''' <summary>
        ''' Copies the header text fields and ReceiptDate through their setters. CreationDate and
        ''' the child receipt list are not copied, so the target keeps its own receipts.
        ''' </summary>
        Public Sub CopyFrom(ByRef oSource As POReceiptBatchDTO)

            With oSource
                TransactionNo = .TransactionNo
                Supplier = .Supplier
                ReceiptDate = .ReceiptDate
                Comments = .Comments
                DefaultLotNo = .DefaultLotNo
                SuppliersDeliveryNumber = .SuppliersDeliveryNumber
                ShippingReference = .ShippingReference
                Username = .Username
            End With

        End Sub

        Public Overrides Property Children As IChildrenList
            Get
                Return POReceiptDTOList
            End Get
            Set(value As IChildrenList)
                Throw New NotImplementedException()
            End Set
        End Property

    End Class

    ''' <summary>
    ''' List of batches owned by a POReceiptBaseDTO. The public constructor attaches the list to
    ''' that parent immediately, while the protected parameterless one leaves the parent unset.
    ''' </summary>
    Public Class POReceiptBatchList
        Inherits BusinessListBase(Of POReceiptBatchDTO)

        Protected Sub New()
            MyBase.New()
        End Sub

        Public Sub New(parent As POReceiptBaseDTO)
            MyBase.New()
            SetParent(parent)
        End Sub

    End Class

End Namespace
