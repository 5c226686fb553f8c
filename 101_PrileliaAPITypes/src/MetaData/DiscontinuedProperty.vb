' A data contract naming a discontinued property, the name to use in its place and free-form
' notes.
Imports System.Runtime.Serialization

Namespace MetaData
<DataContract(Namespace:="http://www.prilelia.co.uk")>
Public Class DiscontinuedProperty

    <DataMember()>
    Public Property PropertyName As String
    <DataMember()>
    Public Property ReplaceWith As String
    <DataMember()>
    Public Property Notes As String

    ''' <summary>
    ''' Leaves all three strings Nothing, for callers that set the properties afterwards.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal propertyName As String, ByVal replaceWith As String, ByVal notes As String)
        Me.PropertyName = propertyName
        Me.ReplaceWith = replaceWith
        Me.Notes = notes

    End Sub

End Class
End Namespace
