' Extends the field-description attribute with an array length. Each constructor hands the
' description, and optionally the length and special properties, to a base constructor and then
' stores the array length.
Namespace Attributes
Public Class DTOFieldArrayAttribute
    Inherits DTOFieldAttribute

    Private _ArrayLength As Integer
    Public Property ArrayLength() As Integer
        Get
            Return _ArrayLength
        End Get
        Set(ByVal value As Integer)
            _ArrayLength = value
        End Set
    End Property

    Public Sub New(ByVal description As String, ByVal length As Short, ByVal specialProperties As SpecialProperties, ByVal arrayLength As Integer)
        MyBase.New(description, length, specialProperties)
        _ArrayLength = arrayLength
    End Sub
    Public Sub New(ByVal description As String, ByVal length As Short, ByVal arrayLength As Integer)
        MyBase.New(description, length)
        _ArrayLength = arrayLength
    End Sub
    ''' <summary>
    ''' Through the description-only base constructor, the base length and special properties both
    ''' end up zero.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal arrayLength As Integer)
        MyBase.New(description)
        _ArrayLength = arrayLength
    End Sub

End Class
End Namespace
