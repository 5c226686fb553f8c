' Adds four public browse properties to the inherited metadata-source base; nothing in this class
' assigns them, so callers must set them.
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator

Namespace Prilelia.Excelerator.Sage200.SupplierPriceList
Public Class StandardExcelMetadataSource : Inherits Prilelia.Excelerator.Sage200.Finance.MetaDataSourceBase : Implements IExcelMetaDataSource

    ''' <summary>
    ''' This is auto-implemented, so it stays Nothing until assigned, and the other three browse
    ''' properties work the same way.
    ''' </summary>
    Public Property SuppliersBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property PriceSourceBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property DateBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property LeadTimeUnitsBrowse As Prilelia.Excelerator.Browses.IBrowse


End Class
End Namespace
