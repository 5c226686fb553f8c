Imports System.Linq.Expressions
Imports Prilelia.Common.Logging
Imports Prilelia.Dto.Base
Imports Prilelia.Dto.Base.Models
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Dto.Base.Interfaces
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.Helpers
Imports Prilelia.Excelerator.ObjectExtensions.BrowseObjectExtensions
Imports Prilelia.Excelerator.Retrievals
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Excelerator.UI.Views
Imports Prilelia.Excelerator.Wrappers


Namespace Prilelia.Excelerator.Shared.BrowseCore

''' <summary>
''' Shared base for lookup windows that write selected records into named worksheet ranges. Download
''' mode clears ranges and picks a start row from the clear option. Insert mode writes from Index.
''' </summary>
Public MustInherit Class BrowseExceleratorBase(Of TSettings As {New, BrowseSettings})
    Inherits NewBrowseBase(Of TSettings)
    Implements IBrowseEvents, IBrowse


#Region "Property Bag"

    ' This is where the file name from the property Settings in the entity class comes in
    Protected _settingsFileName As String
    ''' <summary>
    ''' Gets the name of the settings file where the settings file named is postfixed
    ''' with a postfix if one is specified (only on a development machine)
    ''' </summary>
    Protected Overrides ReadOnly Property SettingsFileName As String
        Get
            ' FileNamePostFix is appended to the file name.
            Return _settingsFileName & FileNamePostFix
        End Get
    End Property


    Public Sub New()
        ' Use the defaults
        SetDefaults()
    End Sub

    Public Sub New(ByVal settingsService As ISettingsService, ByVal settingsFileName As String)
        MyBase.New(settingsService)
        ' A null file name throws ArgumentNullException.
        _settingsFileName = CStr(If(settingsFileName, CSharpImpl.__Throw(Of Object)(New ArgumentNullException("settingsFileName"))))
        ' Use the defaults
        SetDefaults()
    End Sub

    ''' <summary>
    ''' These lambdas read SpreadsheetIOAPI and CurrentRange only when invoked, so both can be set
    ''' after construction.
    ''' </summary>
    Private Sub SetDefaults()
        'NOTE: This is used only by the append SP
        GetRowSize = Function() SpreadsheetIOAPI.GetRowCount(CurrentRange.RangeName)
        'NOTE: THis determines which fields to look for when we do the Append From Current
        IsRangeOnSheetFunc = Function(rangeName As String) SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(rangeName)


    End Sub

    Public Property SpreadsheetIOAPI As SpreadsheetIOAPI
    Public Property Index As Integer

    Public Shadows Property CurrentRange As ExcelMetaDataField
    ' Prob not used anymore
    Public Shadows Property ProgressPublisher As IProgressPublisher
    Public Shadows Property ProgramName As String


    Public Property DontClearheaders As Boolean


    Public ForceColumnFilters As Boolean

    Public IsDownload As Boolean


    Public Event DataSourceSet As IBrowseEvents.DataSourceSetEventHandler Implements IBrowseEvents.DataSourceSet


    Public Event AfterCopyResult As IBrowseEvents.AfterCopyResultEventHandler Implements IBrowseEvents.AfterCopyResult

    Public Property OffsetInBrowseRange As Integer Implements IBrowseEvents.OffsetInBrowseRange

