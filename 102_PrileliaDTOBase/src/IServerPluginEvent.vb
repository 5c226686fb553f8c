''' <summary>
''' Lets a server plugin event report, read-only, which module type it belongs to.
''' </summary>
Public Interface IServerPluginEvent
    ReadOnly Property ModuleType As ModuleTypeEnum
End Interface
