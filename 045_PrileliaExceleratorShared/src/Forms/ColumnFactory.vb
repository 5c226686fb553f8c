' Builds ColumnDetails for rows of type T from a lambda instead of a property-name string, so the
' bound name is taken from the lambda that selects it.
Imports Prilelia.Excelerator.Shared.Forms
Imports System.Linq.Expressions

Namespace Prilelia.Excelerator.Shared.Forms
    Public Class ColumnFactory(Of T)

        Function Create(caption As String, expression As Expression(Of Func(Of T, Object))) As ColumnDetails
            ' The bound property is whatever Utils.GetMemberName returns for the expression. The
            ' caption is passed through unchanged.
            Return New ColumnDetails(caption, Prilelia.Excelerator.MetaData.Utils.GetMemberName(Of T)(expression))
        End Function

        Function Create(caption As String, expression As Expression(Of Func(Of T, Object)), columnWidth As Integer) As ColumnDetails
            Return New ColumnDetails(caption, Prilelia.Excelerator.MetaData.Utils.GetMemberName(Of T)(expression), columnWidth)
        End Function

    End Class

End Namespace
