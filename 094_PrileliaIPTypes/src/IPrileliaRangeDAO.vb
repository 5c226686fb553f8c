' Reads business ranges for a module, with or without defaults, for a role and company, or those
' not in a role; inserts ranges one at a time or through a script, and inherits
' ICacheDataAccessed.
Imports Prilelia.API.Types.Interfaces

Public Interface IPrileliaRangeDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    Function GetRangesNotInSelectedRoleID(roleID As String, serviceName As String, company As String) As IList(Of BusinessRanges)
    Function GetRangesByModule(serviceName As String) As IList(Of BusinessRanges)
    Function GetRangesByModuleNoDefaults(serviceName As String) As IList(Of BusinessRanges)
    Function GetRangesBasedOnRole(roleId As String, serviceName As String, company As String) As Ilist(Of BusinessRanges)

    Sub InsertRange(ByVal mPrileliaRangeInterface As PrileliaRangeInterface)
    Sub InsertRangesWithScript(ByVal sScript As String)
End Interface
