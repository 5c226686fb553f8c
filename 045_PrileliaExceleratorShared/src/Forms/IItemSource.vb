' Describes a list source for the browse form: the items shown, the raw source data, the columns
' to display and a caption. It also holds the selection and OK state read back afterwards, plus
' operations that move records according to an EnumCopies value.
Imports System.ComponentModel
Imports Prilelia.Excelerator.Shared.UserControls

Namespace Prilelia.Excelerator.Shared.Forms
Public Interface IItemSource
    Property Items As System.Collections.IList
    Property PropertiesToDisplay As List(Of ColumnDetails)
    Property SourceData As System.Collections.IList
    Property Caption As String
    ReadOnly Property SelectedData As IList
    Property IsOk As Boolean
    Property RemoveOnSelected As Boolean
    Sub OnExit(value As Boolean)
    Function GetPropertiesToDisplay() As List(Of ColumnDetails)
    Sub MoveAllRecords(copiesEnum As UserControls.BrowseControl.EnumCopies)
    Sub RecordMovementHandler(values As List(Of Object), copiesEnum As UserControls.BrowseControl.EnumCopies)
End Interface
End Namespace
