' Builds a browse screen from rows and field metadata that subclasses supply. DisplayBrowse resets
' per-display state and calls SetDataSources, which takes the visible fields (the metadata
' reordered by the saved field selection) and fetches rows. In fast entry, a single row matching
' the entered text is copied straight away. Otherwise a runtime type, an item source of its
' instances and a browse form are built. An OK close turns the selected instances back into
' name/value dictionaries for CopyResults. Selection and reorder changes in the form rebuild the
' data and save the chosen field names under a section named from the program and the class.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Reflection
Imports Prilelia.Wpf
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Browse
    ''' <summary>
    ''' Provides base functionality for the creation of a browse form for a specific Sage 200 program
    ''' </summary>
    Public MustInherit Class BrowseWithSelectedFieldsBase
        Inherits Prilelia.Excelerator.Shared.BrowseCore.BrowseDataBase
        Implements Prilelia.Excelerator.Shared.BrowseCore.IBrowseEvents

        ''' <summary>
        ''' SetDataSources sets this when fast entry resolved to one row; DisplayBrowse then skips
        ''' the form entirely.
        ''' </summary>
        Private _isFiltered As Boolean

        Public Event DataSourceSet As IBrowseEvents.DataSourceSetEventHandler Implements IBrowseEvents.DataSourceSet
        Public Event AfterCopyResult As IBrowseEvents.AfterCopyResultEventHandler Implements IBrowseEvents.AfterCopyResult

        ''' <summary>
        ''' Raised by CopyResults when a handler is attached; a handler that sets IsHandled
        ''' suppresses the per-row CopyResult calls.
        ''' </summary>
        Public Event OnCopyResult(sender As Object, args As BrowseResultArgs)
        Public Event OnExitResult(sender As Object, args As BrowseResultArgs)

        ''' <summary>
        ''' The browse form
        ''' </summary>
        Protected _browseForm As Excelerator.Shared.Interfaces.IBrowseForm

        ''' <summary>
        ''' Returns the object listing the data to display in Browse form.
        ''' </summary>
        ''' <remarks>
        ''' Function to retrieve all desired data.
        ''' Each Dictionary item in list represents a row displayed on Browse screen.
        ''' ON EACH DICTIONARY
        ''' KEY (string) represents the field name
        ''' VALUE (string) represents the field value (can be represented by converting to string any data type)
        ''' </remarks>
        Protected MustOverride Function GetData(fields As IEnumerable(Of String)) As IEnumerable(Of IDictionary(Of String, String))

        ''' <summary>
        ''' Returns the title of the Browse form
        ''' </summary>
        Protected MustOverride Function GetTitle() As String

        ''' <summary>
        ''' Returns the list of fields present in Browse
        ''' </summary>
        Protected MustOverride Function GetAvailableFields() As IEnumerable(Of Prilelia.DTO.Base.MetaData.BrowseMetadata)

        ''' <summary>
        ''' Enables use of multi-selection. This can be enabled only when the Browse form makes possible the selection of multiple values at once.
        ''' </summary>
        Protected Overridable Property IsMultiSelectionAllowed As Boolean = False

        ''' <summary>
        ''' CreateBrowseForm copies these two values to the form unchanged; subclasses override them
        ''' to size the form.
        ''' </summary>
        Protected Overridable ReadOnly Property OverrideWidth As Integer = 0
        Protected Overridable ReadOnly Property OverrideHeight As Integer = 0
        Protected Overridable ReadOnly Property SupportsV2FilterAnticipation As Boolean = False

        ''' <summary>
        ''' True only after a shown form closes without OK; it stays False when fast entry copied a
        ''' row without showing the form.
        ''' </summary>
        Public Property IsCancel As Boolean

        ''' <summary>
        ''' The datatype pertaining to the current Browse data
        ''' </summary>
        Private _browseType As Type

        ''' <summary>
        ''' Item source holding the rows of the browse type
        ''' </summary>
        Private _itemSource As Prilelia.Excelerator.Shared.Forms.IItemSource

        ''' <summary>
        ''' Built once per instance in InternalGetAvailableFields, but the IsVisible and
        ''' DisplayOrder of its items are rewritten on every call from the saved selection.
        ''' </summary>
        Private _availableFieldList As IEnumerable(Of Prilelia.Excelerator.Shared.BrowseCore.ExtendedBrowseFieldMetadata)

        ''' <summary>
        ''' Specifies a list of fields that are mandatory for the implementing class
        ''' </summary>
        Protected Overridable ReadOnly Property AdditionalMandatoryFields As IEnumerable(Of String)
            Get
                Return New String() {}
            End Get
        End Property

        ''' <summary>
        ''' A non-null _browseForm is reused. Otherwise a new form comes from the factory on each
        ''' call, creating a default factory first if none was set. The new form is not stored in
        ''' _browseForm here.
        ''' </summary>
        Protected Overridable Function GetBrowseForm() As Excelerator.Shared.Interfaces.IBrowseForm

            If _browseForm Is Nothing Then
                If Me.BrowseFormFactory Is Nothing Then Me.BrowseFormFactory = New Excelerator.Shared.BrowseCore.BrowseFormFactory
                Return Me.BrowseFormFactory.CreateBrowseForm
            End If
            Return _browseForm
        End Function

        ''' <summary>
        ''' Displays the browse form
        ''' </summary>
        Public Overrides Sub DisplayBrowse()
            ' Clearing these first means every display builds a new item source and, unless a
            ' subclass sets _browseForm, a new form.
            _browseForm = Nothing
            _itemSource = Nothing

            _isFiltered = False
            Me.IsCancel = False

            ' May copy a result directly and set _isFiltered, in which case no form is shown.
            SetDataSources()

            If Not _isFiltered Then
                ''Reinitialize data input value that have been cleared on the screen
                CreateBrowseForm()
                Me.BrowseForm.Display()
                Me.IsCancel = False
                ' A form that is not OK marks the browse cancelled and copies nothing; otherwise
                ' the selected rows are copied.
                If Not Me.BrowseForm.IsOK Then
                    Me.IsCancel = True
                    Exit Sub
                End If
                InternalCopyResult()
            End If
        End Sub

        ''' <summary>
        ''' Returns the single row whose filterable fields contain EnteredValue, ignoring case. It
        ''' returns Nothing when the entry is blank, no field allows filtering, or zero or several
        ''' rows match. Example: entry "ab" against rows with codes "ABC" and "XAB" gives two
        ''' matches, so Nothing is returned and the form is shown.
        ''' </summary>
        Private Function FilterData(dataToFilter As IEnumerable(Of IDictionary(Of String, String)), filterBy As IEnumerable(Of ExtendedBrowseFieldMetadata)) As IDictionary(Of String, String)
            If Not String.IsNullOrWhiteSpace(Me.EnteredValue) Then
                Dim fieldToFilter = filterBy.Where(Function(f) f.FieldMetaData.AllowFilter)
                If fieldToFilter.Count > 0 Then
                    Dim fields = fieldToFilter.Select(Function(f) f.Name)
                    Dim filteredData = dataToFilter.Where(Function(d) fields.Any(Function(f) d(f).IndexOf(Me.EnteredValue, 0, StringComparison.OrdinalIgnoreCase) >= 0))
                    ' An exact single match is required; an ambiguous entry falls back to the full
                    ' browse form.
                    If filteredData.Count = 1 Then
                        Return filteredData.ElementAtOrDefault(0)
                    End If
                End If
            End If
            Return Nothing
        End Function

        Protected Function ConvertToString(item As Object) As String
            Return Convert.ToString(item)
        End Function

        ''' <summary>
        ''' Configures the Browse form options
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
            ''nothing to configure so far
        End Sub

        ''' <summary>
        ''' The form's selected instances are turned into dictionaries keyed by property name before
        ''' being copied.
        ''' </summary>
        Private Sub InternalCopyResult()
            CopyResults(ConvertToDictionary(_itemSource.SelectedData))
        End Sub

        ''' <summary>
        ''' Unless a handler marks the args handled, each item goes to consecutive rows from Index.
        ''' Example: Index 5 and three selected items give CopyResult calls for rows 5, 6 and 7.
        ''' </summary>
        Protected Overridable Sub CopyResults(selectedItems As List(Of Dictionary(Of String, Object)))
            If OnCopyResultEvent IsNot Nothing Then
                Dim args As BrowseResultArgs = CreateBrowseArgs(selectedItems)
                RaiseEvent OnCopyResult(Me, args)

                If args.IsHandled Then
                    Return
                End If
            End If

            Dim offset = 0
            For Each selectedItem In selectedItems
                CopyResult(Me.Index + offset, selectedItem)
                offset += 1
            Next
        End Sub

        ''' <summary>
        ''' Overridable so subclasses can supply their own BrowseResultArgs for OnCopyResult
        ''' handlers.
        ''' </summary>
        Protected Overridable Function CreateBrowseArgs(selectedItems As List(Of Dictionary(Of String, Object))) As BrowseResultArgs
            Return New BrowseResultArgs With {
                    .SelectedItems = selectedItems,
                    .StartIndex = Me.Index
                }
        End Function

        ''' <summary>
        ''' Does nothing by default; subclasses write the item's values into the target row.
        ''' </summary>
        Protected Overridable Sub CopyResult(rowIndex As Integer, selectedItem As IDictionary(Of String, Object))
        End Sub

        Protected Overrides Sub SetDataSources()
            ' Only visible fields, meaning saved as selected or mandatory, are requested from
            ' GetData.
            Dim availableFields = InternalGetAvailableFields.Where(Function(f) f.IsVisible).ToArray()
            Dim dataSource = Me.GetData(availableFields.Select(Function(f) f.Name).ToList())

            If Me.IsFastEntry Then
                Dim rowData = FilterData(dataSource, availableFields)
                If rowData IsNot Nothing Then
                    ' On the fast-entry path the values stay strings, whereas rows chosen in the
                    ' form carry values converted to the field types.
                    Me.CopyResults(New List(Of Dictionary(Of String, Object))({rowData.ToDictionary(Of String, Object)(Function(x) x.Key, Function(x) x.Value)}))
                    _isFiltered = True
                    Return
                End If
            End If

            ' Order matters: the item source is generic over _browseType and the row conversion
            ' reads its properties, so the type must be built first.
            InitializeBrowseType(availableFields)
            CreateItemSourceObject(availableFields)
            InternalSetDataSource(_itemSource, availableFields, dataSource)
        End Sub

        Private Sub InternalSetDataSource(itemSource As Excelerator.Shared.Forms.IItemSource, visibleFieldsList As IEnumerable(Of ExtendedBrowseFieldMetadata), dataSource As IEnumerable(Of IDictionary(Of String, String)))
            itemSource.Items = ConvertToBrowseObjects(dataSource)
        End Sub

        Private Sub InitializeBrowseType(fields As IEnumerable(Of ExtendedBrowseFieldMetadata))
            ' Creates one property per non-category field with metadata, typed by Type.GetType on
            ' the metadata DataType name; ToDictionary requires the field names to be unique.
            Me._browseType = CustomTypeBuilder.CreateTypeForBrowse(fields.Where(Function(f) Not f.IsCategory And f.FieldMetaData IsNot Nothing).ToDictionary(Function(x) x.Name, Function(x) Type.GetType(x.FieldMetaData.DataType)), "BrowseType")
        End Sub

        Private Function ConvertToBrowseObjects(data As IEnumerable(Of IDictionary(Of String, String))) As IList
            ' Each property is paired with a TypeDescriptor converter so string cell values can be
            ' parsed into the property's type.
            Dim properties = Me._browseType.GetProperties.ToDictionary(Function(p) p, Function(p) System.ComponentModel.TypeDescriptor.GetConverter(p.PropertyType))
            ' A List of the runtime type is created so the item source receives a strongly typed
            ' list.
            Dim result As IList = Activator.CreateInstance(GetType(List(Of )).MakeGenericType(New Type() {Me._browseType}))
            For Each row In data
                Dim instance = Activator.CreateInstance(Me._browseType)
                For Each prop In properties
                    ' Blank values leave the property at its default, and a value the converter
                    ' rejects is ignored the same way. Example: "12.5" on a Decimal property sets
                    ' 12.5, while "abc" leaves 0.
                    If Not String.IsNullOrWhiteSpace(row(prop.Key.Name)) Then
                        Try
                            prop.Key.SetValue(instance, prop.Value.ConvertFromString(row(prop.Key.Name)))
                        Catch ex As Exception
                        End Try
                    End If
                Next
                result.Add(instance)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Reverses ConvertToBrowseObjects using the current _browseType, so the values are typed
        ''' objects rather than the original strings.
        ''' </summary>
        Private Function ConvertToDictionary(items As IList) As List(Of Dictionary(Of String, Object))
            ''Initialise the BrowseType properties
            Dim properties As List(Of PropertyInfo) = _browseType.GetProperties.ToList()
            Dim output As New Generic.List(Of Dictionary(Of String, Object))
            For Each item In items
                Dim row = item
                Dim rowFields As New Dictionary(Of String, Object)
                properties.ForEach(Sub(p)
                                       rowFields.Add(p.Name, p.GetValue(row))
                                   End Sub)
                output.Add(rowFields)
            Next
            Return output
        End Function

        ''' <summary>
        ''' Builds the metadata list sorted by DisplayOrder once, then on each call applies the
        ''' saved selection. A saved field's DisplayOrder becomes its index in the saved list, and a
        ''' field is visible when saved or mandatory. Example: with saved ["Code","Name"], Name gets
        ''' DisplayOrder 1. Unsaved fields keep their own order values, so they can sort between
        ''' saved ones.
        ''' </summary>
        Private Function InternalGetAvailableFields() As IEnumerable(Of ExtendedBrowseFieldMetadata)

            If _availableFieldList Is Nothing Then

                _availableFieldList = (From a As Prilelia.DTO.Base.MetaData.BrowseMetadata In GetAvailableFields
                                      Order By a.DisplayOrder Ascending
                          Select New ExtendedBrowseFieldMetadata(a)
                          ).ToList
            End If

            ' Nothing is returned when the subclass supplies no fields at all.
            If _availableFieldList Is Nothing OrElse _availableFieldList.Count = 0 Then
                Return Nothing
            End If

            ' The saved selection is re-read from configuration on every call, so changes saved by
            ' the form take effect on the next call.
            Dim selectedFieldList = New AvailableBrowseConfigurationService(GetSectionName).GetConfig().SelectedFields.AvailableFields

            For Each item In _availableFieldList
                Dim field As String = item.Name
                If selectedFieldList.Exists(Function(f) f = field) Then
                    item.FieldMetaData.DisplayOrder = selectedFieldList.IndexOf(item.Name)
                End If
                item.IsVisible = selectedFieldList.Exists(Function(f) f = field) OrElse item.FieldMetaData.IsMandatory
            Next

            ' OrderBy is a stable sort, so fields with equal DisplayOrder keep their metadata
            ' order.
            Return _availableFieldList.OrderBy(Function(x) x.FieldMetaData.DisplayOrder)
        End Function

        ''' <summary>
        ''' The item source is closed over the runtime type, and its columns follow fieldsToShow in
        ''' the given order, each with a friendly caption and a property name.
        ''' </summary>
        Private Sub CreateItemSourceObject(fieldsToShow As IEnumerable(Of ExtendedBrowseFieldMetadata))
            Dim fieldsList As Type = GetType(Prilelia.Excelerator.Shared.Forms.ItemSource(Of ))
            Me._itemSource = Activator.CreateInstance(fieldsList.MakeGenericType(New Type() {Me._browseType}))
            Me._itemSource.Caption = Me.GetTitle()
            Me._itemSource.PropertiesToDisplay = fieldsToShow.Select(Function(f) New Prilelia.Excelerator.Shared.Forms.ColumnDetails(f.FriendlyName, f.Name)).ToList()
        End Sub

        Protected Overridable Sub CreateBrowseForm()
            Me.BrowseForm = GetBrowseForm()
            ' Removing before adding keeps a reused form from getting each handler twice across
            ' repeated CreateBrowseForm calls.
            RemoveHandler BrowseForm.OnFieldsSelectionChange, AddressOf RefreshBrowseData
            AddHandler BrowseForm.OnFieldsSelectionChange, AddressOf RefreshBrowseData
            RemoveHandler BrowseForm.OnOrderChanged, AddressOf OnOrderChanged
            AddHandler BrowseForm.OnOrderChanged, AddressOf OnOrderChanged

            Me.BrowseForm.FilterTextSearch = Me.EnteredValue
            Me.BrowseForm.Title = Me._itemSource.Caption

            Me.BrowseForm.SetDataSource(Me._itemSource)
            ' Multi-selection needs all three: not fast entry, the subclass allowing it, and
            ' UseMultiSelection.
            Me.BrowseForm.IsMultiSelectionAllowed = Not Me.IsFastEntry AndAlso Me.IsMultiSelectionAllowed AndAlso Me.UseMultiSelection

            ''Override width or height if required
            Me.BrowseForm.OverrideWidth = Me.OverrideWidth
            Me.BrowseForm.OverrideHeight = Me.OverrideHeight

            ' The form gets the full field list, hidden fields included, so the user can pick from
            ' it; the saved selection is reapplied by this call.
            Me.BrowseForm.FieldsToShow = InternalGetAvailableFields()
        End Sub

        Private Sub OnOrderChanged(fields As IEnumerable(Of ExtendedBrowseFieldMetadata))
            ' Saves the reordered fields as the new selection so the next browse keeps the user's
            ' column order.
            SaveSelectedFieldsInOrder(fields.OrderBy(Function(i) i.FieldMetaData.DisplayOrder))
        End Sub

        ''' <summary>
        ''' Replaces the saved selected names with these fields in their given order. The
        ''' configuration service's SaveConfig makes a backup first when none holds any fields yet.
        ''' </summary>
        Private Sub SaveSelectedFieldsInOrder(fields As IEnumerable(Of ExtendedBrowseFieldMetadata))
            Dim configService = New AvailableBrowseConfigurationService(GetSectionName)
            Dim config = configService.GetConfig
            Dim selectedFields = config.SelectedFields
            selectedFields.AvailableFields = fields.Select(Function(a) a.Name).ToList

            configService.SaveConfig(config)
        End Sub

        ''' <summary>
        ''' Rebuilds the runtime type, item source and rows for the newly chosen fields and saves
        ''' the choice. It then passes the new item source to the form's refresh callback.
        ''' </summary>
        Private Sub RefreshBrowseData(selectedFields As IEnumerable(Of ExtendedBrowseFieldMetadata), refreshHandler As Action(Of Prilelia.Excelerator.Shared.Forms.IItemSource))
            Dim availableFields = selectedFields.OrderBy(Function(f) f.FieldMetaData.DisplayOrder).ToArray()
            InitializeBrowseType(availableFields)
            CreateItemSourceObject(availableFields)
            InternalSetDataSource(_itemSource, availableFields, Me.GetData(availableFields.Select(Function(f) f.Name).ToList()))
            ' Category entries and fields without metadata are left out of the saved selection.
            SaveSelectedFieldsInOrder((From d In selectedFields Where d.FieldMetaData IsNot Nothing AndAlso Not d.IsCategory Order By d.FieldMetaData.DisplayOrder).ToList())
            refreshHandler.Invoke(_itemSource)
        End Sub

        ''' <summary>
        ''' The section name joins ProgramName and the class name with any generic arity suffix
        ''' removed. Example: class "CustomerBrowse`1" with ProgramName "P" gives
        ''' "P_CustomerBrowse".
        ''' </summary>
        Private Function GetSectionName() As String
            Dim name = Me.GetType.Name

            Dim tickIndex = name.IndexOf("`"c)
            Dim sectionName = If(tickIndex = -1, name, name.Substring(0, tickIndex))

            Return String.Format("{0}_{1}", Me.ProgramName, sectionName)
        End Function


        ''' <summary>
        ''' Transposes column-wise data in which each inner list is one field: its name first, then
        ''' one value per row. Example: [["Code","A1","B2"],["Name","Alpha","Beta"]] gives
        ''' {Code:A1,Name:Alpha} and {Code:B2,Name:Beta}. The array bound Count-2 yields Count-1
        ''' rows, and every inner list must be at least as long as the first.
        ''' </summary>
        Protected Function ConvertToDictionary(items As List(Of List(Of String))) As IEnumerable(Of Dictionary(Of String, String))
            Dim dictionaryList(items.First.Count - 2) As Dictionary(Of String, String)
            For Each item As List(Of String) In items
                ''First is a header listing column 1 name, for each column of value
                Dim fieldValue As String = item.First
                For columnIndex As Integer = 0 To dictionaryList.Length - 1
                    If dictionaryList(columnIndex) Is Nothing Then
                        dictionaryList(columnIndex) = New Dictionary(Of String, String)
                    End If
                    dictionaryList(columnIndex).Add(fieldValue, item(columnIndex + 1))
                Next
            Next
            Return dictionaryList

        End Function


    End Class


End Namespace
