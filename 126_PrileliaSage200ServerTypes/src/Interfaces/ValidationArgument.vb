' Validation event arguments: a start variant with a Cancel flag, an end variant, and an abstract
' base holding the validated object and its errors. ValidationHandler is the handler delegate.
Imports Prilelia.DTO.Base

Namespace Interfaces
Public Class ValidationStartArgument
    Inherits ValidationArgument
    Public Property Cancel As Boolean
    Public Sub New(ByVal moduleType As DTO.Base.ModuleTypeEnum)
        MyBase.New(moduleType)
    End Sub

End Class

Public Class ValidationEndArgument
    Inherits ValidationArgument
    Public Sub New(ByVal moduleType As DTO.Base.ModuleTypeEnum)
        MyBase.New(moduleType)
    End Sub

End Class

Public MustInherit Class ValidationArgument
    Inherits ServerPluginEventBase

    Public Property ValidationObject As Object
    ''' <summary>
    ''' The constructor does not create this list, so it is Nothing until a caller assigns one.
    ''' </summary>
    Public Property Errors As IList(Of ErrorMessageDTO)

    Protected Sub New(ByVal moduleTypeEnum As ModuleTypeEnum)
        MyBase.New(moduleTypeEnum)
    End Sub
End Class

    Public Delegate Sub ValidationHandler(args As ValidationArgument)

End Namespace
