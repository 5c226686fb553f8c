' Contract for creating, updating and reading system keys held as string values, combined with the
' policy, cache-access and project-provider contracts.
Imports Prilelia.API.Types.Interfaces

Public Interface ISystemKeyDAO
	Inherits IPolicy
       Inherits ICacheDataAccessed
       Inherits IProjectProvider
	Sub UpdateKey(systemKey As String, value As String)
	Sub CreateKey(systemKey As String, value As String, description As String)
	Sub UpdateOrCreateKey(systemKey As String, value As String)
	Function GetKey(systemKey As String) As SystemKeyDTO
End Interface
