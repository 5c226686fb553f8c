' Concrete sales order and sales quotation browses built on the order browse base. Each generic
' class turns the base's field list, order-status filter, trader and header-only flag into
' sales-order or quotation service arguments. These arguments are tagged with a document type from
' SalesOrderType, and each class picks its settings file by browse versus download mode. The
' non-generic classes fix the header and detail DTO types and pass their constructor arguments
' straight through. The quotation browse also asks a supplied delegate for an opportunity ID when
' its view model initialises, and sends that ID with every data request.
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.BaseBrowses
    ''' <summary>
    ''' Sales order browse over SalesOrderDTO headers and SalesOrderItemDTO lines.
    ''' </summary>
    Public Class SalesOrderBrowse
        Inherits SalesOrderBrowse(Of SalesOrderDTO, SalesOrderItemDTO)

        Public Sub New(ByVal getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       ByVal metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)),
                       getSelectedFunc As Func(Of OrderDataServiceArgs, List(Of OrderDTO)),
                       ByVal settingsService As ISettingsService,
                       ByVal optionsConfigurationProvider As IOptionsConfigurationProvider)
            MyBase.New(getDataFunc, metadataFunc, getSelectedFunc, settingsService, optionsConfigurationProvider)

        End Sub

    End Class

    Public Class SalesOrderBrowse(Of TOrder As SalesOrderDTOBase, TDetail As SalesOrderItemDTO)
        Inherits OrderBrowseBase(Of TOrder, TDetail)

        Protected Overrides ReadOnly Property SettingsFileName As String
            Get
                ' For example, a non-download browse uses "SalesOrdersSalesOrderBrowse" followed
                ' by FileNamePostFix, and a download uses "SalesOrdersSalesOrderDownload" followed
                ' by it.
                Return If(Not IsDownload, "SalesOrdersSalesOrderBrowse" & FileNamePostFix, "SalesOrdersSalesOrderDownload" & FileNamePostFix)
            End Get
        End Property

        Public Sub New(ByVal getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       ByVal metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)),
                       getSelectedFunc As Func(Of OrderDataServiceArgs, List(Of OrderDTO)),
                       ByVal settingsService As ISettingsService,
                       ByVal optionsConfigurationProvider As IOptionsConfigurationProvider)
            ' Adapts the typed selected-data function to the base's untyped signature. The args
            ' are cast to OrderDataServiceArgs, so any other argument type raises
            ' InvalidCastException, and each returned OrderDTO is widened to Object in a new list.
            MyBase.New(getDataFunc, metadataFunc,
                       Function(dataArgs) getSelectedFunc(CType(CObj(dataArgs), OrderDataServiceArgs)).Select(Function(x) CObj(x)).ToList(),
                       settingsService, optionsConfigurationProvider)
        End Sub

        Protected Overrides Function CreateDataArgs(ByVal getTheseFields As IEnumerable(Of String), ByVal orderStatus As OrderFetch, ByVal accountName As String, ByVal isHeaderOnly As Boolean) As OrderDataServiceArgs
            ' The document type comes from the overridable SalesOrderType, so a subclass changes
            ' it by overriding that property.
            Dim ret = New SalesOrderDataServiceArgs(getTheseFields, orderStatus, accountName, SalesOrderType)
            ret.HeaderOnly = isHeaderOnly
            Return ret
        End Function

        Protected Overrides Function CreateSelectedDataArgs(ByVal getTheseCodes As IEnumerable(Of Object), ByVal isHeaderOnly As Boolean) _
                                                          As OrderDataServiceArgs
            ' Selected-data args carry only the chosen codes and the header-only flag, plus the
            ' same document type.
            Return New SalesOrderDataServiceArgs(getTheseCodes, isHeaderOnly) With {.SalesOrderDocumentType = SalesOrderType}
        End Function

        ''' <summary>
        ''' Sales orders by default; quotations override this.
        ''' </summary>
        Protected Overridable ReadOnly Property SalesOrderType As SalesOrderTypeEnum
            Get
                Return SalesOrderTypeEnum.SalesOrder
            End Get
        End Property

        Protected Overrides ReadOnly Property CaptionText As String
            Get
                Return _CaptionText
            End Get
        End Property

        Private _CaptionText As String = "Sales Orders"
    End Class

    ''' <summary>
    ''' Quotation browse over QuotationDTO headers and QuotationItemDTO lines.
    ''' </summary>
    Public Class SalesQuotationsBrowse
        Inherits SalesQuotationsBrowse(Of QuotationDTO, QuotationItemDTO)

        Public Sub New(ByVal getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       ByVal metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)),
                       ByVal getOpportunityID As Func(Of Integer, Integer), getSelectedFunc As Func(Of OrderDataServiceArgs, List(Of OrderDTO)),
                       ByVal settingsService As ISettingsService,
                       ByVal optionsConfigurationProvider As IOptionsConfigurationProvider)
            MyBase.New(getDataFunc, metadataFunc, getOpportunityID, getSelectedFunc, settingsService, optionsConfigurationProvider)
        End Sub
    End Class

    Public Class SalesQuotationsBrowse(Of TOrder As SalesOrderDTOBase, TDetail As SalesOrderItemDTO)
        Inherits SalesOrderBrowse(Of TOrder, TDetail)

        ''' <summary>
        ''' Optional; when it is Nothing, no opportunity lookup is made.
        ''' </summary>
        Private _getOpportunityID As Func(Of Integer, Integer)
        ''' <summary>
        ''' A value of -1 means no opportunity; it is refreshed on every view-model initialisation.
        ''' </summary>
        Private _opportunityID As Integer

        Public Sub New(ByVal getDataFunc As Func(Of DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       ByVal metadataFunc As Func(Of IEnumerable(Of DTO.Base.MetaData.BrowseMetadata)),
                       ByVal getOpportunityID As Func(Of Integer, Integer), getSelectedFunc As Func(Of OrderDataServiceArgs, List(Of OrderDTO)),
                       ByVal settingsService As ISettingsService,
                       ByVal optionsConfigurationProvider As IOptionsConfigurationProvider)
            MyBase.New(getDataFunc, metadataFunc, getSelectedFunc, settingsService, optionsConfigurationProvider)
            Me._getOpportunityID = getOpportunityID
        End Sub

        Protected Overrides ReadOnly Property SettingsFileName As String
            Get
                ' Download mode picks "SalesQuotationsDownload", otherwise
                ' "SalesQuotationsBrowse", each followed by FileNamePostFix.
                Return If(IsDownload, "SalesQuotationsDownload" & FileNamePostFix, "SalesQuotationsBrowse" & FileNamePostFix)
            End Get
        End Property

        Protected Overrides ReadOnly Property SalesOrderType As SalesOrderTypeEnum
            Get
                Return SalesOrderTypeEnum.Quotation
            End Get
        End Property

        Protected Overrides Sub InitialiseViewModel()
            MyBase.InitialiseViewModel()
            ' Reset to -1 first so that a missing delegate leaves no earlier ID; otherwise the
            ' delegate maps this browse's Index to an opportunity ID.
            _opportunityID = -1
            If Me._getOpportunityID IsNot Nothing Then
                _opportunityID = Me._getOpportunityID.Invoke(Index)
            End If
        End Sub

        Protected Overrides Function CreateDataArgs(ByVal getTheseFields As IEnumerable(Of String), ByVal orderStatus As OrderFetch, ByVal accountName As String, ByVal isHeaderOnly As Boolean) As OrderDataServiceArgs
            ' Builds quotation args instead of calling the base version, because the opportunity
            ' ID set in InitialiseViewModel must be attached; -1 is passed when there is none.
            Dim ret As New QuotationsDataServiceArgs(getTheseFields, orderStatus, accountName, SalesOrderType)
            ret.HeaderOnly = isHeaderOnly
            ret.OpportunityID = _opportunityID
            Return ret
        End Function

        Protected Overrides Function CreateSelectedDataArgs(ByVal getTheseCodes As IEnumerable(Of Object), ByVal isHeaderOnly As Boolean) _
                                                          As OrderDataServiceArgs
            ' Selected-data requests use quotation args but do not set an opportunity ID.
            Return New QuotationsDataServiceArgs(getTheseCodes, isHeaderOnly) With {.SalesOrderDocumentType = SalesOrderType}
        End Function

        Protected Overrides ReadOnly Property CaptionText As String
            Get
                Return _CaptionText
            End Get
        End Property

        ''' <summary>
        ''' Caption shown by DoSetupForm, followed by " for" and the trader when one is known.
        ''' </summary>
        Private _CaptionText As String = "Sales Quotations"
    End Class
End Namespace
