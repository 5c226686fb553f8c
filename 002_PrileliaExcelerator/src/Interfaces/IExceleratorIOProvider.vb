' Collects the user-facing callbacks: licence checks, business and application errors, showing and
' hiding progress, alerts, information, validation results with a line-selection action, and a
' simple picker over a sortable list that returns the chosen T.
Imports Prilelia.DTO.Base
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Licence

Namespace Prilelia.Excelerator.Interfaces
Public Interface IExceleratorIOProvider

#Region " Public Methods "

    ''' <summary>
    ''' Because the parameter is ByRef, the handler can replace the licence data the caller holds.
    ''' </summary>
    Sub LicenceCheckedHandler(ByRef licDataDTO As LicenceDataDTO)
    Sub BusinessErrorHandler(businessError As ErrorMessageDTO)
    Sub ShowProgressHandler(message As String)
    Sub HideProgressHandler()
    Sub AppExceptionHandler(appException As Exception)
    Sub AlertHandler(message As String)
    Sub InformationHandler(message As String)
    Sub ValidationResultsHandler(validationResults As List(Of ErrorMessageDTO), selectLine As Action(Of ErrorMessageDTO))
    Function SimpleBrowseData(Of T)(initialValue As String, title As String, recordList As SortableBindingList(Of T)) As T

#End Region ' Public Methods

End Interface
End Namespace
