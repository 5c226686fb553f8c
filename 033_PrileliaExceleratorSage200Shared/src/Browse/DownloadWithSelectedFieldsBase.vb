' Adapts the selected-fields browse for downloads. The window comes from DownloadFormFactory when
' no other factory is set, and the clear option chosen on that DownloadForm decides where rows are
' written. CreateBrowseArgs and GetStartingPoint both read that option from the form.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Browse

    Public MustInherit Class DownloadWithSelectedFieldsBase
        Inherits BrowseWithSelectedFieldsBase

        Private _DownloadClearOption As DownloadClearOption
        Protected ReadOnly Property DownloadClearOption As DownloadClearOption
            Get
                Return _DownloadClearOption
            End Get
        End Property


        Protected Overrides Function GetBrowseForm() As IBrowseForm
            ' An existing form is reused; otherwise each call asks the factory for a fresh one,
            ' which is not stored here.
            If _browseForm Is Nothing Then
                If BrowseFormFactory Is Nothing Then
                    BrowseFormFactory = New DownloadFormFactory
                End If

                Return BrowseFormFactory.CreateBrowseForm
            Else
                Return _browseForm
            End If
        End Function

        Protected Overrides Function CreateBrowseArgs(ByVal selectedItems As List(Of Dictionary(Of String, Object))) As BrowseResultArgs
            ' The cast throws InvalidCastException if BrowseForm is not a DownloadForm.
            Return New DownloadResultArgs With {.SelectedItems = selectedItems, .StartIndex = Index, .DownloadOptionSelected = CType(BrowseForm, DownloadForm).DownloadClearOption}
        End Function

        Public Function GetStartingPoint(ByVal keyRange As String) As Integer
            Dim newRow As Integer = -1
            Dim myDownloadWindow As DownloadForm = TryCast(BrowseForm, DownloadForm)
            ' If the form is not a DownloadForm, the option kept from the last call stays in
            ' effect.
            If myDownloadWindow IsNot Nothing Then _DownloadClearOption = myDownloadWindow.DownloadClearOption
            Select Case DownloadClearOption
                Case DownloadClearOption.Clear_Existing_Download_From_Given_Cell : newRow = 1
                Case DownloadClearOption.Insert_After_Last_Populated_Cell : SpreadsheetIOAPI.InAnyRange(newRow)
                ' Example: if the key range extends to row 10, writing starts at row 11; an option
                ' matching no case returns -1.
                Case DownloadClearOption.Clear_Existing_Download_From_Anywhere_In_Spreadsheet : newRow = SpreadsheetIOAPI.GetRangeExtent(keyRange) + 1
            End Select
            Return newRow
        End Function

    End Class

End Namespace
