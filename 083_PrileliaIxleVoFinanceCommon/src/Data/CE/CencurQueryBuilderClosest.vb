' Builds the filter for GetClosest: a non-blank code, base or type adds an equality condition, a
' non-blank year adds an upper bound, and blank or whitespace values add nothing.
Imports Prilelia.API.Framework

Namespace Data.CE
Public Class CencurQueryBuilderClosest
    Inherits CencurQueryBuilder

    Protected Overrides Sub AddConditions()
        If Not String.IsNullOrWhiteSpace(Code) Then
            AddWhere(Cencur & ".currency_code" , QueryBuilder.Enums.Comparison.Equals, Code)
        End If

        If Not String.IsNullOrWhiteSpace(Year) Then
            ' This is an upper bound rather than an equality, so rows from earlier years also
            ' qualify, and GetClosest then keeps the latest of them.
            AddWhere(Cencur & ".currency_year", QueryBuilder.Enums.Comparison.LessOrEquals, Year)
        End If

        If Not String.IsNullOrWhiteSpace(Base) Then
            AddWhere(Cencur & ".currency_base", QueryBuilder.Enums.Comparison.Equals, Base)
        End If

        If Not String.IsNullOrWhiteSpace(Type) Then
            AddWhere(Cencur & ".currency_type", QueryBuilder.Enums.Comparison.Equals, Type)
        End If
    End Sub
End Class
End Namespace
