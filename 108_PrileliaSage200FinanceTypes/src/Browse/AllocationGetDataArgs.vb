Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base
Imports System.ServiceModel
Imports System.Runtime.Serialization

Namespace Browse
''' <summary>
''' This is the base for account-scoped browse requests. Each constructor sets the account and a
''' credits/debits filter, an item-type filter, or both.
''' </summary>
Public Class AccountItemsGetDataArgs
    Inherits BrowseGetDataArgs

    Public Property CreateOrDebits As CreditsOrDebitsEnum
    ''' <summary>
    ''' No constructor changes OpenOnly, so every account-item request, allocations and tax
    ''' settlement included, asks for open items only. To include other items, set it to False after
    ''' construction.
    ''' </summary>
    Public Property OpenOnly As Boolean = True
    Public Property ItemTypes As TradingItemTypeEnum
    Public Property Account As String

    Public Sub New(account As String, itemTypes As TradingItemTypeEnum, credOrDebits As CreditsOrDebitsEnum, getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
        Me.Account = account
        Me.ItemTypes = itemTypes
        Me.CreateOrDebits = credOrDebits
    End Sub

    ''' <summary>
    ''' ItemTypes is not set by this overload and keeps the enum's default value.
    ''' </summary>
    Public Sub New(account As String, credOrDebits As CreditsOrDebitsEnum, getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
        Me.Account = account
        Me.CreateOrDebits = credOrDebits
    End Sub

    ''' <summary>
    ''' CreateOrDebits is not set by this overload and keeps the enum's default value.
    ''' </summary>
    Public Sub New(account As String, itemTypes As TradingItemTypeEnum, getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
        Me.Account = account
        Me.ItemTypes = itemTypes
    End Sub

End Class

Public Class ItemsGetDataArgs
    Inherits BrowseGetDataArgs

    Public Sub New(urns As IEnumerable(Of Int64), transactionNominalAnalysis As GetTransactionNominalAnalysisEnum)
        ' Each Int64 is boxed so it fits the object list of codes. ToList takes a snapshot of
        ' urns, and a Nothing urns throws from Select. No base constructor is named, so the
        ' parameterless one runs.
        Me.GetTheseCodes = urns.Select(Function(x) CObj(x)).ToList
        Me.GetTransactionNominalAnalysis = transactionNominalAnalysis
    End Sub

    Public Property GetTransactionNominalAnalysis As GetTransactionNominalAnalysisEnum

End Class

Public Class AllocationGetDataArgs
    Inherits AccountItemsGetDataArgs

    ''' <summary>
    ''' This uses the overload without itemTypes, so allocations always start with ItemTypes at its
    ''' default value.
    ''' </summary>
    Public Sub New(account As String, credOrDebits As CreditsOrDebitsEnum, getTheseFields As IEnumerable(Of String))
        MyBase.New(account, credOrDebits, getTheseFields)
    End Sub

    ''' <summary>
    ''' These flags default to False, and no constructor here sets them.
    ''' </summary>
    Public Property GetURN As Boolean
    Public Property AbsoluteValues As Boolean
    Public Property ExcludeQueriedItems As Boolean
End Class

''' <summary>
''' Arguments to use when fetching Cashbook data, which is more complicated than most other forms of browse get data
''' arguments
''' </summary>
''' <remarks>This begs the question as to why this class doesn't inherit from AccountItemsGetDataArgs</remarks>
Public Class CashBookGetDataArgs
    Inherits BrowseGetDataArgs

    Public Sub New(itemTypes As ReceiptOrPaymentEnum, getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
        Me.ReceiptOrPayment = itemTypes
    End Sub

    ''' <summary>
    ''' The field list is left to the base class's parameterless default.
    ''' </summary>
    Public Sub New(itemTypes As ReceiptOrPaymentEnum)
        MyBase.New()
        Me.ReceiptOrPayment = itemTypes
    End Sub

    Public Property Account As String
    Public Property ReceiptOrPayment As ReceiptOrPaymentEnum

End Class
End Namespace

Namespace Browse
''' <summary>
'''   Arguments to the blng_dsOrder class
''' </summary>
''' <remarks> </remarks>
Public Class OrderDataServiceArgs
    Inherits BrowseGetDataArgs
    ''' <summary>
    '''   Field called OrderStatus
    ''' </summary>
    ''' <remarks> </remarks>
    Private _OrderStatus As Server.Types.OrderStatusFetchEnum

    ''' <summary>
    '''   Field called AccountName
    ''' </summary>
    ''' <remarks> </remarks>
    Private _AccountName As String

    ''' <summary>
    '''   Field called HeaderOnly
    ''' </summary>
    ''' <remarks> </remarks>
    Private _HeaderOnly As Boolean

    ''' <summary>
    '''   New OrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">To obtain. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
    End Sub

    ''' <summary>
    '''   New OrderDataServiceArgs.
    ''' </summary>
    ''' <remarks> </remarks>
    Public Sub New()
        ' The field list is left to the base class's parameterless default.
        MyBase.New()
    End Sub

    ''' <summary>
    '''   New OrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of Object), headerOnly As Boolean)
        ' Codes are set after the base call, so the field list is passed as Nothing.
        MyBase.New(Nothing)
        ' The caller's object list is assigned as it is, without the copy the string overload
        ' makes.
        Me.GetTheseCodes = getTheseCodes
        Me.HeaderOnly = headerOnly
    End Sub

    ''' <summary>
    '''   New OrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of String), headerOnly As Boolean)
        MyBase.New(Nothing)
        ' The string codes are copied into a new object list, so later changes to the caller's
        ' list are not seen. A Nothing list throws from the List constructor.
        Me.GetTheseCodes = New List(Of Object)(getTheseCodes)
        Me.HeaderOnly = headerOnly
    End Sub

    ''' <summary>
    '''   New OrderDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String)
        ' browseDataArgs must not be Nothing here. Its codes and fields are read before anything
        ' else runs, so Nothing throws at once.
        MyBase.New(browseDataArgs.GetTheseCodes, browseDataArgs.GetTheseFields)
        Me.OrderStatus = orderStatus
        ' AccountName is turned from Nothing into an empty string only by this constructor and the
        ' four-argument one. Every other constructor leaves it Nothing, so readers must handle
        ' both.
        Me.AccountName = If(accountName Is Nothing, String.Empty, accountName)
    End Sub

    ''' <summary>
    '''   New OrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields"> How many getTheseFields. </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String), orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String, docType As SalesOrderTypeEnum)
        ' docType is not stored at this level. Each derived class assigns its own document-type
        ' property after this call, and a class that does not do so ends up with that type's
        ' default value.
        MyBase.New(getTheseFields)
        Me.OrderStatus = orderStatus
        Me.AccountName = If(accountName Is Nothing, String.Empty, accountName)
    End Sub

    ''' <summary>
    '''   the Status.
    ''' </summary>
    ''' <value>
    '''   ` ` the Status. The value of Status must be a 
    '''   <see cref="Server.Types.OrderStatusFetchEnum">OrderStatusFetchEnum</see>. </value>
    ''' <returns> the Status. </returns>
    ''' <remarks> </remarks>
    Public Property OrderStatus() As Server.Types.OrderStatusFetchEnum
        Get
            Return _OrderStatus
        End Get
        Set
            _OrderStatus = Value
        End Set
    End Property

    ''' <summary>
    '''   the Account.
    ''' </summary>
    ''' <value>
    '''   ` ` the Account. The value of Account must be a System.<see cref="System.String">string</see>. </value>
    ''' <returns> the Account. </returns>
    ''' <remarks> </remarks>
    Public Property AccountName() As String
        Get
            Return _AccountName
        End Get
        Set
            _AccountName = Value
        End Set
    End Property


    ''' <summary>
    '''   the HeaderOnly.
    ''' </summary>
    ''' <value>
    '''   ` ` the HeaderOnly. The value of HeaderOnly must be a System.<see cref="System.Boolean">boolean</see>. </value>
    ''' <returns> the HeaderOnly. </returns>
    ''' <remarks> </remarks>
    Public Property HeaderOnly() As Boolean
        Get
            Return _HeaderOnly
        End Get
        Set
            _HeaderOnly = Value
        End Set
    End Property

