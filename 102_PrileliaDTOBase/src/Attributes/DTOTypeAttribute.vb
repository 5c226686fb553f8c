' Attribute that gives a DTO type a readable description, set through the constructor or the
' property and kept in one backing field.
Imports System.Runtime.Serialization

Namespace Attributes
<DataContract(Namespace:="http://www.dtoprovider.example")>
Public Class DTOTypeAttribute
    Inherits Attribute

    Private _description As String
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Sub New(ByVal description As String)
        _description = description
    End Sub

End Class
End Namespace
