' Turns an item of type T into its string form.
Namespace Common.Serialisation
Public Interface ISerialise(Of T)

  Function Serialise(item As T) As String

End Interface
End Namespace
