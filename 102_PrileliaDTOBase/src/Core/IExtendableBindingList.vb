Namespace Core
''' <summary>
''' The untyped view of an ExtendedBindingList, so that a DTO can expose its list of items
''' without naming the element type.
''' </summary>
Public Interface IExtendableBindingList
    Inherits IList
End Interface
End Namespace
