' Lookup of CESettDTO by settCategory, with an existence test, a single fetch and a full list.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Data.CE
    Public Interface ICESettDAO
        Function Exist(ByVal settCategory As String) As Boolean
        Function GetData(ByVal settCategory As String) As CESettDTO
        Function GetAllData() As List(Of CESettDTO)
    End Interface
End Namespace
