' Contracts for fetching company DTOs either one by company name or all as a list, and for a
' Spring database provider that can be marked dirty.
Imports Spring.Data.Common
Imports Prilelia.Excelerator.Shared.Data

Namespace Data
    Public Interface IExcelCompaniesDAO
        Function GetDTO(ByVal company As String) As ExcelCompaniesDTO
        Function GetDTOs() As IList(Of ExcelCompaniesDTO)
    End Interface

    Public Interface IMasterDbProvider
        Inherits IDbProvider
        Sub SetIsDirty()
    End Interface
End Namespace
