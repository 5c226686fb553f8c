' Builds a MetaDataDefinition for a DTO type by reflecting over its properties and their
' DTOFieldAttribute settings, and caches the result under the type's full name. GetDTOInformation
' is the entry point: it checks the cache, then calls ExtractDTOInformation, which walks the
' properties through ExtractPropertiesInformation and then records a transaction group for that
' level. ExtractPropertiesInformation recurses into sub-object types one level deeper, and into
' array element types, whose fields go into separate ArrayMetaData definitions. It also recurses
' into complex DTO properties, which are flattened into the same definition under a dotted key
' root. Per-type property and attribute lookups come from PropsAndAttributesCache, which
' ClearCache does not reset.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core

Imports Prilelia.API.Types.MetaData
Imports Prilelia.API.Types


Namespace MetaData


    ''' <summary>
    ''' Each instance keeps its caches in instance fields, so cached definitions and reflection
    ''' results are not shared between builders.
    ''' </summary>
    Public Class AttributeBasedMetadataBuilder

#Region " Class Specific Events and Attributes "

        '****************************************************************************************************
        '*----------------------------------------------------------------------------------------------------
        '* Private variables
        '*----------------------------------------------------------------------------------------------------
        '****************************************************************************************************
        Private _attrCache As New Dictionary(Of String, MetaDataDefinition)
        ''' <summary>
        ''' Goes up by one for each definition actually built by either overload, including uncached
        ''' builds that use array size overrides; cache hits leave it unchanged.
        ''' </summary>
        Private _MetaDataExtractedCount As Integer
        ''' <summary>
        ''' Tells whether the last GetDTOInformation call was answered from the cache; each call
        ''' sets it to False first.
        ''' </summary>
        Private _CachedUsed As Boolean
        ''' <summary>
        ''' Holds per-type reflection results with DTOFieldOverrideAttribute values already applied;
        ''' hidden properties carry a Nothing attribute.
        ''' </summary>
        Protected PropsAndAttributesCache As New PropsAndAttributesCache

        '****************************************************************************************************
        '*----------------------------------------------------------------------------------------------------
        '* Public Properties
        '*----------------------------------------------------------------------------------------------------
        '****************************************************************************************************
        Public Property MetaDataExtractedCount As Integer
            Get
                Return _MetaDataExtractedCount
            End Get
            Set(value As Integer)
                _MetaDataExtractedCount = value
            End Set
        End Property

        Public Property CachedUsed As Boolean
            Get
                Return _CachedUsed
            End Get
            Set(value As Boolean)
                _CachedUsed = value
            End Set
        End Property

        '****************************************************************************************************
        ' Procedure:            GetDTOInformation
        '****************************************************************************************************
        Public Function GetDTOInformation(ByVal type As Type) As MetaDataDefinition
            ' Reset before the lookup so that a miss reports False even when the previous call was
            ' a hit.
            _CachedUsed = False
            ' The key is the full type name, so types with the same Name in different namespaces
            ' get separate entries.
            If _attrCache.ContainsKey(type.FullName) Then
                _CachedUsed = True
                Return _attrCache(type.FullName)
            End If
            Dim exctdMetaData As New MetaDataDefinition
            _MetaDataExtractedCount += 1

            ' Extraction starts at transaction level 0 with an empty base type name, so the type's
            ' own Name becomes the key root of its fields.
            ExtractDTOInformation(exctdMetaData, type, 0)
            ' Only the root type gets a cache entry; sub-object types extracted during recursion
            ' get none of their own, so a later request for one of them builds it again.
            _attrCache.Add(type.FullName, exctdMetaData)
            Return exctdMetaData
        End Function

        '****************************************************************************************************
        ' Procedure:            GetDTOInformation
        '
        ' Description:          Get MetaDataDefinition of given type.
        '
        ' Returns:              MetaDataDefinition
        '
        '****************************************************************************************************
        Public Function GetDTOInformation(ByVal type As Type, ByVal modifyArraySizes As Dictionary(Of String, Integer)) As MetaDataDefinition
            ' Unlike the first overload, a cache hit here does not set CachedUsed, so the flag
            ' stays False.
            _CachedUsed = False
            ' This overload shares the cache with the other one when modifyArraySizes is empty.
            ' With array size overrides the definition is built fresh and not cached.
            Dim useCache As Boolean = modifyArraySizes Is Nothing OrElse modifyArraySizes.Count = 0
            If useCache AndAlso _attrCache.ContainsKey(type.FullName) Then
                Return _attrCache(type.FullName)
            End If
            Dim exctdMetaData As New MetaDataDefinition
            _MetaDataExtractedCount += 1

            ' The overrides are carried down into DTOObject properties, but sub-object and array
            ' element recursions call the shorter overloads and so receive Nothing.
            ExtractDTOInformation(exctdMetaData, type, 0, "", modifyArraySizes)
            If useCache Then _attrCache.Add(type.FullName, exctdMetaData)
            Return exctdMetaData
        End Function

