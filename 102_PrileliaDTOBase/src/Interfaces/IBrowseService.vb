' Defines the operations a browse view needs: saving and loading browse settings, listing the
' default visible fields with an integer for each, listing the metadata of all available fields,
' fetching data together with its field metadata, fetching selected rows, and creating an empty
' settings object. SaveSettings and CreateSettingsInstance are synchronous, and every other member
' returns a task.
Imports System.Threading.Tasks
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models

Namespace Interfaces
    ''' <summary>
    ''' Service to support operations required for MVVM methods to work with Browse Controls.
    ''' </summary>
    Public Interface IBrowseService

        Sub SaveSettings(serviceArgs As BrowseSaveSettingsArgs)

        Function GetSettings(ByVal serviceArgs As BrowseServiceArgs) As Task(Of BrowseSettings)

        Function GetDefaultVisibleFields(ByVal serviceArgs As BrowseServiceArgs) As Task(Of IDictionary(Of String, Integer))

        Function GetAvailableFields(ByVal serviceArgs As BrowseServiceArgs) As Task(Of IEnumerable(Of BrowseMetadata))

        Function GetData(ByVal getDataArgs As BrowseGetDataArgs) As Task(Of GetDataResult)

        Function GetSelectedData(ByVal getDataArgs As BrowseGetDataArgs) As Task(Of List(Of Object))

        Function CreateSettingsInstance() As BrowseSettings

    End Interface


End Namespace
