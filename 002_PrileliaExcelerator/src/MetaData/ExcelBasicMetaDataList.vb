' Keeps Excel field metadata keyed by each field's property full name, with typed Add overloads
' that take a lambda such as Function(x As Order) x.Qty instead of a string. Every Add builds a
' field through ExcelBasicMetaDataField.Factory, copies the list's Default settings onto it, then
' applies its arguments, so per-call values win over the defaults. Item and Remove turn the same
' kind of lambda into a key with GetFullPropertyName, so a lookup only succeeds when that string
' matches the PropertyName.FullName the factory produced. The Default properties are read at Add
' time, so changing them affects only fields added afterwards.
Imports Prilelia.Excelerator.Browses
Imports System.Collections.ObjectModel
Imports System.Linq.Expressions
Namespace Prilelia.Excelerator.MetaData

  Public Class ExcelBasicMetaDataList
    Inherits KeyedCollection(Of String, ExcelBasicMetaDataField)


    Public Sub New()
      MyBase.New()

      ' Start values for the Default settings that SetDefaults copies onto each new field.
      DefaultCanBeHeader = True
      DefaultBlankRangeExists = False
      DefaultIgnoreBlankValues = False
      DefaultAddDownloadOnly = True
      DefaultSpecialProperties = ExcelSpecialProperties.IsControlRange
    End Sub

    Public Property DefaultCanBeHeader As Boolean
    Public Property DefaultBlankRangeExists As Boolean
    Public Property DefaultIgnoreBlankValues As Boolean
    Public Property DefaultAddDownloadOnly As Boolean
    Public Property DefaultSpecialProperties As ExcelSpecialProperties

    ''' <summary>
    ''' The key is read when an item is inserted, so adding a second field for the same property
    ''' throws ArgumentException from KeyedCollection, and changing PropertyName after insertion
    ''' leaves the item under its old key.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(item As ExcelBasicMetaDataField) As String
      Return item.PropertyName.FullName
    End Function

    ''' <summary>
    ''' Overload for fields with a browse object: oldRangeName is stored as OverrideRangeName, which
    ''' RangeNameMerger uses only when its UseOverrideRangeName flag is on.
    ''' </summary>
    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
                              , headerDetailInd As HeadDetailInd _
                              , displayGroup As String _
                              , overrideRangeHeading As String _
                              , overrideDescription As String _
                              , oldRangeName As String _
                              , browseObject As Browses.IBrowse _
                              ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = Prilelia.Excelerator.MetaData.ExcelBasicMetaDataField.Factory(expression)

      With metaDataField
        ' SetDefaults runs first so the argument assignments below replace default values instead
        ' of being overwritten by them.
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .BrowseObject = browseObject
        .RangeHeading = overrideRangeHeading
        .Description = overrideDescription
        .OverrideRangeName = oldRangeName
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    ''' <summary>
    ''' Copies CanBeHeader, BlankRangeExists, AddDownloadOnly and SpecialProperties from the list
    ''' defaults onto a new field.
    ''' </summary>
    Private Sub SetDefaults(ByVal result As ExcelBasicMetaDataField)
      result.CanBeHeader = DefaultCanBeHeader
      result.BlankRangeExists = DefaultBlankRangeExists
      result.AddDownloadOnly = DefaultAddDownloadOnly
      result.SpecialProperties = DefaultSpecialProperties
    End Sub

    ''' <summary>
    ''' Sets BlankRangeExists per field, replacing the default just copied, and fixes DecimalPlaces
    ''' at 2.
    ''' </summary>
    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
                              , headerDetailInd As HeadDetailInd _
                              , displayGroup As String _
                              , overrideRangeHeading As String _
                              , blankRangeExists As Boolean _
                              ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = MetaData.ExcelBasicMetaDataField.Factory(expression)

      With metaDataField
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .RangeHeading = overrideRangeHeading
        .DecimalPlaces = 2
        .BlankRangeExists = blankRangeExists
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    ''' <summary>
    ''' Same as the browse-object overload but names a browse column string; oldRangeName again
    ''' lands in OverrideRangeName.
    ''' </summary>
    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
                              , headerDetailInd As HeadDetailInd _
                              , displayGroup As String _
                              , overrideRangeHeading As String _
                              , overrideDescription As String _
                              , oldRangeName As String _
                              , browseColumn As String _
                              ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = Prilelia.Excelerator.MetaData.ExcelBasicMetaDataField.Factory(expression)

      With metaDataField
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .BrowseColumn = browseColumn
        .RangeHeading = overrideRangeHeading
        .Description = overrideDescription
        .OverrideRangeName = oldRangeName
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    ''' <summary>
    ''' Minimal overload: header/detail indicator and display group only, with DecimalPlaces 2 and
    ''' no range heading.
    ''' </summary>
    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
                              , headerDetailInd As HeadDetailInd _
                              , displayGroup As String _
                              ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = Prilelia.Excelerator.MetaData.ExcelBasicMetaDataField.Factory(expression)

      With metaDataField
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .DecimalPlaces = 2
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
                              , headerDetailInd As HeadDetailInd _
                              , displayGroup As String _
                              , overrideRangeHeading As String _
                              ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = Prilelia.Excelerator.MetaData.ExcelBasicMetaDataField.Factory(expression)

      With metaDataField
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .RangeHeading = overrideRangeHeading
        .DecimalPlaces = 2
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    ''' <summary>
    ''' Falls back to the description for the heading: with overrideRangeHeading blank and
    ''' overrideDescription "Unit price", RangeHeading becomes "Unit price".
    ''' </summary>
    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
       , headerDetailInd As HeadDetailInd _
       , displayGroup As String _
       , overrideRangeHeading As String _
       , overrideDescription As String _
       ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = Prilelia.Excelerator.MetaData.ExcelBasicMetaDataField.Factory(expression)
  
      With metaDataField
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .Description = overrideDescription
        ' Description is assigned first so the blank-heading fallback can read it.
        If String.IsNullOrWhiteSpace(overrideRangeHeading) Then
          .RangeHeading = .Description
        Else
          .RangeHeading = overrideRangeHeading
        End If
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    ''' <summary>
    ''' Unlike the browse overloads, oldRangeName here becomes PreviousVersionRangeName, which
    ''' RangeNameMerger uses when UsePreviousRangeName or UsePreviousRangePrefix is on.
    ''' </summary>
    Public Function Add(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)) _
   , headerDetailInd As HeadDetailInd _
   , displayGroup As String _
   , overrideRangeHeading As String _
   , overrideDescription As String _
   , oldRangeName As String _
   ) As ExcelBasicMetaDataField

      Dim metaDataField As MetaData.ExcelBasicMetaDataField = Prilelia.Excelerator.MetaData.ExcelBasicMetaDataField.Factory(expression)

      With metaDataField
        SetDefaults(metaDataField)
        .HeaderDetailIndicator = headerDetailInd
        .DisplayGroup = displayGroup
        .RangeHeading = overrideRangeHeading
        .Description = overrideDescription
        .PreviousVersionRangeName = oldRangeName
      End With
      MyBase.Add(metaDataField)
      Return metaDataField
    End Function

    ''' <summary>
    ''' The key is the type's short Name plus the member path, e.g. Order.Qty. A missing key is
    ''' rethrown as ExceleratorException carrying the key and the original message.
    ''' </summary>
    Public Function Item(Of T)(ByVal expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As ExcelBasicMetaDataField
      Dim result As ExcelBasicMetaDataField = Nothing
      Dim propName As String = GetFullPropertyName(expression)
      Try
        result = MyBase.Item(propName)
      Catch ex As Exception
        Throw New Prilelia.Excelerator.Exceptions.ExceleratorException(String.Format("Error getting excel metadata for property:{0} {1}", propName, ex.Message))
      End Try
      Return result
    End Function

    ''' <summary>
    ''' Shadows hides the base Remove overloads for callers using this type. A key that is not
    ''' present makes the base call return False without throwing, unlike Item.
    ''' </summary>
    Public Shadows Sub Remove(Of T)(ByVal expression As System.Linq.Expressions.Expression(Of Func(Of T, Object)))
      Dim PropName As String = GetFullPropertyName(expression)
      MyBase.Remove(PropName)
    End Sub

  End Class

End Namespace
