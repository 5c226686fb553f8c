' Combines API metadata with optional sheet metadata into an ExcelMetaDataField and chooses the
' workbook range name for it. The choice runs in priority order. First comes an override name when
' UseOverrideRangeName is on, then a previous-version name when either previous flag is on. Next
' is an entry in RangeNameMap keyed by property full name, and last is TypeName.ApiName, with the
' type name translated through TypeNameMap. The merger remembers across calls whether any chosen
' range name differed from its property full name.
Namespace Prilelia.Excelerator.MetaData
Public Class RangeNameMerger

  Public Sub New(useOverrideRangeName As Boolean _
                 , usePreviousRangeName As Boolean _
                 , usePreviousRangePrefix As Boolean _
                 , prevRangeNamePrefix As String _
                 , rangeNameMap As Dictionary(Of String, String) _
                 )
    Me.UseOverrideRangeName = useOverrideRangeName
    Me.UsePreviousRangeName = usePreviousRangeName
    Me.UsePreviousRangePrefix = usePreviousRangePrefix
    PreviousRangeNamePrefix = prevRangeNamePrefix
    Me.RangeNameMap = rangeNameMap

  End Sub
  Public Property UseOverrideRangeName As Boolean
  Public Property UsePreviousRangeName As Boolean
  Public Property UsePreviousRangePrefix As Boolean
  Public Property PreviousRangeNamePrefix As String
  ''' <summary>
  ''' Not set by the constructor; it must be assigned before a merge reaches the TypeName.ApiName
  ''' branch.
  ''' </summary>
  Public Property TypeNameMap As System.Collections.Generic.Dictionary(Of String, String)
  Public Property RangeNameMap As System.Collections.Generic.Dictionary(Of String, String)

  ''' <summary>
  ''' Only ever set to True, so once one merge produces a distinct name the flag stays on for this
  ''' merger.
  ''' </summary>
  Private Property _usesDistinctRangeNames As Boolean
  Public ReadOnly Property UsesDistinctRangeNames As Boolean
    Get
      Return _usesDistinctRangeNames
    End Get
  End Property

  Function MergeMetaData(exBasic As ExcelBasicMetaDataField _
                               , apiMeta As Prilelia.API.Types.MetaData.MetaDataField) As ExcelMetaDataField
    ' Uses the API field's own KeyRoot as the type name. Both public overloads pass -1, so the
    ' indexed branch is not reached from them.
    Return MergeMetaData(exBasic, apiMeta, -1, apiMeta.KeyRoot)
  End Function

  Function MergeMetaData(exBasic As ExcelBasicMetaDataField _
                               , apiMeta As Prilelia.API.Types.MetaData.MetaDataField _
                                , useTypeName As String) As ExcelMetaDataField
    Return MergeMetaData(exBasic, apiMeta, -1, useTypeName)
  End Function

Private Function MergeMetaData(exBasic As ExcelBasicMetaDataField _
                             , apiMeta As Prilelia.API.Types.MetaData.MetaDataField _
                             , idx As Integer _
                             , useTypeName As String _
                             ) As ExcelMetaDataField

    Dim metaDataField As Prilelia.Excelerator.MetaData.ExcelMetaDataField = New ExcelMetaDataField
    With metaDataField

      .CopyFrom(apiMeta)

      If exBasic IsNot Nothing Then
        .ExcelData.CopyFrom(exBasic)
        ' Mandatory when the API or the sheet's metadata says so.
        .IsMandatory = .IsMandatory OrElse exBasic.IsMandatory
      Else
        .ExcelData.PropertyName = New Prilelia.Excelerator.MetaData.PropertyName(.KeyRoot, .Name)
      End If
      ' DTOType and KeyRoot get the unmapped type name; only the range name below uses the
      ' TypeNameMap translation.
      .ExcelData.PropertyName.DTOType = useTypeName
      .KeyRoot = useTypeName

      If String.IsNullOrWhiteSpace(.ExcelData.Description) Then
        .ExcelData.Description = .Description
      End If

      If Not String.IsNullOrWhiteSpace(.ExcelData.OverrideRangeName) And UseOverrideRangeName Then
        .RangeName = .ExcelData.OverrideRangeName
      ElseIf Not String.IsNullOrWhiteSpace(.ExcelData.PreviousVersionRangeName) And _
         (UsePreviousRangeName Or UsePreviousRangePrefix) Then
        If idx >= 0 Then
          If UsePreviousRangePrefix Then
            ' PreviousVersionRangeName acts as a format string here: "Line{0}Qty" with idx 0 and
            ' prefix "Old_" gives "Old_Line1Qty".
            .RangeName = PreviousRangeNamePrefix & String.Format(.ExcelData.PreviousVersionRangeName, idx + 1)
          Else
            .RangeName = String.Format(.ExcelData.PreviousVersionRangeName, idx + 1)
          End If
        Else
          If UsePreviousRangePrefix Then
            .RangeName = PreviousRangeNamePrefix & .ExcelData.PreviousVersionRangeName
          Else
            .RangeName = .ExcelData.PreviousVersionRangeName
          End If
        End If

      ElseIf Not RangeNameMap.ContainsKey(.PropertyName.FullName) Then
        Dim tmpTypeName As String = useTypeName
        ' TryGetValue sets its output to Nothing on a miss, so the original name is restored. With
        ' map OrderDto to Order and API name Qty the range is Order.Qty; without a map entry it is
        ' OrderDto.Qty.
        If Not TypeNameMap.TryGetValue(useTypeName, useTypeName) Then
          useTypeName = tmpTypeName
        End If
        .RangeName = String.Format("{0}.{1}", useTypeName, apiMeta.Name)

      Else
        .RangeName = RangeNameMap.Item(.PropertyName.FullName)
      End If

      If .PropertyName.FullName <> .RangeName Then
         _usesDistinctRangeNames = True
      End If
      If apiMeta.IsReadonly Then
        ' Read-only API fields are forced to download-only, replacing any SpecialProperties copied
        ' from the sheet metadata.
        .ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly
      End If

    End With
    Return metaDataField
  End Function


End Class
End Namespace
