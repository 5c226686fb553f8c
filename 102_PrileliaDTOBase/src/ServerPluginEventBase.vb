''' <summary>
''' A base class for server plugin
''' </summary>
Public Class ServerPluginEventBase
    Implements IServerPluginEvent

    ''' <summary>
    ''' Set by the constructor and returned by ModuleType. Unlike the client base, this class is not
    ''' abstract and can be created directly.
    ''' </summary>
    Private ReadOnly moduleTypeEnum As ModuleTypeEnum

    Public Sub New(ByVal moduleTypeEnum As ModuleTypeEnum)
        Me.moduleTypeEnum = moduleTypeEnum
    End Sub

    Public ReadOnly Property ModuleType As ModuleTypeEnum Implements IServerPluginEvent.ModuleType
        Get
            Return moduleTypeEnum
        End Get
    End Property

End Class
