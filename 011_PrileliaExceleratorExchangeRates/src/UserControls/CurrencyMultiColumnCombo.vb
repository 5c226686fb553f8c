' Sets up a multi-column combo for currency code DTOs: when the control loads, it adds a text
' column for the currency code and then one for the description, finding each property by
' reflection.
Imports Prilelia.IxleVo.Finance.Types
Imports C1.WPF.DataGrid

Namespace UserControls
Public Class CurrencyMultiColumnCombo
    Inherits WPFMultiColumnCombo(Of CE.CurrencyCodeDTO)

    Private Sub CurrencyMultiColumnCombo_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' add columns to the original default datagrid
        Dim type = GetType(CE.CurrencyCodeDTO)

        Dim propCurrencyCode = type.GetProperty(NameOf(CE.CurrencyCodeDTO.CurrencyCode))
        If propCurrencyCode Is Nothing Then Return

        Columns.Add(New DataGridTextColumn(propCurrencyCode))

        Dim propDescription = type.GetProperty(NameOf(CE.CurrencyCodeDTO.Description))
        ' A failed lookup returns early, so the description column is never added and the width
        ' below is never set.
        If propDescription Is Nothing Then Return

        Columns.Add(New DataGridTextColumn(propDescription))
        Columns(1).Width = New DataGridLength(160)
    End Sub
End Class
End Namespace
