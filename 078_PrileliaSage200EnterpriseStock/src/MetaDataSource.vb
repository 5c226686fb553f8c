' Builds the metadata definition for stock records from the attributes on StockBaseDto, then
' attaches a list of discontinued property paths. GetMetaData creates that list and hands it to
' two helper subs, which append to it in place, so the order of entries is always the ten
' attachments, then the locations, then the search categories. Each call builds a fresh definition
' and list; no state is kept between calls.
Imports Prilelia.API.Types.Integration.Interfaces
Imports Sage.Accounting.SystemManager
Imports Prilelia.Sage200.Types.Common
Imports Prilelia.API.Framework
Imports Prilelia.Sage200.Finance.Types.BaseDto
Imports Prilelia.API.Types.Extensions
Imports Prilelia.API.Types.Credentials
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Business.Services
Imports Prilelia.Sage200.Types.Extensions
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.Services

Public Class MetaDataSource
    Implements Prilelia.API.Types.Interfaces.IMetaDataSource

    ''' <summary>
    ''' Returns the definition with 55 discontinued entries: 10 attachment paths, 5 location slots ×
    ''' 5 paths, and 10 search slots × 2 paths.
    ''' </summary>
    Public Function GetMetaData() As Prilelia.API.Types.MetaData.MetaDataDefinition Implements Prilelia.API.Types.Interfaces.IMetaDataSource.GetMetaData


        'Create a metadata object.
        Dim metadataDefinition = New API.Types.MetaData.AttributeBasedMetadataBuilder().GetDTOInformation(GetType(StockBaseDto))

        'Annotate our old properties as [Discontinued] 

            With metadataDefinition

                ' Assigning a new list replaces any value already on the definition, so only the
                ' entries added below are kept.
                .DiscontinuedProperties = New List(Of API.Types.MetaData.DiscontinuedProperty)

                'Get rid of all the attachment properties
                Dim discontinuedMessage = "Attachments cannot be supported in Excelerator"
                ' x runs 1 to 10, giving "StockDTO.Attachment1" through "StockDTO.Attachment10".
                ' Each is passed the literal "Discontinued" as its second argument rather than
                ' another property path.
                For x = 1 To 10
                    .DiscontinuedProperties.Add(New API.Types.MetaData.DiscontinuedProperty("StockDTO.Attachment" & x, "Discontinued", discontinuedMessage))
                Next

                'Add support for Locations
                AddLocationDiscontinedProperties(.DiscontinuedProperties)

                'Add support for Search Categories
                AddSearchCategoryDiscontinedProperties(.DiscontinuedProperties)

            End With
            ' The list was filled in place by the helpers, so returning the definition carries
            ' every entry with it.
            Return metadataDefinition

    End Function

    ''' <summary>
    ''' Appends five entries for each of location slots 1 to 5, mutating the caller's list rather
    ''' than returning a new one.
    ''' </summary>
    Private Sub AddLocationDiscontinedProperties(discontinuedProperties As List(Of API.Types.MetaData.DiscontinuedProperty))

        ' Suffixes are appended per entry, giving "Added to support all the locations" or "Added
        ' to support all the bins".
        Dim discontinuedMessage As string = "Added to support all the "
        ' For i = 3 the first path is "StockDTO.Location3.Warehouse", paired with
        ' "LocationStockDto.Warehouse".
        For i = 1 To 5
            'Discontinue placeholder properties when adding a location:
            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDTO.Location{0}.Warehouse", i.ToString()) _
                        ,"LocationStockDto.Warehouse" _
                        , discontinuedMessage & "locations" _
                    ) _
                )

            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDTO.Location{0}.MaximumLevel", i.ToString()) _
                        ,"LocationStockDto.MaximumLevel" _
                        , discontinuedMessage & "locations" _
                    ) _
                )

            ' The old path is built as spelled here, so it must match that exact text to be
            ' recognised.
            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDTO.Location{0}.MinumumLevel", i.ToString()) _
                        , "LocationStockDto.MinimumLevel" _
                        , discontinuedMessage & "locations" _
                    ) _
                )

            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDTO.Location{0}.ReorderLevel", i.ToString()) _
                        , "LocationStockDto.ReorderLevel" _
                        , discontinuedMessage & "locations" _
                    ) _
                )

            ' The bin entry alone is paired with "BinDTO.Bin" and uses the bins message.
            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDTO.Location{0}.BinDTO.Bin", i.ToString()) _
                        , "BinDTO.Bin" _
                        , discontinuedMessage & "bins" _
                    ) _
                )
        Next

    End Sub

    ''' <summary>
    ''' Appends two entries for each of search slots 1 to 10, mutating the caller's list.
    ''' </summary>
    Private Sub AddSearchCategoryDiscontinedProperties(discontinuedProperties As List(Of API.Types.MetaData.DiscontinuedProperty))

        Dim discontinuedMessage As string = "Added to support all the "
        For i = 1 To 10

            ' Every search category entry passes an empty string as its second argument; for i =
            ' 10 the path is "StockDto.ItemSearch10.Value".
            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDto.ItemSearch{0}.Value", i.ToString()) _
                        , "" _
                        , discontinuedMessage & "search categories" _
                    ) _
                )

            discontinuedProperties.add( _
                New API.Types.MetaData.DiscontinuedProperty _
                    ( _
                        String.Format("StockDto.ItemSearch{0}.Category", i.ToString()) _
                        , "" _
                        , discontinuedMessage & "search categories" _
                    ) _
                )
        Next

    End Sub

End Class
