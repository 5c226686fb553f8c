Namespace Common.Serialisation

    ''' <summary>
    ''' Returns its input unchanged in both directions, so a string, Nothing included, can fill any
    ''' ISerialiser(Of String) slot without transformation.
    ''' </summary>
    Public Class IdentitySerialiser
        Implements ISerialiser(Of String)

        Public Function Deserialise(ByVal str As String) As String Implements Serialisation.IDeserialise(Of String).Deserialise

            Return str

        End Function

        Public Function Serialise(ByVal item As String) As String Implements Serialisation.ISerialise(Of String).Serialise

            Return item

        End Function

    End Class

End Namespace
