' Spreadsheet pick-lists for Sage 200 finance lookups. Each class fetches its rows through an API
' object held in a public property (TraderAPI or LedgerInvoiceAPI). That property must be assigned
' before the base browse calls GetData. Several classes override where the chosen item is written
' back, using SpreadsheetIOAPI.PutValue at the given row index. The ledger account browse receives
' its trader type in the constructor, and that one value later decides the field-name prefix, the
' metadata source and the data call.
Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class Currencies
        Inherits Sage200.Browses.Currencies

        Public Property TraderAPI As Prilelia.Sage200.Finance.Types.ITraderAPI

        Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            ' GetData dereferences TraderAPI without a check, so the property has to be set before
            ' the browse loads; the same precondition holds for the sibling classes below.
            Return TraderAPI.GetCurrencies()
        End Function
    End Class

    Public Class CountryCodes
        Inherits Sage200.Browses.CountryCodes

        Public Property TraderAPI As Prilelia.Sage200.Finance.Types.ITraderAPI

        Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Return TraderAPI.GetCountries()
        End Function
    End Class

    Public Class CreditBureaus
        Inherits Prilelia.Excelerator.Shared.BrowseCore.SimpleBrowseBase(Of Prilelia.Sage200.Finance.Server.Types.BureauDTO)

        Public Property TraderAPI As Prilelia.Sage200.Finance.Types.ITraderAPI

        ''' <summary>
        ''' Set once the columns and caption have been added, so later ConfigureBrowse calls on the
        ''' same instance do not append duplicate columns to PropertiesToDisplay.
        ''' </summary>
        Private _isDone As Boolean

        Protected Overrides Function GetData() As IList(Of Prilelia.Sage200.Finance.Server.Types.BureauDTO)
            Return TraderAPI.GetCreditBureau()
        End Function

        Protected Overrides Sub ConfigureBrowse()

            ' An ItemSource is created only if none exists yet, so a source supplied earlier keeps
            ' its contents.
            If Me.ItemSource Is Nothing Then
                Me.ItemSource = New Prilelia.Excelerator.Shared.Forms.ItemSource(Of Prilelia.Sage200.Finance.Server.Types.BureauDTO)
            End If

            If _isDone = False Then
                ' Each column pairs a header text with a selector over BureauDTO; the order of
                ' these Add calls is the order of the columns.
                Me.ItemSource.PropertiesToDisplay.Add(Me.ColumnFactory.Create("Name", Function(x) x.Name))
                Me.ItemSource.PropertiesToDisplay.Add(Me.ColumnFactory.Create("Website", Function(x) x.WebSite))
                Me.ItemSource.PropertiesToDisplay.Add(Me.ColumnFactory.Create("Checking URL", Function(x) x.CheckingUrl))
                Me.ItemSource.PropertiesToDisplay.Add(Me.ColumnFactory.Create("Is Default", Function(x) x.IsDefault))


                Me.ItemSource.Caption = "Bureaus"
                _isDone = True
            End If

        End Sub

        ''' <summary>
        ''' The bureau name serves as the row's primary value, and it is the same field that
        ''' CopyResults writes to the sheet.
        ''' </summary>
        Protected Overrides Function PrimaryColumnValue(dto As Prilelia.Sage200.Finance.Server.Types.BureauDTO) As String
            Return dto.Name
        End Function

        Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean = True

        ''' <summary>
        ''' Only the bureau name goes into the cell of the current named range at row useIndex; the
        ''' other displayed columns are not copied.
        ''' </summary>
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As Prilelia.Sage200.Finance.Server.Types.BureauDTO)
            Me.SpreadsheetIOAPI.PutValue(useIndex, Me.CurrentRange.RangeName, resultSet.Name)
        End Sub

    End Class


    Public Class CreditPositions
        Inherits Sage200.Browses.CodeAndNameItemsBrowse

        Public Sub New()
            MyBase.New(New Sage200.Browses.CodeAndNameBrowseDTO(True, True, "Credit Position Value", "Default", "Credit Positions"))
        End Sub

        Public Property TraderAPI As Prilelia.Sage200.Finance.Types.ITraderAPI

        Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Return TraderAPI.GetCreditPosition()
        End Function
    End Class

    Public Class CostCentres
        Inherits Sage200.Browses.NL.CostCentres

        Public Property TraderAPI As Prilelia.Sage200.Finance.Types.ITraderAPI

        Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Return TraderAPI.GetCostCentres()
        End Function
    End Class

    Public Class Departments(Of TDTO As {Prilelia.Sage200.Finance.Server.Types.TraderDTO})
        Inherits Sage200.Browses.NL.Departments


        Public Property TraderAPI As Prilelia.Sage200.Finance.Types.ITraderAPI(Of TDTO)

        ''' <summary>
        ''' Writes the chosen code into the Department part of the trader's DefaultNominalCode, at
        ''' row useIndex, for the TDTO sheet mapping.
        ''' </summary>
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As Prilelia.DTO.Base.CodeAndNameDTO)
            Me.SpreadsheetIOAPI.PutValue(Of TDTO)(useIndex, Function(x) x.DefaultNominalCode.Department, resultSet.Code)
        End Sub

        Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Dim data As IList(Of Prilelia.DTO.Base.CodeAndNameDTO) = TraderAPI.GetDepartments()
            Return data
        End Function

    End Class


