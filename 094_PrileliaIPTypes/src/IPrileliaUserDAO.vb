' Reads users all together, by ID or by role, inserts, updates and deletes them, changes
' passwords, checks whether a user ID exists, and inherits ICacheDataAccessed.
Imports Prilelia.API.Types.Interfaces

Public Interface IPrileliaUserDAO
    Inherits Prilelia.API.Types.Interfaces.ICacheDataAccessed

    Function GetUsers() As IList(Of PrileliaUserInterface)
    Function GetUser(ByVal userID As String) As PrileliaUserInterface
    ''' <summary>
    ''' Returns a String, not a PrileliaUserInterface.
    ''' </summary>
    Function GetPowerUser() As String
    Function GetUsersByRoleID(ByVal RoleID As String) As List(Of PrileliaUserInterface)
    Function InsertUser(ByVal prileliaUserInterface As PrileliaUserInterface) As PrileliaUserInterface
    Sub UpdateUser(ByVal mPrileliaUserInterface As PrileliaUserInterface)
    Sub DeleteUser(ByVal sUserID As String)
    ''' <summary>
    ''' Needs the current password as well as the new one, and reports the result as a Boolean.
    ''' </summary>
    Function ChangePassword(ByVal userId As String, ByVal oldPassword As String, ByVal newPassword As String) As Boolean
    Function UserExists(ByVal userID As String) As Boolean

End Interface
