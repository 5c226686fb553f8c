' Describes a comparer that takes two DTOs as Object and reports their differences as
' DTOCompareResults. Its four properties are settings that the comparison reads.
Namespace MetaData
    Public Interface IDTOComparer

        Property AllProperties() As Boolean
        Property MergeData() As Boolean
        Property StopOnFirstDifference() As Boolean
        Property IgnoreProperties() As System.Collections.Generic.List(Of String)

        Function CompareDTO(ByVal dtoExisting As Object, _
                                            ByVal dtoNew As Object) As Types.DTOCompareResults

        ''' <summary>
        ''' Same comparison as the two-argument form, with an extra string passed along.
        ''' </summary>
        Function CompareDTO(ByVal dtoExisting As Object, _
                                            ByVal dtoNew As Object, _
                                             ByVal extraInfo As String) As Types.DTOCompareResults

    End Interface
End Namespace
