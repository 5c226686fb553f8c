' CECenacodeDTO lookups: an existence test by code, all rows of a kind, or one row by kind and
' code.
Imports Prilelia.IxleVo.Common.Types
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data
    Public Interface IVatTypeDAO
        Function Exist(ByVal code As String) As Boolean
        Function GetData(ByVal kind As String) As List(Of CECenacodeDTO)
        Function GetData(ByVal kind As String, ByVal code As String) As CECenacodeDTO
    End Interface
End Namespace
