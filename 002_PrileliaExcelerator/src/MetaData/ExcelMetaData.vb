' Builds a collection of Excel range fields, keyed by full property name, by merging Excel-level
' metadata from IExcelMetaDataSource with the API metadata definition from IMetaDataSource.
' LoadMetaData reads both sources, raises BeforeLoadingMetaData, clears the collection and merges
' scalar fields through a RangeNameMerger, either API-first or Excel-first. It then copies
' transaction groups, list and complex properties and group headings, adds download-only copies
' and groups, and expands each array into one field per element. Last, it copies key ranges and
' mutually exclusive pairs and prunes group headings to those used by a range or its descendants.
' Both sources must be set before loading; the parameterless constructor leaves them Nothing.
Imports System.Collections.ObjectModel
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types.Interfaces

Namespace Prilelia.Excelerator.MetaData
Public Class ExcelMetaData
    Inherits KeyedCollection(Of String, ExcelMetaDataField)


#Region "Events"
    ''' <summary>
    ''' Raised after both sources are read and before the collection is cleared, so handlers receive
    ''' the same objects that the merge then reads.
    ''' </summary>
    Public Event BeforeLoadingMetaData(excelBasicMetaData As ExcelBasicMetaData, metadataDefinition As Prilelia.API.Types.MetaData.MetaDataDefinition)
    ''' <summary>
    ''' Raised once per generated array element field, with its 1-based element index, just before
    ''' the field is added to the collection.
    ''' </summary>
    Public Event OnCreateArrayRange(exmeta As ExcelMetaDataField, arrayElement As Integer)

#End Region

#Region " Properties "

    ''' <summary>
    ''' Chooses the merge path: True walks the API fields and merges each one, False walks the Excel
    ''' fields and throws on any field that the API definition lacks.
    ''' </summary>
    Public Property MergeByMetadata As Boolean

    Private _usesDistinctRangeNames As Boolean
    ''' <summary>
    ''' Reset to False at the start of every load and set from the RangeNameMerger after array
    ''' expansion, so it reflects the most recent LoadMetaData only.
    ''' </summary>
    Public ReadOnly Property UsesDistinctRangeNames As Boolean
        Get
            Return _usesDistinctRangeNames
        End Get
    End Property

    ''' <summary>
    ''' Created lazily, then cleared and refilled from the API definition's transaction groups on
    ''' each load.
    ''' </summary>
    Public ReadOnly Property TransactionGroups As GroupMetaDataList
        Get
            If _transactionGroups Is Nothing Then
                _transactionGroups = New GroupMetaDataList
            End If
            Return _transactionGroups
        End Get
    End Property

    ''' <summary>
    ''' LoadMetaData assigns the API definition's ListProperties straight to the backing field,
    ''' replacing any list created lazily here.
    ''' </summary>
    Public ReadOnly Property ListProperties As MetaDataDefinitionList
        Get
            If _listProperties Is Nothing Then
                _listProperties = New MetaDataDefinitionList
            End If
            Return _listProperties
        End Get
    End Property

    Public ReadOnly Property ComplexProperties As MetaDataDefinitionList
        Get
            If _complexProperties Is Nothing Then
                _complexProperties = New MetaDataDefinitionList
            End If
            Return _complexProperties
        End Get
    End Property

    ''' <summary>
    ''' Set from the Excel metadata's KeyRange on each load.
    ''' </summary>
    Public Property KeyRange As String
    ''' <summary>
    ''' Holds extra key ranges loaded
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ExtraKeyRanges As List(Of String)
        Get
            If _extraKeyRanges Is Nothing Then
                _extraKeyRanges = New List(Of String)
            End If
            Return _extraKeyRanges
        End Get
    End Property

    ''' <summary>
    ''' Refilled pair by pair on each load; the Clear before refilling keeps Add from throwing on
    ''' keys left over from an earlier load.
    ''' </summary>
    Public ReadOnly Property NewExtraKeyRanges As Dictionary(Of String, List(Of String))
        Get
            If _newExtraKeyRanges Is Nothing Then
                _newExtraKeyRanges = New Dictionary(Of String, List(Of String))
            End If
            Return _newExtraKeyRanges
        End Get
    End Property

    ''' <summary>
    ''' Assigned from the API definition by whichever merge method runs; Nothing until the first
    ''' load.
    ''' </summary>
    Public Property DiscontinuedProperties As List(Of DiscontinuedProperty)

#End Region

#Region " Private Members "
    Private _transactionGroups As GroupMetaDataList
    Private _listProperties As MetaDataDefinitionList
    Private _complexProperties As MetaDataDefinitionList
    Private _extraKeyRanges As List(Of String)
    Private _newExtraKeyRanges As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Composite format whose {0} is a group ID, so group "Prices" becomes "PricesDownload".
    ''' </summary>
    Friend Const DownloadRangeFormat As String = "{0}Download"

