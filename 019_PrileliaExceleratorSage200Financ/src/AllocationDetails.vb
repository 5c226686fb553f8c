' Provides a generic browse over allocation detail rows for a customer or supplier account, built
' on the metadata feed browse base. Available fields come from the browse metadata of the detail
' DTO type, and a preferred column set and order is defined separately. Row data is gathered by
' flattening the credit and debit entries returned by a caller-supplied delegate. The
' multi-selection default is fixed at construction, and each row is identified by its Reference.
Imports Prilelia.Excelerator.Shared
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Wpf
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.DTO.Base.Attributes

Namespace Prilelia.Excelerator.Sage200.Finance
    Public Class AllocationDetails(Of THeader As TraderAllocationBaseDTO, TDetail As AllocationDetailDTO)
        Inherits BrowseMetadataFeedBased

        ''' <summary>
        ''' These are delegates set by the owning code, so each invocation reads the current trader
        ''' and allocation mode at call time.
        ''' </summary>
        Public Property GetTrader As Func(Of String)
        Public Property IsSingleColumnAllocation As Func(Of Boolean)

        ''' <summary>
        ''' Chooses the wording in ShowMessage: PL gives Supplier, and any other value gives
        ''' Customer.
        ''' </summary>
        Private _ledgerType As AllocationLedgerEnum

        ''' <summary>
        ''' Returns the value fixed by the constructor, which is True unless the caller passes
        ''' False.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultMultiSelection As Boolean
            Get
                Return _DefaultMultiSelection
            End Get
        End Property

        ''' <summary>
        ''' Builds a map from field name to display index, adding entries in the order of the calls
        ''' below and starting from index 1. It then merges that map with every available field
        ''' through SetDefaultFieldsToList.
        ''' </summary>
        Private Function SetBrowseDefaultFields(showType As Boolean, allFields As IEnumerable(Of BrowseMetadata)) As IDictionary(Of String, Integer)
            Dim displayIndex = 1
            Dim fieldDict As New Dictionary(Of String, Integer)
            ' Type is added only when showType is set; otherwise URN is the first entry added.
            If showType Then AddToFieldDictionary(fieldDict, "Type", displayIndex)

            AddToFieldDictionary(fieldDict, "URN", displayIndex)
            AddToFieldDictionary(fieldDict, "Reference", displayIndex)
            AddToFieldDictionary(fieldDict, "SecondReference", displayIndex)
            AddToFieldDictionary(fieldDict, "Value", displayIndex)
            AddToFieldDictionary(fieldDict, "Outstanding", displayIndex)
            AddToFieldDictionary(fieldDict, "Query", displayIndex)
            AddToFieldDictionary(fieldDict, "Discount", displayIndex)
            AddToFieldDictionary(fieldDict, "DiscountDue", displayIndex)
            AddToFieldDictionary(fieldDict, "DueDate", displayIndex)
            AddToFieldDictionary(fieldDict, "Status", displayIndex)
            AddToFieldDictionary(fieldDict, "TransactionDate", displayIndex)

            'Return the full list of fields
            Return SetDefaultFieldsToList(allFields, fieldDict)

        End Function

        Private _DefaultMultiSelection As Boolean

        Protected Sub ShowMessage()
            Dim customerSupplier As String
            customerSupplier = If(_ledgerType = AllocationLedgerEnum.PL, "Supplier", "Customer")
            ' The title and caption both name the missing party. For example, a PL ledger shows
            ' "Supplier not found on the sheet" under "Supplier required...", with a single OK
            ' button.
            CustomMessage.ShowMessage($"{customerSupplier} not found on the sheet", $"{customerSupplier} required...", System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End Sub

        Protected Overrides Function InternalGetAvailableFields(serviceArgs As Models.BrowseServiceArgs) As Threading.Tasks.Task(Of IEnumerable(Of BrowseMetadata))

            ' Runs on a thread-pool task so that field discovery does not block the caller.
            Return Threading.Tasks.Task.Run(Function()
                                                'Use all the Browse fields from the DTO as we implement IFeedBrowseVM, 
                                                'Browse VM will override the default fields
                                                Dim allFields = InternalGetAvailableFieldsDTO(Of TDetail)()
                                                ' First throws InvalidOperationException if TDetail
                                                ' has no field named URN; otherwise the friendly
                                                ' name is forced to the bare text URN.
                                                allFields.First(Function(x) x.Name = "URN").FriendlyName = "URN"
                                                Return allFields
                                            End Function)
        End Function

        ''' <summary>
        ''' Invokes the data delegate once with the account arguments and returns its credit entries
        ''' followed by its debit entries, boxed as Object in a new list. For example, 2 credits and
        ''' 3 debits give 5 items, with the credits at indexes 0 and 1.
        ''' </summary>
        Protected Shared Function GetOutstandingItems(allocDataFunc As Func(Of Models.BrowseGetDataArgs, LedgerAllocationCreditDebitDTO), dataArgs As AccountItemsGetDataArgs) As List(Of Object)

            'Get the transactions for this account.         
            Dim OutstandingItems As New List(Of Object)
            Dim allocData = allocDataFunc.Invoke(dataArgs)
            OutstandingItems.AddRange(allocData.CreditEntries.Select(Function(x) CObj(x)).ToList())
            OutstandingItems.AddRange(allocData.DebitEntries.Select(Function(x) CObj(x)).ToList())
            Return OutstandingItems

        End Function

        Protected Overrides Function PrimaryColumnValue(dto As Object) As String
            ' Casts to the non-generic AllocationDetailDTO base, so any row of another type throws
            ' InvalidCastException.
            Return CType(dto, AllocationDetailDTO).Reference
        End Function
        Public Sub New(serviceProvider As IServiceProvider, setAutoFit As Boolean, Optional defaultMultiSelection As Boolean = True)

            MyBase.New(serviceProvider)
            ' Read back through the DefaultMultiSelection override.
            _DefaultMultiSelection = defaultMultiSelection
        End Sub

    End Class
End Namespace
