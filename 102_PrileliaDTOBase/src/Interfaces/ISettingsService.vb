' Loads and saves settings objects of any type by string id, each in an async form and a blocking
' form, with TaskServiceArgs carrying the cancellation token, validation results and progress
' callback.
Imports System.Threading.Tasks
Imports Prilelia.DTO.Base.Models

Namespace Interfaces
    Public Interface ISettingsService
        Function GetSettingsAsync(Of TSettings)(id As String, serviceArgs As TaskServiceArgs) As Task(Of TSettings)
        Function SaveSettingsAsync(Of TSettings)(id As String, settings As TSettings, serviceArgs As TaskServiceArgs) As Task
        Function GetSettings(Of TSettings)(id As String, serviceArgs As TaskServiceArgs) As TSettings
        Sub SaveSettings(Of TSettings)(id As String, settings As TSettings, serviceArgs As TaskServiceArgs)
    End Interface
End Namespace
