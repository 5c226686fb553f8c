' Extends the API's MetaDataField with Excel-specific data: an ExcelBasicMetaDataField created on
' first access, the workbook range name, and an optional companion download-only field.
' RangeNameMerger fills one of these from API and sheet metadata. AddDownloadMetaDataField then
' clones it into a read-only copy placed in a separate download group. Length and PropertyName
' read through ExcelData, so touching them creates ExcelData if it is still missing.
Namespace Prilelia.Excelerator.MetaData
    <Serializable()>
    Public Class ExcelMetaDataField
      Inherits Prilelia.API.Types.MetaData.MetaDataField
        Private _PreviousFullRangeNameToUse As String
    Public Property PreviousFullRangeNameToUse As String
      Get
        Return _PreviousFullRangeNameToUse
      End Get
      Set
        _PreviousFullRangeNameToUse = Value
      End Set
    End Property

    Private _excelData As ExcelBasicMetaDataField
    ''' <summary>
    ''' Created lazily, so it is never Nothing when read through this property.
    ''' </summary>
    Public ReadOnly Property ExcelData As ExcelBasicMetaDataField
      Get
        If _excelData Is Nothing Then
          _excelData = New ExcelBasicMetaDataField
        End If
        Return _excelData
      End Get
    End Property

    Private _RangeName As String
    Public Property RangeName As String
      Get
        Return _RangeName
      End Get
      Set
        _RangeName = Value
      End Set
    End Property

    Private _ExcelMetaDataFieldDownload As ExcelMetaDataField
    Public Property ExcelMetaDataFieldDownload As ExcelMetaDataField
      Get
        Return _ExcelMetaDataFieldDownload
      End Get
      Set
        _ExcelMetaDataFieldDownload = Value
      End Set
    End Property

    Public ReadOnly Property PropertyName As PropertyName
      Get
        Return ExcelData.PropertyName
      End Get
    End Property

    ''' <summary>
    ''' Uses the sheet length when it is positive, otherwise the API's DataLength, so a length of 0
    ''' or less in ExcelData counts as not set.
    ''' </summary>
    Public ReadOnly Property Length As Integer
      Get
        If ExcelData.Length > 0 Then
          Length = ExcelData.Length
        Else
          Length = DataLength
        End If
      End Get
    End Property

    Private _isDownloadOnly As Boolean
    Public ReadOnly Property IsDownloadOnly() As Boolean
      Get
        Return _isDownloadOnly
      End Get
    End Property

    Public Sub New()
      MyBase.New
    End Sub

    Public Sub New(metaDataField As Prilelia.API.Types.MetaData.MetaDataField)
      MyBase.New
      CopyFrom(metaDataField)
    End Sub

    Public Sub New(metaDataField As Prilelia.API.Types.MetaData.MetaDataField, excelDataField As ExcelBasicMetaDataField)
      MyBase.New
      ExcelData.CopyFrom(excelDataField)
      CopyFrom(metaDataField)
    End Sub

    ''' <summary>
    ''' Builds the download twin from this field and its ExcelData and stores it in
    ''' ExcelMetaDataFieldDownload, replacing any earlier one. For a field named Qty in group
    ''' Totals, the copy becomes QtyDownload in group TotalsDownload. Its RangeName is set to its
    ''' new full name, mandatory is off, read-only is on, browse settings are cleared and
    ''' SpecialProperties is IsDownloadOnly.
    ''' </summary>
    Friend Function AddDownloadMetaDataField() As ExcelMetaDataField
      ExcelMetaDataFieldDownload = New ExcelMetaDataField(Me, ExcelData)
      ExcelMetaDataFieldDownload.ExcelData.PropertyName.Name = String.Format("{0}Download", ExcelMetaDataFieldDownload.ExcelData.PropertyName.Name)
      ExcelMetaDataFieldDownload.RangeName = ExcelMetaDataFieldDownload.ExcelData.PropertyName.FullName()
      ExcelMetaDataFieldDownload.ExcelData.DisplayGroup = DownloadOnlyGroupName(ExcelData.DisplayGroup)
      ' The copy's private field can be set here because access is per class; IsDownloadOnly
      ' itself has no setter.
      ExcelMetaDataFieldDownload._isDownloadOnly = True
      ExcelMetaDataFieldDownload.IsMandatory = False
      ExcelMetaDataFieldDownload.IsReadonly = True
      ExcelMetaDataFieldDownload.ExcelData.BrowseObject = Nothing
      ExcelMetaDataFieldDownload.ExcelData.BrowseColumn = String.Empty
      ExcelMetaDataFieldDownload.ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly
      Return ExcelMetaDataFieldDownload
    End Function

    ''' <summary>
    ''' A blank or null group maps to MainDownloadGroup; any other group gets a Download suffix.
    ''' </summary>
    Public Shared Function DownloadOnlyGroupName(displayGroup As String) As String
      If (String.IsNullOrWhiteSpace(displayGroup)) Then
        DownloadOnlyGroupName = "MainDownloadGroup"
      Else
        DownloadOnlyGroupName = String.Format("{0}Download", displayGroup)
      End If
    End Function

    Public Overrides Function DebugString() As String
      Dim baseString As String = MyBase.DebugString()
      Dim builder As New System.Text.StringBuilder
      builder.Append("Range name=" & RangeName)
      If Me.PropertyName Is Nothing Then
        builder.Append(":Property is nothing")
      ElseIf Me.PropertyName.FullName() = MyBase.Key() Then
        builder.Append(":Property fullname=mdf key")
      Else
        builder.Append(":Property fullname=" & Me.PropertyName.FullName())
      End If
      builder.Append(":group=" & ExcelData.DisplayGroup)
      builder.Append(" :" & baseString)
      Return builder.ToString
    End Function

    Private _ArrayBaseProperty As String
    Public Property ArrayBaseProperty As String
      Get
        Return _ArrayBaseProperty
      End Get
      Set
        _ArrayBaseProperty = Value
      End Set
    End Property
  End Class
End Namespace
