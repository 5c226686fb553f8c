' Contract for objects that offer a single parameterless Reset operation.
Namespace Core

    Public Interface IResetObject

        Sub Reset()

    End Interface

End Namespace
