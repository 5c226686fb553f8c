' Holds the browses and services injected for stock transfer Excel metadata and exposes them
' through IExcelMetaDataSource. Browse properties cover the source and destination warehouses and
' bins plus batch and serial lookup, alongside the browse server, metadata provider and settings
' service. AddHeaderDetail is a helper that registers a StockTransferDTO field as header-level
' metadata in a named display group.
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.Sage200.Finance.Types.BrowseMetadata
Imports Prilelia.DTO.Base.Interfaces
Imports System.Linq.Expressions

Namespace Prilelia.Excelerator.Sage200.StockTransfers
Public Class StandardExcelMetadataSource
    Implements IExcelMetaDataSource

    Public Property LocationWarehouseBrowse As IBrowse Implements IExcelMetaDataSource.LocationWarehouseBrowse
    Public Property TransferredToWarehouseBrowse As IBrowse Implements IExcelMetaDataSource.TransferredToWarehouseBrowse
    Public Property LocationBinBrowse As IBrowse Implements IExcelMetaDataSource.LocationBinBrowse
    Public Property TransferredToBinBrowse As IBrowse Implements IExcelMetaDataSource.TransferredToBinBrowse
    Public Property BatchSerialBrowse As IBrowse Implements IExcelMetaDataSource.BatchSerialBrowse

    Public Property BrowseServicesServer As IBrowseServicesServer Implements IExcelMetaDataSource.BrowseServicesServer

    Public Property BrowseMetadataProvider As IBrowseMetadataProvider Implements IExcelMetaDataSource.BrowseMetadataProvider

    Public Property BrowseSettingsService As ISettingsService Implements IExcelMetaDataSource.BrowseSettingsService
    ''' <summary>
    ''' DateBrowse is not part of the interface, so it is reachable only through this concrete type.
    ''' </summary>
    Public Property DateBrowse As IBrowse
    ''' <summary>
    ''' Adds the field with the Header indicator and sets CanBeHeader, then returns the field so the
    ''' caller can set further options on it.
    ''' </summary>
    Private Function AddHeaderDetail(metadata As ExcelBasicMetaData, expr As Expression(Of Func(Of StockTransferDTO, Object)), displayGroup As String) As ExcelBasicMetaDataField
        Dim field = metadata.MetaDataFields.Add(Of StockTransferDTO)(expr, HeadDetailInd.Header, displayGroup)
        field.CanBeHeader = True

        Return field
    End Function
End Class
End Namespace
