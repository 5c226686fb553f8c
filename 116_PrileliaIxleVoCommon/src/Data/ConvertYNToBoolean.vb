' Maps a Y/N database flag to a Boolean and back, treating only "Y" or "y" as true and writing "Y"
' or "N".
Imports Prilelia.API.Framework.Data

Namespace Data
Public Class ConvertYNToBoolean
    Inherits ConversionBinder

    Public Overrides Function ConvertFrom(value As Object) As Object
        Return value = "Y" OrElse value = "y"
    End Function

    Public Overrides Function ConvertTo(value As Object) As Object
        If CBool(value) = False Then
            Return "N"
        Else
            Return "Y"
        End If
    End Function
End Class
End Namespace