End Class

''' <summary>
'''   Arguments to the blng_dsOrder class
''' </summary>
''' <remarks> </remarks>
Public Class SalesOrderDataServiceArgs
    Inherits OrderDataServiceArgs
    ''' <summary>
    '''   Field called SalesOrderDocumentType
    ''' </summary>
    ''' <remarks> </remarks>
    Private _SalesOrderDocumentType As SalesOrderTypeEnum

    ''' <summary>
    '''   New SalesOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of Object), headerOnly As Boolean)
        MyBase.New(getTheseCodes, headerOnly)
    End Sub

    ''' <summary>
    '''   New SalesOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of String), headerOnly As Boolean)
        MyBase.New(getTheseCodes, headerOnly)
    End Sub


    ''' <summary>
    '''   New SalesOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String)
        MyBase.New(browseDataArgs, orderStatus, accountName)
        ' The three-argument path always selects the sales order document type. Callers that need
        ' another type use the overload that takes docType.
        Me.SalesOrderDocumentType = SalesOrderTypeEnum.EnumSopDocumentTypeSalesOrder
    End Sub

    ''' <summary>
    '''   New SalesOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">     </param>
    ''' <param name="orderStatus">        Status. </param>
    ''' <param name="accountName">        The account. </param>
    ''' <param name="docType">            Type. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String), orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String, docType As SalesOrderTypeEnum)
        MyBase.New(getTheseFields, orderStatus, accountName, docType)
        Me.SalesOrderDocumentType = docType
    End Sub

    ''' <summary>
    ''' There is no MyBase call, so the parameterless OrderDataServiceArgs constructor runs. Codes,
    ''' fields, OrderStatus and AccountName keep their defaults, and AccountName stays Nothing
    ''' rather than empty.
    ''' </summary>
    Public Sub New(orderType As SalesOrderTypeEnum, headerOnly As Boolean)
        Me.SalesOrderDocumentType = orderType
        Me.HeaderOnly = headerOnly
    End Sub
    ''' <summary>
    '''   the Type.
    ''' </summary>
    ''' <value>
    '''   ` ` the Type. The value of Type must be a 
    '''   <see cref="SalesOrderTypeEnum">SalesOrderTypeEnum</see>. </value>
    ''' <returns> the Type. </returns>
    ''' <remarks> </remarks>
    Public Property SalesOrderDocumentType() As SalesOrderTypeEnum
        Get
            Return _SalesOrderDocumentType
        End Get
        Set
            _SalesOrderDocumentType = Value
        End Set
    End Property

