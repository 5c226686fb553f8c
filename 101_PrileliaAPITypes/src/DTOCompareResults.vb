Imports Prilelia.API.Types.MetaData

''' <summary>
''' What a DTO comparison found: the differences, and the values merged from the existing DTO
''' where the new one had none.
''' </summary>
Public Class DTOCompareResults
    Public Property Differences As New List(Of DTOCompareResultItem)
    Public Property MergedItems As New List(Of DTOCompareResultItem)
End Class

''' <summary>
''' One difference between two DTOs, at the property path ObjectStack. An item made without
''' values stands for no difference (Identicial).
''' </summary>
Public Class DTOCompareResultItem
    Public Sub New()
        Identicial = True
        ObjectStack = New List(Of String)
    End Sub

    Public Sub New(existingValue As Object, newValue As Object, objectStack As List(Of String))
        Me.New(DTODifferenceType.Different, existingValue, newValue, Nothing, objectStack)
    End Sub

    Public Sub New(differenceType As DTODifferenceType, existingValue As Object, newValue As Object,
                   propAttrInf As PropsAndAttributesDTO, objectStack As List(Of String))
        Me.DifferenceType = differenceType
        Me.ExistingValue = existingValue
        Me.NewValue = newValue
        Me.PropAttrInf = propAttrInf
        Me.ObjectStack = If(objectStack Is Nothing, New List(Of String), New List(Of String)(objectStack))
    End Sub

    Public ReadOnly Property Identicial As Boolean
    Public ReadOnly Property DifferenceType As DTODifferenceType
    Public ReadOnly Property ExistingValue As Object
    Public ReadOnly Property NewValue As Object
    Public ReadOnly Property PropAttrInf As PropsAndAttributesDTO
    Public ReadOnly Property ObjectStack As List(Of String)
End Class
