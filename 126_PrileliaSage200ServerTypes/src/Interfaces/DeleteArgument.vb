' Abstract base for delete event arguments, holding the Sage object given at construction.
' DeleteHandler is the handler delegate that receives either variant.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public MustInherit Class DeleteArgument
    Inherits ServerPluginEventBase

    Sub New(moduleType As ModuleTypeEnum, ByVal sageObject As Object)
        MyBase.New(moduleType)
        _sageObject = sageObject
    End Sub

    ''' <summary>
    ''' Set only by the constructor and exposed read-only.
    ''' </summary>
    Private _sageObject As Object

    ''' <summary>
    ''' Specifies the Sage business Object
    ''' </summary>
    ReadOnly Property SageObject As Object
        Get
            Return _sageObject
        End Get

    End Property

End Class

    Public Delegate Sub DeleteHandler(args As DeleteArgument)

End Namespace