End Class

''' <summary>
'''   Arguments to blng_SalesOrderDataService class
''' </summary>
''' <remarks> </remarks>
Public Class InvoicingDataServiceArgs
    Inherits OrderDataServiceArgs
    ''' <summary>
    '''   Field called SalesOrderDocumentType
    ''' </summary>
    ''' <remarks> </remarks>
    Private _SalesOrderDocumentType As SalesOrderTypeEnum

    ''' <summary>
    '''   New InvoicingDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As IEnumerable(Of Server.Types.InvoiceFetchDTO), headerOnly As Boolean)
        ' The parameterless base constructor runs implicitly. Each InvoiceFetchDTO is copied into
        ' a new object list, so the codes here are DTOs, not strings or numbers. A Nothing
        ' argument throws from the List constructor.
        Me.GetTheseCodes = New List(Of Object)(getTheseCodes)
        Me.HeaderOnly = headerOnly
    End Sub

    ''' <summary>
    '''   New InvoicingDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String)
        MyBase.New(browseDataArgs, orderStatus, accountName)
        ' The three-argument path always selects the invoice document type.
        Me.SalesOrderDocumentType = SalesOrderTypeEnum.EnumSOPDocumentTypeInvoice
    End Sub

    ''' <summary>
    '''   New InvoicingDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">     How many getTheseFields. </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String), orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String, docType As SalesOrderTypeEnum)
        MyBase.New(getTheseFields, orderStatus, accountName, docType)
        Me.SalesOrderDocumentType = docType
    End Sub

    ''' <summary>
    ''' The parameterless base constructor runs, so codes, fields, status and account keep their
    ''' defaults. Only the document type and HeaderOnly are set.
    ''' </summary>
    Public Sub New(orderType As SalesOrderTypeEnum, headerOnly As Boolean)
        Me.SalesOrderDocumentType = orderType
        Me.HeaderOnly = headerOnly
    End Sub
    ''' <summary>
    '''   the Type.
    ''' </summary>
    ''' <value>
    '''   ` ` the Type. The value of Type must be a 
    '''   <see cref="SalesOrderTypeEnum">SalesOrderTypeEnum</see>. </value>
    ''' <returns> the Type. </returns>
    ''' <remarks> </remarks>
    Public Property SalesOrderDocumentType() As SalesOrderTypeEnum
        Get
            Return _SalesOrderDocumentType
        End Get
        Set
            _SalesOrderDocumentType = Value
        End Set
    End Property

