' Runs a modal browse-and-select dialog and also acts as the data service its view model is given
' as BrowseService. DisplayBrowse passes the optional BeforeDisplay gate, configures a fresh view
' model, passes the optional AfterViewModelInitialise gate and shows the form; after it closes it
' records Result and NoDataFound. On Yes it raises BeforePopulate and, unless a handler cancels,
' calls InternalCopyResults. The service side loads and saves TSettings through
' BrowseSettingsService and fetches rows through the GetSourceData and GetSelectedDataFunc
' delegates. It builds field metadata from the fields a derived class supplies, marks mandatory
' fields and numbers visible fields from 1 with mandatory ones first.
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.Plugin.Types
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Excelerator.UI.Views
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf.ViewModels

Namespace Prilelia.Excelerator.[Shared].BrowseCore

    ''' <summary>
    ''' TSettings needs a parameterless constructor so CreateSettingsInstance can create an empty
    ''' settings object of the derived class's own type.
    ''' </summary>
    Public MustInherit Class NewBrowseBase(Of TSettings As {New, BrowseSettings})
        Implements IBrowseService, IBrowseBase
        ''' <summary>
        ''' Only the second constructor assigns this, so after the parameterless one it stays
        ''' Nothing until set, and SaveSettings and GetSettings depend on it.
        ''' </summary>
        Public Property BrowseSettingsService As ISettingsService
        Public Property Caption As String

        ''' <summary>
        ''' The default name is the runtime type name plus ".json", so a derived class
        ''' CustomerBrowse reads and writes CustomerBrowse.json and each subclass gets its own file
        ''' unless this is overridden.
        ''' </summary>
        Protected Overridable ReadOnly Property SettingsFileName As String
            Get
                Return Me.GetType().Name & FileNamePostFix
            End Get
        End Property

        Protected ReadOnly Property FileNamePostFix As String = ".json"

        Public Property EnteredValue As String Implements IBrowseBase.EnteredValue

        Public Property DontFilterIfOneFound As Boolean Implements IBrowseBase.DontFilterIfOneFound

        Public Property IsFastEntry As Boolean Implements IBrowseBase.IsFastEntry

        Public Property UseMultiSelection As Boolean Implements IBrowseBase.UseMultiSelection

        ''' <summary>
        ''' InternalCopyResults invokes this with the view model and the fixed index 1 after a
        ''' confirmed selection.
        ''' </summary>
        Public Property OnSelectedMethodToInvoke As Action(Of BasicBrowseViewModel, Integer) Implements IBrowseBase.OnSelectedMethodToInvoke

        ''' <summary>
        ''' Both constructors point this at SetDefaultFields, and GetDefaultVisibleFields calls it;
        ''' a derived class can replace it, for example with a lambda over SetDefaultFieldsToList.
        ''' </summary>
        Protected Property SetDefaultFieldsFunc As Func(Of IEnumerable(Of BrowseMetadata), IDictionary(Of String, Integer))

        ''' <summary>
        ''' Copy of the fields the view model reported as selected, taken after a Yes result;
        ''' Nothing when the view model reported none.
        ''' </summary>
        Protected CurrentVisibleFields As List(Of String)

        ''' <summary>
        ''' Takes item 0 of the row object and converts it with CStr; rows whose key is not the
        ''' first item need an override.
        ''' </summary>
        Protected Overridable Function PrimaryColumnValue(dto As Object) As String
            Return CStr(CType(dto, IEnumerable)(0))
        End Function

        ''' <summary>
        ''' Read-only to callers; DisplayBrowse writes it through the _Result backing field once the
        ''' dialog closes.
        ''' </summary>
        Public ReadOnly Property Result As MessageBoxWindowResult Implements IBrowseBase.Result

        ''' <summary>
        ''' Replaced on every DisplayBrowse call; callers see it through ViewModel, which is Nothing
        ''' before the first display.
        ''' </summary>
        Protected _viewModel As BasicBrowseViewModel = Nothing

        ''' <summary>
        ''' When set, InitialiseViewModel gives the view model this delegate in place of the
        ''' overridable GetRequiredFields.
        ''' </summary>
        Public Property OverrideGetRequiredFields As Func(Of List(Of String)) = Nothing

        ''' <summary>
        ''' Re-raised from the view model's event of the same name through
        ''' OnBeforeSelectedDataRetrieved, which InitialiseViewModel wires up.
        ''' </summary>
        Public Event BeforeSelectedDataRetrieved(ByRef arg As DownloadArgument)

        ''' <summary>
        ''' Raised after a Yes result with the selected rows in Parameters; a handler that sets
        ''' Cancel to True stops InternalCopyResults.
        ''' </summary>
        Public Event BeforePopulate(ByRef arg As DownloadArgument)

        ''' <summary>
        ''' Both values default to False and are copied into the view model by InitialiseViewModel.
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultMultiSelection As Boolean

        Protected Overridable ReadOnly Property RemoveOnSelected As Boolean

        ''' <summary>
        ''' Default is TRUE (allow multiselection).  Delegate will return TRUE or FALSE
        ''' to override this.
        ''' </summary>
        ''' <returns></returns>
        Public Property UseMultiSelectionDelegate As Func(Of Boolean) = Nothing


        ''' <summary>
        ''' Set from the view model after the dialog closes, like Result.
        ''' </summary>
        Public ReadOnly Property NoDataFound As Boolean Implements IBrowseBase.NoDataFound

        ''' <summary>
        ''' Return boolean value - if FALSE then screen (maybe some) will not render
        ''' </summary>
        Public Property BeforeDisplay As Func(Of IBrowse, Boolean)

        ''' <summary>
        ''' Return boolean value - if FALSE then screen will not render...
        ''' </summary>
        Public Property AfterViewModelInitialise As Func(Of IBrowse, Boolean) Implements IBrowseBase.AfterViewModelInitialise

        Public ReadOnly Property ViewModel As BasicBrowseViewModel
            Get
                Return _viewModel
            End Get
        End Property
        ''' <summary>
        ''' Uses ViewModelFactory, so derived classes can supply a specialised view model without
        ''' changing the display flow.
        ''' </summary>
        Public Sub DisplayBrowse() Implements IBrowseBase.DisplayBrowse
            DisplayBrowse(ViewModelFactory())
        End Sub

        Public Sub New()
            MyBase.New()
            ' SetDefaultFieldsFunc is bound here rather than at declaration so the delegate
            ' targets this instance and honours overrides of SetDefaultFields.
            SetDefaultFieldsFunc = AddressOf SetDefaultFields
        End Sub

        Public Sub New(settingsService As ISettingsService)
            MyBase.New()
            ' Fails early so GetSettings and SaveSettings never reach a missing service through
            ' this constructor.
            If settingsService Is Nothing Then Throw New ArgumentNullException("settingsService")
            Me.BrowseSettingsService = settingsService
            SetDefaultFieldsFunc = AddressOf SetDefaultFields
        End Sub

        Public Sub DisplayBrowse(vm As BasicBrowseViewModel)
            ' A BeforeDisplay delegate that returns False skips everything, leaving Result,
            ' NoDataFound and _viewModel from any earlier call unchanged.
            If OnBeforeDisplay() Then
                ' The hook runs before _viewModel is replaced, so an override still sees the
                ' previous view model, or Nothing on the first call.
                BeforeDisplayBrowse()
                _viewModel = vm
                InitialiseViewModel()
                If OnAfterViewModelInitialise() Then
                    ' BrowseFormFactory must return a form that can be cast to PrileliaButtonForm,
                    ' or this throws InvalidCastException; ShowDialog blocks until the dialog
                    ' closes.
                    CType(BrowseFormFactory(), PrileliaButtonForm).ShowDialog(_viewModel)
                    _Result = _viewModel.Result
                    _NoDataFound = _viewModel.NoDataFound
                    ' Rows are copied only for Yes; other results just record Result and
                    ' NoDataFound.
                    If _viewModel.Result = MessageBoxWindowResult.Yes Then
                        If _viewModel.FullSelectedFields IsNot Nothing Then
                            CurrentVisibleFields = New List(Of String)(_viewModel.FullSelectedFields)
                        Else
                            CurrentVisibleFields = Nothing
                        End If
                        Dim args As New DownloadArgument
                        args.Parameters = _viewModel.FullSelectedData
                        args.Cancel = False
                        ' Event arguments are passed ByRef, so a handler may replace args itself;
                        ' Cancel is read from whatever object args refers to afterwards.
                        OnBeforePopulate(args)
                        If Not args.Cancel Then
                            InternalCopyResults(_viewModel.FullSelectedData)
                        End If
                    End If
                End If
            End If
        End Sub

        Protected Function OnBeforeDisplay() As Boolean
            ' A null BeforeDisplay delegate makes the conditional operator fall back to True, so
            ' display goes ahead by default.
            Return If(BeforeDisplay?.Invoke(Me), True)
        End Function

        Protected Function OnAfterViewModelInitialise() As Boolean
            Return If(AfterViewModelInitialise?.Invoke(Me), True)
        End Function

        Public Property PopulateUsingBrowseData As Action(Of IEnumerable(Of Object)) Implements IBrowseBase.PopulateUsingBrowseData

        ''' <summary>
        ''' Empty by default; derived classes prepare state here after the BeforeDisplay gate
        ''' passes.
        ''' </summary>
        Protected Overridable Sub BeforeDisplayBrowse()

        End Sub

        ''' <summary>
        ''' Supplies the raw field list; GetAvailableFields then sets IsMandatory and DisplayOrder
        ''' on these objects and sorts them.
        ''' </summary>
        Protected MustOverride Function InternalGetAvailableFields(serviceArgs As BrowseServiceArgs) As Task(Of IEnumerable(Of BrowseMetadata))

        Protected Overridable ReadOnly Property DontFilterByEnteredValue As Boolean = False

        ''' <summary>
        ''' Pushes this instance's options and callbacks into the view model before the form is
        ''' shown; AfterViewModelInitialise can still veto display afterwards.
        ''' </summary>
        Protected Overridable Sub InitialiseViewModel()
            With _viewModel
                ' When this property is True the entered text is not sent as the initial filter.
                If Not DontFilterByEnteredValue Then
                    .InitialFilterValue = EnteredValue
                End If
                ' Gives the view model this instance as its service, so settings, field lists and
                ' data all come back through this class.
                .BrowseService = Me
                .DefaultMultiSelection = DefaultMultiSelection
                .IsFastEntry = IsFastEntry
                .RemoveOnSelected = RemoveOnSelected

                ' With no UseMultiSelectionDelegate this is True, as GetAllowMultiSelection shows.
                .IsMultiSelectionAllowed = GetAllowMultiSelection()

                .GetPrimaryColumnValue = AddressOf PrimaryColumnValue

                AddHandler .BeforeSelectedDataRetrieved, AddressOf OnBeforeSelectedDataRetrieved
                If OverrideGetRequiredFields IsNot Nothing Then
                    .GetRequiredFields = OverrideGetRequiredFields
                Else
                    .GetRequiredFields = AddressOf GetRequiredFields
                End If
                .Caption = Caption
            End With
        End Sub

        Protected Sub OnBeforeSelectedDataRetrieved(ByVal downloadArgs As DownloadArgument)
            RaiseEvent BeforeSelectedDataRetrieved(downloadArgs)
        End Sub

        Protected Sub OnBeforePopulate(ByVal downloadArgs As DownloadArgument)
            RaiseEvent BeforePopulate(downloadArgs)
        End Sub

        Protected Overridable Function GetAllowMultiSelection() As Boolean
            Return If(UseMultiSelectionDelegate?.Invoke(), True)
        End Function

        Protected Overridable Sub InternalCopyResults(selectedData As IList)
            If OnSelectedMethodToInvoke IsNot Nothing Then
                OnSelectedMethodToInvoke.Invoke(_viewModel, 1)
            End If
        End Sub

        ''' <summary>
        ''' Nothing in the base means no required-field list is passed on.
        ''' </summary>
        Protected Overridable Function GetRequiredFields() As List(Of String)
            Return Nothing
        End Function

        Protected Overridable Function BrowseFormFactory() As BrowseForm
            Return New BrowseForm
        End Function

        Protected Overridable Function ViewModelFactory() As BasicBrowseViewModel
            Return New BasicBrowseViewModel
        End Function

        ''' <summary>
        ''' Mandatory fields come first, then every other field in source order. Example: fields A
        ''' (mandatory), B, C (mandatory) give A=1, C=2, B=3.
        ''' </summary>
        Protected Overridable Function SetDefaultFields(fields As IEnumerable(Of BrowseMetadata)) As IDictionary(Of String, Integer)
            Dim baseList As IDictionary(Of String, Integer) = AddMandatoryFieldsToVisible(fields)
            ' Numbering of non-mandatory fields continues straight after the mandatory ones.
            Dim standardOrder As Integer = baseList.Count + 1

            For i = 0 To fields.Count - 1
                ' ContainsKey skips mandatory fields already added and any repeated field name.
                If baseList.ContainsKey(fields.ElementAt(i).Name) Then
                    Continue For
                Else
                    baseList.Add(fields.ElementAt(i).Name, standardOrder)
                    standardOrder += 1
                End If
            Next
            Return baseList
        End Function

        ''' <summary>
        ''' Numbers mandatory fields from 1 in their source order; two mandatory fields with the
        ''' same name make Dictionary.Add throw ArgumentException.
        ''' </summary>
        Protected Function AddMandatoryFieldsToVisible(allFields As IEnumerable(Of BrowseMetadata)) As IDictionary(Of String, Integer)
            Dim visible As New Dictionary(Of String, Integer)
            Dim currOrder As Integer = 1
            For Each metadata In allFields.Where(Function(metadata) metadata.IsMandatory)
                visible.Add(metadata.Name, currOrder)
                currOrder += 1
            Next
            Return visible
        End Function

        ''' <summary>
        ''' Rebuilds a visible-field map from saved positions, with mandatory fields always first.
        ''' Example: mandatory A and saved {C:5, B:2, A:9} give A=1, B=2, C=3.
        ''' </summary>
        Protected Function SetDefaultFieldsToList(allFields As IEnumerable(Of BrowseMetadata), visFields As Dictionary(Of String, Integer)) As IDictionary(Of String, Integer)
            Dim baseList As IDictionary(Of String, Integer) = AddMandatoryFieldsToVisible(allFields)

            Dim standardOrder As Integer = baseList.Count + 1
            ' Sorting by saved order keeps the user's relative order while the numbers are
            ' compacted into a gapless sequence.
            For Each currField In visFields.OrderBy(Function(x) x.Value)
                If baseList.ContainsKey(currField.Key) Then
                    Continue For
                Else
                    baseList.Add(currField.Key, standardOrder)
                    standardOrder += 1
                End If
            Next
            Return baseList
        End Function

        ''' <summary>
        ''' Gives mandatory fields DisplayOrder 1 to n in MandatoryFields order and leaves other
        ''' fields' DisplayOrder as supplied. First throws InvalidOperationException if a mandatory
        ''' name has no matching metadata.
        ''' </summary>
        Protected Overridable Sub SetFieldOrder(browseMetadatas As IEnumerable(Of BrowseMetadata))
            Dim currOrder As Integer = 1

            For Each field In MandatoryFields
                browseMetadatas.First(Function(x) x.Name = field).DisplayOrder = currOrder
                currOrder += 1
            Next
        End Sub

        ''' <summary>
        ''' Only sets IsMandatory to True; a flag that is already True is never cleared here.
        ''' </summary>
        Private Sub SetMandatoryFields(fields As IEnumerable(Of BrowseMetadata))
            For Each i In fields
                If MandatoryFields.Contains(i.Name) Then
                    i.IsMandatory = True
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empty by default and built new on each read, so there are no mandatory fields unless a
        ''' derived class overrides this.
        ''' </summary>
        Protected Overridable ReadOnly Property MandatoryFields As List(Of String)
            Get
                Return New List(Of String)
            End Get
        End Property

        Protected Function InternalGetAvailableFieldsDTO(Of T)() As IEnumerable(Of BrowseMetadata)
            Return SharedGetAvailableFieldsDTO(Of T)()
        End Function

        ''' <summary>
        ''' Builds metadata from the attributes of DTO type T: the property name is both Name and
        ''' BoundProperty, Description becomes FriendlyName, and column width is Auto. ToList keeps
        ''' the objects fixed, so later IsMandatory and DisplayOrder changes persist.
        ''' </summary>
        Protected Shared Function SharedGetAvailableFieldsDTO(Of T)() As IEnumerable(Of BrowseMetadata)
            Dim meta As MetaDataDefinition
            meta = (New AttributeBasedMetadataBuilder()).GetDTOInformation(GetType(T))
            Return meta.Select(Function(metaData) New BrowseMetadata With {.Name = metaData.Name,
               .DataType = $"System.{metaData.PropertyType.ToString()}",
               .FriendlyName = metaData.Description,
               .BoundProperty = metaData.Name,
               .ColumnWidthType = DataGridUnitType.Auto}).ToList()
        End Function

        ''' <summary>
        ''' Stays Nothing unless overridden, and GetSelectedData then throws.
        ''' </summary>
        Protected Overridable ReadOnly Property GetSelectedDataFunc As Func(Of BrowseGetDataArgs, Task(Of List(Of Object))) = Nothing

        Protected MustOverride ReadOnly Property GetSourceData As Func(Of BrowseGetDataArgs, Task(Of List(Of Object)))

        Public Function CreateSettingsInstance() As BrowseSettings
            Return New TSettings
        End Function

        Public Overridable Sub SaveSettings(serviceArgs As BrowseSaveSettingsArgs)
            ' Writes under SettingsFileName, so saves and later GetSettings loads use the same
            ' name.
            BrowseSettingsService.SaveSettings(Of TSettings)(SettingsFileName, serviceArgs.BrowseSettings, serviceArgs)
        End Sub

        Public Async Function GetDefaultVisibleFields(serviceArgs As BrowseServiceArgs) As Task(Of IDictionary(Of String, Integer))
            Dim allFields As IEnumerable(Of BrowseMetadata) = Await GetAvailableFields(serviceArgs).ConfigureAwait(False)
            ' Runs the full GetAvailableFields pipeline, so mandatory flags and ordering are in
            ' place before the default map is built.
            Return SetDefaultFieldsFunc.Invoke(allFields)
        End Function

        ''' <summary>
        ''' Return all fields that can be added to the grid
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Async Function GetAvailableFields(serviceArgs As BrowseServiceArgs) As Task(Of IEnumerable(Of BrowseMetadata))
            Dim availableFields = Await InternalGetAvailableFields(serviceArgs).ConfigureAwait(False)
            ' These flags and orders are set on the returned objects, so they last only if
            ' InternalGetAvailableFields yields the same objects on each enumeration, as a List
            ' does.
            SetMandatoryFields(availableFields)
            SetFieldOrder(availableFields)

            ' OrderBy is stable and deferred, so fields with equal DisplayOrder keep their
            ' supplied order, and sorting happens when the caller enumerates.
            Dim orderedFields = availableFields.OrderBy(Function(x) x.DisplayOrder)
            For Each field In availableFields
                ' Default means we do not check
            Next
            Return orderedFields
        End Function

        ''' <summary>
        ''' Maps each requested field name to its metadata in the requested order, and throws if a
        ''' name is not among the available fields.
        ''' </summary>
        Protected Async Function ConvertFieldBrowseDataToMeta(getDataArgs As BrowseGetDataArgs) As Task(Of List(Of BrowseMetadata))
            Dim browseMeta As New List(Of BrowseMetadata)
            Dim allFields = Await GetAvailableFields(getDataArgs).ConfigureAwait(False)
            For Each i In getDataArgs.GetTheseFields()
                Dim meta = allFields.Where(Function(x) x.Name = i)
                If meta.Count = 0 Then Throw New Exception($"Field {i} in list of visible fields but is not on list of available fields")
                ' If several fields share a name, the first match is used.
                browseMeta.Add(meta.ElementAtOrDefault(0))
            Next
            Return browseMeta
        End Function

        Public Overridable Async Function GetSettings(serviceArgs As BrowseServiceArgs) As Task(Of BrowseSettings)
            ' The settings service call runs on the thread pool; a Nothing result is returned
            ' unchanged without defaults.
            Dim settings As TSettings = Await Task.Run(Function()
                                                           Return BrowseSettingsService.GetSettings(Of TSettings)(SettingsFileName, serviceArgs)
                                                       End Function)
            If settings IsNot Nothing Then
                ' A saved layout that is missing, empty or lacks any mandatory field is replaced
                ' completely by the default visible fields.
                If settings.VisibleFields Is Nothing OrElse settings.VisibleFields.Count = 0 OrElse MandatoryFields.Any(Function(s) Not settings.VisibleFields.ContainsKey(s)) Then
                    settings.VisibleFields = Await GetDefaultVisibleFields(serviceArgs).ConfigureAwait(False)
                End If
            End If
            Return settings
        End Function

        Public Async Function GetData(getDataArgs As BrowseGetDataArgs) As Task(Of GetDataResult)
            If GetSourceData Is Nothing Then Throw New NullReferenceException("GetDataSource is null in BrowseServiceBase")
            ' Field metadata is resolved before any data is fetched, so an unknown visible field
            ' fails before GetSourceData runs.
            Dim returnValue As New GetDataResult With {
                .FieldMetaData = Await ConvertFieldBrowseDataToMeta(getDataArgs).ConfigureAwait(False)
            }
            returnValue.BrowseData = Await GetSourceData.Invoke(getDataArgs).ConfigureAwait(False)
            Return returnValue
        End Function

        ''' <summary>
        ''' Although Protected, this implements IBrowseService.GetSelectedData, so the view model
        ''' reaches it through the interface.
        ''' </summary>
        Protected Async Function GetSelectedData(getDataArgs As BrowseGetDataArgs) As Task(Of IEnumerable(Of Object)) Implements IBrowseService.GetSelectedData
            If GetSelectedDataFunc Is Nothing Then Throw New NullReferenceException("GetSelectedDataFunc is null in BrowseServiceBase")
            Return Await GetSelectedDataFunc.Invoke(getDataArgs).ConfigureAwait(False)
        End Function

        Public Delegate Sub OnSelectedMethodDelegate(viewModel As BasicBrowseViewModel, idx As Integer)

    End Class

End Namespace
