' Drives a spreadsheet front end for tax settlement credit note allocation: it downloads
' outstanding items for chosen accounts into the sheet, reads the sheet back into a
' TaxSettlementCreditNoteBaseDTO, and sends that DTO to the proxy for auto allocation. The proxy
' given to the constructor is kept in _proxy for all data calls, and its Progress event is
' forwarded to the shared progress window. Clearing, loading and auto allocation first call
' ValidateRanges, which defines the named ranges before checking them, so the range-based reads
' and writes that follow have their targets. The loaded DTO is held in _allocationBaseDTO through
' BusinessDTO, and it drives the saved message and the reference.
Imports System.Collections.Generic
Imports System.Linq.Expressions
Imports System.Windows.Forms
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.BrowseMetadata
Imports Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator.Sage200.TaxSettlement
    Partial Public Class Excelerator
        Inherits Core.ExceleratorBase

#Region "Variables"

        Private _proxy As ITaxSettlementCreditNoteAPI
        Private _BrowseMetadataProvider As IBrowseMetadataProvider
        Private _BrowseServicesServer As IBrowseServicesServer

        Private _keyRangeName As String
        ''' <summary>
        ''' Backing store for BusinessDTO. LoadSheet sets it, and AutoAllocate replaces it with the
        ''' proxy's result. SavedMessage reads it directly.
        ''' </summary>
        Private _allocationBaseDTO As TaxSettlementCreditNoteBaseDTO
        ''' <summary>
        ''' Option keys. GetOptions publishes them, and InternalDownloadTradersAllocation reads them
        ''' back through OptionsConfigurationProvider.
        ''' </summary>
        Friend Const DownloadOnAccountSelection As String = "DownloadOnAccountSelection"
        Friend Const DownloadTolerance As String = "DownloadTolerance"

#End Region

#Region "Constructors"

        Public Sub New(proxy As ITaxSettlementCreditNoteAPI)
            MyBase.New(proxy)
            _proxy = proxy
            ' Progress events from the proxy go to OnProgress for as long as this instance is
            ' alive.
            AddHandler _proxy.Progress, AddressOf OnProgress
        End Sub

