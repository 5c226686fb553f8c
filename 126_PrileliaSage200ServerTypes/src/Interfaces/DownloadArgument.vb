' Event argument pairing a Sage object with its DTO for a module; both stay settable, so handlers
' can replace either one.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class DownloadArgument
    Inherits ServerPluginEventBase

    Sub New(moduleType As ModuleTypeEnum, ByVal sageObject As Object, ByVal dto As Object)
        MyBase.New(moduleType)
        Me.SageObject = sageObject
        Me.DTO = dto
    End Sub

    Property SageObject As Object
    Property DTO As Object

End Class
End Namespace
