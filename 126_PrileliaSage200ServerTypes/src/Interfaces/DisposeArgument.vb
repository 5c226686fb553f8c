' Event argument carrying the module type, the DTO to release and the kind of cleanup, with
' DisposeHandler as the matching delegate. Both properties stay settable after construction.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class DisposeArgument
    Inherits ServerPluginEventBase

    Public Sub New(ByVal moduleType As ModuleTypeEnum, ByVal dto As Object, ByVal cleanUp As CleanupType)
        MyBase.New(moduleType)
        Me.CleanUp = cleanUp
        Me.DTO = dto
    End Sub


    Public Property CleanUp As CleanupType
    ''' <summary>
    ''' Specify the DTO object
    ''' </summary>
    Public Property DTO As Object

End Class

    Public Delegate Sub DisposeHandler(args As DisposeArgument)

End Namespace
