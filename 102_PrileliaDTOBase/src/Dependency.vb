''' <summary>
''' Attribute holding an optional Name, which the parameterless constructor leaves as Nothing.
''' </summary>
Public Class Dependency
    Inherits Attribute
    Public Property Name() As String

    Public Sub New()

    End Sub

    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

End Class
