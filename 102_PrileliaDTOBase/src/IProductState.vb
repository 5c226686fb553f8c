''' <summary>
''' Holds product settings as a string-keyed dictionary of untyped values.
''' </summary>
Public Interface IProductState
    Property Settings As IDictionary(Of String, Object)
End Interface
