Imports Prilelia.API.Types.Interfaces

''' <summary>
''' Methods for accessing data about modules
''' </summary>
''' <remarks></remarks>
Public Interface IPrileliaModuleDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    ''' <summary>
    ''' Retrieves all modules in the system
    ''' </summary>
    ''' <returns>PrileliaModuleInterface array containing all available modules</returns>
    ''' <remarks></remarks>
    Function GetModules() As PrileliaModuleInterface()
    ''' <summary>
    ''' Retrieves a specific module in the system
    ''' </summary>
    ''' <param name="sModuleName">String, will match the ServiceName field of PrileliaModuleInterface</param>
    ''' <returns>Either a PrileliaModuleInterface containing the requested data or nothing if the module could not be found</returns>
    ''' <remarks>Should only return a single module</remarks>
    Function GetModule(ByVal sModuleName As String) As PrileliaModuleInterface
    ''' <summary>
    ''' Retrieves all modules in the system NOT added to a Role (given the Company)
    ''' </summary>
    ''' <param name="sRoleID">Role to be checked</param>
    ''' <param name="sCompany">Company</param>
    ''' <returns>PrileliaModuleInterface array containing all modules not configured in the role given</returns>
    ''' <remarks></remarks>
    Function GetModulesNotInRole(ByVal sRoleID As String, ByVal sCompany As String) As PrileliaModuleInterface()
    ''' <summary>
    ''' Retrieves all modules in the system ADDED to a Role (given the Company)
    ''' </summary>
    ''' <param name="sCompany">Company</param>
    ''' <param name="sRoleID">Role to be checked</param>
    ''' <returns>PrileliaModuleInterface array containing all modules configured in the role given</returns>
    ''' <remarks></remarks>
    Function GetModulesInRole(ByVal sRoleID As String, ByVal sCompany As String) As PrileliaModuleInterface()

    ''' <summary>
    ''' Looks up modules by user ID alone, with no company argument. GetModulesInRole and
    ''' GetModulesNotInRole take the role ID first and the company second, whatever order their
    ''' parameter docs list. Like the other lookups it returns an array rather than an IList, so
    ''' callers index it directly.
    ''' </summary>
    Function GetModulesByUserID(sUserID As String) As PrileliaModuleInterface()

    ''' <summary>
    ''' Inserts a new Module
    ''' </summary>
    ''' <param name="mPrileliaModuleInterface">PrileliaModuleInterface containing the module to be inserted</param>
    ''' <remarks></remarks>
    Sub InsertModule(ByVal mPrileliaModuleInterface As PrileliaModuleInterface)
    ''' <summary>
    ''' Inserts a new Module based on a passed SQL string
    ''' </summary>
    ''' <param name="sScript">SQL script to be run</param>
    ''' <remarks>Most useful when inserting supplied modules</remarks>
    Sub InsertModuleWithScript(ByVal sScript As String)
    ''' <summary>
    ''' Deletes a specific module
    ''' </summary>
    ''' <param name="sModuleName">Module to be deleted</param>
    ''' <remarks></remarks>
    Sub DeleteModule(ByVal sModuleName As String)
End Interface
