''' <summary>
''' Cuts a string list into consecutive chunks of at most 500 using GetRange. For example, 1201
''' values give 500, 500 and 201, and an empty list gives none.
''' </summary>
Public Class SplitData

    Public Function Split(ByVal values As List(Of String)) As List(Of List(Of String))
        Dim splitValues As New List(Of List(Of String))
        For i As Integer = 0 To values.Count() - 1 Step 500
            splitValues.Add(values.GetRange(i, Math.Min(500, values.Count() - i)))
        Next
        Return splitValues
    End Function

End Class
