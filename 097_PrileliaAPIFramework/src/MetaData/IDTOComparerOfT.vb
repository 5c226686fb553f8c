' Typed form of IDTOComparer. Its Overloads add CompareDTO versions that take T next to the
' inherited Object versions, so calls with known types are checked at compile time.
Namespace MetaData
    Public Interface IDTOComparer(Of T)
        Inherits IDTOComparer

        Overloads Function CompareDTO(ByVal dtoExisting As T, _
                                            ByVal dtoNew As T) As Types.DTOCompareResults

        Overloads Function CompareDTO(ByVal dtoExisting As T, _
                                            ByVal dtoNew As T, _
                                              ByVal extraInfo As String) As Types.DTOCompareResults

    End Interface
End Namespace
