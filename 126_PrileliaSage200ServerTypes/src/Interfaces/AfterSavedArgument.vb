' Save event argument with no Cancel flag; it only forwards the module type.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class AfterSavedArgument
    Inherits SaveArgument
    Public Sub New(moduleType As ModuleTypeEnum)
        MyBase.New(moduleType)
    End Sub
End Class
End Namespace
