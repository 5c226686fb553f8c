' Lazily builds one SpreadsheetIOAPI and wires it to Excel metadata, range names, range-group
' status and an ExcelSpreadsheetAPI. The metadata, range-names and status objects are each created
' once and cached, so every collaborator shares the same instances. Metadata is loaded through a
' PostingMetadataSource that uses BudgetActualsAPI. The public properties are read only when these
' objects are first built, so they must be set before the first access. DefineRanges then resets,
' sets and validates range statuses in that order.
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.Shared
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals

Public Class CustomSpreadSheetObjProvider
    Public Property PostingExcelMetaDataSource As IExcelMetaDataSource
    Public Property CurrentApplication As Excel.Application
    Public Property SpreadsheetIO As ISpreadsheetIO
    Public Property ExConfiguration As ISpreadsheetIOConfigurationProvider
    Public Property BudgetActualsAPI As IBudgetActualsAPI

    Private _spreadSheetIOAPI As SpreadsheetInterface.SpreadsheetIOAPI
    Private _rangeNames As ExcelInterface.ExcelRangeNames
    Private _excelMetadata As MetaData.ExcelMetaData
    Private _rangeStatusGroup As IRangeGroupStatus
    ''' <summary>
    ''' The first read builds the whole object graph. Later reads return the cached instance even if
    ''' the public properties have changed since.
    ''' </summary>
    Public ReadOnly Property GetSpreadSheetIOAPI As SpreadsheetInterface.SpreadsheetIOAPI
        Get
            If _spreadSheetIOAPI Is Nothing Then
                CreateSpreadSheetIOAPI()
            End If
            Return _spreadSheetIOAPI
        End Get
    End Property

    Private Sub CreateSpreadSheetIOAPI()

        Dim ldoc As MetaData.ExcelMetaData = GetExcelMetaData()
        ' The metadata is fetched once into ldoc. GetRangeNames and GetRangeStatusGroup reach the
        ' same cached metadata, so all parts share one loaded copy.
        _spreadSheetIOAPI = New SpreadsheetInterface.SpreadsheetIOAPI With {.ExcelMetaData = ldoc,
            .RangeGroupStatus = GetRangeStatusGroup(ldoc),
            .RangeNames = GetRangeNames(),
            .SpreadsheetIO = SpreadsheetIO,
            .SpreadsheetIOConfigurationProvider = ExConfiguration}
        ' This is assigned after construction because GetSpreadSheetAPI copies its collaborators
        ' from the SpreadsheetIOAPI that has just been built.
        _spreadSheetIOAPI.SpreadsheetAPI = GetSpreadSheetAPI(_spreadSheetIOAPI)
    End Sub

    Private Function GetRangeNames() As ExcelRangeNames
        If _rangeNames Is Nothing Then
            _rangeNames = New ExcelRangeNames With
                          {
                              .ExcelMetaData = GetExcelMetaData(),
                              .SpreadsheetIO = SpreadsheetIO
                          }
        End If
        Return _rangeNames
    End Function

    Private Function GetSpreadSheetAPI(spIoApi As SpreadsheetInterface.SpreadsheetIOAPI) As ISpreadsheetAPI
        ' A new object is created on every call. It is called only from CreateSpreadSheetIOAPI,
        ' which runs once per cached API.
        Dim currentSpreadSheetApi As New ExcelSpreadsheetAPI With {.SpreadsheetIOAPI = spIoApi, .ExcelMetaData = spIoApi.ExcelMetaData}
        currentSpreadSheetApi.CurrentApplication = CurrentApplication
        currentSpreadSheetApi.RangeGroupStatus = spIoApi.RangeGroupStatus
        currentSpreadSheetApi.RangeNames = spIoApi.RangeNames
        currentSpreadSheetApi.SpreadsheetIO = spIoApi.SpreadsheetIO
        Return currentSpreadSheetApi
    End Function

    Private Function GetExcelMetaData() As MetaData.ExcelMetaData
        If _excelMetadata Is Nothing Then
            Dim c As New PostingMetadataSource
            c.BudgetActualsAPI = BudgetActualsAPI
            _excelMetadata = New MetaData.ExcelMetaData With {
                .ExcelMetaDataSource = Me.PostingExcelMetaDataSource,
                .MetaDataSource = c
            }
            ' LoadMetaData runs only when the metadata is first created, so the source data is
            ' read once per provider.
            _excelMetadata.LoadMetaData(True, False, False)
        End If

        Return _excelMetadata
    End Function

    Private Function GetRangeStatusGroup(excelMetaData As MetaData.ExcelMetaData) As IRangeGroupStatus
        If _rangeStatusGroup Is Nothing Then
            ' The object is cached, so the excelMetaData argument matters only on the first call.
            _rangeStatusGroup = New ExcelInterface.ExcelRangeGroupStatus With {
                .ExcelMetaData = excelMetaData,
                .RangeNames = GetRangeNames(),
                .SpreadsheetIO = SpreadsheetIO
            }
        End If
        Return _rangeStatusGroup
    End Function

    Public Sub DefineRanges()
        ' Statuses are reset before being set, and sizes are validated last, after the statuses
        ' are current.
        GetSpreadSheetIOAPI.RangeGroupStatus.ResetRangeStatus()
        GetSpreadSheetIOAPI.RangeGroupStatus.SetRangesStatus()
        GetSpreadSheetIOAPI.RangeGroupStatus.ValidateRangeSize()
    End Sub
End Class
