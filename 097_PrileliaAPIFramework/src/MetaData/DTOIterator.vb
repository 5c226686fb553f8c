' Walks a DTO's properties by reflection and hands each one to one of four caller-supplied
' delegates, chosen by its DTOFieldAttribute flags. Property lists come from a
' PropsAndAttributesCache held by the iterator. Complex-type properties are walked recursively,
' and the object stack gains one name per level so the delegates can tell where in the object
' graph a property sits.
Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types
Imports Prilelia.API.Types.MetaData
Namespace MetaData
    Public Class DTOIterator
        ''' <summary>
        ''' Each handler gets the cached property info and attribute, the object that owns the
        ''' property, and the path of property names leading to that object.
        ''' </summary>
        Public Delegate Sub DTOAction(ByVal propAttrInf As PropsAndAttributesDTO, ByVal masterTableDTO As Object, ByVal tempObjectStack As List(Of String))

        Public Property ProcessPropertyNoAttr As DTOAction

        Public Property ProcessProperty As DTOAction

        Public Property ProcessArray As DTOAction

        Public Property ProcessList As DTOAction

        Protected PropsAndAttributesCache As PropsAndAttributesCache = New PropsAndAttributesCache

        Public Sub ProcessDTO(ByVal dto As Object, ByVal objectStack As List(Of String))

            ' A Nothing stack starts the walk at the root with an empty path.
            InternalProcessDTO(dto, If(objectStack, New List(Of String)))

        End Sub

        ''' <summary>
        ''' dto must not be Nothing, since its runtime type is read first. No attribute goes to
        ''' ProcessPropertyNoAttr, a plain attribute to ProcessProperty, an array attribute to
        ''' ProcessArray, ComplexType recurses, ChildList goes to ProcessList, and a property marked
        ''' only NotInUse is skipped. Each handler that is reached must be assigned.
        ''' </summary>
        Protected Overridable Sub InternalProcessDTO(ByVal dto As Object, ByVal objectStack As List(Of String))

            Dim propertyList = PropsAndAttributesCache.GetCachedProperties(dto.GetType)

            If ProcessThisType(dto) Then
                '' Loop through the properties of the DTO.
                For Each propertyAttr As PropsAndAttributesDTO In propertyList
                    Dim propertyInfo As PropertyInfo = propertyAttr.PropInfo
                    Dim fieldAttribute As DTOFieldAttribute = propertyAttr.DTOFieldAttr

                    ' Each property gets its own copy, so a nested path never leaks into its
                    ' siblings: with stack [Order], recursing into Address passes [Order, Address]
                    ' while the next property still sees [Order].
                    Dim np As New List(Of String)(objectStack)

                    Dim isArray As Boolean = fieldAttribute IsNot Nothing AndAlso TypeOf fieldAttribute Is DTOFieldArrayAttribute

                    If fieldAttribute Is Nothing Then
                        ProcessPropertyNoAttr.Invoke(propertyAttr, dto, objectStack)
                    Else
                        If ProcessThisAttr(fieldAttribute, isArray) Then
                            ProcessProperty.Invoke(propertyAttr, dto, objectStack)
                        ElseIf isArray Then
                            ProcessArray.Invoke(propertyAttr, dto, objectStack)
                        ElseIf fieldAttribute.SpecialProperties.HasFlag(SpecialProperties.ComplexType) Then
                            Dim propValue As Object = propertyInfo.GetValue(dto, Nothing)

                            ' An unset complex property is skipped, because the nested call
                            ' reads its type first.
                            If propValue IsNot Nothing Then
                                np.Add(Me.ObjectStackName(propertyInfo))
                                Me.InternalProcessDTO(propValue, np)
                            End If

                        ElseIf fieldAttribute.SpecialProperties.HasFlag(SpecialProperties.ChildList) Then
                            ProcessList.Invoke(propertyAttr, dto, objectStack)
                        End If
                    End If
                Next
            End If
        End Sub

        Protected Overridable Function ObjectStackName(ByVal propInf As PropertyInfo) As String
            Return propInf.Name
        End Function

        ''' <summary>
        ''' True only for a non-array attribute carrying none of NotInUse, ChildList or ComplexType.
        ''' </summary>
        Protected Function ProcessThisAttr(ByVal dtoAttr As DTOFieldAttribute, ByVal isArray As Boolean) As Boolean
            Return Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.NotInUse) AndAlso
                Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ChildList) AndAlso
                Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ComplexType) AndAlso
                Not isArray
        End Function

        ''' <summary>
        ''' Returning False skips every property of this object, nested complex types included.
        ''' </summary>
        Protected Overridable Function ProcessThisType(ByVal dto As Object) As Boolean

            Return True

        End Function


    End Class
End Namespace
