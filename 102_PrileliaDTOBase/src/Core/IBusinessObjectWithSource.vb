' Declares a source identifier pair: one untyped and one Guid.
Namespace Core

    Public Interface IBusinessObjectWithSource
        Property SourceId As Object
        Property SourceId2 As Guid
    End Interface
End Namespace
