' Builds and keeps, for each Type, a list of its public properties paired with their
' DTOFieldAttribute. DTOFieldOverrideAttribute settings found on the type and its base types are
' merged into that attribute. GetCachedProperties does the merging and uses one shared
' PropertyCache for two jobs: dropping shadowed base properties and walking up the base types.
' Both caches only grow; no entry is ever removed.
Option Explicit On 

Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.CompilerServices

Namespace MetaData
    ''' <summary>
    ''' Cache for class PropsAndAttributesDTO
    ''' </summary>
    Public Class PropsAndAttributesCache

        ''' <summary>
        ''' Keyed by Type for both caches. Each list holds every public
        ''' property, with Nothing as the attribute when the property has none or is hidden.
        ''' </summary>
        Private ReadOnly _typePropertiesCache As Dictionary(Of Type, List(Of PropsAndAttributesDTO))
        ''' <summary>
        ''' Shared by the shadow check and the base-type walk, so each type's name-to-property map
        ''' is built only once.
        ''' </summary>
        Private ReadOnly _baseClassCache As PropertyCache

        ''' <summary>
        ''' Cache per class
        ''' </summary>
        Public Sub New()
            _typePropertiesCache = New Dictionary(Of Type, List(Of PropsAndAttributesDTO))
            _baseClassCache = New PropertyCache
        End Sub

        Public Function GetCachedProperties(type As Type) As List(Of PropsAndAttributesDTO)
            Dim cachedProps As List(Of PropsAndAttributesDTO) = Nothing
            ' Built once per type. Later calls return the same list instance, so changes a caller
            ' makes to it are seen by every later caller.
            If Not _typePropertiesCache.TryGetValue(type, cachedProps) Then
                cachedProps = New List(Of PropsAndAttributesDTO)
                ' GetProperties() includes inherited public properties, so a shadowed name can
                ' appear more than once; the check below keeps only the most derived one.
                For Each prop As PropertyInfo In type.GetProperties()
                    ' A base property that the type shadows is left out, so each name is listed once.
                    If _baseClassCache.GetProperty(type, prop.Name).DeclaringType IsNot prop.DeclaringType Then Continue For
                    ' inherit True also picks the attribute up from overridden base declarations;
                    ' only the first one found is used.
                    Dim attributes = DirectCast(Attribute.GetCustomAttributes(prop, GetType(DTOFieldAttribute), True),
                                                Object())
                    Dim dtoAttr As DTOFieldAttribute = Nothing
                    Dim propName = prop.Name
                    If attributes.Length > 0 Then
                        Dim isHidden As Boolean = False
                        ' This attribute object is the one the overrides below are written into
                        ' and the one stored in the cache.
                        dtoAttr = DirectCast(attributes(0), DTOFieldAttribute)
                        Dim alloverrides As New List(Of DTOFieldOverrideAttribute)
                        Dim t As System.Type = type
                        ' Walks from the type itself towards Object, collecting the overrides on
                        ' the property each level exposes. The first level without the property
                        ' ends the walk.
                        Do While t IsNot Nothing
                            Dim baseClassProp = _baseClassCache.GetProperty(t, prop.Name)
                            If baseClassProp Is Nothing Then
                                Exit Do
                            Else
                                ' inherit False means each declaration contributes only its own
                                ' overrides.
                                Dim [overrides] = baseClassProp.GetCustomAttributes(GetType(DTOFieldOverrideAttribute), False)
                                alloverrides.AddRange(DirectCast([overrides], DTOFieldOverrideAttribute()))
                            End If
                            t = t.BaseType()
                        Loop

                        ' Reversed so that overrides nearest the base apply first and the most
                        ' derived ones win. For example, a base override with Length 10 and a
                        ' derived override with Length 20 leave Length 20.
                        alloverrides.Reverse()
                        If alloverrides.Count > 0 Then
                            For Each overrideattr In alloverrides
                                ' Hiding follows the same last-one-wins order, so a derived
                                ' IsHidden False undoes a base True.
                                If (overrideattr.IsHidden.HasValue) Then
                                    isHidden = overrideattr.IsHidden.Value
                                End If

                                SetOverrideFromAttr(dtoAttr, overrideattr)
                            Next
                        End If

                        If isHidden Then
                            dtoAttr = Nothing
                        End If
                    End If
                    cachedProps.Add(New PropsAndAttributesDTO(prop, dtoAttr))
                Next
                ' Stored only after the whole list is built, so a reflection call that throws
                ' leaves no partial entry behind.
                _typePropertiesCache.Add(type, cachedProps)
            End If
            Return cachedProps
        End Function

        ' Updating overrides to account for inheritance
        Private Sub SetOverrideFromAttr(dtoAttr As DTOFieldAttribute, overrideAttr As DTOFieldOverrideAttribute)
            ' Any override member that has no value keeps what the attribute already held.
            With overrideAttr
                If (.Length.HasValue) Then
                    dtoAttr.Length = CShort(.Length.Value)
                End If
                If (.Description IsNot Nothing) Then
                    dtoAttr.Description = .Description
                End If
                If (.IsReadOnly.HasValue) Then
                    If (.IsReadOnly) Then
                        ' Arithmetic += and -= act as setting and clearing a single flag only
                        ' because each is guarded by HasFlag. Adding a flag that is already set
                        ' would carry into other bits.
                        If Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ReadOnly) Then
                            dtoAttr.SpecialProperties += SpecialProperties.ReadOnly
                        End If
                    Else 'not .ReadOnlyOverride 
                        If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ReadOnly) Then
                            dtoAttr.SpecialProperties -= SpecialProperties.ReadOnly
                        End If
                    End If
                End If
                If (.IsMandatory.HasValue) Then
                    If (.IsMandatory) Then
                        If Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Mandatory) Then
                            dtoAttr.SpecialProperties += SpecialProperties.Mandatory
                        End If
                    Else 'not .MandatoryOverride or already false
                        If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Mandatory) Then
                            dtoAttr.SpecialProperties -= SpecialProperties.Mandatory
                        End If
                    End If
                End If
                If (.IsCompanyProperty.HasValue) Then
                    ' Unlike the flags, this value is replaced outright.
                    dtoAttr.IsCompanyProperty = .IsCompanyProperty.Value
                End If
            End With

        End Sub
    End Class

    ''' <summary>
    ''' Maps each Type to its public properties by name, with each name resolved to its most derived
    ''' declaration.
    ''' </summary>
    Public Class PropertyCache
        Private ReadOnly _typePropInfo As Dictionary(Of Type, Dictionary(Of String, PropertyInfo))

        ''' <summary>
        ''' Cache per class
        ''' </summary>
        Public Sub New()
            _typePropInfo = New Dictionary(Of Type, Dictionary(Of String, PropertyInfo))
        End Sub

        ''' <summary>
        ''' Returns Nothing when the type has no public property of that name, which ends the
        ''' base-type walk above. Property lists are cached per Type.
        ''' </summary>
        Public Function GetProperty(type As Type, propertyName As String) As PropertyInfo
            Dim entry As Dictionary(Of String, PropertyInfo) = Nothing
            If Not _typePropInfo.TryGetValue(type, entry) Then
                Dim foundProps As PropertyInfo() = type.GetProperties()
                entry = New Dictionary(Of String, PropertyInfo)
                For Each propInf As PropertyInfo In foundProps
                    Dim existing As PropertyInfo = Nothing
                    ' When a name repeats, the declaration from the more derived class is kept. If
                    ' Base and Derived both declare Total, Derived's wins whatever order
                    ' GetProperties returns them in. Names are matched case-sensitively.
                    If Not entry.TryGetValue(propInf.Name, existing) OrElse propInf.DeclaringType.IsSubclassOf(existing.DeclaringType) Then
                        entry(propInf.Name) = propInf
                    End If
                Next
                _typePropInfo.Add(type, entry)
            End If
            Dim propToFind As PropertyInfo = Nothing
            entry.TryGetValue(propertyName, propToFind)
            Return propToFind
        End Function


    End Class
End Namespace
