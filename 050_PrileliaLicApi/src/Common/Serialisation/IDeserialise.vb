' Turns a string back into an item of type T.
Namespace Common.Serialisation
Public Interface IDeserialise(Of T)

  Function Deserialise(str As String) As T

End Interface
End Namespace
