Imports Prilelia.API.Types.Interfaces

''' <summary>
''' Provides DAO abilities to handle Company objects
''' </summary>
''' <remarks></remarks>
Public Interface IPrileliaCompanyDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    ''' <summary>
    ''' Returns all Companies in the Core system
    ''' </summary>
    ''' <returns>PrileliaCompanyInterface (IList)</returns>
    ''' <remarks></remarks>
    Function GetCompanies() As IList(Of PrileliaCompanyInterface)

    ''' <summary>
    ''' Returns a single, specific Company
    ''' </summary>
    ''' <param name="companyName">String containing the "Company" value of a Company</param>
    ''' <returns>PrileliaCompanyInterface</returns>
    ''' <remarks></remarks>
    Function GetCompany(ByVal companyName As String) As PrileliaCompanyInterface

    ''' <summary>
    ''' Deletes all Company-Project access records
    ''' </summary>
    ''' <param name="sCompany"></param>
    ''' <remarks>Used when deleting a Company</remarks>
    Sub DeleteCompanyProject(ByVal sCompany As String)

    ''' <summary>
    ''' Writes a Company-Project record
    ''' </summary>
    ''' <param name="sCompany">Company to be added</param>
    ''' <param name="sProject">Project to be added</param>
    ''' <remarks>Used when adding a project to an existing Company</remarks>
    Sub InsertCompanyProject(ByVal sCompany As String, ByVal sProject As String)

    ''' <summary>
    ''' Retrieves all existing Projects registered to a specific Company (string)
    ''' </summary>
    ''' <param name="companyName">Company to get Projects for</param>
    ''' <returns>CompanyProjectDTO (structure containing the project ID)</returns>
    ''' <remarks></remarks>
    Function GetCompanysProjects(ByVal companyName As String) As IList(Of CompanyProjectDTO)

    ''' <summary>
    ''' Unlike GetCompanysProjects, this returns ProjectDTO items rather than CompanyProjectDTO
    ''' records, so the two lists are not interchangeable.
    ''' </summary>
    Function GetCompanysActiveProjects(ByVal companyName As String) As IList(Of ProjectDTO)


    ''' <summary>
    ''' Every parameter is a String, so two swapped arguments still compile. Keep the order exactly
    ''' as declared: company, description, server, dbName, then the per-ledger databases, then
    ''' dbType and owner.
    ''' </summary>
    Sub InsertCompany(ByVal company As String, ByVal description As String, ByVal server As String, ByVal dbName As String, _
                      ByVal nlDatabase As String, ByVal plDatabase As String, ByVal poDatabase As String, _
                      ByVal opDatabase As String, ByVal stDatabase As String, ByVal prDatabase As String, _
                      ByVal ceDatabase As String, ByVal slDatabase As String, _
                      ByVal cbDatabase As String, _
                      ByVal rlDatabase As String, _
                      ByVal skDatabase As String,
                      ByVal dbType As String, _
                      ByVal owner As String)

    ''' <summary>
    ''' Object overload of InsertCompany. Unlike the field-by-field Sub, it returns a
    ''' PrileliaCompanyInterface, so callers can keep the returned instance.
    ''' </summary>
    Function InsertCompany(ByVal prileliaCompanyInterface As PrileliaCompanyInterface) As PrileliaCompanyInterface

    ''' <summary>
    ''' Same all-String parameter list as InsertCompany, so the argument order must match it exactly
    ''' for the same reason.
    ''' </summary>
    Sub UpdateCompany(ByVal company As String, ByVal description As String, ByVal server As String, ByVal dbName As String, _
                      ByVal nlDatabase As String, ByVal plDatabase As String, ByVal poDatabase As String, _
                      ByVal opDatabase As String, ByVal stDatabase As String, ByVal prDatabase As String, _
                      ByVal ceDatabase As String, ByVal slDatabase As String, _
                      ByVal cbDatabase As String, _
                      ByVal rlDatabase As String, _
                      ByVal skDatabase As String,
                      ByVal dbType As String, _
                      ByVal owner As String)

    Sub UpdateCompany(ByVal prileliaCompanyInterface As PrileliaCompanyInterface)

    Sub DeleteCompany(ByVal companyName As String)

    ''' <summary>
    ''' Keyed by the same companyName value that GetCompany takes.
    ''' </summary>
    Function CompanyExists(ByVal companyName As String) As Boolean
End Interface
