' Abstract base for save event arguments. The constructor does not set batchDto, so it starts as
' Nothing.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public MustInherit Class SaveArgument
    Inherits ServerPluginEventBase


    Property batchDto As MainBusinessDTO

    Protected Sub New(moduleTypeEnum As ModuleTypeEnum)
        MyBase.New(moduleTypeEnum)
    End Sub
End Class

    Public Delegate Sub SaveHandler(args As SaveArgument)

End Namespace
