Imports System.Xml

Namespace Common.Serialisation

    ''' <summary>
    ''' Converts T to and from XML text with XmlSerializer.
    ''' </summary>
    Public Class XmlSerialiser(Of T)
        Implements ISerialiser(Of T)

        Public Function Serialise(ByVal item As T) As String Implements ISerialise(Of T).Serialise

            Dim xmlDoc As New XmlDocument
            ' The writer must be disposed before OuterXml is read, because disposing flushes the
            ' written nodes into xmlDoc.
            Using writer As XmlWriter = xmlDoc.CreateNavigator().AppendChild
                Dim serializer As New Xml.Serialization.XmlSerializer(GetType(T))
                serializer.Serialize(writer, item)
            End Using
            Return xmlDoc.OuterXml

        End Function

        Public Function Deserialise(ByVal xmlStr As String) As T Implements IDeserialise(Of T).Deserialise

            ' Parsing into an XmlDocument first rejects malformed text with an XmlException before
            ' XmlSerializer runs.
            Dim xmlDoc As New XmlDocument() With {.InnerXml = xmlStr}
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(T))

            Using sr As New IO.StringReader(xmlDoc.OuterXml)
                Return CType(serializer.Deserialize(sr), T)
            End Using

        End Function

    End Class

End Namespace
