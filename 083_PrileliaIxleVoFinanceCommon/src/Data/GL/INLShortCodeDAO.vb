' NLShortCodeDTO lookups by code, either singly, as a full list or as an existence test, plus a
' settable CodeStructureProvider. ICacheDataAccessed adds its members.
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.GL
Imports System.Collections.Generic

Namespace Data.GL
    Public Interface INLShortCodeDAO
        Inherits ICacheDataAccessed

        Function Exist(ByVal code As String) As Boolean
        Function GetCode(ByVal code As String) As NLShortCodeDTO
        Function GetCodes() As List(Of NLShortCodeDTO)
        Property CodeStructureProvider As CodeStructureProvider
    End Interface
End Namespace
