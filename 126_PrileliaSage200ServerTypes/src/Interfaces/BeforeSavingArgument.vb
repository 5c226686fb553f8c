' Save event argument with a Cancel flag that handlers may set; it starts False.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class BeforeSavingArgument
    Inherits SaveArgument
    Public Property Cancel As Boolean
    Public Sub New(moduleType As ModuleTypeEnum)
        MyBase.New(moduleType)
    End Sub

End Class
End Namespace
