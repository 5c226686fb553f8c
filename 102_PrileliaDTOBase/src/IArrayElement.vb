''' <summary>
''' Gives an element a settable integer offset within its array.
''' </summary>
Public Interface IArrayElement
    Property ArrayOffset As Integer
End Interface
