' Sets up a multi-column combo for currency type DTOs: when the control loads, it adds a text
' column for the currency type and then one for the description, finding each property by
' reflection.
Imports Prilelia.IxleVo.Finance.Types
Imports C1.WPF.DataGrid

Namespace UserControls
Public Class CurrencyTypeMultiColumnCombo
    Inherits WPFMultiColumnCombo(Of CE.CurrencyTypeDTO)

    Private Sub CurrencyMultiColumnCombo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' add columns to the original default datagrid
        Dim type = GetType(CE.CurrencyTypeDTO)

        Dim propCurrencyType = type.GetProperty(NameOf(CE.CurrencyTypeDTO.CurrencyType))
        If propCurrencyType Is Nothing Then Return

        Columns.Add(New DataGridTextColumn(propCurrencyType))

        Dim propDescription = type.GetProperty(NameOf(CE.CurrencyTypeDTO.Description))
        ' If this lookup fails, the handler stops after one column, so Columns(1) is never
        ' touched.
        If propDescription Is Nothing Then Return

        Columns.Add(New DataGridTextColumn(propDescription))
        Columns(1).Width = New DataGridLength(160)
    End Sub
End Class
End Namespace
