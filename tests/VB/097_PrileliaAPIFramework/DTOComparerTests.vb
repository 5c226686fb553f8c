Imports Prilelia.API.Framework.MetaData
Imports Prilelia.DTO.Base.Attributes
Imports Xunit

Namespace APIFramework

    ''' <summary>
    ''' Only properties marked with DTOField are compared. Note has no attribute, so changes to it
    ''' are never reported.
    ''' </summary>
    Public Class StockItemDTO
        <DTOField("Code", 10)>
        Public Property Code As String
        <DTOField("Description", 40)>
        Public Property Description As String
        <DTOField("Price", 0)>
        Public Property Price As Double?
        Public Property Note As String
        ''' <summary>
        ''' SpecialProperties.Object marks a nested DTO. SpecialProperties.List below marks a list
        ''' of DTOs.
        ''' </summary>
        <DTOField("Level", SpecialProperties.Object)>
        Public Property Level As StockLevelDTO
    End Class

    Public Class StockLevelDTO
        <DTOField("Quantity", 0)>
        Public Property Quantity As Double?
    End Class

    Public Class StockBinsDTO
        <DTOField("Bins", SpecialProperties.List)>
        Public Property Bins As List(Of StockLevelDTO)
    End Class

    Public Class DTOComparerTests

        <Fact>
        Public Sub DifferencesAreFoundByPropertyPath()
            ' Code and Price match and Note is not compared, so Description is the one difference.
            Dim existing As New StockItemDTO() With {.Code = "A1", .Description = "Bolt", .Price = 1.5, .Note = "x"}
            Dim changed As New StockItemDTO() With {.Code = "A1", .Description = "Nut", .Price = 1.5, .Note = "y"}
            Dim results = New DTOComparer().CompareDTO(existing, changed)
            Dim difference = Assert.Single(results.Differences)
            Assert.Equal("Bolt", difference.ExistingValue)
            Assert.Equal("Nut", difference.NewValue)
            ' ObjectStack holds the property path that leads to the differing value.
            Assert.Contains("Description", difference.ObjectStack)
        End Sub

        <Fact>
        Public Sub BlankStringsAndRoundingNoiseAreNotDifferences()
            ' 0.1 + 0.2 is 0.30000000000000004 as a Double, yet it counts as equal to 0.3. Nothing
            ' and whitespace likewise count as the same blank string.
            Dim existing As New StockItemDTO() With {.Code = "A1", .Description = Nothing, .Price = 0.1 + 0.2}
            Dim changed As New StockItemDTO() With {.Code = "A1", .Description = "  ", .Price = 0.3}
            Assert.Empty(New DTOComparer().CompareDTO(existing, changed).Differences)
        End Sub

        <Fact>
        Public Sub MergeDataFillsMissingValuesFromTheExistingRecord()
            Dim existing As New StockItemDTO() With {.Code = "A1", .Description = "Bolt", .Price = 2}
            Dim changed As New StockItemDTO() With {.Code = "A1"}
            ' With MergeData on, values missing from the second record are copied from the first
            ' before they are compared.
            Dim results = New DTOComparer() With {.MergeData = True}.CompareDTO(existing, changed)
            Assert.Empty(results.Differences)
            ' The merge writes into the changed record itself, so the caller's DTO is modified.
            Assert.Equal("Bolt", changed.Description)
            Assert.Equal(2.0, changed.Price)
        End Sub

        <Fact>
        Public Sub AnObjectSetOnOneRecordOnlyIsOneDifference()
            Dim withoutLevel As New StockItemDTO() With {.Code = "A1"}
            Dim withLevel As New StockItemDTO() With {.Code = "A1", .Level = New StockLevelDTO() With {.Quantity = 4}}
            ' A nested object present on one side only is reported once, with the text "Not
            ' nothing" on the side that holds it, whichever argument that is.
            Assert.Equal("Not nothing", Assert.Single(New DTOComparer().CompareDTO(withoutLevel, withLevel).Differences).NewValue)
            Assert.Equal("Not nothing", Assert.Single(New DTOComparer().CompareDTO(withLevel, withoutLevel).Differences).ExistingValue)
        End Sub

        <Fact>
        Public Sub AListLeftEmptyOnOneRecordIsACountDifference()
            Dim withoutBins As New StockBinsDTO()
            Dim withBins As New StockBinsDTO() With {.Bins = New List(Of StockLevelDTO) From {New StockLevelDTO()}}
            Dim difference = Assert.Single(New DTOComparer().CompareDTO(withoutBins, withBins).Differences)
            ' A list left as Nothing counts as 0 entries, so the difference is reported as counts
            ' 0 and 1.
            Assert.Equal(New Object() {0, 1}, {difference.ExistingValue, difference.NewValue})
            ' Two lists that are both Nothing are not a difference.
            Assert.Empty(New DTOComparer().CompareDTO(withoutBins, New StockBinsDTO()).Differences)
        End Sub

        <Fact>
        Public Sub MergingIntoAShorterListRecordsTheCountAndMergesTheLinesBothHold()
            Dim existing As New StockBinsDTO() With {.Bins = New List(Of StockLevelDTO) From {New StockLevelDTO() With {.Quantity = 4}, New StockLevelDTO() With {.Quantity = 5}}}
            Dim changed As New StockBinsDTO() With {.Bins = New List(Of StockLevelDTO) From {New StockLevelDTO()}}
            ' CompareMergeDTO merges as it compares. It returns the differences themselves: here
            ' only the line counts, 2 against 1.
            Dim difference = Assert.Single(DTOUtils.CompareMergeDTO(existing, changed))
            Assert.Equal(New Object() {2, 1}, {difference.ExistingValue, difference.NewValue})
            ' Only the first line exists on both records. Its missing Quantity is filled from the
            ' existing 4. The existing second line is not copied over.
            Assert.Equal(4.0, changed.Bins(0).Quantity)
        End Sub

    End Class
End Namespace
