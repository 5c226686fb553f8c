Imports System.Collections.Generic
Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types

Namespace MetaData

    ''' <summary>
    ''' Caches, per type, each public property with its effective DTOFieldAttribute,
    ''' after DTOFieldOverrideAttribute values from the type and its bases are applied.
    ''' </summary>
    Public Class PropsAndAttributesCache

        Private _typePropertiesCache As New Dictionary(Of Type, List(Of PropsAndAttributesDTO))
        Private _baseClassCache As New PropertyCache()

        Public Function GetCachedProperties(ByVal type As Type) As List(Of PropsAndAttributesDTO)
            Dim props As List(Of PropsAndAttributesDTO) = Nothing
            If Not _typePropertiesCache.TryGetValue(type, props) Then
                props = New List(Of PropsAndAttributesDTO)
                For Each propInf As PropertyInfo In type.GetProperties()
                    ' Inherited attributes are included, and only the first is used. Reflection
                    ' creates new attribute instances on each call, so the changes below stay in
                    ' this cache entry.
                    Dim attrs() As Object = Attribute.GetCustomAttributes(propInf, GetType(DTOFieldAttribute), True)
                    Dim fieldAttr As DTOFieldAttribute = Nothing
                    Dim propName As String = propInf.Name
                    If attrs.Length > 0 Then

                        '
                        'This code handles hidden attributes from the base classes
                        '
                        'You cannot just say from the first one in the array. Even if they mark the base as not hidden, it doesnt get evaluated.
                        'With this approach each property of the derived class will be checked against attributes 
                        '
                        Dim isHidden As Boolean = False

                        ' get the attribute.
                        fieldAttr = CType(attrs(0), DTOFieldAttribute)

                        ' Loop through the base classes, overriding the settings as we go.
                        ' Means that if the the prop is overriden in a class that is not inherited, then it sees it.
                        ' Setting the attribute here, replaces setting it in the base classes by the setoverridefrom attr call below, so have to store them in a list 
                        ' in this type and any the base types
                        Dim propAtts As New List(Of DTOFieldOverrideAttribute)
                        Dim propinfoType As Type = type
                        ' Walks from the type up its base chain and stops at the first type
                        ' without a property of this name. Overrides are gathered leaf first.
                        While propinfoType IsNot Nothing

                            ' fetch the propinfo for the current type
                            Dim overrideProp As PropertyInfo = _baseClassCache.GetProperty(propinfoType, propInf.Name)
                            If overrideProp Is Nothing Then Exit While

                            Dim atts() As Object = overrideProp.GetCustomAttributes(GetType(DTOFieldOverrideAttribute), False)
                            propAtts.AddRange(CType(atts, DTOFieldOverrideAttribute()))
                            propinfoType = propinfoType.BaseType
                        End While

                        ' Go through the attributes in reverse so that leaf class takes precidence
                        propAtts.Reverse()

                        ' After the reverse the most-base attributes come first and the leaf's are
                        ' applied last, so the leaf wins. E.g. base IsHidden=True with derived
                        ' IsHidden=False gives visible.
                        If propAtts.Count() > 0 Then
                            For Each propAtt As DTOFieldOverrideAttribute In propAtts
                                If propAtt.IsHidden.HasValue Then
                                    isHidden = propAtt.IsHidden.Value
                                End If
                                SetOverrideFromAttr(fieldAttr, propAtt)
                            Next
                        End If

                        ' A hidden property keeps its entry but with no attribute, so the builder
                        ' skips it.
                        If isHidden Then fieldAttr = Nothing
                    End If
                    props.Add(New PropsAndAttributesDTO(propInf, fieldAttr))
                Next propInf
                _typePropertiesCache.Add(type, props)
            End If
            Return props
        End Function

#Region "Private Methods"

        '****************************************************************************************************
        ' Procedure:   SetOverrideFromAttr
        ' Description: Overrides the DTOFieldOverrideAttribute value into the DTOFieldAttribute instance
        '****************************************************************************************************
        Private Sub SetOverrideFromAttr(ByVal dtoAttr As DTOFieldAttribute, ByVal overrideAttr As DTOFieldOverrideAttribute)
            With overrideAttr
                If .Length.HasValue Then dtoAttr.Length = .Length.Value
                If .Description IsNot Nothing Then dtoAttr.Description = .Description
                If .IsReadOnly.HasValue Then
                    ' += and -= are arithmetic on the flag value, so the HasFlag checks are
                    ' required. Adding ReadOnly twice, or subtracting it when absent, would change
                    ' other bits.
                    If .IsReadOnly Then
                        If Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ReadOnly) Then
                            dtoAttr.SpecialProperties += SpecialProperties.ReadOnly
                        End If
                    ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ReadOnly) Then
                        dtoAttr.SpecialProperties -= SpecialProperties.ReadOnly
                    End If
                End If

                If .IsMandatory.HasValue Then
                    If .IsMandatory Then
                        If Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Mandatory) Then
                            dtoAttr.SpecialProperties += SpecialProperties.Mandatory
                        End If
                    ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Mandatory) Then
                        dtoAttr.SpecialProperties -= SpecialProperties.Mandatory
                    End If
                End If

                If .IsCompanyProperty.HasValue Then dtoAttr.IsCompanyProperty = .IsCompanyProperty.Value
            End With
        End Sub

#End Region

    End Class

End Namespace
