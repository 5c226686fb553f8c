' Reads price-list data from named spreadsheet ranges into SOP or POP price-list DTOs. Range
' statuses are split into product-level groups and price-list groups by the first dot-separated
' segment of their property name. PopulateMainDto appends the product ranges to each price-list
' group, reads single-cell and multi-row values, and hands them to PopulateDto. PopulateDto fills
' the header from single cells and builds one detail object per non-empty key-range row through
' GetChildObject, with SetValue writing each value by reflection. SetValue looks properties up in
' the shared Cache module, so a DTO type must be cached before its values are set.
Imports System.Reflection
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.Types.Ranges
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.DTO.Base

Friend Class PriceListLoader

    Public Property RangeGroupStatus As RangeGroupStatusDTO
    ''' <summary>
    ''' Indexed by a range's property full name to get the metadata that names the sheet range and
    ''' the target property.
    ''' </summary>
    Public Property ExcelMetaData As ExcelMetaDataDTO
    Public SpreadSheetIO As ISpreadsheetIO
    Public SpreadSheetIOAPI As Core.SpreadsheetIOAPI

    Public Sub New(rangeGroupStatus As RangeGroupStatusDTO, spreadSheetIO As ISpreadsheetIO, excelMetadata As ExcelMetaDataDTO, spreadSheetIOApi As Core.SpreadsheetIOAPI)
        Me.RangeGroupStatus = rangeGroupStatus
        Me.ExcelMetaData = excelMetadata
        Me.SpreadSheetIO = spreadSheetIO
        Me.SpreadSheetIOAPI = spreadSheetIOApi
    End Sub

    ''' <summary>
    ''' Builds SOP price lists: ranges whose first name segment starts with PriceListSOP form one
    ''' list each, and product-level ranges are shared into all of them; returns Nothing when no
    ''' list results.
    ''' </summary>
    Public Function PopulateSOPDTO(populateDetails As Boolean) As PriceListSOPMainDTO
        Dim singleRowRanges As Dictionary(Of String, List(Of RangeStatus))
        Dim productRangeGroup = GetProductRange()
        singleRowRanges = GetPriceListRangeByDtoName("PriceListSOP")

        ' Product ranges go in as the shared group and SOP ranges as the per-list groups;
        ' useAccount is False, so no Account range is required.
        Dim populatedDtoList As List(Of PriceListSOPDTO) = PopulateMainDto(Of PriceListSOPDTO)((GetType(PriceListSOPDetailDTO)), productRangeGroup, singleRowRanges, False, True, populateDetails)

        If populatedDtoList Is Nothing OrElse populatedDtoList.Count = 0 Then Return Nothing

        For Each dto As PriceListSOPDTO In populatedDtoList
            ' Drops detail lines that have neither a current nor a new price, so a row carrying
            ' only a code is not returned.
            dto.PriceListDetailList.RemoveAll(Function(d) (Not d.Price.HasValue AndAlso Not d.NewPrice.HasValue))
        Next

        Return New PriceListSOPMainDTO() With {
            .PriceListSOPList = populatedDtoList
        }
    End Function

    Public Function PopulatePOPDto(populateDetails As Boolean) As PriceListPOPMainDTO
        Dim singleRowRanges As Dictionary(Of String, List(Of RangeStatus))
        Dim productRangeGroup = GetProductRange()
        singleRowRanges = GetPriceListRangeByDtoName("PriceListPOP")

        ' The check on PriceListPOPDTO alone decides whether all three types get cached, so they
        ' are cached together once per process.
        If Not Cache._propertyCache.ContainsKey(GetType(PriceListPOPDTO)) Then
            Cache.CacheProperty(GetType(PriceListPOPMainDTO))
            Cache.CacheProperty(GetType(PriceListPOPDTO))
            Cache.CacheProperty(GetType(PriceListDetailDTO))
        End If

        Dim populatedDtoList As List(Of PriceListPOPDTO) = PopulateMainDto(Of PriceListPOPDTO)((GetType(PriceListPOPDetailDTO)), productRangeGroup, singleRowRanges, False, True, populateDetails)
        If populatedDtoList Is Nothing OrElse populatedDtoList.Count = 0 Then Return Nothing

        For Each dto As PriceListPOPDTO In populatedDtoList
            dto.PriceListDetailList.RemoveAll(Function(d) (Not d.Price.HasValue AndAlso Not d.NewPrice.HasValue))
        Next

        Return New PriceListPOPMainDTO() With {
            .PriceListPOPList = populatedDtoList
        }
    End Function

    Private Function GetProductRange() As Dictionary(Of String, List(Of RangeStatus))
        ' Groups by the text before the first dot and leaves out both price-list prefixes, so what
        ' remains are product-level groups such as ProductServiceCode and Account.
        Return RangeGroupStatus.StatusList.GroupBy(Function(r) r.PropertyName.Name.Split(New Char() {CType(".", Char)}).First).Where(Function(g) Not (g.Key.StartsWith("PriceListPOP") OrElse g.Key.StartsWith("PriceListSOP"))).ToDictionary(Function(g) g.Key, Function(g) g.ToList)
    End Function
    Private Function GetPriceListRangeByDtoName(name As String) As Dictionary(Of String, List(Of RangeStatus))
        ' A name such as "PriceListSOP.Price" groups under "PriceListSOP"; StartsWith also takes
        ' any longer key with that prefix as its own group.
        Return RangeGroupStatus.StatusList.GroupBy(Function(r) r.PropertyName.Name.Split(New Char() {CType(".", Char)}).First).Where(Function(g) g.Key.StartsWith(name)).ToDictionary(Function(g) g.Key, Function(g) g.ToList)
    End Function

    ''' <summary>
    ''' Returns Nothing when either group set is empty, otherwise one T per price-list group that
    ''' has a single-cell range and a multi-row key range; childType is the detail class created per
    ''' row.
    ''' </summary>
    Private Function PopulateMainDto(Of T As {New, PriceListBaseDTO})(childType As Type, singleRangeGroup As Dictionary(Of String, List(Of RangeStatus)), groupByDetail As Dictionary(Of String, List(Of RangeStatus)), useAccount As Boolean, useProductService As Boolean, populateDetails As Boolean) As List(Of T)
        Dim singleRowRangeValues As New Dictionary(Of RangeStatus, Object)
        Dim multiRowRangeValues As New Dictionary(Of RangeStatus, Object(,))

        If singleRangeGroup.Count = 0 OrElse groupByDetail.Count = 0 Then Return Nothing

        For Each group As KeyValuePair(Of String, List(Of RangeStatus)) In singleRangeGroup
            For Each groupDetail As KeyValuePair(Of String, List(Of RangeStatus)) In groupByDetail
                ' The same shared range objects are appended to every price-list group's list;
                ' those lists are built fresh by GetPriceListRangeByDtoName on each call, so
                ' nothing carries over between calls.
                groupDetail.Value.AddRange(group.Value)
            Next
        Next

        Dim populatedDtoList As New List(Of T)


        Dim accountRange As RangeStatus = Nothing
        ' Without a ProductServiceCode group the whole load fails with an exception, before any
        ' cell is read.
        Dim productServiceRange = If(singleRangeGroup.ContainsKey("ProductServiceCode"), singleRangeGroup("ProductServiceCode").FirstOrDefault, Nothing)
        If productServiceRange Is Nothing Then
            Throw New Exception("Product/Service range required")
        End If
        accountRange = If(singleRangeGroup.ContainsKey("Account"), singleRangeGroup("Account").FirstOrDefault, Nothing)

        If useAccount AndAlso accountRange Is Nothing Then
            Throw New Exception("Account range required")
        End If

        For Each group As KeyValuePair(Of String, List(Of RangeStatus)) In groupByDetail

            ' The two dictionaries are reused across groups, so they are emptied before each
            ' group's values are read.
            singleRowRangeValues.Clear()
            multiRowRangeValues.Clear()

            For Each r In group.Value
                ' A one-row range is read as the cell at position 1; larger ranges are read as a
                ' two-dimensional array indexed from 1, as used by PopulateDto and GetChildObject.
                If r.RangeSize = 1 Then
                    singleRowRangeValues.Add(r, SpreadSheetIO.GetValue(1, SpreadSheetIOAPI.RangeNames.FullRangeName(ExcelMetaData(r.PropertyName.FullName))))
                Else
                    multiRowRangeValues.Add(r, SpreadSheetIO.GetRangeValues(SpreadSheetIOAPI.RangeNames.FullRangeName(ExcelMetaData(r.PropertyName.FullName))))
                End If
            Next

            'SingleRow range vaules will be assigned to all rows in multiRowRangeValues. Therefore doesn't make sense to run if there are no multiRow ranges
            If singleRowRangeValues.Count > 0 Then

                ' The key range decides how many rows are walked and which rows exist; a group
                ' with no multi-row range listed in ExcelMetaData.KeyRange yields no DTO.
                Dim keyRange As RangeStatus = multiRowRangeValues.Keys.Where(Function(k) ExcelMetaData.KeyRange.Contains(k.PropertyName.FullName)).FirstOrDefault

                If keyRange IsNot Nothing Then
                    Dim dto As T = PopulateDto(Of T)(Activator.CreateInstance(GetType(T)), childType, singleRowRangeValues, multiRowRangeValues, keyRange, populateDetails, accountRange, productServiceRange)
                    If dto IsNot Nothing Then
                        populatedDtoList.Add(dto)
                    End If
                End If
            End If
        Next
        Return populatedDtoList
    End Function

    ''' <summary>
    ''' Fills dto's single-cell properties from row 1, then turns each row of the key range into a
    ''' detail line.
    ''' </summary>
    Private Function PopulateDto(Of T As {New, PriceListBaseDTO}) _
        (dto As T, childObjectType As Type, singleRowRangeValues As Dictionary(Of RangeStatus, Object), multiRowRangeValues As Dictionary(Of RangeStatus, Object(,)), keyRange As RangeStatus, populateDetails As Boolean, accountRange As RangeStatus, productServiceRange As RangeStatus) As T

        Dim productServiceList As New List(Of Object)
        Dim childObject As BusinessDTO = Nothing
        Dim productServiceCode As Object

        For Each row In singleRowRangeValues
            SetValue(dto, row.Key, 1)
        Next

        ' Row count is the first dimension of the key range's array, e.g. a 20-row key range gives
        ' i = 1 to 20.
        For i As Integer = 1 To CType(multiRowRangeValues(keyRange), Object(,)).GetLength(0)

            childObject = GetChildObject(childObjectType, i, multiRowRangeValues, keyRange)
            If childObject Is Nothing Then Continue For

            ' Read by name through reflection, so childObjectType needs a public
            ' ProductServiceCode property.
            productServiceCode = childObject.GetType().GetProperty("ProductServiceCode").GetValue(childObject)

            ' Rows that already carry a product/service code are added as detail lines as they
            ' are.
            If productServiceCode IsNot Nothing Then
                CObj(dto).PriceListDetailList.Add(childObject)
                Continue For
            End If

            If populateDetails Then
                For Each row In multiRowRangeValues

                    ' Writes the row's values onto the detail again through the same SetValue used
                    ' in GetChildObject.
                    SetValue(childObject, row.Key, i)

                Next

                CObj(dto).PriceListDetailList.Add(childObject)

                'Reset detail so it doesn't add a duplicate entry
                childObject = Nothing

            Else
                ' Without details, reading stops at the first row that has no code.
                Exit For
            End If
        Next

        ' PopulateMainDto only calls this with at least one single-cell value, so from there dto
        ' is returned.
        If singleRowRangeValues.Count = 0 Then Return Nothing
        Return dto
    End Function

    ''' <summary>
    ''' Returns Nothing when the key range's cell in column 1 of the row is empty; otherwise a new
    ''' detail holding every multi-row value for that row.
    ''' </summary>
    Private Function GetChildObject(childObjectType As Type, index As Integer, multiRowRangeValues As Dictionary(Of RangeStatus, Object(,)), keyRange As RangeStatus) As BusinessDTO
        Dim childObject As Object
        If multiRowRangeValues(keyRange)(index, 1) Is Nothing Then Return Nothing
        childObject = Activator.CreateInstance(childObjectType)
        ' The line's row in the ranges, as the sheet writer reads it back (SourceID) and errors are placed.
        childObject.SourceId = index
        For Each multiRowRange In multiRowRangeValues
            SetValue(childObject, multiRowRange.Key, index)
        Next
        Return childObject
    End Function

    Private Sub SetValue(obj As Object, range As RangeStatus, index As Integer)
        ' obj's type must already be in Cache._propertyCache, since the dictionary indexer below
        ' throws KeyNotFoundException for an uncached type.
        Dim propName As String() = ExcelMetaData(range.PropertyName.FullName).PropertyName.Name.Split(New Char() {CType(".", Char)})

        ' The segment after the first dot is tried first, e.g. "PriceListPOP.NewPrice" sets
        ' NewPrice; only when obj lacks it is the first segment tried, and a name matching neither
        ' is skipped without error.
        If propName.Length > 1 AndAlso Cache._propertyCache(obj.GetType).ContainsKey(propName(1)) Then
            Dim childPropInfo As PropertyInfo = Cache._propertyCache(obj.GetType).Item(propName(1))
            ' The cell is read at the given row and converted to the property's own type before
            ' being assigned.
            childPropInfo.SetValue(obj, SpreadSheetIOAPI.GetValue(index, ExcelMetaData(range.PropertyName.FullName), childPropInfo.PropertyType, String.Empty))

        ElseIf Cache._propertyCache(obj.GetType).ContainsKey(propName(0)) Then
            Dim childPropInfo As PropertyInfo = Cache._propertyCache(obj.GetType).Item(propName(0))
            childPropInfo.SetValue(obj, SpreadSheetIOAPI.GetValue(index, ExcelMetaData(range.PropertyName.FullName), childPropInfo.PropertyType, String.Empty))
        End If
    End Sub
End Class

Module Cache
    ''' <summary>
    ''' Shared for the whole process: per type, a map from property name to PropertyInfo for
    ''' properties marked with DTOFieldAttribute, so unmarked properties are never set by SetValue.
    ''' </summary>
    Public _propertyCache As New Dictionary(Of Type, Dictionary(Of String, PropertyInfo))
    Public Sub CacheProperty(t As Type)
        If Not _propertyCache.ContainsKey(t) Then
            ' A type already present is skipped, so calling this again for the same type leaves
            ' the cache unchanged.
            _propertyCache.Add(t, t.GetProperties.Where(Function(p) p.GetCustomAttributes(GetType(DTO.Base.Attributes.DTOFieldAttribute), False).Length > 0).ToDictionary(Function(p) p.Name, Function(p) p))
        End If
    End Sub

End Module
