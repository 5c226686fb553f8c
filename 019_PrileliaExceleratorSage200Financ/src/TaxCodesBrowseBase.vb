' Sets up a fixed-size browse of tax code records with three columns and the caption "Tax Codes".
' ConfigureBrowse fills a new column list through AddColumns, then hands that list and the caption
' to ItemSource. PrimaryColumnValue reports each record's code.
Namespace Prilelia.Excelerator.Sage200.Finance
Public MustInherit Class TaxCodesBrowseBase
    Inherits Prilelia.Excelerator.Shared.BrowseCore.SimpleBrowseBase(Of Prilelia.Sage200.Finance.Server.Types.TaxCodeDTO)

    Protected Overrides ReadOnly Property OverrideWidth As Integer = 400
    Protected Overrides ReadOnly Property OverrideHeight As Integer = 550
    Protected Overrides Sub ConfigureBrowse()
        ' The list is filled completely before being given to ItemSource, so no partial column set
        ' is ever assigned.
        Dim propertyList As New List(Of Prilelia.Excelerator.Shared.Forms.ColumnDetails)
        AddColumns(propertyList)
        ItemSource.PropertiesToDisplay = propertyList
        ItemSource.Caption = "Tax Codes"
    End Sub

    Private Sub AddColumns(propertyList As List(Of Prilelia.Excelerator.Shared.Forms.ColumnDetails))
        Dim colfactory As New Prilelia.Excelerator.Shared.Forms.ColumnFactory(Of Prilelia.Sage200.Finance.Server.Types.TaxCodeDTO)
        With propertyList
            ' Code is sized to its content, while Name and Rate split the remaining width by
            ' percentage.
            .Add(colfactory.Create("Code", Function(x) x.Code).SetColumnWidthType(Prilelia.Excelerator.Shared.Forms.ColumnDetails.DataGridUnitType.ColumnSized))
            .Add(colfactory.Create("Name", Function(x) x.Name).SetColumnWidthType(Prilelia.Excelerator.Shared.Forms.ColumnDetails.DataGridUnitType.PercentageOfAvailable))
            .Add(colfactory.Create("Rate", Function(x) x.Rate).SetColumnWidthType(Prilelia.Excelerator.Shared.Forms.ColumnDetails.DataGridUnitType.PercentageOfAvailable))
        End With
    End Sub
    Protected Overrides ReadOnly Property SupportsV2FilterAnticipation As Boolean = True

    ''' <summary>
    ''' Only Code is returned, so Name and Rate play no part here.
    ''' </summary>
    Protected Overrides Function PrimaryColumnValue(dto As Prilelia.Sage200.Finance.Server.Types.TaxCodeDTO) As String
        Return dto.Code
    End Function

End Class
End Namespace
