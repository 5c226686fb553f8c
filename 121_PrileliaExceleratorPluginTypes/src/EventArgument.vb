''' <summary>
''' Carries a Dto, an Exeption, a nullable Cancel that may stay Nothing, and a Boolean Result.
''' </summary>
Public Class EventArgument
    Public Property Dto As Object
    Public Property Exeption As Exception
    Public Property Cancel As Boolean?
    Public Property Result As Boolean
End Class
