Imports Prilelia.Excelerator.Cache
Imports Prilelia.Excelerator.Interfaces

''' <summary>
''' A cache that keeps its entries apart per company, the company being the current one of the
''' CompanyNameProvider at each call.
''' </summary>
Public Interface IThisCompanyCacheProvider
    Inherits ICacheProvider

    Property CompanyNameProvider As ICompanyNameProvider

End Interface