End Class

''' <summary>
'''   Arguments to the blng_dsPurchaseOrder class
''' </summary>
''' <remarks> </remarks>
Public Class PurchaseOrderDataServiceArgs
    Inherits OrderDataServiceArgs

    ''' <summary>
    '''   New PurchaseOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String)
        MyBase.New(browseDataArgs, orderStatus, accountName)
        ' The three-argument path always selects the purchase order document type.
        Me.PurchaseOrderTypeEnum = PurchaseOrderTypeEnum.EnumPOPDocumentTypeOrder
    End Sub

    ''' <summary>
    '''   New PurchaseOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">     </param>
    ''' <param name="orderStatus">        Status. </param>
    ''' <param name="accountName">        The account. </param>
    ''' <param name="docType">            Type. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String), orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String, docType As PurchaseOrderTypeEnum)
        MyBase.New(getTheseFields, orderStatus, accountName, docType)
        Me.PurchaseOrderTypeEnum = docType
    End Sub

    ''' <summary>
    '''   New PurchaseOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of Object), headerOnly As Boolean)
        MyBase.New(Nothing)
        ' The object list is assigned as given. The string overload below instead copies through
        ' OrderDataServiceArgs.
        Me.GetTheseCodes = getTheseCodes
        Me.HeaderOnly = headerOnly
    End Sub

    ''' <summary>
    '''   New PurchaseOrderDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of String), headerOnly As Boolean)
        MyBase.New(getTheseCodes, headerOnly)
    End Sub

    ''' <summary>
    ''' The parameterless base constructor runs. Only the order type and HeaderOnly are set.
    ''' </summary>
    Public Sub New(orderType As PurchaseOrderTypeEnum, headerOnly As Boolean)
        Me.PurchaseOrderTypeEnum = orderType
        Me.HeaderOnly = headerOnly
    End Sub
    Public Property PurchaseOrderTypeEnum As PurchaseOrderTypeEnum

End Class

''' <summary>
'''   Arguments to the blng_dsQuotes class
''' </summary>
''' <remarks> </remarks>
Public Class QuotationsDataServiceArgs
    Inherits SalesOrderDataServiceArgs

    ''' <summary>
    '''   New QuotationsDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of Object), headerOnly As Boolean)
        MyBase.New(getTheseCodes, headerOnly)
    End Sub

    ''' <summary>
    '''   New QuotationsDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of String), headerOnly As Boolean)
        MyBase.New(getTheseCodes, headerOnly)
    End Sub


    ''' <summary>
    '''   New QuotationsDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String)
        ' There is no docType here, so SalesOrderDataServiceArgs sets the document type to sales
        ' order, even for quotations. Use the four-argument overloads to choose another type.
        MyBase.New(browseDataArgs, orderStatus, accountName)
    End Sub

    ''' <summary>
    '''   New QuotationsDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">  How many getTheseFields. </param>
    ''' <param name="orderStatus">     Status. </param>
    ''' <param name="accountName">      </param>
    ''' <param name="docType">         Type. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String),
                   orderStatus As Server.Types.OrderStatusFetchEnum,
                   accountName As String,
                   docType As SalesOrderTypeEnum)
        MyBase.New(getTheseFields, orderStatus, accountName, docType)
    End Sub

    ''' <summary>
    '''   New QuotationsDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">     Status. </param>
    ''' <param name="docType">         Type. </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs,
                   orderStatus As Server.Types.OrderStatusFetchEnum,
                   accountName As String,
                   docType As SalesOrderTypeEnum)
        ' Unlike the three-argument overload, this one accepts Nothing for browseDataArgs. The
        ' base constructor takes only the field list, so the codes must be copied afterwards. When
        ' browseDataArgs is Nothing, the codes keep whatever the base set.
        MyBase.New(If(browseDataArgs Is Nothing, Nothing, browseDataArgs.GetTheseFields), orderStatus, accountName, docType)
        If browseDataArgs IsNot Nothing Then Me.GetTheseCodes = browseDataArgs.GetTheseCodes
    End Sub

    Public Property OpportunityID As Integer
    Public Property UseConnector As Boolean

End Class

