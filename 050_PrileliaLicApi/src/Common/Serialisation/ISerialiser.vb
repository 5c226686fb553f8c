Namespace Common.Serialisation
''' <summary>
''' Both directions for one type, as the stores need to read and write the same item.
''' </summary>
Public Interface ISerialiser(Of T)
  Inherits ISerialise(Of T), IDeserialise(Of T)
End Interface
End Namespace
