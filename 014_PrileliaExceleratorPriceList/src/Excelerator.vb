' Reads customer (SOP) and supplier (POP) price lists from defined sheet ranges into a
' PriceListArrayMainDTO, lets the user pick which lists to save or download, and writes downloaded
' lists back onto the sheet. Range definitions depend on option values, so DefineRanges runs
' before validation, clearing and browsing. BeforeLoadMetaData feeds the configured list sizes
' into the metadata source before metadata is read. PriceListLoader and PriceListToSheet are
' created on first use from the current range status, spreadsheet IO and cached metadata, and are
' then reused. The price list API is put into Excelerator mode in the constructor and again
' whenever it is replaced.
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.MetaData.Attributes
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.IxleVo.Finance.Types.PriceList.Views
Imports Prilelia.Excelerator
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Controls.Interfaces
Imports System.Collections.ObjectModel

Public Class Excelerator
    Inherits IxleVo.TransactionsExceleratorBase

    ''' <summary>
    ''' Option key that chooses V1-format ranges; its value is passed as the second argument to
    ''' DefineRanges.
    ''' </summary>
    Private Const V1FormatRangesKeyName = "PriceListUseV1FormatRanges"

    ''' <summary>
    ''' Option keys for how many customer and supplier price lists the sheet holds; GetOptions gives
    ''' both a default of 20, and BeforeLoadMetaData reads them.
    ''' </summary>
    Private Const SopPriceListSize = "CustomerPriceListSize"
    Private Const PopPriceListSize = "SupplierPriceListSize"

    ''' <summary>
    ''' Registers property metadata for the SOP and POP main, list and detail DTO types once, before
    ''' any instance uses them.
    ''' </summary>
    Shared Sub New()
        Cache.CacheProperty(GetType(PriceListSOPMainDTO))
        Cache.CacheProperty(GetType(PriceListSOPDTO))
        Cache.CacheProperty(GetType(PriceListSOPDetailDTO))
        Cache.CacheProperty(GetType(PriceListPOPMainDTO))
        Cache.CacheProperty(GetType(PriceListPOPDTO))
        Cache.CacheProperty(GetType(PriceListPOPDetailDTO))
    End Sub

    ''' <summary>
    ''' Passes the API to the base class and keeps it in the WithEvents field; the licensing flag is
    ''' set only when the API also implements ILicencingAPI, and is skipped without error otherwise.
    ''' </summary>
    Sub New(priceListApi As IPriceListAPI)
        MyBase.New(priceListApi)
        _priceListApi = priceListApi


        'For excelerator we always set is excelerator to true
        Dim licensed = TryCast(_priceListApi, ILicencingAPI)
        If licensed IsNot Nothing Then
            licensed.IsExcelerator = True
        End If
    End Sub

    Private WithEvents _priceListApi As IPriceListAPI

    ''' <summary>
    ''' Must be assigned before metadata loads, because BeforeLoadMetaData writes the list counts
    ''' into it.
    ''' </summary>
    Public Property PriceListExcelMetaDataSource As PriceListExcelMetaDataSource

    ''' <summary>
    ''' Supplies the browse lists for selection and fetches full SOP/POP lists on download; it must
    ''' be set before DownloadPriceListInformation or GetSelectedPriceList runs.
    ''' </summary>
    Property FinanceBrowseAPI As IPriceListBrowseAPI

    ''' <summary>
    ''' Access to the Price API
    ''' </summary>
    Public Property PriceListApi As IPriceListAPI
        Get
            Return _priceListApi
        End Get
        Set(value As IPriceListAPI)
            ' Replacing the API repeats the constructor's licensing step, so the new instance is
            ' also in Excelerator mode.
            _priceListApi = value

            Dim licensed = TryCast(_priceListApi, ILicencingAPI)
            If licensed IsNot Nothing Then
                licensed.IsExcelerator = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' DefineRanges runs first so that the ranges cleared match the current options.
    ''' </summary>
    Private Sub InternalClearAllRanges()
        DefineRanges()
        SpreadsheetIOAPI.ClearAllRanges(False)
    End Sub

    ''' <summary>
    ''' Yes is the default button; callers go on only when the result is Yes.
    ''' </summary>
    Private Function ClearRangeMessage() As System.Windows.Forms.DialogResult
        Return CustomMessage.ShowMessage("Do you want to clear range(s)?", "Confirmation...", System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button1)
    End Function

    Public Overrides Function GetOptions() As System.Collections.Generic.List(Of Configuration.ApplicationElement)
        MyBase.GetOptions()
        Dim options = MyBase.GetOptions
        ' Sizes are stored as strings but typed Integer so that GetIntegerValue can read them
        ' back.
        options.Add(New ApplicationElement() With {.Description = "Customer Price List Size", .Key = SopPriceListSize, .KeyValue = 20.ToString, .ValueType = Types.Configuration.OptionValueType.Integer})
        options.Add(New ApplicationElement() With {.Description = "Supplier Price List Size", .Key = PopPriceListSize, .KeyValue = 20.ToString, .ValueType = Types.Configuration.OptionValueType.Integer})

        ' Both range-format flags have system scope; DefineRanges honours "UseOldRangeFormat" only
        ' when SupportPreviousRanges is true, unless ForcePreviousRanges is set.
        options.Add(New ApplicationElement() With {.Description = "Use V1 Format Ranges", .Key = V1FormatRangesKeyName, .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})
        options.Add(New ApplicationElement() With {.Description = "Old Format Ranges", .Key = "UseOldRangeFormat", .ValueType = Types.Configuration.OptionValueType.Boolean, .Scope = Types.Configuration.OptionScopeEnum.System})

        Return options
    End Function

    ''' <summary>
    ''' By this point we should know the size of the sop/pop price list so we can set this up before reading
    ''' </summary>
    Protected Overrides Sub BeforeLoadMetaData()
        ' With the defaults, both counts become 20, so metadata is built for 20 customer lists and
        ' 20 supplier lists.
        PriceListExcelMetaDataSource.NumberOfSOPPriceList = OptionsConfigurationProvider.GetIntegerValue(SopPriceListSize)
        PriceListExcelMetaDataSource.NumberOfPOPPriceList = OptionsConfigurationProvider.GetIntegerValue(PopPriceListSize)
    End Sub

    Protected Overrides Function InternalEnterOptions() As Boolean
        ' Sizes are read before the base options dialog, so a change can be detected after it
        ' closes.
        Dim currentSOPSize = OptionsConfigurationProvider.GetIntegerValue(SopPriceListSize)
        Dim currentPOPSize = OptionsConfigurationProvider.GetIntegerValue(PopPriceListSize)
        InternalEnterOptions = MyBase.InternalEnterOptions()

        'if the size has changed
        If (currentSOPSize <> OptionsConfigurationProvider.GetIntegerValue(SopPriceListSize) OrElse currentPOPSize <> OptionsConfigurationProvider.GetIntegerValue(PopPriceListSize)) Then

            'clear out the metadata and re-create it next time we try.
            ExcelMetaDataCache.ClearCache()
            ' After a size change, the cached metadata and range status no longer fit the sheet
            ' layout, so both are reset and the ranges redefined. For example, changing the
            ' customer size from 20 to 30 triggers this, while changing only other options does
            ' not.
            RangeGroupStatusCache.ResetRangeStatus()
            DefineRanges()
        End If
    End Function

    ''' <summary>
    ''' Builds one selectable entry for each non-blank SOP and POP list name on the sheet, and shows
    ''' the selector only when there is at least one entry. The selector edits the entries in place,
    ''' and the result holds the SOP entries first, then the POP ones. A Nothing dto gives an empty
    ''' result and no dialog.
    ''' </summary>
    Private Function GetSelectedPriceList(dto As PriceListArrayMainDTO, frmTitle As String, isDownloadMode As Boolean) As IEnumerable(Of PriceListDownload)
        Dim posSel As New List(Of PriceListDownload)
        Dim popSel As New List(Of PriceListDownload)
        If dto IsNot Nothing Then
            ' Browse data is fetched once per mode and copied into a new collection for each
            ' entry.
            Dim sopPriceList As List(Of PriceListBrowseDTO) = FinanceBrowseAPI.GetDataForBrowse(EnumPriceListMode.SOP)
            posSel.AddRange(dto.PriceListSOP.PriceListSOPList.Where(Function(s) Not String.IsNullOrWhiteSpace(s.PriceList)).Select(Function(s) New PriceListDownload With {.Name = s.PriceList, .PriceListMode = EnumPriceListMode.SOP, .Description = s.PriceListDescription, .IsSelected = True, .SOPPriceList = New ObservableCollection(Of PriceListBrowseDTO)(sopPriceList), .IsDownloadMode = isDownloadMode}))
            Dim popPriceList As List(Of PriceListBrowseDTO) = FinanceBrowseAPI.GetDataForBrowse(EnumPriceListMode.POP)
            popSel.AddRange(dto.PriceListPOP.PriceListPOPList.Where(Function(s) Not String.IsNullOrWhiteSpace(s.PriceList)).Select(Function(s) New PriceListDownload With {.Name = s.PriceList, .PriceListMode = EnumPriceListMode.POP, .Description = s.PriceListDescription, .Account = s.Account, .IsSelected = True, .POPPriceList = New ObservableCollection(Of PriceListBrowseDTO)(popPriceList), .IsDownloadMode = isDownloadMode}))
        End If

        If posSel.Count > 0 OrElse popSel.Count > 0 Then
            Dim ps As New PriceListDownloadSelectorForm
            ps.ShowPriceListSelector(posSel, popSel, frmTitle)
        End If

        posSel.AddRange(popSel)
        Return posSel
    End Function

    ''' <summary>
    ''' When the sheet already names lists, the user picks among them; otherwise the user picks a
    ''' mode and browses the server lists. On either path nothing is written unless at least one
    ''' item is selected and the clear prompt is answered Yes. All ranges are then cleared before
    ''' writing.
    ''' </summary>
    Public Sub DownloadPriceListInformation()
        ValidateRanges()
        ' False reads only the list headers without detail rows, which is enough to learn the
        ' names.
        Dim priceListArrayMainDTO = LoadDtoFromSheet(False)

        Dim all = GetSelectedPriceList(priceListArrayMainDTO, "Select price list(s) to download", True)

        ' Initialized before any early return, so the writer is prepared on every path.
        PriceListToSheet.Initialize()

        Dim sopList As New List(Of PriceListSOPDTO)
        Dim popList As New List(Of PriceListPOPDTO)

        If all.Count > 0 Then
            ' OrElse short-circuits, so the prompt appears only when something is selected;
            ' returning here leaves the sheet untouched.
            If all.Where(Function(p) p.IsSelected).Count = 0 OrElse ClearRangeMessage() <> System.Windows.Forms.DialogResult.Yes Then
                Return
            Else
                InternalClearAllRanges()
            End If

            ' Each selected entry's chosen browse item supplies the code to fetch, and POP fetches
            ' also need the account.
            For Each item In all.Where(Function(p) p.IsSelected And p.PriceListType = "SOP")
                sopList.Add(FinanceBrowseAPI.GetSOPData(item.SelectedPriceListItem.Code)) 'loads a price list into SOP list (specific price list as opposed to summary)
            Next

            For Each item In all.Where(Function(p) p.IsSelected And p.PriceListType = "POP")
                popList.Add(FinanceBrowseAPI.GetPOPData(item.SelectedPriceListItem.Account, item.SelectedPriceListItem.Code)) 'loads a price list into POP list (specific price list as opposed to summary)
            Next


        Else

            ' The sheet names no lists, so the mode comes from which range groups are defined.
            Dim priceListDtoDownload As New PriceListArrayMainDTO
            Dim download As New Download(CreateBrowseParams()) With {.FinanceBrowseAPI = FinanceBrowseAPI}

            DefineRanges()
            ' Groups by the first dotted segment of each range property name; for example, a name
            ' of the form "PriceListSOP.X" gives the key "PriceListSOP" and sets the SOP flag.
            Dim sopRangeGroupNames As Boolean = RangeGroupStatus.StatusList.GroupBy(Function(r) r.PropertyName.Name.Split(CChar(".")).First()).Any(Function(g) g.Key.StartsWith("PriceListSOP"))
            Dim popRangeGroupNames As Boolean = RangeGroupStatus.StatusList.GroupBy(Function(r) r.PropertyName.Name.Split(CChar(".")).First()).Any(Function(g) g.Key.StartsWith("PriceListPOP"))

            Dim priceListMode As EnumPriceListMode?
            ' With both kinds of range, the user chooses. Closing the browse without a choice
            ' leaves the mode empty, so the method returns below. Any selected value other than
            ' the sales option maps to POP.
            If popRangeGroupNames And sopRangeGroupNames Then
                Dim sb As New SelectBrowse(CreateBrowseParams())
                sb.browseOptions.Add(New ProductBrowseOptionDTO With {.BrowseOption = "Sales Order Price List"})
                sb.browseOptions.Add(New ProductBrowseOptionDTO With {.BrowseOption = "Purchase Order Price List"})
                sb.DisplayBrowse()

                If Not String.IsNullOrWhiteSpace(sb.SelectedValue) Then
                    If sb.SelectedValue = "Sales Order Price List" Then
                        priceListMode = EnumPriceListMode.SOP
                    Else
                        priceListMode = EnumPriceListMode.POP
                    End If
                End If
            ElseIf popRangeGroupNames Then
                priceListMode = EnumPriceListMode.POP
            ElseIf sopRangeGroupNames Then
                priceListMode = EnumPriceListMode.SOP
            End If

            If Not priceListMode.HasValue Then
                Return
            End If

            If (priceListMode = EnumPriceListMode.SOP) Then
                download.BrowseMode = EnumPriceListMode.SOP
                download.DisplayBrowse()
                'for each of the selected items we add to a SOPpricelist list and save
                If download.SelectedItems.Count = 0 OrElse ClearRangeMessage() <> System.Windows.Forms.DialogResult.Yes Then
                    Return
                Else
                    InternalClearAllRanges()
                End If

                ' Selected items are read by zero-based index in selection order, and that order
                ' becomes their order on the sheet.
                For no = 1 To download.SelectedItems.Count
                    sopList.Add(FinanceBrowseAPI.GetSOPData(download.SelectedItems(no - 1).Code)) 'loads a price list into SOP list (specific price list as opposed to summary)
                Next
            ElseIf (priceListMode = EnumPriceListMode.POP) Then
                download.BrowseMode = EnumPriceListMode.POP
                download.DisplayBrowse()
                'for each of the selected items we add to a POPpricelist list and save
                If download.SelectedItems.Count = 0 OrElse ClearRangeMessage() <> System.Windows.Forms.DialogResult.Yes Then
                    Return
                Else
                    InternalClearAllRanges()
                End If

                For no = 1 To download.SelectedItems.Count
                    Dim item As PriceListBrowseDTO = download.SelectedItems(no - 1)

                    popList.Add(FinanceBrowseAPI.GetPOPData(item.Account, item.Code)) 'loads a price list into POP list (specific price list as opposed to summary)
                Next
            End If
        End If

        PutPricelistItemsOnTheSheet(sopList, popList)
    End Sub

    ''' <summary>
    ''' MergedItems receives both complete lists before any single list is written. Each list is
    ''' then placed at a one-based position taken from its index in its own list; for example, the
    ''' second SOP list goes to position 2.
    ''' </summary>
    Private Sub PutPricelistItemsOnTheSheet(sopItems As List(Of PriceListSOPDTO), popItems As List(Of PriceListPOPDTO))
        PriceListToSheet.MergedItems(sopItems, popItems) 'temp to allow metadata to do this

        sopItems.ForEach(Sub(p)
                             PriceListToSheet.PutSOPPriceListOnSheet(p, sopItems.IndexOf(p) + 1)
                         End Sub)

        popItems.ForEach(Sub(p)
                             PriceListToSheet.PutPOPPriceListOnSheet(p, popItems.IndexOf(p) + 1)
                         End Sub)
    End Sub

    Protected Overrides Function SavedMessage2(result As DTO.Base.Core.IMainBusinessObject) As String
            Return "Price List saved"
    End Function

    Protected Overrides Function SavedMessage(result As DTO.Base.Core.IMainBusinessObject) As String
            Return "Saved"
    End Function

    Protected Overrides ReadOnly Property HelpFileName As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides ReadOnly Property ProgramName As String
        Get
            Return "PriceListExcelerator"
        End Get
    End Property

    Public ReadOnly Property VersionDescription As String
        Get
            ' Builds "name: major.minor.build", leaving out the revision number.
            Return My.Application.Info.AssemblyName & ": " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." &
                   My.Application.Info.Version.Build
        End Get
    End Property

    Public Function AddBrowseWorkbookOpen() As Boolean
        Return False
    End Function

    Sub About()
    End Sub

    Protected Overrides Sub AddExcelMetaData(metadata As Prilelia.API.Types.MetaData.MetaDataDefinition)
    End Sub

    ''' <summary>
    ''' InitializeBeforeLoad must run before the loader reads; populateDetails decides whether
    ''' detail rows are read as well.
    ''' </summary>
    Private Function LoadDtoFromSheet(populateDetails As Boolean) As PriceListArrayMainDTO
        Dim result As New PriceListArrayMainDTO
        SpreadsheetIOAPI.InitializeBeforeLoad()
        result.PriceListSOP = PriceListLoader.PopulateSOPDTO(populateDetails)
        result.PriceListPOP = PriceListLoader.PopulatePOPDto(populateDetails)

        Return result
    End Function

    ''' <summary>
    ''' Reads the whole sheet, details included, into the DTO to be saved. Outside validation mode
    ''' the user chooses which lists to keep, and Nothing is returned when none is selected. The
    ''' Finally block hides the progress indicator on every exit path.
    ''' </summary>
    Protected Overrides Function LoadSheet() As DTO.Base.Core.IMainBusinessObject
        ValidateRanges()
        ShowProgress("Loading data")

        Try
            ' create DTO and popultate with the tempalte from the metadata
            Dim priceListArrayMainDTO = LoadDtoFromSheet(True)

            'When in the UAT we offer them a chance to choose which priceLists to save so here we will remove any price
            'lists that are not required
            If Not IsValidationMode Then
                ' Hidden before the selector dialog opens so it does not stay over the dialog.
                HideProgress()

                Dim sel = GetSelectedPriceList(priceListArrayMainDTO, "Select price list(s) to save", False)

                If sel.Where(Function(d) d.IsSelected).Count = 0 Then
                    Return Nothing
                End If

                ' Unselected SOP lists are removed by name alone, but POP lists by account and
                ' name together; for example, deselecting list A for account 1 keeps list A for
                ' account 2.
                Dim notSel = sel.Where(Function(d) Not d.IsSelected)

                If notSel.Count > 0 Then
                    Dim sopToRemove = notSel.Where(Function(d) d.PriceListType = "SOP").Select(Function(d) d.Name)

                    priceListArrayMainDTO.PriceListSOP.PriceListSOPList.RemoveAll(Function(p) sopToRemove.Contains(p.PriceList))

                    'To remove the POP items we need to check account and name
                    priceListArrayMainDTO.PriceListPOP.PriceListPOPList.RemoveAll(Function(d) notSel.Where(Function(p) p.PriceListType = "POP").Any(Function(n) n.Account = d.Account And n.Name = d.PriceList))

                End If
            End If

            Return priceListArrayMainDTO
        Catch ex As Exception
            Throw
        Finally
            HideProgress()
        End Try
    End Function

    Private _BusinessDTO As DTO.Base.Core.IMainBusinessObject

    ''' <summary>
    ''' Plain storage for the base class's current business object.
    ''' </summary>
    Protected Overrides Property BusinessDTO As DTO.Base.Core.IMainBusinessObject
        Get
            Return _BusinessDTO
        End Get
        Set(value As DTO.Base.Core.IMainBusinessObject)
            _BusinessDTO = value
        End Set
    End Property


    Dim _keyRangeName As String
    ''' <summary>
    ''' Computed once from the ProductServiceCode property path of PriceListArrayMainDTO, then
    ''' cached.
    ''' </summary>
    Overrides ReadOnly Property KeyRangeName As String
        Get
            If _keyRangeName Is Nothing Then
                _keyRangeName = MetaData.Utils.GetFullPropertyName(Of PriceListArrayMainDTO)(Function(x) x.ProductServiceCode)
            End If
            Return _keyRangeName
        End Get
    End Property

    ''' <summary>
    ''' Ranges are redefined first so that validation checks the ones that match the current
    ''' options.
    ''' </summary>
    Public Overrides Function ValidateRanges() As IList(Of ErrorMessageDTO)
        DefineRanges()

        Return MyBase.ValidateRanges()
    End Function

    Public Overrides Sub DefineRanges()
        ' The first argument selects previous-format ranges when they are forced, or when they are
        ' supported and "UseOldRangeFormat" is on; the second is the V1 option.
        DefineRanges(ForcePreviousRanges OrElse (SupportPreviousRanges AndAlso OptionsConfigurationProvider.GetBooleanValue("UseOldRangeFormat")), OptionsConfigurationProvider.GetBooleanValue(V1FormatRangesKeyName))
    End Sub

    ''' <summary>
    ''' The server saves every list of the batch in one transaction and marks none of them: a batch
    ''' that holds lists and came back without errors was saved.
    ''' </summary>
    Protected Overrides Function CheckIfAnySaved(data As MainBusinessDTO) As Boolean
        ' The result depends only on whether the batch has content, not on any flag for a single
        ' list.
        Return Not data.IsEmpty()
    End Function

    ''' <summary>
    ''' Left empty, so the sheet is not changed after a save.
    ''' </summary>
    Protected Overrides Sub UpdateSheetAfterSave(batchDto As DTO.Base.Core.IMainBusinessObject)

    End Sub

    Private _priceListLoader As PriceListLoader

    ''' <summary>
    ''' Built once, with the range status and metadata present at first use; later resets of the
    ''' metadata cache or range status do not rebuild it.
    ''' </summary>
    Private ReadOnly Property PriceListLoader As PriceListLoader
        Get
            If _priceListLoader Is Nothing Then
                _priceListLoader = New PriceListLoader(RangeGroupStatus, SpreadsheetIO, ExcelMetaDataCache.GetData(), SpreadsheetIOAPI)
            End If
            Return _priceListLoader
        End Get
    End Property

    Private _priceListToSheet As PriceListToSheet

    ''' <summary>
    ''' Built once, like the loader, from the range status and metadata present at first use, and
    ''' shared by every later download.
    ''' </summary>
    Private ReadOnly Property PriceListToSheet As PriceListToSheet
        Get
            If _priceListToSheet Is Nothing Then
                _priceListToSheet = New PriceListToSheet(RangeGroupStatus, SpreadsheetIO, ExcelMetaDataCache.GetData(), SpreadsheetIOAPI)
            End If
            Return _priceListToSheet
        End Get
    End Property

End Class
