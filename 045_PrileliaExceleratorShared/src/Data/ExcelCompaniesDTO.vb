' Carries one company entry: its code, description, server and database name, plus a separate
' database name for each of seven prefixed areas, building on the shared business DTO base.
Namespace Prilelia.Excelerator.[Shared].Data

    Public Class ExcelCompaniesDTO
        Inherits DTO.Base.BusinessDTO
        Public Property Company As String
        Public Property Description As String
        Public Property Server As String
        Public Property DbName As String
        Public Property NLDatabase As String
        Public Property PLDatabase As String
        Public Property SLDatabase As String
        Public Property PODatabase As String
        Public Property STDatabase As String
        Public Property PRDatabase As String
        Public Property CEDatabase As String
    End Class

End Namespace