#Region "deprecated"

    ''' <summary>
    ''' Customer browse driven by delegates for its data and metadata; each of the three
    ''' constructors passes its arguments straight to the base.
    ''' </summary>
    Public Class CustomersBrowse
        Inherits Prilelia.Excelerator.Shared.BrowseMetadataFeedBased(Of Prilelia.Sage200.Finance.Types.Browse.ActiveBrowseGetDataArgs)

        Public Sub New(getDataFunc As Func(Of Prilelia.DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                        metadataFunc As Func(Of IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)),
                        getFastSelDataFunc As Func(Of Prilelia.DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                        getAllSelDataFunc As Func(Of Prilelia.DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                        ifAllMethodToInvoke As Action(Of Prilelia.Excelerator.UI.ViewModels.BasicBrowseViewModel, Integer),
                        settingsService As Prilelia.DTO.Base.Interfaces.ISettingsService,
                        settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, settingsService, settingsFileName)
        End Sub
        Public Sub New(getDataFunc As Func(Of Prilelia.DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       metadataFunc As Func(Of IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)),
                       settingsService As Prilelia.DTO.Base.Interfaces.ISettingsService,
                       settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)
        End Sub
        Public Sub New(getDataFunc As Func(Of Prilelia.DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       metadataFunc As Func(Of IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)),
                       getSelDataFunc As Func(Of Prilelia.DTO.Base.Models.BrowseGetDataArgs, List(Of Object)),
                       settingsService As Prilelia.DTO.Base.Interfaces.ISettingsService,
                       settingsFileName As String)
            MyBase.New(getDataFunc, metadataFunc, getSelDataFunc, settingsService, settingsFileName)
        End Sub


        Public Property ShowInactive As Boolean

        Protected Overrides Sub InitialiseViewModel()
            MyBase.InitialiseViewModel()

            ' The lambda reads ShowInactive each time it builds request arguments rather than
            ' capturing it once, so changes made after initialisation still affect later data
            ' requests; justFields limits which fields are fetched.
            _viewModel.CreateBrowseDataArgs = Function(justFields As List(Of String))
                                                  Return New Prilelia.Sage200.Finance.Types.Browse.ActiveBrowseGetDataArgs(ShowInactive,
                                                                                                                        justFields)
                                              End Function
            _viewModel.Caption = "Customers..."
        End Sub

        Protected Overrides ReadOnly Property MandatoryFields As List(Of String)
            Get
                ' Customer reference, name and short name are appended to the base mandatory
                ' fields, so those three are always requested whatever the user selects.
                Dim defaults = MyBase.MandatoryFields
                defaults.AddRange({Prilelia.Sage200.Finance.Server.Types.BrowseSchema.CustomerSchema.Reference,
                                   Prilelia.Sage200.Finance.Server.Types.BrowseSchema.CustomerSchema.Name,
                                   Prilelia.Sage200.Finance.Server.Types.BrowseSchema.CustomerSchema.ShortName})
                Return defaults
            End Get
        End Property

        Protected Overrides Function SetDefaultFields(allFields As IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)) As IDictionary(Of String, Integer)
            ' Maps field names to default column positions 1 to 9; SetDefaultFieldsToList applies
            ' them against the available metadata, so each key has to match a metadata field name
            ' to have any effect.
            Dim defaults = New Dictionary(Of String, Integer) From {
                {"CustomerAccountNumber", 1},
                {"CustomerAccountName", 2},
                {"CustomerAccountShortName", 3},
                {"AddressLine1", 4},
                {"AddressLine2", 5},
                {"AddressLine3", 6},
                {"AddressLine4", 7},
                {"PostCode", 8},
                {"AccountIsOnHold", 9}
            }

            Return MyBase.SetDefaultFieldsToList(allFields, defaults)
        End Function

        ''' <summary>
        ''' Set to False, so selecting a row does not remove it from the browse.
        ''' </summary>
        Protected Overrides ReadOnly Property RemoveOnSelected As Boolean = False
    End Class

#End Region

End Namespace


Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Ledger

    ''' <summary>
    ''' Single-selection browse over supplier or customer accounts. The trader type passed to the
    ''' constructor chooses the metadata, the data call and the key prefix. CopyResult then writes
    ''' the account reference, short name and name of the chosen row into the THeader columns.
    ''' </summary>
    Public Class LedgerAccountBrowse(Of THeader As Prilelia.Sage200.Finance.Server.Types.LedgerDTO,
         TDetail As Prilelia.Sage200.Finance.Server.Types.LedgerDetailDTO)
        Inherits Prilelia.Excelerator.Sage200.Shared.Browse.BrowseWithSelectedFieldsBase


        Public Property BrowseMetadataProvider As Prilelia.Sage200.Finance.Types.BrowseMetadata.IBrowseMetadataProvider

        Public Property LedgerInvoiceAPI As Prilelia.Sage200.Finance.Types.ILedgerInvoiceAPI(Of THeader)


        ''' <summary>
        ''' Either "Supplier" or "Customer", chosen in the constructor; CopyResult prepends it to
        ''' build keys such as "CustomerAccountNumber". It is left unassigned for any other trader
        ''' type.
        ''' </summary>
        Private ReadOnly _prefix As String

        Private ReadOnly _traderType As EnumTraderType

        ''' <summary>
        ''' The default nominal account, cost centre and department are always fetched in addition
        ''' to the fields the user selects.
        ''' </summary>
        Protected Overrides ReadOnly Property AdditionalMandatoryFields As IEnumerable(Of String)
            Get
                Return New String() {"DefaultNominalAccountNumber",
                                     "DefaultNominalCostCentre",
                                     "DefaultNominalDepartment"}
            End Get
        End Property

        Protected Overrides Sub CopyResult(rowIndex As Integer, selectedItem As IDictionary(Of String, Object))
            ' The selected row must contain the prefixed keys; for suppliers,
            ' "SupplierAccountNumber" goes to AccountReference, "SupplierAccountShortName" to
            ' ShortName and "SupplierAccountName" to Name. A missing key makes the dictionary
            ' indexer throw KeyNotFoundException.
            MyBase.SpreadsheetIOAPI.PutValue(Of THeader)(rowIndex, Function(x) x.AccountReference, MyBase.ConvertToString(selectedItem(_prefix + "AccountNumber")))

            MyBase.SpreadsheetIOAPI.PutValue(Of THeader)(rowIndex, Function(x) x.ShortName, MyBase.ConvertToString(selectedItem(_prefix + "AccountShortName")))

            MyBase.SpreadsheetIOAPI.PutValue(Of THeader)(rowIndex, Function(x) x.Name, MyBase.ConvertToString(selectedItem(_prefix + "AccountName")))

        End Sub

        Public Sub New(traderType As EnumTraderType)
            _traderType = traderType

            Select Case _traderType
                Case EnumTraderType.Suppliers
                    _prefix = "Supplier"
                Case EnumTraderType.Customers
                    _prefix = "Customer"
            End Select

            ' Only one account can be chosen, matching CopyResult, which writes a single account
            ' into the row.
            MyBase.IsMultiSelectionAllowed = False
        End Sub

        Protected Overrides Function GetAvailableFields() As IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)
            ' Any trader type other than Suppliers falls through to customer metadata, whereas
            ' GetData returns Nothing for types other than the two handled ones.
            If _traderType = EnumTraderType.Suppliers Then
                Return Me.BrowseMetadataProvider.GetSupplierMetadata()

            Else
                Return Me.BrowseMetadataProvider.GetCustomerMetadata()

            End If
        End Function

        Protected Overrides Function GetData(fields As IEnumerable(Of String)) As System.Collections.Generic.IEnumerable(Of System.Collections.Generic.IDictionary(Of String, String))

            Select Case _traderType
                Case EnumTraderType.Suppliers
                    ' Both branches pass False together with the requested field list to the API,
                    ' then convert the returned records into string dictionaries keyed by field
                    ' name.
                    Return MyBase.ConvertToDictionary(Me.LedgerInvoiceAPI.GetSuppliersByFields(False, fields))
                Case EnumTraderType.Customers
                    Return MyBase.ConvertToDictionary(Me.LedgerInvoiceAPI.GetCustomersByFields(False, fields))
            End Select

            ' Reached only when the trader type is neither Suppliers nor Customers.
            Return Nothing
        End Function

        Protected Overrides Function GetTitle() As String
            ' The browse title is the enum's description text for the chosen trader type.
            Return EnumHelper.GetDescription(_traderType)
        End Function
    End Class


    ''' <summary>
    ''' Cost-centre pick-list for ledger lines. Unlike the header browse, it writes into the detail
    ''' type, so TDetail decides which sheet columns receive the code.
    ''' </summary>
    Public Class CostCentres(Of TDetail As Prilelia.Sage200.Finance.Server.Types.LedgerDetailDTO,
         THeader As Prilelia.Sage200.Finance.Server.Types.LedgerDTO)
        Inherits Sage200.Browses.NL.CostCentres

        Public Property LedgerInvoiceAPI As Prilelia.Sage200.Finance.Types.ILedgerInvoiceAPI(Of THeader)


        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As Prilelia.DTO.Base.CodeAndNameDTO)
            ' The chosen cost-centre code goes into the detail line's NominalAccountDTO.CostCentre
            ' at row useIndex.
            Me.SpreadsheetIOAPI.PutValue(Of TDetail)(useIndex, Function(x) x.NominalAccountDTO.CostCentre, resultSet.Code)
        End Sub

        Protected Overrides Function GetData() As IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            ' Cost centres come from the ledger invoice API rather than TraderAPI, so
            ' LedgerInvoiceAPI must be assigned before the browse loads.
            Return Me.LedgerInvoiceAPI.GetCostCentres()

        End Function


    End Class

End Namespace
