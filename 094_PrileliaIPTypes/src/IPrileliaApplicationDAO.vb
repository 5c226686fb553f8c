Imports Prilelia.API.Types.Interfaces

''' <summary>
''' Provides DAO abilities to handle Application objects
''' </summary>
''' <remarks></remarks>
Public Interface IPrileliaApplicationDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    ''' <summary>
    ''' Returns all Applications
    ''' </summary>
    ''' <returns>ApplicationInterface</returns>
    ''' <remarks></remarks>
    Function GetApplications() As IList(Of ApplicationInterface)

    ''' <summary>
    ''' Returns a single, specific Application
    ''' </summary>
    ''' <param name="applicationName">String containing the "ApplicationName" value of an Application</param>
    ''' <returns>ApplicationInterface</returns>
    ''' <remarks></remarks>
    Function GetApplication(ByVal applicationName As String) As ApplicationInterface

End Interface
