' Delete event argument that only passes the module type and Sage object to its base.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class AfterDeleteArgument
    Inherits DeleteArgument

    Sub New(ByVal moduleType As ModuleTypeEnum, ByVal sageObject As Object)
        MyBase.New(moduleType, sageObject)
    End Sub

End Class
End Namespace