#End Region

#Region " Default Indexer "
    ''' <summary>
    ''' Turns the lambda into a full property name with Utils.GetFullPropertyName and looks it up by
    ''' key; a missing key becomes an ExceleratorException naming the property, and any other
    ''' exception is rethrown unchanged.
    ''' </summary>
    Public Shadows Function Item(Of T)(
        ByVal expression As System.Linq.Expressions.Expression(Of System.Func(Of T, Object))
        ) As ExcelMetaDataField
        Dim retVal As ExcelMetaDataField
        Dim propName As String
        propName = Utils.GetFullPropertyName(Of T)(expression)
        Try
            retVal = MyBase.Item(propName)
        Catch kex As KeyNotFoundException
            Throw New ExceleratorException("Attempt to access excel range: " & propName & " that does not exist on the list")
        Catch ex As Exception
            Throw
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' The string lookup of the base, which the expression overload above would otherwise hide.
    ''' </summary>
    Public Shadows Function Item(key As String) As ExcelMetaDataField
        ' The base lookup throws KeyNotFoundException for a missing key; unlike the expression
        ' overload, it is not wrapped here.
        Return MyBase.Item(key)
    End Function

#Region " Private Functions "

    ''' <summary>
    ''' The key is the full property name, so adding two fields with the same name throws; array
    ''' expansion depends on the _index suffix to give each element a distinct key.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(exmeta As ExcelMetaDataField) As String
        Return exmeta.PropertyName.FullName()
    End Function
#End Region
#End Region

#Region " ExcelGroupHeadings "

    Private _excelGroupHeadingsList As ExcelDisplayGroupList
    ''' <summary>
    ''' Created lazily; rebuilt on each load from the Excel group headings, extended with download
    ''' groups, then pruned to the groups in use.
    ''' </summary>
    Public ReadOnly Property ExcelGroupHeadingsList As ExcelDisplayGroupList
        Get
            If _excelGroupHeadingsList Is Nothing Then
                _excelGroupHeadingsList = New ExcelDisplayGroupList
            End If
            Return _excelGroupHeadingsList
        End Get
    End Property

#End Region

#Region " Metadata Source "
    ''' <summary>
    ''' Interface to retrieve additional set of metadata that is held at the excel level
    ''' This set of metadata is not accessible via the api, but required by the excel application.
    ''' EG Screens, learning centres, colors etc
    ''' </summary>
    ''' <value></value>
    Public Property ExcelMetaDataSource As Prilelia.Excelerator.Interfaces.IExcelMetaDataSource

    ''' <summary>
    ''' API-side source; LoadMetaData dereferences it with no Nothing check.
    ''' </summary>
    Public Property MetaDataSource As IMetaDataSource

#End Region

