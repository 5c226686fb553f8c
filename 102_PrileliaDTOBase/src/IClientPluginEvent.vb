''' <summary>
''' Reports which module type an event belongs to.
''' </summary>
Public Interface IClientPluginEvent
    ReadOnly Property ModuleType As ModuleTypeEnum
End Interface
