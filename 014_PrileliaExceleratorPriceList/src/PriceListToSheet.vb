' Writes SOP and POP price lists onto a spreadsheet through named ranges described by the sheet's
' range status and metadata. MergedItems gathers every detail row of all given SOP and POP lists
' by its Key and gives each distinct key one shared SourceID, which later serves as the row index
' on the sheet, so merging has to happen before writing. Each PutSOPPriceListOnSheet or
' PutPOPPriceListOnSheet call rebuilds the split-by-dot name cache and separates the per-item
' ranges from the ranges of the named price list group. It then hands them to PutPriceListOnSheet.
' One-cell ranges receive the list's own values at row 1, while the other ranges receive each
' detail's values at its SourceID row.
Imports System.Reflection
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.Types.Ranges
Imports Prilelia.Excelerator.Types.File
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator

''' <summary>
''' Each write looks up a range's field in ExcelMetaData by the range's full property name and sends
''' the value through SpreadSheetIOAPI.
''' </summary>
Friend Class PriceListToSheet
    Private _RangeGroupStatus As RangeGroupStatusDTO
    Public Property RangeGroupStatus As RangeGroupStatusDTO
        Get
            Return _RangeGroupStatus
        End Get
        Set(ByVal value As RangeGroupStatusDTO)
            _RangeGroupStatus = value
        End Set
    End Property

    Private _ExcelMetaData As ExcelMetaDataDTO
    Public Property ExcelMetaData As ExcelMetaDataDTO
        Get
            Return _ExcelMetaData
        End Get
        Set(ByVal value As ExcelMetaDataDTO)
            _ExcelMetaData = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as given to the constructor; the writes in this class go through SpreadSheetIOAPI
    ''' instead.
    ''' </summary>
    Public SpreadSheetIO As ISpreadsheetIO
    Public SpreadSheetIOAPI As Core.SpreadsheetIOAPI

    Public Sub New(ByVal rangeGroupStatus As RangeGroupStatusDTO, _
                   ByVal spreadSheetIO As ISpreadsheetIO, _
                   ByVal excelMetadata As ExcelMetaDataDTO, _
                   ByVal spreadSheetIOApi As Core.SpreadsheetIOAPI)
        Me.RangeGroupStatus = rangeGroupStatus
        Me.ExcelMetaData = excelMetadata
        Me.SpreadSheetIO = spreadSheetIO
        Me.SpreadSheetIOAPI = spreadSheetIOApi
    End Sub

    Public Sub Initialize()
        ' Without this, a second MergedItems call would append to the lists of the earlier merge
        ' and number SourceIDs across both sets.
        _mergedItems.Clear()
    End Sub

    ''' <summary>
    ''' Maps each detail Key to all SOP and POP detail rows that carry it.
    ''' </summary>
    Public _mergedItems As New Dictionary(Of String, List(Of PriceListDetailDTO))
    Public Sub MergedItems(ByVal sopItems As List(Of PriceListSOPDTO), _
                                     ByVal popItems As List(Of PriceListPOPDTO))
        ' A key found in several lists, or twice in one list, collects every matching detail under
        ' one entry.
        For Each item As PriceListSOPDTO In sopItems
            For Each detail As PriceListSOPDetailDTO In item.PriceListDetailList
                If Not _mergedItems.ContainsKey(detail.Key) Then
                    _mergedItems.Add(detail.Key, New List(Of PriceListDetailDTO))
                End If
                _mergedItems(detail.Key).Add(detail)
            Next
        Next

        For Each item As PriceListPOPDTO In popItems
            For Each detail As PriceListPOPDetailDTO In item.PriceListDetailList
                If Not _mergedItems.ContainsKey(detail.Key) Then
                    _mergedItems.Add(detail.Key, New List(Of PriceListDetailDTO))
                End If
                _mergedItems(detail.Key).Add(detail)
            Next
        Next
        ' Each distinct key gets one number starting at 1, and every detail under it gets that
        ' SourceID; if key A (in SOP and POP) is enumerated before key B (POP only), both A
        ' details get 1 and the B detail gets 2.
        Dim index As Integer = 1
        For Each kvp As KeyValuePair(Of String, List(Of PriceListDetailDTO)) In _mergedItems
            For Each detailDto As PriceListDetailDTO In kvp.Value
                detailDto.SourceID = index
            Next
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' The first part of the split name is the group and the second is the property to read.
    ''' </summary>
    Private _splitByDot As New Dictionary(Of RangeStatus, String())
    Public Sub PutSOPPriceListOnSheet(ByVal sopDto As PriceListSOPDTO,
                                      ByVal priceListIndex As Integer)
        ' Cleared first because Dictionary.Add throws on a range already present from an earlier
        ' call.
        _splitByDot.Clear()
        RangeGroupStatus.StatusList.ToList.ForEach(Sub(r As RangeStatus)
                                                       _splitByDot.Add(r, r.PropertyName.Name.Split("."c))
                                                   End Sub)
        ' Ranges outside every price list group, such as ProductServiceCode, are the per-item
        ' columns shared by all lists.
        Dim groupByProduct As Dictionary(Of String, List(Of RangeStatus)) = GetProductRange()
        ' For index 2 this keeps only ranges whose name before the first dot is exactly
        ' PriceListSOP_2.
        Dim groupByPriceList As Dictionary(Of String, List(Of RangeStatus)) = _
            GetPriceListRangeByDtoName(String.Format("PriceListSOP_{0}", priceListIndex))
        ' No range group on the sheet has this name, so this list has nowhere to go.
        If groupByPriceList.Count = 0 Then
            Throw New Exception(String.Format("SOP Price list with index {0} is not defined on the sheet", priceListIndex.ToString))
        End If
        PutPriceListOnSheet(sopDto, groupByProduct, groupByPriceList, False, String.Format("PriceListSOP_{0}", priceListIndex))
    End Sub

    ''' <summary>
    ''' Same steps as the SOP version, using groups named PriceListPOP_{index}.
    ''' </summary>
    Public Sub PutPOPPriceListOnSheet(ByVal sopDto As PriceListPOPDTO,
                                      ByVal priceListIndex As Integer)
        _splitByDot.Clear()
        RangeGroupStatus.StatusList.ToList.ForEach(Sub(r As RangeStatus)
                                                       _splitByDot.Add(r, r.PropertyName.Name.Split("."c))
                                                   End Sub)
        Dim groupByProduct As Dictionary(Of String, List(Of RangeStatus)) = GetProductRange()
        Dim groupByPriceList As Dictionary(Of String, List(Of RangeStatus)) = _
            GetPriceListRangeByDtoName(String.Format("PriceListPOP_{0}", priceListIndex))
        If groupByPriceList.Count = 0 Then
            Throw New Exception(String.Format("POP Price list with index {0} is not defined on the sheet", priceListIndex.ToString))
        End If
        PutPriceListOnSheet(sopDto, groupByProduct, groupByPriceList, False, String.Format("PriceListPOP_{0}", priceListIndex))
    End Sub


    ''' <summary>
    ''' Groups ranges by the part of the name before the first dot, so a range named Account.Name
    ''' falls in group Account, and drops groups whose key begins with PriceListPOP or PriceListSOP.
    ''' </summary>
    Private Function GetProductRange() As Dictionary(Of String, List(Of RangeStatus))
        Return RangeGroupStatus.StatusList _
            .GroupBy(Function(r) r.PropertyName.Name.Split("."c).First) _
            .Where(Function(g) Not g.Key.StartsWith("PriceListPOP") AndAlso Not g.Key.StartsWith("PriceListSOP")) _
            .ToDictionary(Function(g) g.Key, Function(g) g.ToList)
    End Function

    ''' <summary>
    ''' Exact match, so "PriceListSOP_1" does not pick up groups such as "PriceListSOP_10".
    ''' </summary>
    Private Function GetPriceListRangeByDtoName(ByVal name As String) As Dictionary(Of String, List(Of RangeStatus))
        ' Returns an empty dictionary when no range belongs to that group, which both callers turn
        ' into an error.
        Return RangeGroupStatus.StatusList _
            .GroupBy(Function(r) r.PropertyName.Name.Split("."c).First) _
            .Where(Function(g) g.Key = name) _
            .ToDictionary(Function(g) g.Key, Function(g) g.ToList)
    End Function

    ''' <summary>
    ''' Sorts the ranges for one price list into one-cell and multi-row sets, finds the key, product
    ''' and account ranges, then writes values through the overload below.
    ''' </summary>
    Private Sub PutPriceListOnSheet(ByVal dto As BusinessDTO, _
                                    ByVal groupBySingleRange As Dictionary(Of String, List(Of RangeStatus)), _
                                    ByVal groupByDetail As Dictionary(Of String, List(Of RangeStatus)), _
                                    ByVal useAccount As Boolean, _
                                    ByVal groupToUse As String)
        Dim singleItemRangeValues As New List(Of RangeStatus)
        Dim multiRowRangeValuess As New List(Of RangeStatus)

        'merge 2 ranges of SOP/POP
        For Each kvp As KeyValuePair(Of String, List(Of RangeStatus)) In groupBySingleRange
            ' Adds the per-item ranges, except one-cell ranges with no dot in their name, to
            ' each price list group's list, so the size split below sorts them together with
            ' the list's own ranges. These lists are built fresh for this call.
            For Each kvp2 As KeyValuePair(Of String, List(Of RangeStatus)) In groupByDetail
                kvp2.Value.AddRange(kvp.Value.Where(Function(r) r.RangeSize > 1 OrElse _splitByDot(r).Length > 1))
            Next
        Next

        Dim accountRangeStatus As RangeStatus = Nothing
        ' Takes the first range of the ProductServiceCode group and stops here with an error if
        ' the sheet has none.
        Dim productRangeStatus As RangeStatus = If(groupBySingleRange.ContainsKey("ProductServiceCode"), groupBySingleRange("ProductServiceCode").FirstOrDefault, Nothing)
        If productRangeStatus Is Nothing Then Throw New Exception("Product/Service range required")
        ' The key range is the first range whose full property name is listed in the metadata's
        ' KeyRange; its size caps how many detail rows fit.
        Dim keyRangeStatus As RangeStatus = RangeGroupStatus.StatusList _
            .Where(Function(k) ExcelMetaData.KeyRange.Contains(k.PropertyName.FullName)).FirstOrDefault
        accountRangeStatus = If(groupBySingleRange.ContainsKey("Account"), groupBySingleRange("Account").FirstOrDefault, Nothing)
        ' useAccount only makes the Account range mandatory; when an Account range exists, it is
        ' passed on and written either way.
        If useAccount AndAlso accountRangeStatus Is Nothing Then Throw New Exception("Account range required")

        singleItemRangeValues.Clear()
        multiRowRangeValuess.Clear()
        ' A group named exactly groupToUse must exist; the callers check this before calling.
        For Each rangeStatus As RangeStatus In groupByDetail(groupToUse)
            ' A size of 1 means a single cell written once from the list itself; larger ranges
            ' hold one cell per detail row.
            If rangeStatus.RangeSize = 1 Then
                singleItemRangeValues.Add(rangeStatus)
            Else
                multiRowRangeValuess.Add(rangeStatus)
            End If
        Next

        ' With no key range, nothing is written and no error is raised.
        If keyRangeStatus IsNot Nothing Then
            PutPriceListOnSheet(dto, 1, singleItemRangeValues, multiRowRangeValuess, keyRangeStatus, accountRangeStatus, productRangeStatus)
        End If

    End Sub

    ''' <summary>
    ''' Writes the list's own property values into one-cell ranges at row 1, then each child
    ''' detail's values at the row given by its SourceID.
    ''' </summary>
    Private Sub PutPriceListOnSheet(ByVal parentObject As BusinessDTO,
                                    ByVal index As Integer,
                                    ByVal singleItemRangeValue As List(Of RangeStatus) _
                                    , ByVal multiRowRangeValues As List(Of RangeStatus), _
                                    ByVal keyRange As RangeStatus,
                                    Optional ByVal accountRangeStatus As RangeStatus = Nothing,
                                    Optional ByVal productServiceCodeRangeStatus As RangeStatus = Nothing)
        ' The value comes from the parent's property named by the second part of the range name,
        ' so every one-cell range here needs a dotted name.
        If index = 1 Then
            For Each rangeStatus As RangeStatus In singleItemRangeValue
                Dim field As ExcelMetaDataField = ExcelMetaData(rangeStatus.PropertyName.FullName)
                SpreadSheetIOAPI.PutValue(index, field, Cache._propertyCache(parentObject.GetType)(_splitByDot(rangeStatus)(1)).GetValue(parentObject))
            Next
        End If

        ' With a key range of 10 cells, SourceIDs 1 to 10 are written and a detail with SourceID
        ' 11 raises the error.
        Dim maxIndex As Integer = keyRange.RangeSize
        For Each detail As PriceListDetailDTO In parentObject.Children
            ' Details that share a Key across SOP and POP share a SourceID, so they land on the
            ' same row, each in its own columns.
            index = CType(detail.SourceID, Integer)
            ' Checked before the row is written, so no value lands past the key range.
            If (index > maxIndex) Then
                Throw New Exception("Not enough range size")
            End If
            If accountRangeStatus IsNot Nothing Then PutValue(detail, accountRangeStatus, index)
            If productServiceCodeRangeStatus IsNot Nothing Then PutValue(detail, productServiceCodeRangeStatus, index)
            For Each rangeStatus As RangeStatus In multiRowRangeValues
                PutValue(detail, rangeStatus, index)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Moves down from index while the key range's cell at that row holds text, and returns the
    ''' first blank or whitespace row; with rows 1 and 2 filled, starting at 1 returns 3.
    ''' </summary>
    Private Function GetNextIndex(ByVal keyRange As RangeStatus,
                                  ByVal index As Integer) As Integer
        Do While Not String.IsNullOrWhiteSpace(Convert.ToString(SpreadSheetIOAPI.GetValue(index, ExcelMetaData(keyRange.PropertyName.FullName))))
            index += 1
        Loop
        Return index
    End Function

    ''' <summary>
    ''' Reads the property named by the part after the first dot if the object's type has it,
    ''' otherwise the part before it, so for Account.Name it tries Name, then Account; when neither
    ''' exists, nothing is written to that cell.
    ''' </summary>
    Private Sub PutValue(ByVal obj As Object, ByVal rangeStatus As RangeStatus, ByVal index As Integer)
        Dim propertyArray As String() = _splitByDot(rangeStatus)

        If propertyArray.Length > 1 AndAlso Cache._propertyCache(obj.GetType).ContainsKey(propertyArray(1)) Then
            Dim propertyInfo As PropertyInfo = Cache._propertyCache(obj.GetType)(propertyArray(1))
            SpreadSheetIOAPI.PutValue(index, ExcelMetaData(rangeStatus.PropertyName.FullName), propertyInfo.GetValue(obj))
        ElseIf Cache._propertyCache(obj.GetType).ContainsKey(propertyArray(0)) Then
            Dim propertyInfo As PropertyInfo = Cache._propertyCache(obj.GetType)(propertyArray(0))
            SpreadSheetIOAPI.PutValue(index, ExcelMetaData(rangeStatus.PropertyName.FullName), propertyInfo.GetValue(obj))
        End If
    End Sub

End Class