#Region " Methods "

    ''' <summary>
    ''' Defaults: override and previous range names are used, previous range prefixes are not.
    ''' </summary>
    Public Sub LoadMetaData()
        LoadMetaData(True, True)
    End Sub

    Public Sub LoadMetaData(useOverrideRangeName As Boolean, usePreviousRangeName As Boolean)
        LoadMetaData(useOverrideRangeName, usePreviousRangeName, False)
    End Sub

    Public Sub LoadMetaData(useOverrideRangeName As Boolean, usePreviousRangeName As Boolean, usePreviousRangePrefix As Boolean)
        ' Both sources are called with no Nothing check, so an unset source fails here before
        ' anything is cleared.
        Dim excelBasicMetaData As ExcelBasicMetaData = ExcelMetaDataSource.GetMetaData()


        Dim apiMetadataList As API.Types.MetaData.MetaDataDefinition = MetaDataSource.GetMetaData()

        RaiseEvent BeforeLoadingMetaData(excelBasicMetaData, apiMetadataList)

        With excelBasicMetaData
            Dim rangeNameMerger As New RangeNameMerger(useOverrideRangeName, usePreviousRangeName, usePreviousRangePrefix,
                                                       .PreviousRangeNamePrefix,
                                                       .RangeNameMap) With {.TypeNameMap = excelBasicMetaData.TypeNameMap}

            ' Reset before merging so that a load which throws partway leaves it False rather than
            ' holding the value from an earlier load.
            _usesDistinctRangeNames = False

            ' Clears fields from any earlier load; without this, reloading would re-add the same
            ' keys and throw.
            Clear()

            If MergeByMetadata Then
                MergeByAPIFirst(apiMetadataList, excelBasicMetaData, rangeNameMerger)
            Else
                MergeByExcelFirst(apiMetadataList, excelBasicMetaData, rangeNameMerger)
            End If

            TransactionGroups.Clear()
            For Each gmd In apiMetadataList.TransactionGroups
                TransactionGroups.Add(gmd)
            Next

            _listProperties = apiMetadataList.ListProperties
            _complexProperties = apiMetadataList.ComplexProperties

            ExcelGroupHeadingsList.Clear()
            For Each groupHeading In .GroupHeadingsList
                ExcelGroupHeadingsList.Add(groupHeading)
            Next

            ' Runs after the scalar merge because it scans fields already in the collection, and
            ' before array expansion, so array element fields get no download copies.
            If excelBasicMetaData.HasDownloadOnlyRanges Then
                AddDownloadRangesAndGroups(excelBasicMetaData)
            End If

            ' Array elements are added after the group headings are copied, so their SubGroup
            ' display groups can survive the final pruning.
            LoadArraysMetaData(apiMetadataList, excelBasicMetaData, rangeNameMerger)

            _usesDistinctRangeNames = rangeNameMerger.UsesDistinctRangeNames
        End With

        With excelBasicMetaData
            ' Read after LoadArraysMetaData, which appends each extra-key array element's name to
            ' the Excel list, so those element names appear here as well.
            ExtraKeyRanges.Clear()
            KeyRange = .KeyRange
            For Each extraKeyRange In .ExtraKeyRanges
                ExtraKeyRanges.Add(extraKeyRange)
            Next

            NewExtraKeyRanges.Clear()
            For Each changedExtraKeyRangePair In .NewExtraKeyRanges
                NewExtraKeyRanges.Add(changedExtraKeyRangePair.Key, changedExtraKeyRangePair.Value)
            Next

            ' Array expansion has already replaced each array-level pair with one pair per
            ' element, so the copy holds the element-level pairs.
            MutuallyExclusiveRanges.Clear()
            For Each exclusivePair In .MutuallyExclusiveRanges
                MutuallyExclusiveRanges.Add(exclusivePair.Key, exclusivePair.Value)
            Next
        End With

        ' Runs last so pruning sees the download groups and array subgroups; a group is kept only
        ' if a range uses it or it is an ancestor of a kept group.
        Dim newGroupList As List(Of ExcelDisplayGroup) = CleanUpGroupsFromRanges(ExcelGroupHeadingsList, Me.ToList())
        ExcelGroupHeadingsList.Clear()
        For Each dg As ExcelDisplayGroup In newGroupList
            ExcelGroupHeadingsList.Add(dg)
        Next
    End Sub

    Private Sub LoadArraysMetaData(apiMetadataList As API.Types.MetaData.MetaDataDefinition, excelBasicData As ExcelBasicMetaData,
                                   rangeNameMerger As RangeNameMerger)
        For Each eamd As ExcelArrayMetaData In excelBasicData.ExcelArrayMetaDataList
            Dim arrayMetaData As API.Types.MetaData.ArrayMetaData = Nothing
            Dim arrayMetadataItem As API.Types.MetaData.MetaDataDefinition = Nothing

            ' HasKey searches nested arrays too and returns the definition that holds the array,
            ' so that definition's field for the key can be read next.
            If HasKey(apiMetadataList, eamd.Key, arrayMetaData, arrayMetadataItem) Then
                Dim apiDefaultArrayMetaData As API.Types.MetaData.ArrayMetaData = arrayMetaData
                Dim arrayMetaDataDefinition As API.Types.MetaData.MetaDataField = arrayMetadataItem(eamd.Key)
                Dim mutuallyExclusiveRangeName As String = String.Empty
                Dim SetMutuallyExclusive As Boolean
                ' The array key can appear on either side of a pair. Example: with pair "A"->"B"
                ' and array key "A", the pair is removed and each element is later added mapping
                ' to "B"; with key "B", the partner is "A".
                If excelBasicData.MutuallyExclusiveRanges.ContainsKey(eamd.Key) Then
                    mutuallyExclusiveRangeName = excelBasicData.MutuallyExclusiveRanges(eamd.Key)
                    excelBasicData.MutuallyExclusiveRanges.Remove(eamd.Key)
                    SetMutuallyExclusive = True
                ElseIf excelBasicData.MutuallyExclusiveRanges.ContainsValue(eamd.Key) Then
                    Dim kvp As KeyValuePair(Of String, String) = excelBasicData.MutuallyExclusiveRanges.First(Function(x) x.Value = eamd.Key)
                    mutuallyExclusiveRangeName = kvp.Key
                    excelBasicData.MutuallyExclusiveRanges.Remove(mutuallyExclusiveRangeName)
                    SetMutuallyExclusive = True
                End If
                For Each eambmd As ExcelBasicMetaDataField In eamd.ExcelBasicMetaDataList
                    Dim arrayMetaDataPath As String = eambmd.PropertyName.FullName
                    Dim previousRangeName As String = eambmd.PreviousVersionRangeName

                    ' Make sure property exists on array definition
                    If apiDefaultArrayMetaData.MetaDataDefinition.Contains(arrayMetaDataPath) Then
                        ' A positive Excel length overrides the API length; for example, Excel 0
                        ' and API 3 produce elements 1 to 3.
                        Dim arrayElementCount As Integer = If(eamd.ArrayLength > 0, eamd.ArrayLength, arrayMetaDataDefinition.ArrayLength)
                        Dim basePropMetaData As MetaDataField = apiDefaultArrayMetaData.MetaDataDefinition(arrayMetaDataPath)
                        Dim eamd_md As New MetaDataField

                        Dim isExtraKeyRange As Boolean = eamd.ExtraKeyRanges.Contains(arrayMetaDataPath)
                        ' A single MetaDataField is reused for every element, with only its Name
                        ' changed per pass; the base name is captured first for building nested
                        ' paths.
                        eamd_md.CopyFrom(basePropMetaData)
                        Dim NameBeforeArrayChange As String = basePropMetaData.Name

                        For arrayIdx As Integer = 1 To arrayElementCount
                            ' Only the first two dot-separated parts of the key are used. Example:
                            ' key "Order.Lines", element 2: if the base DTO type is "Order" the
                            ' path is "Lines_2", otherwise it is "Lines_2.Amount" when the base
                            ' name is "Amount".
                            Dim keyParts As String() = eamd.Key.Split("."c)
                            Dim arrayElementPath As String
                            If keyParts(0) = basePropMetaData.BaseDTOType Then
                                arrayElementPath = String.Format("{0}_{1}", keyParts(1), arrayIdx)
                            Else
                                arrayElementPath = String.Format("{0}_{1}", keyParts(1), arrayIdx) & "." & NameBeforeArrayChange
                            End If

                            ' Formats from the saved template each time rather than from the
                            ' previous element's result; for example, "Old{0}" gives "Old2" for
                            ' element 2.
                            If previousRangeName IsNot Nothing Then
                                eambmd.PreviousVersionRangeName = String.Format(previousRangeName, arrayIdx)
                            End If
                            eamd_md.Name = arrayElementPath
                            ' The Excel field is changed in place and passed to the merger for
                            ' every element, so after the loop it holds the last element's name.
                            eambmd.PropertyName.Name = arrayElementPath

                            ' Merged separately for each element; each result must carry a
                            ' distinct full name, or Add below throws.
                            Dim newMeta As ExcelMetaDataField = rangeNameMerger.MergeMetaData(eambmd, eamd_md, arrayMetaDataDefinition.KeyRoot)

                            With newMeta
                                .ArrayBaseProperty = eamd.Key
                                If Not String.IsNullOrWhiteSpace(eamd.SubGroup) Then
                                    ' The subgroup gets the element index as a suffix, so "Sub"
                                    ' becomes "Sub3" for element 3.
                                    .ExcelData.DisplayGroup = eamd.SubGroup & CStr(arrayIdx)
                                End If

                                ' The description acts as a format template with {0} as the index;
                                ' the heading and Description take the formatted text, and a
                                ' row-specific description below then replaces only
                                ' ExcelData.Description.
                                .ExcelData.Description = String.Format(.ExcelData.Description, arrayIdx)
                                .Description = .ExcelData.Description
                                .ExcelData.RangeHeading = .ExcelData.Description

                                If eamd.ExcelRowMetaDataList.ContainsKey(arrayIdx) Then
                                    Dim eamdFromBasicMetadata As ExcelBasicMetaDataField = eamd.ExcelRowMetaDataList(arrayIdx)
                                    If Not String.IsNullOrWhiteSpace(eamdFromBasicMetadata.Description) Then
                                        .ExcelData.Description = eamdFromBasicMetadata.Description
                                    End If
                                End If
                            End With
                            ' Records the element against the partner range taken from the removed
                            ' array-level pair.
                            If SetMutuallyExclusive Then
                                excelBasicData.MutuallyExclusiveRanges.Add(newMeta.PropertyName.FullName, mutuallyExclusiveRangeName)
                            End If
                            ' Raised before Add, so handlers see and can adjust the field before
                            ' it is keyed by its full name.
                            RaiseEvent OnCreateArrayRange(newMeta, arrayIdx)
                            Me.Add(newMeta)
                            ' Element names of extra key ranges go into the Excel list, which
                            ' LoadMetaData copies into ExtraKeyRanges afterwards.
                            If isExtraKeyRange Then
                                excelBasicData.ExtraKeyRanges.Add(newMeta.PropertyName.FullName)
                            End If
                        Next
                    End If
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search that returns the first array whose key matches; the ByRef outputs are
    ''' left unchanged when nothing matches.
    ''' </summary>
    Private Function HasKey(def As API.Types.MetaData.MetaDataDefinition, key As String, ByRef arrayMetaData As ArrayMetaData,
                            ByRef metadataItem As MetaDataDefinition) As Boolean
        For Each amd As ArrayMetaData In def.ArrayMetaDataList
            If amd.Key = key Then
                arrayMetaData = amd
                metadataItem = def
                Return True
            ElseIf amd.MetaDataDefinition.ArrayMetaDataList IsNot Nothing AndAlso amd.MetaDataDefinition.ArrayMetaDataList.Count > 0 Then
                If HasKey(amd.MetaDataDefinition, key, arrayMetaData, metadataItem) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Private Function MergeByAPIFirst(apiMetadataList As API.Types.MetaData.MetaDataDefinition, excelBasicData As ExcelBasicMetaData,
                                     rangeNameMerger As RangeNameMerger) As Boolean
        Dim usesDistinctName As Boolean = False

        ' Every API field is merged, with Nothing passed when Excel holds no entry for it; the
        ' merger may return Nothing, in which case the field is skipped.
        For Each apiMetadataItem As MetaDataField In apiMetadataList
            Dim basicMetadata As ExcelBasicMetaDataField = Nothing
            If excelBasicData.MetaDataFields.Contains(apiMetadataItem.Key) Then
                basicMetadata = excelBasicData.MetaDataFields(apiMetadataItem.Key)
            End If
            Dim newMetadata As ExcelMetaDataField
            newMetadata = rangeNameMerger.MergeMetaData(basicMetadata, apiMetadataItem)
            If newMetadata IsNot Nothing Then
                Me.Add(newMetadata)
            End If
        Next

        DiscontinuedProperties = apiMetadataList.DiscontinuedProperties
        ' The flag is never changed here, and LoadMetaData does not read the result.
        Return usesDistinctName
    End Function

    Private Function MergeByExcelFirst(apiMetadataList As API.Types.MetaData.MetaDataDefinition, excelBasicData As ExcelBasicMetaData,
                                       rangeNameMerger As RangeNameMerger) As Boolean
        Dim usesDistinctName As Boolean = False

        ' Excel fields with a blank full name are skipped.
        For Each basicMetadata As ExcelBasicMetaDataField In excelBasicData.MetaDataFields
            Dim propertyName As String = basicMetadata.PropertyName.FullName()
            If Not String.IsNullOrWhiteSpace(propertyName) Then

                If apiMetadataList.Contains(propertyName) Then
                    Dim apiMetadataItem As MetaDataField = apiMetadataList(propertyName)

                    Dim newMetadata As ExcelMetaDataField
                    newMetadata = rangeNameMerger.MergeMetaData(basicMetadata, apiMetadataItem)
                    ' Complex fields are merged but never added as ranges.
                    If newMetadata IsNot Nothing AndAlso apiMetadataItem.PropertyType <> PropertyType.Complex Then
                        Me.Add(newMetadata)
                    End If
                Else
                    ' An Excel field unknown to the API aborts the load, leaving the collection
                    ' cleared and only partly refilled.
                    Throw New Exception("Property not found for Excelerator level property:" & basicMetadata.PropertyName.FullName())
                End If


            End If
        Next

        DiscontinuedProperties = apiMetadataList.DiscontinuedProperties
        Return usesDistinctName
    End Function

    ''' <summary>
    ''' Walks upward from the groups in use. Example: ranges use "C", whose parent is "B", whose
    ''' parent is "A": the first pass adds C and selects B, the next adds B and selects A, the third
    ''' adds A and selects nothing, so the loop stops.
    ''' </summary>
    Private Function CleanUpGroupsFromRanges(sourceGroups As ExcelDisplayGroupList, ranges As List(Of ExcelMetaDataField)) As List(Of ExcelDisplayGroup)
        Dim usedGroupIDs As List(Of String) = ranges.Select(Function(x) x.ExcelData.DisplayGroup).Distinct().ToList()
        Dim selectedGroups As List(Of ExcelDisplayGroup) = sourceGroups.Where(Function(x) usedGroupIDs.Contains(x.ID)).ToList()
        Dim newGroupList As New List(Of ExcelDisplayGroup)
        Do
            For Each group As ExcelDisplayGroup In selectedGroups
                ' Skips groups whose ID is already in the result, so a shared ancestor is added
                ' only once.
                If newGroupList.Where(Function(x) x.ID = group.ID).Count <= 0 Then
                    newGroupList.Add(group)
                End If
            Next

            Dim prevSelectedGroups As New List(Of ExcelDisplayGroup)(selectedGroups)
            selectedGroups = sourceGroups.Where(Function(x) prevSelectedGroups.Where(Function(pg) pg.ParentGroup = x.ID).Count > 0).ToList()
        Loop While selectedGroups.Count > 0
        Dim groupSort As List(Of String) = (From x In sourceGroups Select x.ID).ToList()
        ' The result follows the order of the source headings, not the order of discovery.
        newGroupList = newGroupList.OrderBy(Function(x) groupSort.IndexOf(x.ID)).ToList()
        Return newGroupList
    End Function

    ''' <summary>
    ''' Copy the download ranges from writable ranges so they show on the download tab.
    ''' The ranges are marked with Add_Download_Only text in the header comment.   These ranges don't contain
    ''' any metadata as a writeable range, which is highly sort of OK for now. 
    ''' </summary>
    ''' <param name="excelBasicMetaData"></param>
    Private Sub AddDownloadRangesAndGroups(excelBasicMetaData As ExcelBasicMetaData)
        'Adding download only ranges - Not required for production until we have multi XML import working

        Dim isReadonly As List(Of ExcelMetaDataField) = Me.Where(Function(x) x.IsReadonly).ToList()
        ' Both lists are taken before anything is added, so the download copies added below are
        ' not scanned again.
        Dim addDownload As List(Of ExcelMetaDataField) = Me.Where(Function(x) x.ExcelData.AddDownloadOnly).ToList()
        Dim downloadGroups As List(Of ExcelDisplayGroup)
        If addDownload.Count = 0 Then Return
        ' The groups used by download-only ranges, plus their ancestors, taken from the Excel
        ' group headings.
        downloadGroups = CleanUpGroupsFromRanges(excelBasicMetaData.GroupHeadingsList, addDownload)

        If downloadGroups.Count > 0 Then
            ' Root group for the download tree; CreateDownloadGroup hangs top-level groups under
            ' this ID.
            ExcelGroupHeadingsList.Add(New ExcelDisplayGroup("MainDownloadGroup", "Download Only", "",
                                                             "Holds download only ranges.  Some ranges are download versions of writeable ranges.  These download ranges can be used to build formula based on old values in the writeable range"))
            For Each dg In downloadGroups
                ExcelGroupHeadingsList.Add(CreateDownloadGroup(dg))
            Next

            ' A read-only field moves into its group's download counterpart only when that
            ' counterpart was created above.
            For Each meta In isReadonly
                Dim downloadGroupName As String = ExcelMetaDataField.DownloadOnlyGroupName(meta.ExcelData.DisplayGroup)
                If ExcelGroupHeadingsList.Any(Function(g) g.ID = downloadGroupName) Then
                    meta.ExcelData.DisplayGroup = downloadGroupName
                End If
            Next
        End If

        ' Only writable download-only fields get a copy; fields that are already read-only stay as
        ' they are.
        For Each downloadField In addDownload.Where(Function(x) Not x.IsReadonly)
            Me.Add(downloadField.AddDownloadMetaDataField())
        Next
    End Sub

    Private Function CreateDownloadGroup(sourceGroup As ExcelDisplayGroup) As ExcelDisplayGroup
        ' Example: group "Prices" with parent "Sales" becomes "PricesDownload" with parent
        ' "SalesDownload"; a group with no parent goes under MainDownloadGroup.
        Dim retVal As New ExcelDisplayGroup(String.Format(DownloadRangeFormat, sourceGroup.ID), sourceGroup.Description)
        If String.IsNullOrWhiteSpace(sourceGroup.ParentGroup) Then
            retVal.ParentGroup = "MainDownloadGroup"
        Else
            retVal.ParentGroup = String.Format(DownloadRangeFormat, sourceGroup.ParentGroup)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Finds an excelMetaDataField based on the Excel RangeName.  There is one instance 
    ''' of the same RangeName per returned metadata field.   This is easy to do for 
    ''' scalar fields, but is not simple for arrays, which are processed differently
    ''' </summary>
    ''' <param name="rangeName">The Excel rangeName that should be found</param>
    ''' <returns>The Metadata Field associated with the Range Name.  Nothing if ther RangeName does not exist</returns>
    Public Function GetForRange(rangeName As String) As ExcelMetaDataField
        ' A linear scan, because the collection is keyed by property name rather than range name;
        ' returns the first match, or Nothing if there is none.
        Return Me.Where(Function(exMeta1 As ExcelMetaDataField) exMeta1.RangeName = rangeName).FirstOrDefault
    End Function


#End Region

    ''' <summary>
    ''' With this constructor, both source properties must be assigned before LoadMetaData is
    ''' called.
    ''' </summary>
    Public Sub New()
        'Deliberately empty
    End Sub


    ''' <summary>
    ''' Writes the backing fields of the two auto-implemented source properties directly.
    ''' </summary>
    Public Sub New(metaDataSource As IMetaDataSource, excelMetaDataSource As Prilelia.Excelerator.Interfaces.IExcelMetaDataSource)
        _ExcelMetaDataSource = excelMetaDataSource
        _MetaDataSource = metaDataSource

    End Sub

    Private _mutuallyExclusiveRanges As MutuallyExclusiveRangeList

    ''' <summary>
    ''' Created lazily; cleared and refilled from the Excel metadata at the end of each load.
    ''' </summary>
    Public ReadOnly Property MutuallyExclusiveRanges As MutuallyExclusiveRangeList
        Get
            If _mutuallyExclusiveRanges Is Nothing Then
                _mutuallyExclusiveRanges = New MutuallyExclusiveRangeList
            End If

            Return _mutuallyExclusiveRanges
        End Get
    End Property

    ''' <summary>
    ''' Overridable hook that does nothing in this class.
    ''' </summary>
    Public Overridable Sub DebugMe()

    End Sub

End Class
End Namespace
