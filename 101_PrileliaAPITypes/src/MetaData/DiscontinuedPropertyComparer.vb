' Compares DiscontinuedProperty values by content rather than by reference. Two values are equal
' when PropertyName, ReplaceWith and Notes all match under case-sensitive ordinal string equality,
' and a null field only equals another null.
Imports System.Collections.Generic

Namespace MetaData

    Public Class DiscontinuedPropertyComparer
        Implements IEqualityComparer(Of DiscontinuedProperty)

        Public Overloads Function [Equals](x As DiscontinuedProperty, y As DiscontinuedProperty) As Boolean Implements IEqualityComparer(Of DiscontinuedProperty).Equals
            If [Object].ReferenceEquals(x, y) Then
                Return True
            Else
                Return x IsNot Nothing AndAlso y IsNot Nothing AndAlso AreEquals(x.PropertyName, y.PropertyName) AndAlso AreEquals(x.ReplaceWith, y.ReplaceWith) AndAlso AreEquals(x.Notes, y.Notes)
            End If
        End Function

        Public Overloads Function GetHashCode(obj As DiscontinuedProperty) As Integer Implements IEqualityComparer(Of DiscontinuedProperty).GetHashCode
            ' Notes is left out of the hash. This stays consistent with Equals, but values that
            ' differ only in Notes collide. A null part counts as 0, so a property whose
            ' ReplaceWith is Nothing hashes to PropertyName's hash alone.
            Dim xValue As Integer = If(obj.PropertyName Is Nothing, 0, obj.PropertyName.GetHashCode())
            Dim yValue As Integer = If(obj.ReplaceWith Is Nothing, 0, obj.ReplaceWith.GetHashCode())
            Return xValue Xor yValue
        End Function

        Private Function AreEquals(value1 As String, value2 As String) As Boolean
            If value1 Is Nothing AndAlso value2 Is Nothing Then
                Return True
            ElseIf value1 Is Nothing OrElse value2 Is Nothing Then
                Return False
            End If

            Return value1.Equals(value2)

        End Function


    End Class

End Namespace
