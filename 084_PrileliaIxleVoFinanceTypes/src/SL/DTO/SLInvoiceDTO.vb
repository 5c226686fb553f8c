' Holds one invoice record as a data-contract object and links it into a parent-child tree. Each
' invoice points up to an SLInvoiceBatchDTO and owns an SLInvoiceDetailList of detail lines. The
' base-type members Batch, Details and Children read and write through the typed SLInvoiceBatchDTO
' and DetailList properties, so both views share one backing field each. DetailList creates itself
' on first read, and CreateDetail builds, links and appends a detail in one call. Two list classes
' at the end hold invoices under a batch parent.
Imports System.Runtime.Serialization
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

Namespace SL.DTO

<DataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
Public Class SLInvoiceDTO

    Inherits InvoiceBaseDTO

#Region "Private Members"

    Dim _Account As String
    Dim _ItemNo As String
    ''' <summary>
    ''' The 30 in the trailing comment matches the length declared on Name's DTOField.
    ''' </summary>
    Dim _Name As String '30
    Dim _CustomerType As String
    Dim _PostingIndicator As String
    Dim _VatType As String
    Dim _SalesType As String
    Dim _CurrencyOperator As String
    Dim _FixedRate As String
    ''' <summary>
    ''' Being a plain Long, this starts at 0 rather than Nothing, and Equals compares it directly.
    ''' </summary>
    Dim _LastLinkey As Long
    ''' <summary>
    ''' Nullable, so "no rate" stays distinct from a rate of 0.
    ''' </summary>
    Dim _ExchangeRate As Decimal?
    Dim _RegisteredDate As DateTime?
    Dim _CustomerOrderNumber As String
    Dim _PaymentMethod As String
    Dim _DirectDebit As String
    Dim _CVatState As String
    Dim _ECVatReg As String
    Dim _OVatState As String
    Dim _HSSDState As String
    Dim _Spare As String

    Private _SLInvoiceBatchDTO As SLInvoiceBatchDTO
    ''' <summary>
    ''' Starts as Nothing and is filled by the DetailList getter on first read.
    ''' </summary>
    Private _slInvoiceDetailList As SLInvoiceDetailList = Nothing

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The attribute records a width of 8 and the FixedLengthString flag. The property itself
    ''' neither pads nor truncates, so a 12-character value is stored as given.
    ''' </summary>
    <DataMember()>
    <DTOField("Customer", 8, SpecialProperties:=SpecialProperties.FixedLengthString)>
    Public Overrides Property Account As String
        Get
            Return _Account
        End Get
        Set(value As String)
            _Account = value
        End Set
    End Property


    <DataMember()>
    <DTOField("Invoice Number", 10, SpecialProperties:=SpecialProperties.FixedLengthString)>
    Public Overrides Property ItemNo As String
        Get
            Return _ItemNo
        End Get
        Set(value As String)
            _ItemNo = value
        End Set
    End Property

    ''' <summary>
    ''' Carries a width of 30 with RightPaddingOnly. As with Account, the setter stores the value
    ''' unchanged.
    ''' </summary>
    <DataMember()>
    <DTOField("Customer's Name", 30, SpecialProperties:=SpecialProperties.RightPaddingOnly)>
    Public Overrides Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' This property and those after it up to ExchangeRate have no DataMember. The data-contract
    ''' serializer therefore skips them, and their values are lost on a serialize round trip.
    ''' </summary>
    Public Property CustomerType As String
        Get
            Return _CustomerType
        End Get
        Set(value As String)
            _CustomerType = value
        End Set
    End Property

    Public Property PostingIndicator As String
        Get
            Return _PostingIndicator
        End Get
        Set(value As String)
            _PostingIndicator = value
        End Set
    End Property

    Public Property VatType As String
        Get
            Return _VatType
        End Get
        Set(value As String)
            _VatType = value
        End Set
    End Property

    Public Property SalesType As String
        Get
            Return _SalesType
        End Get
        Set(value As String)
            _SalesType = value
        End Set
    End Property

    Public Property CurrencyOperator As String
        Get
            Return _CurrencyOperator
        End Get
        Set(value As String)
            _CurrencyOperator = value
        End Set
    End Property

    Public Property FixedRate As String
        Get
            Return _FixedRate
        End Get
        Set(value As String)
            _FixedRate = value
        End Set
    End Property

    Public Property LastLinkey As Long
        Get
            Return _LastLinkey
        End Get
        Set(value As Long)
            _LastLinkey = value
        End Set
    End Property

    ''' <summary>
    ''' This DTOField gives only a label, with no length or special flags.
    ''' </summary>
    <DataMember()>
    <DTOField("Exchange Rate")>
    Public Property ExchangeRate As Decimal?
        Get
            Return _ExchangeRate
        End Get
        Set(value As Decimal?)
            _ExchangeRate = value
        End Set
    End Property

    Public Property RegisteredDate As DateTime?
        Get
            Return _RegisteredDate
        End Get
        Set(value As DateTime?)
            _RegisteredDate = value
        End Set
    End Property

    <DataMember()>
    <DTOField("Customer Order Number")>
    Public Property CustomerOrderNumber As String
        Get
            Return _CustomerOrderNumber
        End Get
        Set(value As String)
            _CustomerOrderNumber = value
        End Set
    End Property

    Public Property PaymentMethod As String
        Get
            Return _PaymentMethod
        End Get
        Set(value As String)
            _PaymentMethod = value
        End Set
    End Property

    Public Property DirectDebit As String
        Get
            Return _DirectDebit
        End Get
        Set(value As String)
            _DirectDebit = value
        End Set
    End Property

    Public Property CVatState As String
        Get
            Return _CVatState
        End Get
        Set(value As String)
            _CVatState = value
        End Set
    End Property

    Public Property ECVatReg As String
        Get
            Return _ECVatReg
        End Get
        Set(value As String)
            _ECVatReg = value
        End Set
    End Property

    Public Property OVatState As String
        Get
            Return _OVatState
        End Get
        Set(value As String)
            _OVatState = value
        End Set
    End Property

    Public Property HSSDState As String
        Get
            Return _HSSDState
        End Get
        Set(value As String)
            _HSSDState = value
        End Set
    End Property

    Public Property Spare As String
        Get
            Return _Spare
        End Get
        Set(value As String)
            _Spare = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same object as DetailList and Children, so reading it creates the list if it is
    ''' still Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Details As IEnumerable(Of IFinancialTransDetail)
        Get
            Return DetailList
        End Get
    End Property


    ''' <summary>
    ''' Serialized, unlike Batch, which reads and writes this same field.
    ''' </summary>
    <DataMember()>
    Public Property SLInvoiceBatchDTO As SLInvoiceBatchDTO
        Get
            Return _SLInvoiceBatchDTO
        End Get
        Set(value As SLInvoiceBatchDTO)
            _SLInvoiceBatchDTO = value
        End Set
    End Property

    ''' <summary>
    ''' The setter converts the incoming IFinancialBatch to SLInvoiceBatchDTO, so only that type can
    ''' be assigned successfully.
    ''' </summary>
    Public Overrides Property Batch As IFinancialBatch
        Get
            Return SLInvoiceBatchDTO
        End Get
        Set(value As IFinancialBatch)
            SLInvoiceBatchDTO = value
        End Set
    End Property


    ''' <summary>
    ''' The two flags are combined with Or into one SpecialProperties value.
    ''' </summary>
    <DataMember()>
    <DTOField("SL Invoice Detail", SpecialProperties.AutoCreateOnLoad Or SpecialProperties.ChildList)>
    Public Property DetailList As SLInvoiceDetailList
        Get
            ' Deserialization does not run constructors or field initializers, so the field can
            ' still be Nothing here. This check covers that case as well as a fresh object.
            If _slInvoiceDetailList Is Nothing Then
                _slInvoiceDetailList = New SLInvoiceDetailList(Me)
            End If
            Return _slInvoiceDetailList
        End Get
        Set(ByVal value As SLInvoiceDetailList)
            _slInvoiceDetailList = value
            ' Re-points the adopted list's parent at this invoice, so a list taken from another
            ' invoice now belongs to this one.
            _slInvoiceDetailList.SetParent(Me)
        End Set
    End Property

    Public Overrides Property Children As IChildrenList
        Get
            ' Hands back DetailList itself, so changes made through Children show up in Details
            ' and DetailList.
            Return DetailList
        End Get
        Set(value As IChildrenList)
            Throw New NotImplementedException
        End Set
    End Property

