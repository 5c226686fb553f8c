' Generic base for order browses that fetch order headers, and their detail lines unless only
' header columns are on the sheet, then write the chosen orders back to the spreadsheet. The
' constructor wires delegates that the base browse invokes. The multi-selection delegate decides
' header-only mode and stores it in _headerOnly, and BeforeDisplay reads two option flags. After
' view-model initialisation, DoSetupForm installs the argument builders. Subclasses supply the
' concrete service arguments through CreateDataArgs and CreateSelectedDataArgs.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.BaseBrowses
    Public MustInherit Class OrderBrowseBase(Of THeader As OrderDTO, TDetail As OrderStandardItemDTO)
        Inherits BrowseMetadataFeedBased
        ''' <summary>
        ''' Set each time UseMultiSelectionDelegate runs and read later by the argument builders and
        ''' the copy loop, so those depend on that delegate having run first.
        ''' </summary>
        Protected _headerOnly As Boolean

        Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ByVal metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)), ByVal getSelDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)), ByVal settingsService As ISettingsService, optionsConfigurationProvider As IOptionsConfigurationProvider)
            MyBase.New(getDataFunc, metadataFunc, getSelDataFunc, settingsService, "")
            ' Reads the last Account value in the header range.
            GetTrader = Function() GetLastValueInRange(Of THeader)(Function(x) x.Account)
            ' Header-only means that neither the detail Code property nor the detail
            ' ItemDescription property is present on the sheet.
            GetHeaderOnly = Function() Not SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(Of TDetail)(Function(x) x.Code) AndAlso
                                        Not SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(Of TDetail)(Function(x) x.ItemDescription)
            UseMultiSelectionDelegate = Function() As Boolean
                                            _headerOnly = GetHeaderOnly.Invoke()
                                            ' Header-only mode always allows multi-selection.
                                            ' Otherwise it is allowed only when group 1 exists
                                            ' with more than one row: GroupSizes(1)=3 gives True,
                                            ' while a size of 1 or a missing key gives False.
                                            Return If(_headerOnly, True, If(SpreadsheetIOAPI.RangeGroupStatus.GroupSizes.ContainsKey(1), SpreadsheetIOAPI.RangeGroupStatus.GroupSizes(1) > 1, False))
                                        End Function
            BeforeDisplay = Function(brObj)
                                ' The options are re-read before every display, and
                                ' InitialiseViewModel copies DontClearheaders into the view model.
                                DontClearheaders = optionsConfigurationProvider.GetBooleanValue("DontClearHeader")
                                IgnoreCompleteOrders = optionsConfigurationProvider.GetBooleanValue("DownloadIgnoreCompleteOrders")
                                Return True
                            End Function
            AfterViewModelInitialise = Function(browse) DoSetupForm()
        End Sub

        Protected MustOverride Function CreateDataArgs(ByVal getTheseFields As IEnumerable(Of String), ByVal orderStatus As OrderFetch, ByVal accountName As String, ByVal isHeaderOnly As Boolean) As OrderDataServiceArgs

        Protected MustOverride Function CreateSelectedDataArgs(ByVal getTheseCodes As IEnumerable(Of Object), ByVal isHeaderOnly As Boolean) As OrderDataServiceArgs

        Public Property IgnoreCompleteOrders As Boolean

        Public Property GetTrader As Func(Of String)
            Get
                Return _GetTrader
            End Get
            Set(value As Func(Of String))
                _GetTrader = value
            End Set
        End Property

        Public Property GetHeaderOnly As Func(Of Boolean)
            Get
                Return _GetHeaderOnly
            End Get
            Set(value As Func(Of Boolean))
                _GetHeaderOnly = value
            End Set
        End Property

        Protected Overridable ReadOnly Property CaptionText As String
            Get
                Return _CaptionText
            End Get
        End Property

        Protected Overrides Sub InitialiseViewModel()
            MyBase.InitialiseViewModel()
            _viewModel.RemoveOnSelected = True
            _viewModel.DontClearHeaders = DontClearheaders
            _viewModel.AlwaysGetSelectedData = True
        End Sub

        Protected Overrides ReadOnly Property DefaultMultiSelection As Boolean
            Get
                Return _DefaultMultiSelection
            End Get
        End Property

        Protected Overrides Function SetDefaultFields(allFields As IEnumerable(Of BrowseMetadata)) As IDictionary(Of String, Integer)
            ' Default columns with their display positions 1 to 6.
            Dim defaultFields = New Dictionary(Of String, Integer) From {
                    {NameOf(OrderDTO.DocumentNo), 1},
                    {NameOf(OrderDTO.DocumentDate), 2},
                    {NameOf(OrderDTO.CustomerDocumentNo), 3},
                    {NameOf(OrderDTO.CustomerName), 4},
                    {NameOf(OrderDTO.DocumentStatus), 5},
                    {NameOf(OrderDTO.TotalGrossValue), 6}
                }
            Return MyBase.SetDefaultFieldsToList(allFields, defaultFields)
        End Function

        Protected Overrides Sub InternalCopyResultsAfterClear(selectedData As System.Collections.IList, ByVal startIndex As Integer)
            Dim indexCounter = startIndex
            For Each headerObj In selectedData
                SpreadsheetIOAPI.PutDTOToSheet(headerObj, indexCounter)
                ' The row advances only in header-only mode, so orders go to startIndex,
                ' startIndex+1 and so on. For example, start 5 with three orders gives rows 5, 6
                ' and 7; otherwise every order is passed row 5.
                If _headerOnly Then indexCounter += 1
            Next
        End Sub

        Protected Overrides ReadOnly Property MandatoryFields As List(Of String)
            Get
                ' DocumentNo is the only mandatory field.
                Return New List(Of String) From {NameOf(OrderDTO.DocumentNo)}
            End Get
        End Property

        Private Function DoSetupForm() As Boolean
            Dim trader As String = String.Empty
            ' For a browse rather than a download, the trader is taken only when the header
            ' Account range is a single cell, and it is read from row 1; otherwise trader stays
            ' empty.
            If Not IsDownload Then
                If SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(Of THeader)(Function(x) x.Account) Then
                    If SpreadsheetIOAPI.RangeGroupStatus.StatusList.Item(Of THeader)(Function(x) x.Account).RangeSize = 1 Then trader = CStr(SpreadsheetIOAPI.GetValue(Of THeader)(1, Function(x) x.Account))
                End If
            End If

            _viewModel.CreateBrowseDataArgs = Function(justFields)
                                                  ' Runs at fetch time, so it sees the current
                                                  ' IgnoreCompleteOrders and _headerOnly values, while
                                                  ' trader was fixed when the form was set up.
                                                  Dim ignoreComplete = If(IgnoreCompleteOrders, OrderFetch.IgnoreCompleteOrders, OrderFetch.NoneCompleteOrders)
                                                  Return CreateDataArgs(justFields, ignoreComplete, trader, _headerOnly)
                                              End Function
            _viewModel.CreateGetSelectedDataArgs = Function(getCodes, requiredFields) CreateSelectedDataArgs(getCodes, _headerOnly)
            ' For example, trader ACC01 gives "Sales Orders for ACC01"; a blank trader leaves just
            ' the caption text.
            _viewModel.Caption = String.Concat(CaptionText, If(String.IsNullOrWhiteSpace(trader), String.Empty, $" for {trader}"))
            _viewModel.AlwaysGetSelectedData = True
            Return True
        End Function

        ''' <summary>
        ''' Default caption; subclasses override CaptionText with their own.
        ''' </summary>
        Private _CaptionText As String = "Sales Orders"
        Private _DefaultMultiSelection As Boolean = True
        Private _GetHeaderOnly As Func(Of Boolean)

        Private _GetTrader As Func(Of String)
    End Class
End Namespace