''' <summary>
'''   Arguments to the blng_dsQuotes class
''' </summary>
''' <remarks> </remarks>
Public Class ReturnsDataServiceArgs
    Inherits SalesOrderDataServiceArgs

    ''' <summary>
    '''   New ReturnsDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of Object), headerOnly As Boolean)
        MyBase.New(getTheseCodes, headerOnly)
    End Sub

    ''' <summary>
    '''   New ReturnsDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">    Status. </param>
    ''' <param name="accountName">     </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String)
        ' As with Quotations, the document type becomes sales order through
        ' SalesOrderDataServiceArgs. Pass a docType to override it.
        MyBase.New(browseDataArgs, orderStatus, accountName)
    End Sub

    ''' <summary>
    '''   New ReturnsDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">     </param>
    ''' <param name="docType">                Type. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As List(Of String), orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String, docType As SalesOrderTypeEnum)
        MyBase.New(getTheseFields, orderStatus, accountName, docType)
    End Sub

    ''' <summary>
    '''   New ReturnsDataServiceArgs.
    ''' </summary>
    ''' <param name="browseDataArgs"> </param>
    ''' <param name="orderStatus">     Status. </param>
    ''' <param name="docType">         Type. </param>
    ''' <remarks> </remarks>
    Public Sub New(browseDataArgs As BrowseGetDataArgs, orderStatus As Server.Types.OrderStatusFetchEnum, accountName As String, docType As SalesOrderTypeEnum)
        ' This mirrors the Quotations overload. A Nothing browseDataArgs is allowed, and the codes
        ' are copied only after the base constructor has run.
        MyBase.New(If(browseDataArgs Is Nothing, Nothing, browseDataArgs.GetTheseFields), orderStatus, accountName, docType)
        If browseDataArgs IsNot Nothing Then Me.GetTheseCodes = browseDataArgs.GetTheseCodes
    End Sub


    Public Property UseConnector As Boolean

End Class

''' <summary>
'''   Arguments to the blng_dsPriceBands class
''' </summary>
''' <remarks> </remarks>
Public Class PriceBandsDataServiceArgs
    Inherits BrowseGetDataArgs

    ''' <summary>
    '''   New PriceBandDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseFields">     </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
    End Sub

    ''' <summary>
    '''   New PriceBandDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As IEnumerable(Of Object), headerOnly As Boolean)
        MyBase.New(Nothing)
        ' The caller's sequence is assigned as given, unlike the string overload, which copies.
        Me.GetTheseCodes = getTheseCodes
        Me.HeaderOnly = headerOnly
    End Sub

    ''' <summary>
    '''   New PriceBandDataServiceArgs.
    ''' </summary>
    ''' <param name="getTheseCodes">  How many getTheseCodes. </param>
    ''' <param name="headerOnly">     To headerOnly. </param>
    ''' <remarks> </remarks>
    Public Sub New(getTheseCodes As List(Of String), headerOnly As Boolean)
        MyBase.New(Nothing)
        Me.GetTheseCodes = New List(Of Object)(getTheseCodes)
        Me.HeaderOnly = headerOnly
    End Sub

    ''' <summary>
    ''' The download list is stored as given, without a copy.
    ''' </summary>
    Public Sub New(downParams As List(Of Server.Types.PriceBook.PriceBandDownloadParameters), getTheseFields As List(Of String))
        MyBase.New(getTheseFields)
        Me.DownloadParameters = downParams
    End Sub

    Public Sub New(downParam As Server.Types.PriceBook.PriceBandDownloadParameters, getTheseFields As List(Of String))
        ' The existing comment explains why a single parameter is wrapped in a list.
        MyBase.New(getTheseFields)
        'Uses a List to ensure that is easy to tell the difference between the two downloads
        Me.DownloadParameters = New List(Of Server.Types.PriceBook.PriceBandDownloadParameters)({downParam})
    End Sub

    ''' <summary>
    '''   the HeaderOnly.
    ''' </summary>
    ''' <value>
    '''   ` ` the HeaderOnly. The value of HeaderOnly must be a System.<see cref="System.Boolean">boolean</see>. </value>
    ''' <returns> the HeaderOnly. </returns>
    ''' <remarks> </remarks>
    Public Property HeaderOnly As Boolean
    ''' <summary>
    ''' This is a public field, not a property. It stays Nothing unless one of the two download
    ''' constructors ran.
    ''' </summary>
    Public DownloadParameters As List(Of Server.Types.PriceBook.PriceBandDownloadParameters)

End Class

Public Class TaxSettlementOutstandingItemsDSArgs
    Inherits AllocationGetDataArgs

    Public Sub New(account As String, tol As Double, flds As List(Of String))
        ' Tax settlement always uses the NetTransQC credits/debits setting, so callers cannot
        ' choose another one through this constructor.
        MyBase.New(account, CreditsOrDebitsEnum.NetTransQC, flds)
        ' The tolerance is stored as given, and no range is checked here.
        Me.Tolerance = tol
    End Sub

    Public Property Tolerance As Double

End Class

Public Class NLTransactionsDataServiceArgs
    Inherits BrowseGetDataArgs

    Public Sub New(getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
    End Sub

    Public Sub New(getTheseCodes As IEnumerable(Of Object))
        ' Codes are assigned as given, with no field list.
        MyBase.New(Nothing)
        Me.GetTheseCodes = getTheseCodes
    End Sub

    ''' <summary>
    ''' This selects transactions for one nominal code with the given fields.
    ''' </summary>
    Public Sub New(nlCode As Server.Types.NominalCodeDTO, getTheseFields As List(Of String))
        MyBase.New(getTheseFields)
        Me.NominalCode = nlCode
    End Sub

    Public Sub New(transactionIDsToDownload As List(Of Object), getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
        'This ensures that if the wrong type of elements are put into this list then a
        'conversion exception will be generated.
        Me.TransactionIDsToDownload = transactionIDsToDownload.Select(Function(x) CLng(x)).ToList
    End Sub

    <DataMember>
    Public Property NominalCode As Server.Types.NominalCodeDTO

    <DataMember>
    Public Property TransactionIDsToDownload As List(Of Int64)

    Public Property ShowFullyAllocatedTransactions As Boolean

End Class

''' <summary>
''' This pairs a nominal code with a session ID, so that NLReconDataServiceArgs can request several
''' reconciliation sessions in one call.
''' </summary>
Public Class NominalCodeAndSession
    Public NlCode As Server.Types.NominalCodeDTO
    Public SessionID As Int64
    Public Sub New(nlCode As Server.Types.NominalCodeDTO, sessionID As Int64)
        Me.NlCode = nlCode
        Me.SessionID = sessionID
    End Sub

End Class

Public Class NLReconDataServiceArgs
    Inherits BrowseGetDataArgs

    ''' <summary>
    ''' The session list is stored as given.
    ''' </summary>
    Public Sub New(sessionList As List(Of NominalCodeAndSession), getTheseFields As List(Of String))
        MyBase.New(getTheseFields)
        Me.Sessions = sessionList
    End Sub

    <DataMember>
    Public Property Sessions As List(Of NominalCodeAndSession)

End Class

''' <summary>
''' Each constructor sets one filter: the field list, the codes, a from and to warehouse-bin pair,
''' or a traceable type. The other filters are left Nothing.
''' </summary>
Public Class StockDataServiceArgs
    Inherits ActiveBrowseGetDataArgs

    Public Sub New(getTheseFields As IEnumerable(Of String))
        MyBase.New(getTheseFields)
    End Sub

    Public Sub New(getTheseCodes As IEnumerable(Of Object))
        MyBase.New(Nothing)
        Me.GetTheseCodes = getTheseCodes
    End Sub

    ''' <summary>
    ''' Both ends of a stock movement are set together, and either may be Nothing.
    ''' </summary>
    Public Sub New(fromLocation As WarehouseBin, toLocation As WarehouseBin)
        MyBase.New(Nothing)
        Me.FromLocation = fromLocation
        Me.ToLocation = toLocation
    End Sub

    Public Sub New(traceableType As String)
        MyBase.New(Nothing)
        Me.TraceableType = traceableType
    End Sub

    <DataMember>
    Public Property FromLocation As WarehouseBin

    <DataMember>
    Public Property ToLocation As WarehouseBin

    <DataMember>
    Public Property TraceableType As String

End Class

''' <summary>
''' This class has only a constructor that takes both the warehouse and the bin.
''' </summary>
Public Class WarehouseBin
    Public Warehouse As String
    Public Bin As String

    Public Sub New(wh As String, bn As String)
        Me.Warehouse = wh
        Me.Bin = bn
    End Sub

End Class
End Namespace