#End Region


    Protected Overridable Function IsRangeOnSheet(rangeName As String) As Boolean
        Return SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(rangeName)
    End Function


    ''' <summary>
    ''' This is a filter that enables browses to handle case of the fields desired not being present in given select
    ''' For example ReturnFloorSpPlanProgrammeCore.TmpDes is not always available depending on Template used
    ''' </summary>
    Public Property IsRangeOnSheetFunc As Func(Of String, Boolean)

    Protected Overrides Function GetRequiredFields() As List(Of String)

        ' No mapping means no required fields list, not an empty one.
        If RangesAndFieldsToPopulate Is Nothing Then
            Return Nothing
        End If

        Dim db As New List(Of String)
        For Each rf As KeyValuePair(Of String, String) In RangesAndFieldsToPopulate
            ' Fields whose range is not on the sheet are left out of the request.
            If Me.IsRangeOnSheetFunc(rf.Key)
                db.Add(rf.Value)
            End If
        Next

        Return db

    End Function

    ''' <summary>
    ''' The append from current command will only be available if this returns True
    ''' </summary>
    ''' <remarks>
    ''' <Note>The sheet status procs run before the Min Max is set</Note>
    ''' </remarks>
    Public Property AllowAppendFromCurrent As Func(Of Boolean) = Function()
                                                                     Dim row As Integer = 0
                                                                     Try
                                                                         Dim field As ExcelMetaDataField = SpreadsheetIOAPI.InAnyRange(row)
                                                                         If field Is Nothing Then
                                                                             Return False
                                                                         End If
                                                                         ' A single-cell range has nowhere to append to.
                                                                         If SpreadsheetIOAPI.RangeGroupStatus.StatusList(field.RangeName).RangeSize = 1 Then
                                                                             Return False
                                                                         End If
                                                                         Return True
                                                                     Catch ex As Exception
                                                                     End Try
                                                                     Return False
                                                                 End Function


    Protected Overrides Sub InitialiseViewModel()
        MyBase.InitialiseViewModel()
        _viewModel.IsDownload = Me.IsDownload

        ' Reads the property at call time, so a delegate assigned to AllowAppendFromCurrent later
        ' is still the one used.
        _viewModel.AllowAppendFromCurrent = Function()
                                                Return AllowAppendFromCurrent.Invoke
                                            End Function

        ' Column filters show by default on download, or when forced.
        _viewModel.DefaultShowColumnFilters = Me.ForceColumnFilters OrElse Me.IsDownload

    End Sub

    Protected Overridable ReadOnly Property RangesAndFieldsToPopulate As Dictionary(Of String, String)
        Get
            Return Nothing
        End Get
    End Property

    Protected Function MergeDictionary(firstPart As Dictionary(Of String, String), secondPart As Dictionary(Of String, String))
        ' Copies firstPart, so neither input dictionary is changed.
        Dim db As New Dictionary(Of String, String)(firstPart)
        For Each kvp In secondPart
            ' Any key already in firstPart stops the merge with an exception.
            If firstPart.ContainsKey(kvp.Key) Then
                Throw New Exception(String.Format("Merging key {0} already exists in dictionary", kvp.Key))
            End If
            db.Add(kvp.Key, kvp.Value)
        Next
        Return db
    End Function

    ''' <summary>
    ''' Should the data grid support mutli selection (on download)
    ''' </summary>
    Protected Overrides Function GetAllowMultiSelection() As Boolean
        ' If we have defined a functional delegate for this then use it (as done with Vessels browse)
        If UseMultiSelectionDelegate IsNot Nothing Then
            Return UseMultiSelectionDelegate.Invoke()
        End If
        ' Multi-selection is offered only when the current range spans more than one row.
        Return Me.SpreadsheetIOAPI.GetRowCount(CurrentRange.RangeName) > 1
    End Function

    ''' <summary>
    ''' This function is only called when multi-selection feature is turned on, 
    ''' and tests imply it should handle not only row count but also logic to determine
    ''' where to insert the records based on the various Download/Insert/Append options
    ''' </summary>
    Public Property GetRowSize As Func(Of Integer)

    Protected Overrides Sub InternalCopyResults(selectedData As Collections.IList)
        ' Clearing runs before the start row is found, so the Sheet option measures the extent
        ' after any clear.
        ClearRanges()

        Dim startIndex As Integer = GetStartingPoint(CType(_viewModel.DownloadClearOption, DownloadClearOptionEnum))

        ' The handler receives the view model and start row, not selectedData, and does all the
        ' writing itself.
        If OnSelectedMethodToInvoke IsNot Nothing Then
            ' This handles special cases, usually row insertions
            OnSelectedMethodToInvoke.Invoke(Me._viewModel, startIndex)
        Else
            InternalCopyResultsAfterClear(selectedData, startIndex)
        End If


    End Sub

    Protected Overridable Sub ClearRanges()
        If IsDownload Then
            ' Clears every range when only one record can be picked or the Range option is chosen.
            ' With multiple records and Region or Sheet, existing data is kept.
            If Not _viewModel.ShowMultipleRecordsForSelection OrElse _viewModel.DownloadClearOption = DownloadClearOptionEnum.Range Then
                SpreadsheetIOAPI.ClearAllRanges(DontClearheaders)
            End If
        End If
    End Sub

    Protected Overridable Sub InternalCopyResultsAfterClear(selectedData As Collections.IList, startIndex As Integer)
        ' Read once before the loop, so the limit is fixed for the whole copy.
        Dim roCount As Integer = GetRowSize.Invoke
        Dim i As Integer = 0
        For Each resultSet In selectedData
            ' Checked before each write, so rows already filled stay filled when this throws. With
            ' a row count of 10 and a start of 8, items land on rows 8, 9 and 10, and a fourth
            ' item (row 11) throws.
            If startIndex + i > roCount Then
                Throw New System.Exception(String.Format("Number of data excced range size {0}", roCount))
            End If

            CopyResult(startIndex + i, resultSet)
            i += 1
        Next
    End Sub

    Protected Overridable Sub CopyResult(lineIndex As Integer, resultSet As Object)

        If RangesAndFieldsToPopulate IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, String) In RangesAndFieldsToPopulate
                ' Get value from column name
                If Me.CurrentVisibleFields.Contains(kvp.Value) Then
                    ' The value is picked by the column's position among the visible fields, so
                    ' resultSet must be indexed in that same order.
                    Dim val As Object = resultSet(CurrentVisibleFields.IndexOf(kvp.Value))
                    InternalPutValue(lineIndex, kvp.Key, val, resultSet)
                End If
            Next
        Else
            ' Most DTO's will inherit the approp File and populate this for you
            InternalPutValue(lineIndex, CurrentRange.RangeName, PrimaryColumnValue(resultSet), resultSet)
        End If
    End Sub


    Protected Overridable Sub InternalPutValue(lineIndex As Integer,
                                               rangeName As String,
                                               value As Object,
                                               resultset As Object)
        Me.SpreadsheetIOAPI.PutValue(lineIndex, rangeName, value)
    End Sub

    ''' <summary>
    ''' Lets derived browses add special code after a result is copied
    ''' </summary>
    Protected Sub RaiseAfterCopyResultSet(rowIndex As Integer, item As Object)
        RaiseEvent AfterCopyResult(rowIndex, item)
    End Sub

    Public Function GetStartingPoint(clearOption As DownloadClearOptionEnum) As Integer

        Dim row As Integer = -1


        If Not IsDownload Then
            ' Insert point to use
            Return If(Index > 0, Index, 1)
        End If

        Select Case clearOption
            Case DownloadClearOptionEnum.Range
                row = 1
            Case DownloadClearOptionEnum.Region
                SpreadsheetIOAPI.InAnyRange(row)
            Case DownloadClearOptionEnum.Sheet
                ' One past the key range's extent, so an extent of 12 starts writing at row 13.
                row = SpreadsheetIOAPI.GetRangeExtent(SpreadsheetIOAPI.GetKeyRange.RangeName) + 1
        End Select
        ' Any option not matched above returns -1.
        Return row

    End Function


    Public Function GetLastValueInRange(Of TDTOType)(expression As Expression(Of Func(Of TDTOType, Object))) As String


        If SpreadsheetIOAPI.RangeGroupStatus.PropertyExists(Of TDTOType)(expression) Then
            ' A single-cell range always uses an adjustment of 1. Other ranges use
            ' OffsetInBrowseRange.
            Dim rowAdjust As Integer = If(SpreadsheetIOAPI.RangeGroupStatus.StatusList.Item(Of TDTOType)(expression).RangeSize = 1, 1,  Me.OffsetInBrowseRange)
            Dim spType As String = ""
            SpreadsheetIOAPI.GetLastValueInRange(expression, spType, rowAdjust)
            Return spType
        Else
            Return String.Empty
        End If

    End Function

    Protected Overrides Function BrowseFormFactory() As BrowseForm
        Return If(Me.IsDownload, New DownloadBrowseForm, New BrowseForm)
    End Function

    Protected Sub AddToFieldDictionary(ByRef fldDict As Dictionary(Of String, Integer), field As String, ByRef cnt As Integer)
        ' A duplicate field throws here, and cnt is then left unchanged.
        fldDict.Add(field, cnt)
        cnt += 1
    End Sub

End Class
End Namespace