#End Region

#Region "Overrides"

    ''' <summary>
    ''' The base comparison must pass first, and then each listed field must match. The first
    ''' mismatch returns False at once.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        If Not MyBase.Equals(obj) Then

            Return False

        End If

        ' When obj is not an SLInvoiceDTO, the result is whatever the base comparison decided.
        Dim comp As SLInvoiceDTO = TryCast(obj, SLInvoiceDTO)

        If comp IsNot Nothing Then

            With comp

                ' VB's string <> treats Nothing like "", so an Address1 of Nothing on one side and
                ' "" on the other counts as equal.
                If .Address1 <> Me.Address1 Then Return False
                If .Address2 <> Me.Address2 Then Return False
                If .Address3 <> Me.Address3 Then Return False
                If .Address4 <> Me.Address4 Then Return False
                If .SecondReference <> Me.SecondReference Then Return False
                If .Alpha <> Me.Alpha Then Return False
                If .Control <> Me.Control Then Return False
                If .CurrencyOperator <> Me.CurrencyOperator Then Return False
                If .LastLinkey <> Me.LastLinkey Then Return False
                If .DueDate <> Me.DueDate Then Return False
                If .FixedRate <> Me.FixedRate Then Return False
                If .UserTime <> Me.UserTime Then Return False
                ' Nullable.Equals counts 1.25 against Nothing as a difference; two Nothings match.
                If Not Nullable.Equals(.ExchangeRate, Me.ExchangeRate) Then Return False
                ' Checked only when comp has a date. For example, if comp is Nothing and Me holds
                ' a date, this line finds no mismatch.
                If .RegisteredDate.HasValue Then
                    If Not Me.RegisteredDate.Equals(.RegisteredDate) Then Return False
                End If
                If .UserName <> Me.UserName Then Return False
                If .UserDate.HasValue Then
                    If Not Me.UserDate.Equals(.UserDate) Then Return False
                End If
                ' CustomerType, PostingIndicator, VatType, SalesType and Spare are not compared
                ' here, so differences in them do not change the result.
                If .CustomerOrderNumber <> Me.CustomerOrderNumber Then Return False
                If .SettlementCategory <> Me.SettlementCategory Then Return False
                If .ShortName <> Me.ShortName Then Return False
                If .PaymentMethod <> Me.PaymentMethod Then Return False
                If .DirectDebit <> Me.DirectDebit Then Return False
                If .CVatState <> Me.CVatState Then Return False
                If .ECVatReg <> Me.ECVatReg Then Return False
                If .OVatState <> Me.OVatState Then Return False
                If .HSSDState <> Me.HSSDState Then Return False

            End With

        End If

        Return True

    End Function

    ''' <summary>
    ''' Each call appends exactly one new detail and returns it for the caller to fill in.
    ''' </summary>
    Public Overrides Function CreateDetail() As IFinancialTransDetail

        Dim detail As New SLInvoiceDetailDTO
        ' The back-reference is set before the detail joins the list, so the detail already knows
        ' its invoice when it is added.
        detail.SLInvoiceDTO = Me
        DetailList.Add(detail)

        Return detail

    End Function

#End Region

End Class

''' <summary>
''' A collection contract of invoices whose parent is a batch.
''' </summary>
<CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
Public Class SLInvoiceList

    Inherits BusinessListBase(Of SLInvoiceDTO)

    Sub New(parent As SLInvoiceBatchDTO)

        ' Records the batch as the list's parent at creation.
        Me.SetParent(parent)

    End Sub

    ''' <summary>
    ''' Builds the list with no parent set, unlike the public constructor.
    ''' </summary>
    Protected Sub New()

    End Sub

End Class

''' <summary>
''' Same shape as SLInvoiceList: one constructor sets a batch parent and a protected one leaves it
''' unset.
''' </summary>
<CollectionDataContract([Namespace]:="http://www.prilelia.co.uk/IxleVo")>
Public Class SLInvoiceDTOList

    Inherits BusinessListBase(Of SLInvoiceDTO)

    Sub New(parent As SLInvoiceBatchDTO)

        Me.SetParent(parent)

    End Sub

    Protected Sub New()

    End Sub

End Class

End Namespace
