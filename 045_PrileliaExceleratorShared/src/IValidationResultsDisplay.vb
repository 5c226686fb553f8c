' Shows a titled list of error messages, calling back when an item is selected and when the
' display closes.
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.Shared
Public Interface IValidationResultsDisplay
    Sub Display(title As String)
    Property CloseEventHandler As ValidationResultsDisplay.CloseDelegate
    Property ErrorList As List(Of ErrorMessageDTO)
    Property OnItemSelectedHandler As Action(Of ErrorMessageDTO)
End Interface
End Namespace
