
''' <summary>
''' Reads, inserts, updates and deletes a configuration record, deleting by config ID; application
''' users and application configuration come back as plain strings, users optionally per config ID.
''' </summary>
Public Interface IPrileliaConfig

    Function GetConfig() As PrileliaConfigInterface

    Function InsertConfig(ByVal mPrileliaConfigInterface As PrileliaConfigInterface) As PrileliaConfigInterface

    Sub UpdateConfig(ByVal mPrileliaConfigInterface As PrileliaConfigInterface)

    Sub DeleteConfig(ByVal sConfigID As String)

    Function GetApplicationUsers() As String

    Function GetApplicationUsers(ByVal sConfigID As String) As String

    Function GetApplicationConfig() As String

End Interface
