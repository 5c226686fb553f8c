' Splits every cached entry by company. Each call first asks CompanyNameProvider for the current
' company name and then forwards to the cache that _companyCacheProvider returns for that name, so
' Clear reaches only that company's cache. Each instance also adds its company cache to the shared
' CompanyCacheProviders list when it is constructed.
Imports Prilelia.Excelerator.Cache
Imports Prilelia.Excelerator.Interfaces

Public Class ThisCompanyCacheProvider
	Implements IThisCompanyCacheProvider

       ''' <summary>
       ''' This must be set before any cache call, because every member asks it for the company
       ''' name.
       ''' </summary>
       Private _CompanyNameProvider As ICompanyNameProvider
       Public Property CompanyNameProvider() As ICompanyNameProvider Implements IThisCompanyCacheProvider.CompanyNameProvider
           Get
               Return _CompanyNameProvider
           End Get
           Set(ByVal value As ICompanyNameProvider)
               _CompanyNameProvider = value
           End Set
       End Property

       Private _companyCacheProvider As New BasicCompanyCacheProvider

	''' <summary>
	''' This list is shared across all instances and is only ever added to, one entry for each
	''' constructed provider.
	''' </summary>
	Public Shared CompanyCacheProviders As New List(Of BasicCompanyCacheProvider)

	Public Sub Add(key As String, item As Object) Implements ICacheProvider.Add
		_companyCacheProvider(CompanyNameProvider.GetCurrentCompanyName).Add(key, item)
	End Sub

	Public Function Contains(key As String) As Boolean Implements ICacheProvider.Contains
		Return _companyCacheProvider(CompanyNameProvider.GetCurrentCompanyName).Contains(key)
	End Function

	Public Function GetIfExists(key As String) As Object Implements ICacheProvider.GetIfExists
		Return _companyCacheProvider(CompanyNameProvider.GetCurrentCompanyName).GetIfExists(key)
	End Function

	Public Sub Clear() Implements ICacheProvider.Clear
		_companyCacheProvider(CompanyNameProvider.GetCurrentCompanyName).Clear()
	End Sub

	Public Function Fetch(Of T)(key As String, retrieveData As [Func](Of T)) As T Implements ICacheProvider.Fetch
		Return _companyCacheProvider(CompanyNameProvider.GetCurrentCompanyName).Fetch(Of T)(key, retrieveData)
	End Function

	Public Sub New()
		CompanyCacheProviders.Add(_companyCacheProvider)
	End Sub
End Class
