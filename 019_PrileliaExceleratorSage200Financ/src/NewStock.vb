' Lets a user pick stock items and copies their fields into order-line ranges on a sheet. The
' generic subclass maps each order-item property's full name to a stock field. It treats the name
' and description ranges as one pair when checking whether a range is on the sheet. It also fills
' an empty description from the Name column when that column is visible. The non-generic base sets
' the default columns, makes Code mandatory and builds data requests that carry the
' InactiveProducts flag. Two empty classes are also declared here.
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.[Shared]
Imports Prilelia.Sage200.Finance.Server.Types.BrowseSchema
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Interfaces

Namespace Prilelia.Excelerator.Sage200.Finance
    Public Class NewStockBrowse(Of TOrderItem As OrderStandardItemDTO)
        Inherits NewStockBrowse


        ''' <summary>
        ''' Passes getDataFunc twice, so the same function serves both the main data load and the
        ''' selection-data load.
        ''' </summary>
        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal settingsService As ISettingsService, ByVal settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getDataFunc, settingsService, settingsFileName)
            ' Replaces the range-presence check with InternalIsRangeOnSheetFunc, so the
            ' name/description pairing below applies to this browse.
            IsRangeOnSheetFunc = AddressOf InternalIsRangeOnSheetFunc
        End Sub

        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal getSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ByVal settingsService As ISettingsService, ByVal settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getSelDataFunc, settingsService, settingsFileName)
            IsRangeOnSheetFunc = AddressOf InternalIsRangeOnSheetFunc
        End Sub

        ''' <summary>
        ''' Decides whether a target range is on the sheet. If the sheet has only the Name range,
        ''' asking for the ItemDescription range still returns True, and the reverse also holds.
        ''' Every other range, Warehouse included, is looked up by its own name.
        ''' </summary>
        Private Function InternalIsRangeOnSheetFunc(ByVal range As String) As Boolean
            Select Case range
                Case Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Warehouse)
                    Return SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(range)
            End Select

            Dim descriptionRange As String =
                Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.ItemDescription)
            Dim nameRange As String =
                Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Name)
            If range = nameRange OrElse range = descriptionRange Then
                Return SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(descriptionRange) OrElse _
                    SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(nameRange)
            End If
            Return SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(range)
        End Function

        Protected Overrides ReadOnly Property RemoveOnSelected As Boolean = False

        ''' <summary>
        ''' Builds a new map on each Get, from the full property name of TOrderItem to the stock
        ''' field that fills it. Dictionary.Add throws on a repeated key, so every property here
        ''' must be distinct. Both SellingPriceUnit and Unit take StockUnitName.
        ''' </summary>
        Protected Overrides ReadOnly Property RangesAndFieldsToPopulate() As Dictionary(Of String, String)
            Get
                Dim retVal As New Dictionary(Of String, String)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Code), StockItemSchema.Code)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.ItemDescription), "Description")
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Name), StockItemSchema.Name)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.TaxCodeShort), StockItemSchema.TaxCode)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.TaxCode), StockItemSchema.TaxCodeDescription)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.SellingPriceUnit), StockItemSchema.StockUnitName)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Unit), StockItemSchema.StockUnitName)
                retVal.Add(Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Warehouse), "DefaultWarehouse")
                Return retVal
            End Get
        End Property

        ''' <summary>
        ''' Writes one value into a range for one line. An empty or whitespace description is
        ''' swapped for the item's Name value when the Name field is visible.
        ''' </summary>
        Protected Overrides Sub InternalPutValue(ByVal lineIndex As Integer, ByVal rangeName As String, ByVal value As Object, ByVal resultset As Object)
            Select Case rangeName
                Case Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.ItemDescription)
                    ' The If guards against calling ToString on Nothing, so a null value is
                    ' treated as empty.
                    If String.IsNullOrWhiteSpace(If(value Is Nothing, Nothing, value.ToString)) Then
                        Dim nameRangeName As String = _
                            Utils.GetFullPropertyName(Of TOrderItem)(Function(x) x.Name)
                        If CurrentVisibleFields.Contains(RangesAndFieldsToPopulate(nameRangeName)) Then
                            ' The resultset is indexed by the Name field's position in
                            ' CurrentVisibleFields, so its values must follow that field order.
                            ' For example, with visible fields {Code, Name, ProductGroupCode},
                            ' element 1 goes into the description range.
                            MyBase.InternalPutValue(lineIndex, rangeName, resultset(CurrentVisibleFields.IndexOf(RangesAndFieldsToPopulate(nameRangeName))), resultset)
                            Return
                        End If
                    End If
            End Select
            ' Reached for every other range, for a description that has text, or when Name is not
            ' among the visible fields.
            MyBase.InternalPutValue(lineIndex, rangeName, value, resultset)
        End Sub

    End Class


    Public Class NewStockBrowse
        Inherits BrowseMetadataFeedBased

        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal getFastSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ByVal getAllSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ByVal ifAllMethodToInvoke As Action(Of BasicBrowseViewModel, Integer), ByVal settingsService As ISettingsService, ByVal settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, settingsService, settingsFileName)
        End Sub

        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal settingsService As ISettingsService, ByVal settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
        End Sub

        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal getSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ByVal settingsService As ISettingsService, ByVal settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getSelDataFunc, settingsService, settingsFileName)
        End Sub

        ''' <summary>
        ''' Allows several stock items to be selected at once by default.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultMultiSelection As Boolean = True
        Public Property InactiveProducts As Boolean
        ''' <summary>
        ''' Takes the base list and appends Code, so the code field is always fetched.
        ''' </summary>
        Protected Overrides ReadOnly Property MandatoryFields As List(Of String)
            Get
                Dim retVal As List(Of String) = MyBase.MandatoryFields
                retVal.AddRange(New String() {StockItemSchema.Code})
                Return retVal
            End Get
        End Property

        ''' <summary>
        ''' Default column order: Code first, then Name, ProductGroupCode, ConfirmedQuantityInStock
        ''' and QuantityAllocatedSOP.
        ''' </summary>
        Protected Overrides Function SetDefaultFields(ByVal allFields As IEnumerable(Of BrowseMetadata)) As IDictionary(Of String, Integer)
            Return SetDefaultFieldsToList(allFields, New Dictionary(Of String, Integer) From {
              {"Code", 1}, {"Name", 2}, {"ProductGroupCode", 3}, {"ConfirmedQuantityInStock", 4}, {"QuantityAllocatedSOP", 5}
             })
        End Function

        Protected Overrides Sub InitialiseViewModel()
            MyBase.InitialiseViewModel()
            ' The lambda reads InactiveProducts each time it runs, so a change made after
            ' initialisation still affects later data requests.
            _viewModel.CreateBrowseDataArgs = Function(justFields As List(Of String)) New ActiveBrowseGetDataArgs(InactiveProducts, justFields)
        End Sub

    End Class

    Public Class NewCustomersBrowse

    End Class

    Public Class NewTradersBrowse

    End Class
End Namespace
