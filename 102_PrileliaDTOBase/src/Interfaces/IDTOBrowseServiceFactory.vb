' Builds a browse service for a DTO type from mandatory field names and an async data-source
' function.
Imports System.Threading.Tasks
Imports Prilelia.DTO.Base.Models

Namespace Interfaces

    Public Interface IDTOBrowseServiceFactory
        Function CreateInstance(Of TDTO)(mandatoryFields As List(Of String), getDataSource As Func(Of BrowseGetDataArgs, Task(Of List(Of Object)))) As IBrowseService
    End Interface

End Namespace
