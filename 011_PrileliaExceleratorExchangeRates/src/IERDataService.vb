' Declares a service contract that returns a list of currency DTOs for a given type string.
Imports Prilelia.IxleVo.Finance.Types

Public Interface IERDataService

    Function BrowseData(type As String) As List(Of CE.CECurrencyDTO)

End Interface
