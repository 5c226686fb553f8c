' Reads CeregsdDTO records by register or all at once; every implementer must also meet
' ICacheDataAccessed.
Imports Prilelia.IxleVo.Common.Types
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces

Namespace Data.CE
    Public Interface ICERegsdDAO
        Inherits ICacheDataAccessed

        Function GetData(ByVal register As String) As CeregsdDTO
        ''' <summary>
        ''' GetAll returns an IList, while sibling contracts such as ICERaCodeDAO return a concrete
        ''' List.
        ''' </summary>
        Function GetAll() As IList(Of CeregsdDTO)
    End Interface
End Namespace
