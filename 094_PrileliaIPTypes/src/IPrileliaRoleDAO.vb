' Manages roles and what they grant: modules per role and company, allowed ranges or fields per
' role, company and module, and the companies a role covers. Each kind of link is inserted,
' updated and deleted on its own, roles are checked with RoleExists, and the members of
' ICacheDataAccessed are inherited.
Imports Prilelia.API.Types.Interfaces


Public Interface IPrileliaRoleDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    Function GetRoles() As PrileliaRoleInterface()
    Function GetRolesWithAdmin() As PrileliaRoleInterface()
    Function GetRole(roleID As String) As PrileliaRoleInterface

    Function InsertRole(ByVal mPrileliaRoleInterface As PrileliaRoleInterface) As PrileliaRoleInterface

    ''' <summary>
    ''' Takes the role's fields separately and returns nothing, whereas InsertRole takes and returns
    ''' a PrileliaRoleInterface.
    ''' </summary>
    Sub UpdateRole(ByVal roleID As String, _
                   ByVal roleDesc As String, _
                   ByVal allowToAllComp As Boolean)

    Sub DeleteRole(ByVal sRoleID As String)

    Function GetModulesByRoleAndCompany(ByVal sRoleID As String, ByVal sCompany As String) As PrileliaRoleModuleInterface()

    Function GetModulesInRole(ByVal sModuleName As String) As PrileliaRoleModuleInterface()

    Sub InsertRoleModule(ByVal mPrileliaRoleModuleInterface As PrileliaRoleModuleInterface)

    ''' <summary>
    ''' The three overloads take role, company and module; role and company; or role alone, and the
    ''' argument count picks which one runs.
    ''' </summary>
    Sub DeleteRoleModule(ByVal sRoleID As String, ByVal sCompany As String, ByVal sModuleName As String)


    Sub DeleteRoleModule(ByVal sRoleID As String, ByVal sCompany As String)


    Sub DeleteRoleModule(ByVal sRoleID As String)

    Sub UpdateRoleModule(ByVal mPrileliaRoleModuleInterface As PrileliaRoleModuleInterface)

    Function GetRangesByRoleIdAndCompanyAndModule(ByVal roleId As String, serviceName As String, company As String) As IList(Of PrileliaRoleRangeInterface)

    Function GetFieldsByRoleIDAndCompanyAndModule(ByVal sRoleID As String, ByVal sModuleName As String, ByVal sCompany As String) As PrileliaRoleRangeInterface()

    Sub InsertRangesByRoleIDAndModule(ByVal mPrileliaRoleRangeInterface As PrileliaRoleRangeInterface)

    Sub UpdateRangesByRoleIDAndModule(ByVal mPrileliaRoleRangeInterface As PrileliaRoleRangeInterface)


    Sub DeleteRangesByRole(ByVal sRoleID As String, ByVal sModuleName As String, ByVal sRangeName As String, ByVal sCompany As String)
    Sub DeleteRangesByRole(ByVal sRoleID As String)

    Sub DeleteRangesInRoleByCompany(ByVal sRoleID As String, ByVal sCompany As String)

    Function GetCompaniesByRoleID(ByVal sRoleID As String) As PrileliaRoleCompanyInterface()

    Function GetCompaniesByRoles(ByVal sRoleID As String) As PrileliaRoleCompanyInterface()

    Function GetCompanyByAllowInRole(ByVal sRoleID As String) As PrileliaRoleCompanyInterface()

    ''' <summary>
    ''' This member and the next three take arrays, so a batch of role links is passed in one call.
    ''' </summary>
    Sub InsertCompaniesByRoleID(ByVal mPrileliaRoleCompanyInterface() As PrileliaRoleCompanyInterface)

    Sub DeleteRoleServiceRight(ByVal mPrileliaRoleModuleInterface() As PrileliaRoleModuleInterface)

    Sub InsertRoleAllowedFields(ByVal mPrileliaRoleRangeInterface() As PrileliaRoleRangeInterface)

    Sub UpdateCompaniesByRoleID(ByVal mPrileliaRoleCompanyInterface() As PrileliaRoleCompanyInterface)

    Sub DeleteAllCompaniesInRole(ByVal sRoleID As String)

    ''' <summary>
    ''' Takes role, company, then service name, unlike GetFieldsByRoleIDAndCompanyAndModule and
    ''' GetRangesByRoleIdAndCompanyAndModule, which take the module before the company; all are
    ''' Strings, so swapped arguments are not caught at compile time. Returns one RoleModuleDTO
    ''' rather than an array.
    ''' </summary>
    Function GetModulesByModuleNameRoleAndCompany(roleId As String, company As String, serviceName As String) As RoleModuleDTO
    Function RoleExists(ByVal roleID As String) As Boolean
End Interface
