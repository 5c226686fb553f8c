' A non-generic list that also accepts children through AddChild.
Namespace Core

    Public Interface IChildrenList
        Inherits IList
        Sub AddChild(child As Object)
    End Interface
End Namespace