#End Region


        Public Sub ClearAllRanges()
            If CustomMessage.ShowMessage("Do you want to clear the sheet?", "Confirm...", Windows.Forms.MessageBoxIcon.Question,
                                             MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                ' Ranges are defined and checked before the clear, so the clear acts on the
                ' current range layout.
                ValidateRanges()

                SpreadsheetIOAPI.ClearAllRanges(False)
            End If
        End Sub

        Public Property BrowseMetadataProvider() As IBrowseMetadataProvider
            Get
                Return _BrowseMetadataProvider
            End Get
            Set(value As IBrowseMetadataProvider)
                _BrowseMetadataProvider = value
            End Set
        End Property

        Public Property BrowseServicesServer() As IBrowseServicesServer
            Get
                Return _BrowseServicesServer
            End Get
            Set(value As IBrowseServicesServer)
                _BrowseServicesServer = value
            End Set
        End Property

        Protected Overrides Sub AddExcelMetaData(apiMetadata As MetaDataDefinition)
            'Do Nothing
        End Sub

        Protected Overrides ReadOnly Property DemoMessage As Object
            Get
                Return "Demo licences are limited to a maximum of 5 lines. Please obtain a full licence to remove restrictions." + Environment.NewLine +
                    "Thank you for using Excelerator Technology." + Environment.NewLine +
                    "Northwind Software Limited : +00 (0)00 0000 0000"
            End Get
        End Property

        Protected Overrides ReadOnly Property HelpFileName As String
            Get
                Return "TaxSettlementCreditNote.html"
            End Get
        End Property
        Public Overrides ReadOnly Property KeyRangeName() As String
            Get
                ' Computed on first use and cached. The key column is the Reference property of
                ' the detail rows.
                If _keyRangeName Is Nothing Then _keyRangeName = MetaData.Utils.GetFullPropertyName(Of TaxSettlementDetailDTO)(Function(x) x.Reference)
                Return _keyRangeName
            End Get
        End Property

        Protected Overrides Function LoadSheet() As DTO.Base.Core.IMainBusinessObject
            ' Defines and validates ranges before reading, then keeps the parsed DTO so later
            ' members such as SavedMessage and AutoAllocate work on the same object.
            ValidateRanges()
            BusinessDTO = SpreadsheetIOAPI.LoadSheet(Of TaxSettlementCreditNoteBaseDTO)()
            Return BusinessDTO
        End Function

        Protected Overrides Property BusinessDTO() As DTO.Base.Core.IMainBusinessObject
            Get
                Return _allocationBaseDTO
            End Get
            Set(value As DTO.Base.Core.IMainBusinessObject)
                _allocationBaseDTO = value
            End Set
        End Property

        Protected Overrides ReadOnly Property ProgramName As String
            Get
                Return "Sage200TaxSettlementCreditNote"
            End Get
        End Property

#Region "Options Configuration"

        Public Overrides Function GetOptions() As List(Of Configuration.ApplicationElement)
            ' Two settings. The tolerance defaults to "0.0", and InternalDownloadTradersAllocation
            ' reads it as a double when it requests outstanding items.
            Return New List(Of Configuration.ApplicationElement) From {
                New Configuration.ApplicationElement() With {.Description = "Download outstanding items on account selection?", .Key = DownloadOnAccountSelection, .ValueType = Configuration.ValueType.boolean},
            New Configuration.ApplicationElement() With {.Description = "Define Download Tolerance", .KeyValue = "0.0", .Key = DownloadTolerance, .ValueType = Configuration.ValueType.decimal}
            }
        End Function

#End Region

        Protected Overrides ReadOnly Property SavedMessage As String
            Get
                ' The message depends on how many trader allocations the last loaded or returned
                ' DTO holds. It names the reference only when there is exactly one.
                If _allocationBaseDTO.TraderAllocationList.Count > 1 Then
                    Return "Multiple credit allocation saved."
                ElseIf _allocationBaseDTO.TraderAllocationList.Count = 1 Then
                    Return String.Format("Credit allocation {0} saved", _allocationBaseDTO.TraderAllocationList.Item(0).Reference)
                Else
                    Return "Credit allocation saved."
                End If
            End Get
        End Property

        Protected Overrides Function GetReference(dto As DTO.Base.Core.IMainBusinessObject) As String
            ' Implicit narrowing conversion, so an object of any other type raises an invalid cast
            ' here.
            Dim allocationDTO As TaxSettlementCreditNoteBaseDTO = dto
            ' Uses the first trader allocation's reference. An empty list yields an empty string.
            If allocationDTO.TraderAllocationList.Count > 0 Then
                Return allocationDTO.TraderAllocationList.Item(0).Reference
            Else
                Return String.Empty
            End If
        End Function

        Public Sub AutoAllocate()
            Try
                If CustomMessage.ShowMessage("Do you want to continue with Auto Allocation?", "Confirmation....", Windows.Forms.MessageBoxIcon.Question,
                                             MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    ValidateRanges()
                    ' Reads the current sheet contents, which will be sent to the proxy for
                    ' allocation.
                    BusinessDTO = LoadSheet()
                    ShowProgress("Auto allocating Ledger...")
                    If BusinessDTO Is Nothing Then
                        HideProgress()
                        HandleAlert("No data found")
                        Exit Sub
                    Else
                        ' The proxy's result replaces the loaded DTO, so later SavedMessage and
                        ' GetReference calls reflect the allocated data.
                        BusinessDTO = _proxy.AutoAllocate(BusinessDTO)
                        Dim creditAllocations As TaxSettlementCreditNoteBaseDTO = BusinessDTO
                        For Each allocation In CType(creditAllocations, TaxSettlementCreditNoteBaseDTO).TraderAllocationList
                            For Each ledgerDetail As AllocationDetailDTO In allocation.AllocationDetails
                                ' Only the AllocateAmount column is written back. Each value is
                                ' addressed by the detail's SourceID rather than by a running row
                                ' index, and other columns keep what the user entered.
                                SpreadsheetIOAPI.PutValue(ledgerDetail.SourceID, Function(x As TaxSettlementDetailDTO) x.AllocateAmount, ledgerDetail.AllocateAmount)
                            Next
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Any failure in confirmation, loading, the proxy call or write-back ends here.
                ' Progress is hidden and the error goes to the shared handler.
                HideProgress()
                HandleAppException(ex)
            Finally
                HideProgress()
            End Try
        End Sub

        Protected Overrides Sub UpdateSheetAfterSave(batchDTO As DTO.Base.Core.IMainBusinessObject)

        End Sub

        ''' <summary>
        ''' Returns True when items were written or none were outstanding. Returns False when the
        ''' call came from account selection with the option off, or when any exception was handled.
        ''' </summary>
        Public Function InternalDownloadTradersAllocation(fromDownload As Boolean,
                                                          suppliers As IList) As Boolean
            Try

                ' An explicit download always runs. An account selection runs only when the
                ' DownloadOnAccountSelection option is true.
                If fromDownload OrElse OptionsConfigurationProvider.GetBooleanValue(DownloadOnAccountSelection) Then

                    Dim supplierReferences As New List(Of String)
                    For Each supplier In suppliers
                        ' Each element is converted implicitly to String. A non-string element
                        ' throws, and the Catch below handles it.
                        supplierReferences.Add(supplier)
                    Next

                    ShowProgress("Getting data...")
                    Dim allocations = _proxy.GetOutStandingItems(supplierReferences, OptionsConfigurationProvider.
                                                                                GetDoubleValue(DownloadTolerance)) _
                                .Cast(Of TaxSettlementAccountDTO) _
                                .ToList
                    If allocations Is Nothing OrElse allocations.Count = 0 Then Return True
                    ' In Sage 200 Find command, it's pre-fill the text field with reference and hence the offset is always 1
                    ' But in the API it's always 0 so using OffsetInBrowseRange  when call from browse
                    Dim rowIndex = If(fromDownload, 1, OffsetInBrowseRange)
                    Dim existingRowCount = SpreadsheetIOAPI.GetRowCount(Of TaxSettlementDetailDTO)(Function(x) x.Reference)
                    ' Used only for the error message, so it reports how many rows the whole
                    ' download needed.
                    Dim totalCount = allocations.Sum(Function(x) x.AllocationDetails.Count)
                    ShowProgress("Putting data...")
                    For Each allocation In allocations
                        PopulateHeader(rowIndex, allocation)
                        For Each alloDetail As TaxSettlementDetailDTO In allocation.AllocationDetails
                            'check number of allocation detail does not exceed current sheet size
                            If rowIndex > existingRowCount Then
                                Throw New ExceleratorDataExceedsRangeSizeException(totalCount, existingRowCount)
                            End If
                            PopulateAllocationDetails(rowIndex, alloDetail)
                            ' The caller advances the row. PopulateAllocationDetails takes
                            ' rowIndex ByRef but leaves it unchanged.
                            rowIndex += 1
                        Next
                    Next

                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                HideProgress()
                HandleAppException(ex)
                Return False
            Finally
                HideProgress()
            End Try
        End Function

        ''' <summary>
        ''' Writes the account columns on the given row without changing rowIndex.
        ''' </summary>
        Protected Sub PopulateHeader(ByRef rowIndex As Integer,
                                     allocation As TaxSettlementAccountDTO)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementAccountDTO) x.ShortName, allocation.ShortName)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementAccountDTO) x.Account, allocation.Account)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementAccountDTO) x.Name, allocation.Name)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementAccountDTO) x.ShortName, allocation.ShortName)
        End Sub

        ''' <summary>
        ''' Overridable, so a subclass can write extra columns. The caller relies on rowIndex being
        ''' left unchanged.
        ''' </summary>
        Protected Overridable Sub PopulateAllocationDetails(ByRef rowIndex As Integer, allocation As TaxSettlementDetailDTO)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Reference, allocation.Reference)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Type, allocation.Type)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.TransactionDate, allocation.TransactionDate)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.DueDate, allocation.DueDate)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.SecondReference, allocation.SecondReference)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Value, allocation.Value)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Outstanding, allocation.Outstanding)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Discount, allocation.Discount)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.DiscountDue, allocation.DiscountDue)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.AllocateAmount, allocation.AllocateAmount)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Query, allocation.Query)
            SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.Status, allocation.Status)
            ' The two extra columns are written only when the proxy reports a version above 17.
            If _proxy.GetSageVersion() > 17 Then
                SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.TaxDiscountAmount, allocation.TaxDiscountAmount)
                ' A nullable flag written as text: only a value of True gives "Y". Both False and
                ' Nothing give "N".
                SpreadsheetIOAPI.PutValue(rowIndex, Function(x As TaxSettlementDetailDTO) x.IsSettledImmediately, If(allocation.IsSettledImmediately IsNot Nothing AndAlso allocation.IsSettledImmediately.Value, "Y", "N"))
            End If
        End Sub

        Public Overrides Sub ValidateRanges()
            ' Ranges must be defined before they are validated, and every range-based read and
            ' write depends on both steps.
            DefineRanges()
            SpreadsheetAPI.ValidateRanges()
        End Sub

        ' Progress information is available from the IBusinessContext object returned from successful logon
        Private Shadows Sub OnProgress(sender As Object, args As ProgressEventArgs)
            ' Runs on the proxy's Progress event and shows only the event's description text.
            Prilelia.Excelerator.Shared.Forms.Progress.ShowProgress(args.Description)
        End Sub

    End Class

End Namespace
