' View model for the browse dialog. It stores the OK action that BrowseForm passes in to route OK
' to its own handler.
Imports Prilelia.Excelerator.UI.ViewModels

Namespace Prilelia.Excelerator.Shared.BrowseCore

    #Region " BrowseFormViewModel "

    Public Class BrowseFormViewModel
        Inherits ValidationWithAsyncViewModel

        Private _IsMultiSelectionAllowed As Boolean

        Public Sub New(okAction As Action(Of ValidationViewModel))
            ' Starts at -1, meaning no row is preselected.
            Me.SelectedIndex = -1
            ActionOnOk = okAction
        End Sub

        Public Property FieldsToShow As IEnumerable(Of ExtendedBrowseFieldMetadata)
        Public Property IsMultiSelectionAllowed As Boolean
            Get
                Return _IsMultiSelectionAllowed
            End Get
            Set(value As Boolean)
                ' Of the properties shown, only this one raises change notification. The others
                ' are plain auto-properties.
                SetPropertyValue(value, _IsMultiSelectionAllowed, "IsMultiSelectionAllowed")
            End Set
        End Property

        Public Property Items As IList

        Public Property SelectedIndex As Integer
        Public ReadOnly Property SelectedData As IList

    End Class

    #End Region

    End Namespace
