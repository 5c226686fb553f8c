' Exposes the companies available for selection as a read-only list.
Imports System.Collections.ObjectModel
Imports Prilelia.IP.Types

Public Interface ICompanyListProvider

    ReadOnly Property AllowedCompanies() As ReadOnlyCollection(Of PrileliaCompanyInterface)

End Interface
