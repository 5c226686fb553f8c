Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Excelerator.Shared

Namespace Prilelia.Excelerator.Sage200.Finance
Public Class PrintItemSelection
    Inherits BrowseMetadataFeedBased

#Region "Constructor"

    ''' <summary>
    ''' Never Nothing after construction, so it can be invoked without a check.
    ''' </summary>
    Private ReadOnly _createBrowseDataArgs As Func(Of BrowseGetDataArgs)

    ''' <summary>
    ''' Selection of items for Printing
    ''' </summary>
    ''' <param name="getDataFunc">The query result method associated with the Jquery requests</param>
    ''' <param name="metadataFunc">A function that will create the simple browse metadata collection based on the entity type being searched</param>
    ''' <param name="settingsService">The settings service used for properties in the view and other stuff</param>
    ''' <param name="settingsFileName">The file that is used for default settings</param>
    Public Sub New(ByVal getDataFunc As Func(Of BrowseGetDataArgs, List(Of Object)),
                   ByVal metadataFunc As Func(Of IEnumerable(Of BrowseMetadata)),
                   ByVal settingsService As ISettingsService,
                   ByVal settingsFileName As String,
                   ByVal createBrowseDataArgs As Func(Of BrowseGetDataArgs))

        MyBase.New(getDataFunc, metadataFunc, settingsService, settingsFileName)

        IsDownload = False
        ' Multi-selection is always on for printing, whatever the saved settings say.
        UseMultiSelectionDelegate = Function() True

        ' With no factory supplied, each request starts from a fresh empty BrowseGetDataArgs.
        _createBrowseDataArgs = If(
            createBrowseDataArgs Is Nothing,
            Function() New BrowseGetDataArgs(),
            createBrowseDataArgs)

    End Sub

#End Region

    Public Property SelectedItems As List(Of String)


#Region "Overloads"

    Protected Overrides Sub InitialiseViewModel()
        MyBase.InitialiseViewModel()
        ' These settings come after the base call and change the view model it has set up.
        _viewModel.AlwaysGetSelectedData = False
        CType(_viewModel, Wpf.ViewModels.PrileliaBaseFormViewModel).Caption = Caption
        ' Every time the source data changes, all rows are selected, so printing defaults to
        ' everything loaded.
        AddHandler _viewModel.SourceDataChangedEvent, Sub() _viewModel.AddAll.Execute(Nothing)
        _viewModel.CreateBrowseDataArgs =
            Function(getFields As List(Of String))

                ' A new args object is built per request, so codes and fields from an earlier
                ' request never carry over.
                Dim newBrowseDataArgs = _createBrowseDataArgs.Invoke
                With newBrowseDataArgs

                    ' Restricts the fetch to the codes chosen earlier, so SelectedItems must not
                    ' be Nothing when this runs.
                    .GetTheseCodes = (From code In SelectedItems Select DirectCast(code, Object)).ToList

                    .GetTheseFields = getFields
                End With
                Return newBrowseDataArgs
            End Function

        _viewModel.BrowseHeadingText = "Please save any changes before printing."
    End Sub


    ''' <summary>
    ''' Overrided to default selection of multiple lines
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultMultiSelection As Boolean
        Get
            Return True
        End Get
    End Property


    ''' <summary>
    ''' When no data was found, SelectedItems is left as it was. Otherwise it is replaced with the
    ''' primary column value of each non-null selected row, and an empty selection gives an empty
    ''' list.
    ''' </summary>
    Protected Overrides Sub InternalCopyResults(ByVal selectedData As IList)

        If Not _viewModel.NoDataFound Then

            SelectedItems = New List(Of String)

            For Each selectedRow In selectedData
                If selectedRow IsNot Nothing Then
                    SelectedItems.Add(PrimaryColumnValue(selectedRow))
                End If

            Next

        End If

    End Sub


#End Region

End Class
End Namespace
