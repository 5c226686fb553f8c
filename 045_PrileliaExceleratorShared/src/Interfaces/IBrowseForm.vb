' Contract for the browse dialog. Callers attach one or more item sources, set the title, size
' overrides and selection options, then call Display and read IsOK. Events report changes to the
' shown fields or their order; the field-selection event passes a handler through which data can
' be refreshed.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms

Namespace Prilelia.Excelerator.Shared.Interfaces
Public Interface IBrowseForm
    Sub SetDataSource(Of T)(item As ItemSource(Of T))
    Sub SetDataSource(item As IItemSource)
    Sub SetDataSource(items As List(Of IItemSource))
    Property IsMultiSelectionAllowed As Boolean
    Property Title As String
    Sub Display()
    ReadOnly Property IsOK As Boolean
    Property OverrideWidth As Integer
    Property OverrideHeight As Integer
    Property SelectedIndex As Integer
    Sub DisplayNoData()
    Sub DisplayError(errorMessage As String, title As String)
    Sub RefreshData(Of T)(items As IItemSource)
    Property FieldsToShow As IEnumerable(Of ExtendedBrowseFieldMetadata)
    Property FilterTextSearch As String
    Event OnFieldsSelectionChange(selectedFields As IEnumerable(Of ExtendedBrowseFieldMetadata), refreshHandler As Action(Of IItemSource))
    Event OnOrderChanged(fields As IEnumerable(Of ExtendedBrowseFieldMetadata))
End Interface
End Namespace