#End Region

#Region " Private Methods "

        '****************************************************************************************************
        ' Procedure:            GetBaseDTOType
        '****************************************************************************************************
        Private Function GetBaseDTOType(ByVal rootTypeName As String) As String
            ' Takes the text before the first dot, so the key root "OrderDTO.Address" gives
            ' "OrderDTO". A name with no dot, or one whose first dot is at index 0, is returned
            ' unchanged.
            Dim baseTypeEnd As Integer = rootTypeName.IndexOf(".")
            If baseTypeEnd > 0 Then Return rootTypeName.Substring(0, baseTypeEnd)

            Return rootTypeName
        End Function

        '****************************************************************************************************
        ' Procedure:            ExtractPropertiesInformation
        '****************************************************************************************************
        Private Sub ExtractPropertiesInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer,
                                                 ByVal baseType As String)
            ' Delegates with no array size overrides, so array lengths come only from the
            ' attributes.
            ExtractPropertiesInformation(metaDataList, dtoType, transactionLevel, baseType, Nothing)
        End Sub

        Private Sub ExtractPropertiesInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer,
                                                 ByVal baseType As String, ByVal modifyArraySizes As Dictionary(Of String, Integer))
            ' Lists every public property, but a property without an effective DTOFieldAttribute
            ' has a Nothing attribute and is skipped below; that covers both none declared and one
            ' hidden by an override.
            Dim props As List(Of PropsAndAttributesDTO) = PropsAndAttributesCache.GetCachedProperties(dtoType)
            ' An empty baseType marks a top-level pass, so the type's Name is the key root; a
            ' DTOObject pass sends a dotted path such as "OrderDTO.Address" instead.
            Dim currentType As String = If(String.IsNullOrEmpty(baseType), dtoType.Name, baseType)
            ' This is the outermost DTO name, because nested paths keep it as their first segment;
            ' array override keys and each field's BaseDTOType use it.
            Dim baseDTOType As String = GetBaseDTOType(currentType)
            Dim parentTypeName As String = currentType
            For Each propAttrInf As PropsAndAttributesDTO In props
                Dim propInf As Reflection.PropertyInfo = propAttrInf.PropInfo
                If propAttrInf.DTOFieldAttr Is Nothing Then Continue For
                Dim attribute As DTOFieldAttribute = propAttrInf.DTOFieldAttr
                ' The branches are tested in this order, so a SubObject-flagged property is
                ' handled as a sub-object even if its attribute is a DTOFieldArrayAttribute or it
                ' also carries DTOObject or SubList.
                If attribute.SpecialProperties.HasFlag(SpecialProperties.SubObject) Then
                    Dim propertyDtoType As Type
                    ' The child type is the first generic argument for a generic property type;
                    ' otherwise it is taken from the base class. The base is matched by its Name,
                    ' which for a generic definition includes the arity suffix, as in
                    ' BusinessListBase`1.
                    If propInf.PropertyType.IsGenericType Then
                        propertyDtoType = propInf.PropertyType.GetGenericArguments()(0)
                        ' Child properties are added to the same definition one transaction level
                        ' deeper, and the child type gets its own transaction group at that level.
                        ExtractDTOInformation(metaDataList, propertyDtoType, transactionLevel + 1)
                    ElseIf propInf.PropertyType.BaseType.Name = GetType(BusinessListBase(Of )).Name Then
                        propertyDtoType = propInf.PropertyType.BaseType.GetGenericArguments()(0)
                        ExtractDTOInformation(metaDataList, propertyDtoType, transactionLevel + 1, "")
                    ElseIf propInf.PropertyType.BaseType.Name = GetType(KeyedCollection(Of ,)).Name Then
                        ' KeyedCollection(Of TKey, TItem) holds items, so the second generic
                        ' argument is the child type.
                        propertyDtoType = propInf.PropertyType.BaseType.GetGenericArguments()(1)
                        ExtractDTOInformation(metaDataList, propertyDtoType, transactionLevel + 1)
                    End If
                    ' The ChildList entry goes into ListProperties at the parent's level under the
                    ' parent's key root, after the child's own fields have been added.
                    Dim dtoFieldList As New MetaDataField(transactionLevel, 0, "", False, False, parentTypeName, propInf.Name, PropertyType.ChildList, False, False, 0)
                    metaDataList.ListProperties.Add(dtoFieldList)
                ElseIf TypeOf attribute Is DTOFieldArrayAttribute Then
                    Dim dtoFieldArr As DTOFieldArrayAttribute = CType(attribute, DTOFieldArrayAttribute)
                    Dim arrayLength As Integer = dtoFieldArr.ArrayLength
                    Dim overrideLength As Integer
                    ' The override key is the outermost DTO name plus the property name, even for
                    ' arrays inside a DTOObject property. With Lines declared as ArrayLength 5 and
                    ' {"OrderDTO.Lines", 10} passed in, the field gets ArrayLength 10.
                    If modifyArraySizes IsNot Nothing AndAlso modifyArraySizes.TryGetValue(baseDTOType & "." & propInf.Name, overrideLength) Then
                        arrayLength = overrideLength
                    End If
                    Dim mdf As New MetaDataField(transactionLevel, 0, "", False, False, parentTypeName, propInf.Name, PropertyType.Array, False, False, 0)
                    mdf.ArrayLength = arrayLength
                    ' The array field joins the parent definition, while its element properties
                    ' are kept apart in arrayMetaData, linked to it through the field's Key.
                    metaDataList.Add(mdf)
                    Dim arrayMetaData As New ArrayMetaData With {
                        .Key = mdf.Key
                    }
                    If propInf.PropertyType.IsGenericType Then
                        Dim propertyDtoType As Type = propInf.PropertyType.GetGenericArguments()(0)
                        ' ExtractPropertiesInformation is called instead of ExtractDTOInformation,
                        ' so element types add no transaction group. Generic elements stay at the
                        ' current level while BusinessListBase elements go one level deeper, and
                        ' no array size overrides reach arrays nested in elements.
                        ExtractPropertiesInformation(arrayMetaData.MetaDataDefinition, propertyDtoType, transactionLevel, "")
                    ElseIf propInf.PropertyType.BaseType.Name = GetType(BusinessListBase(Of )).Name Then
                        Dim propertyDtoType As Type = propInf.PropertyType.BaseType.GetGenericArguments()(0)
                        ExtractPropertiesInformation(arrayMetaData.MetaDataDefinition, propertyDtoType, transactionLevel + 1, "")
                    Else
                        ' A property type that is neither generic nor derived from
                        ' BusinessListBase gives no element type, so extraction stops here.
                        Throw New SystemException("Invalid type used for array:" & propAttrInf.PropInfo.Name)
                    End If
                    ' ArrayMetaDataList is created when the first array property is found, so a
                    ' definition without arrays may leave it Nothing.
                    If metaDataList.ArrayMetaDataList Is Nothing Then
                        metaDataList.ArrayMetaDataList = New ArrayMetaDataList
                    End If
                    metaDataList.ArrayMetaDataList.Add(arrayMetaData)
                ElseIf attribute.SpecialProperties.HasFlag(SpecialProperties.DTOObject) Then
                    Dim dtoFieldList As New MetaDataField(transactionLevel, 0, "", False, False, parentTypeName, propInf.Name, PropertyType.Complex, False, False, 0)
                    metaDataList.ComplexProperties.Add(dtoFieldList)
                    ' Nested DTO fields are flattened into this definition at the same level under
                    ' a dotted key root such as "OrderDTO.Address". Overrides are passed on
                    ' because baseDTOType stays the outer name.
                    ExtractPropertiesInformation(metaDataList, propInf.PropertyType, transactionLevel, parentTypeName & "." & propInf.Name, modifyArraySizes)
                ElseIf attribute.SpecialProperties.HasFlag(SpecialProperties.SubList) Then
                    ' Requires a constructed generic type whose generic definition implements
                    ' ICollection, as List(Of T) does; arrays, non-generic collections and other
                    ' types raise SubListTypeException.
                    If Not propInf.PropertyType.IsGenericType OrElse Not propInf.PropertyType.GetGenericTypeDefinition.GetInterfaces.Contains(GetType(ICollection)) Then
                        Throw New SubListTypeException(propAttrInf.PropInfo.Name)
                    Else
                        Dim propertyDtoType As Type = propInf.PropertyType.GetGenericArguments()(0)
                        ' The field describes the element type, not the collection, and is flagged
                        ' as a sublist; its length, description and flags still come from the
                        ' property's attribute.
                        Dim mdf As MetaDataField = CreateMdf(propInf.Name, propertyDtoType, attribute, parentTypeName, transactionLevel, baseDTOType)
                        If mdf IsNot Nothing Then
                            mdf.IsSublist = True
                            metaDataList.Add(mdf)
                        End If
                    End If
                Else
                    ' Properties flagged List produce no field at all.
                    If Not attribute.SpecialProperties.HasFlag(SpecialProperties.List) Then
                        ' A plain property maps its CLR type to a PropertyType through
                        ' Utils.PropertyToDataType.
                        Dim mdf As MetaDataField = CreateMdf(propInf.Name, propInf.PropertyType, attribute, parentTypeName, transactionLevel, baseDTOType)
                        If mdf IsNot Nothing Then
                            metaDataList.Add(mdf)
                        End If
                    End If
                End If
            Next propAttrInf
        End Sub

        '*****************************************************************************************************
        ' Procedure:            ExtractDTOInformation
        ' Description:          Populates a dictionary of objects containing information about the properties
        '                       required to display this DTO.  This is designed to retrieve information
        '                       that is to be displayed either in a grid or on a screen.
        '*****************************************************************************************************
        Private Sub ExtractDTOInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer)
            ExtractDTOInformation(metaDataList, dtoType, transactionLevel, "")
        End Sub

        Private Sub ExtractDTOInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer, ByVal baseType As String)
            ExtractDTOInformation(metaDataList, dtoType, transactionLevel, baseType, Nothing)
        End Sub

        '****************************************************************************************************
        ' Procedure:            ExtractDTOInformation
        ' Description:          Extract information based on the given type.
        '
        ' Parameters:   metaDataList - Metadata information to be extracted from given type.
        '               dtoType - Target type for extracting metadata information.
        '               modifyArraySizes - Key-value pairs of array sizes.
        '                               The key should be of form like BASEDTOTYPE.LISTPROPERTYNAME
        ' Returns:              N/A
        '
        '****************************************************************************************************
        Private Sub ExtractDTOInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer, ByVal baseType As String,
                                          ByVal modifyArraySizes As Dictionary(Of String, Integer))
            ' insert the detail into the transaction group. 
            ' It does not care what it is if we are looking at properties.
            ' It only needs the detail when we are looking at the complex property.
            ' The calling subroutine should care about it.
            ExtractPropertiesInformation(metaDataList, dtoType, transactionLevel, baseType, modifyArraySizes)
            ' Pickup the transaction description.
            Dim tranDesc As String = String.Empty
            ' Only the first DTOTypeAttribute declared on the type itself is read, because inherit
            ' is False; without one the description stays empty.
            Dim tranAttrs As Object() = dtoType.GetCustomAttributes(GetType(DTOTypeAttribute), False)
            If tranAttrs.Length > 0 Then
                tranDesc = CType(tranAttrs(0), DTOTypeAttribute).Description
            End If

            ' Properties are extracted before this check, and sub-object recursion adds deeper
            ' groups first, so for a root with one sub-object the level 1 group is added before
            ' level 0. The check is by level, so the first type to finish at a level names its
            ' group.
            If Not metaDataList.TransactionGroups.Contains(transactionLevel) Then
                metaDataList.TransactionGroups.Add(New GroupMetaData(transactionLevel, dtoType.Name, tranDesc, dtoType))
            End If
        End Sub

        '****************************************************************************************************
        ' Procedure:            CreateMdf
        '****************************************************************************************************
        Private Function CreateMdf(ByVal propAttrInf As PropsAndAttributesDTO,
                                   ByVal parentTypeName As String,
                                   ByVal transactionLevel As Integer,
                                   ByVal baseDTOType As String) As MetaDataField
            Dim propInf As Reflection.PropertyInfo = propAttrInf.PropInfo
            Dim attribute As DTOFieldAttribute = propAttrInf.DTOFieldAttr
            Dim iType As PropertyType = Prilelia.API.Types.Utils.PropertyToDataType(propInf.PropertyType)
            Dim iMetadataField As New MetaDataField() With {
                .PropertyType = iType,
                .DataLength = CType(attribute.Length, Short),
                .Description = attribute.Description,
                .IsMandatory = (attribute.SpecialProperties And SpecialProperties.Mandatory) <> 0,
                .IsReadonly = False,
                .Name = propInf.Name,
                .IsCompanyProperty = attribute.IsCompanyProperty
                }
            iMetadataField.KeyRoot = parentTypeName
            iMetadataField.TransactionLevel = transactionLevel
            iMetadataField.IsReadonly = attribute.SpecialProperties.HasFlag(SpecialProperties.ReadOnly)
            iMetadataField.BaseDTOType = baseDTOType
            Return iMetadataField
        End Function

        '****************************************************************************************************
        ' Procedure:            CreateMdf
        '****************************************************************************************************
        Private Function CreateMdf(ByVal propertyName As String,
                                   ByVal propType As Type,
                                   ByVal dtoAttr As DTOFieldAttribute,
                                   ByVal parentTypeName As String,
                                   ByVal transactionLevel As Integer,
                                   ByVal baseDTOType As String) As MetaDataField
            Dim iType As PropertyType = Prilelia.API.Types.Utils.PropertyToDataType(propType)
            ' IsMandatory is read with a bit mask and IsReadonly with HasFlag. Both see the flags
            ' after PropsAndAttributesCache has applied any DTOFieldOverrideAttribute values.
            Dim iMetadataField As New MetaDataField() With {
                .PropertyType = iType,
                .DataLength = CType(dtoAttr.Length, Short),
                .Description = dtoAttr.Description,
                .IsMandatory = (dtoAttr.SpecialProperties And SpecialProperties.Mandatory) <> 0,
                .IsReadonly = False,
                .Name = propertyName,
                .IsCompanyProperty = dtoAttr.IsCompanyProperty
            }
            ' KeyRoot is the parent type name or dotted path: a Street field under Address of
            ' OrderDTO gets KeyRoot "OrderDTO.Address" and BaseDTOType "OrderDTO".
            iMetadataField.KeyRoot = parentTypeName
            iMetadataField.TransactionLevel = transactionLevel
            ' Replaces the False set in the initializer with the attribute's ReadOnly flag.
            iMetadataField.IsReadonly = dtoAttr.SpecialProperties.HasFlag(SpecialProperties.ReadOnly)
            iMetadataField.BaseDTOType = baseDTOType

            Return iMetadataField
        End Function

        '****************************************************************************************************
        ' Procedure:   SetOverrideFromAttr
        ' Description: Overrides the DTOFieldOverrideAttribute value into the MetaDataField instance
        '****************************************************************************************************
        Private Sub SetOverrideFromAttr(ByVal mdf As MetaDataField, ByVal overrideAttr As DTOFieldOverrideAttribute)
            With overrideAttr
                If .Description IsNot Nothing Then mdf.Description = .Description
                If .IsReadOnly.HasValue Then mdf.IsReadonly = .IsReadOnly.Value
                If .IsMandatory.HasValue Then mdf.IsMandatory = .IsMandatory.Value
                If .IsCompanyProperty.HasValue Then mdf.IsCompanyProperty = .IsCompanyProperty.Value
            End With
        End Sub

#End Region

#Region " Public Methods "

        '****************************************************************************************************
        ' Procedure:   ClearCache
        ' Description: Clears the DTO cache (currently used for testing purposes, and should probably not
        '               be used during live operation or caching will be lost)
        '****************************************************************************************************
        Public Sub ClearCache()
            ' Only built definitions are dropped; PropsAndAttributesCache keeps its reflection
            ' results. The next GetDTOInformation call rebuilds from those results and increases
            ' MetaDataExtractedCount again.
            Me._attrCache.Clear()
        End Sub

#End Region
    End Class


End Namespace
