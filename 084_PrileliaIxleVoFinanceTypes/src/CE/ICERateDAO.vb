' Data access for exchange rates keyed by base, year, currency, type, an optional spot date and
' period. It offers exact and closest reads, add, delete and an existence check, inherits
' ICacheDataAccessed and exposes explicit cache invalidation.
Imports Prilelia.API.Types.Interfaces

Namespace CE
Public Interface ICERateDAO
    Inherits ICacheDataAccessed

    Function GetData(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String) As CERateDTO

    ''' <summary>
    ''' The other GetClosestRate overloads drop year and period, spot date and period, or spot date
    ''' alone; spotDate is nullable, so callers may pass Nothing.
    ''' </summary>
    Function GetClosestRate(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String) As CERateDTO

    Function GetClosestRate(base As String, currency As String, type As String, spotDate As Date?) As CERateDTO

    Function GetClosestRate(base As String, year As String, currency As String, type As String) As CERateDTO

    Function GetClosestRate(base As String, year As String, currency As String, type As String, period As String) As CERateDTO

    Sub Add(ceRate As CERateDTO)

    Sub Delete(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String)

    Sub Delete(ceRate As CERateDTO)

    Function Exist(base As String, year As String, currency As String, type As String, spotDate As Date?, period As String) As Boolean

    Sub InvalidateCache()

    ''' <summary>
    ''' Puts year before base, unlike every other method in this interface, which starts with base.
    ''' </summary>
    Function GetRowStamp(year As String, base As String, currency As String, type As String) As Byte()

End Interface
End Namespace
