Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes

Namespace MetaData
    ''' <summary>
    ''' A public property of a DTO with its DTOFieldAttribute, as PropsAndAttributesCache lists
    ''' them. DTOFieldAttr is Nothing when the property has none or is hidden.
    ''' </summary>
    Public Class PropsAndAttributesDTO

        Public Sub New(propInfo As PropertyInfo, dtoFieldAttr As DTOFieldAttribute)
            Me.PropInfo = propInfo
            Me.DTOFieldAttr = dtoFieldAttr
        End Sub

        Public ReadOnly Property PropInfo As PropertyInfo
        Public ReadOnly Property DTOFieldAttr As DTOFieldAttribute

    End Class
End Namespace
