' VATCodeDTO lookups, either one by code or the full list; the ICacheDataAccessed base adds its
' members to every implementer.
Imports Prilelia.API.Common.CodeTables
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports System.Collections.Generic

Namespace Data.CE
    Public Interface IVATCodeDAO
        Inherits ICacheDataAccessed

        Function GetData(ByVal vatCode As String) As VATCodeDTO
        ''' <summary>
        ''' GetCodes returns the same DTO type that GetData returns for a single code.
        ''' </summary>
        Function GetCodes() As List(Of VATCodeDTO)
    End Interface
End Namespace
