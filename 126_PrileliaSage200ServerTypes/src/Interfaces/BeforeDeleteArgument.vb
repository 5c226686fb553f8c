' Delete event argument that adds a Cancel flag, which starts False, for handlers to set.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class BeforeDeleteArgument
    Inherits DeleteArgument

    Sub New(moduleType As ModuleTypeEnum, ByVal sageObject As Object)
        MyBase.New(moduleType, sageObject)
    End Sub

    Property Cancel As Boolean

End Class
End Namespace
