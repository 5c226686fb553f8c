''' <summary>
''' Splits a list into consecutive chunks of at most chunkSize items and empties the caller's list
''' as it goes; for example, 7 items with size 3 give chunks of 3, 3 and 1. A size of zero or less
''' throws.
''' </summary>
Public Module CollectionExtension
    Public Function BreakIntoChunks(Of T)(ByVal list As List(Of T), ByVal chunkSize As Integer) As List(Of List(Of T))

        If chunkSize <= 0 Then

            Throw New ArgumentException("chunkSize must be greater than 0.")

        End If

        Dim retVal As New List(Of List(Of T))

        While list.Count > 0
            Dim count As Integer = If((list.Count > chunkSize), chunkSize, list.Count)
            retVal.Add(list.GetRange(0, count))
            list.RemoveRange(0, count)
        End While

        Return retVal

    End Function
End Module
