''' <summary>
''' A client plugin event base
''' </summary>
Public MustInherit Class ClientPluginEventBase
    Implements IClientPluginEvent

    ''' <summary>
    ''' Set once by the constructor and returned unchanged by ModuleType, so a derived event's
    ''' module type is fixed for its lifetime.
    ''' </summary>
    Private ReadOnly moduleTypeEnum As ModuleTypeEnum

    Public Sub New(ByVal moduleTypeEnum As ModuleTypeEnum)
        Me.moduleTypeEnum = moduleTypeEnum
    End Sub

    Public ReadOnly Property ModuleType As ModuleTypeEnum Implements IClientPluginEvent.ModuleType
        Get
            Return moduleTypeEnum
        End Get
    End Property

End Class
