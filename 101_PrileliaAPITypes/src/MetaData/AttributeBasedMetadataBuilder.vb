Imports Prilelia.DTO.Base
Imports System.Reflection
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types.Exceptions

Namespace MetaData
''' <summary>
''' Turns DTOField attributes on a DTO type into a MetaDataDefinition and caches the result per type
''' name. The cache is a plain Dictionary and CachedUsed is shared instance state, so concurrent
''' callers need an outside lock.
''' </summary>
Public Class AttributeBasedMetadataBuilder
    Protected PropsAndAttributesCache As PropsAndAttributesCache

    ''' <summary>Property used to track the number of times a the metadata construction routine has been invoked through the GetDTOInformation function.</summary>
    ''' <value>Integer counter used to just track the number of times the function has been used. So if the number changes then we know that the function has been invoked and haven't just used a cached version.</value>
    ''' <remarks>Property used to track the number of times a the metadata construction routine has been invoked through the GetDTOInformation function.</remarks>
    Public Property MetaDataExtractedCount As Integer
        Get
            Return _MetaDataExtractedCount
        End Get
        Set(ByVal value As Integer)
            _MetaDataExtractedCount = value
        End Set
    End Property
    Private _MetaDataExtractedCount As Integer

    ''' <summary>Boolean property used to see whether or not the GetDTOInformation function has been invoked and has retrieved a cached version from the _attrCache dictionary.</summary>
    ''' <value>Boolean flag to determine if the GetDTOInformation function has been invoked and the result has been retrieved from the cached held in the _attrCache dictionary.</value>
    ''' <remarks>Boolean property used to see whether or not the GetDTOInformation function has been invoked and has retrieved a cached version from the _attrCache dictionary.</remarks>
    Public Property CachedUsed As Boolean
        Get
            Return _CachedUsed
        End Get
        Set(ByVal value As Boolean)
            _CachedUsed = value
        End Set
    End Property

    Private _CachedUsed As Boolean

    ' Cache so that if metadata has already been collected for this type (which is based on the main DTO Type) then just use that.
    Private ReadOnly _attrCache As New Dictionary(Of String, MetaDataDefinition)

    Public Sub New()
        Me.PropsAndAttributesCache = New PropsAndAttributesCache()
    End Sub

    Public Function GetDTOInformation(type As Type) As MetaDataDefinition
        CachedUsed = False
        ' The cache key is type.FullName, including the namespace, so types with the same simple
        ' name in different namespaces get separate entries.
        If _attrCache.ContainsKey(type.FullName) Then
            CachedUsed = True
            ' Found in cache, just return the cached list.
            Return _attrCache(type.FullName)
        End If

        ' Not found in cache so construct the list
        Dim metaDataList As New MetaDataDefinition
        ' Only incremented on a cache miss, so a changed count shows a real build rather than a
        ' cached result.
        Me.MetaDataExtractedCount += 1
        Me.ExtractDTOInformation(metaDataList, type, 0)
        ' Stored only after extraction finishes. If extraction throws, nothing is cached and the
        ' next call builds again.
        _attrCache.Add(type.FullName, metaDataList)

        Return metaDataList
    End Function

    ' 12Jul2011: Added
    Public Function GetDTOInformation(type As Type, modifyArraySizes As Dictionary(Of String, Integer)) As MetaDataDefinition
        CachedUsed = False
        ' Shares the same cache and type-name key as the overload above when no array size is
        ' changed. With changed sizes the definition is built afresh and not cached.
        Dim useCache As Boolean = modifyArraySizes Is Nothing OrElse modifyArraySizes.Count = 0
        If useCache AndAlso _attrCache.ContainsKey(type.FullName) Then
            CachedUsed = True
            ' Found in cache, just return the cached list.
            Return _attrCache(type.FullName)
        End If

        ' Not found in cache so construct the list
        Dim metaDataList As New MetaDataDefinition
        Me.MetaDataExtractedCount += 1
        Me.ExtractDTOInformation(metaDataList, type, 0, "", modifyArraySizes)
        If useCache Then _attrCache.Add(type.FullName, metaDataList)

        Return metaDataList
    End Function

#Region " DTO Construction Functions "

    ''' <summary>
    ''' Returns the text before the first period, e.g. "Activity.Status.Office" gives "Activity". A
    ''' name without a period is returned unchanged.
    ''' </summary>
    Private Function GetBaseDTOType(ByVal rootTypeName As String) As String
        ' 30Aug2011: Added
        ' When building the MetaData issue with DTOs such as ProductGroupOptionsDTO whereby the various
        '                issues and calls made by the framework would generate meta data variables such as
        '                ProductTestGroupOptions.ProductGroupOptions.ProductGroupCode.
        '                So for every property a call is made to a function to create the meta data node
        '                used in the framework everytime one of these code elements is created and added
        '                to the Meta Data collection we need to make sure the product group code gets set
        '                off the complex group. We just use the following function to extract the base
        '                relationship bit from the current type name (rootTypeName).
        Dim iPos As Integer = rootTypeName.IndexOf(".")

        ' Using > 0 rather than >= 0 means a name starting with "." is returned whole rather than
        ' as an empty string.
        If iPos > 0 Then
            ' Found a period so only need to extract from the start of the
            ' string to just before the first period.
            Return rootTypeName.Substring(0, iPos)
        End If

        Return rootTypeName
    End Function

    Private Sub ExtractPropertiesInformation(metaDataList As MetaDataDefinition, dtoType As Type, transactionLevel As Integer, baseType As String,
                                             Optional modifyArraySizes As Dictionary(Of String, Integer) = Nothing)
        ' Metadata entries follow the order in which the cache returns the properties.
        Dim ctfPropInForList As List(Of PropsAndAttributesDTO) = PropsAndAttributesCache.GetCachedProperties(dtoType)

        ' 26Jul2011: Build the complex hierarchical key for the property, using the dotted notation.
        '            So for example "Activity.Status.Office.FullDescription". This will be set in the BaseType meta data property for every
        '            field added to the collection, so each complex type has its own key.
        '            If for some reason need to reverse engineer, just pass in the base DTOs' DTOType which has to be a Primary.
        Dim parentTypeName As String = If(String.IsNullOrEmpty(baseType), dtoType.Name, baseType)
        ' The first segment of the path, "Activity" for "Activity.Status", is stamped on every
        ' field built below.
        Dim baseDTOType As String = Me.GetBaseDTOType(parentTypeName)

        For Each propAttrInf As PropsAndAttributesDTO In ctfPropInForList
            Dim propInf As PropertyInfo = propAttrInf.PropInfo
            Dim dtoAttri As DTOFieldAttribute = propAttrInf.DTOFieldAttr

            ' Don't cater to null attributes.
            If dtoAttri IsNot Nothing Then
                ' The branches are tested in order: IsComplexDTO, then the array attribute, then
                ' IsComplex, IsSubList and IgnoreProperty. A property matching several of them
                ' takes only the first.
                If dtoAttri.SpecialProperties.HasFlag(SpecialProperties.IsComplexDTO) Then
                    ' 20Mar2012: Fix for virtual DTO's
                    Dim objType As Type
                    ' For a generic list the element is argument 0. For a BusinessListBase
                    ' subclass it is the base's argument 0, and for a KeyedCollection subclass it
                    ' is argument 1, the item type. Any other type adds no child fields but still
                    ' gets the ChildList entry below.
                    If propInf.PropertyType.IsGenericType Then
                        objType = propInf.PropertyType.GetGenericArguments()(0)
                        ' Need to increment the transaction level so can sort everything correctly.
                        Me.ExtractDTOInformation(metaDataList, objType, transactionLevel + 1)
                    Else
                        ' The closed base type never equals the open generic definition, so names
                        ' are compared, e.g. "BusinessListBase`1". Only the direct base type is
                        ' examined.
                        If propInf.PropertyType.BaseType.Name = GetType(BusinessListBase(Of )).Name Then
                            objType = propInf.PropertyType.BaseType.GetGenericArguments()(0)
                            ' Need to increment the transaction level so can sort everything correctly.
                            Me.ExtractDTOInformation(metaDataList, objType, transactionLevel + 1, "")
                        Else
                            ' So only one type expected, get the first one.
                            If propInf.PropertyType.BaseType.Name = GetType(System.Collections.ObjectModel.KeyedCollection(Of ,)).Name Then
                                ' For KeyedCollection(Of TKey, TItem), index 1 is TItem.
                                objType = propInf.PropertyType.BaseType.GetGenericArguments()(1)
                                ' Need to increment the transaction level so can sort everything correctly.
                                Me.ExtractDTOInformation(metaDataList, objType, transactionLevel + 1)
                            End If
                        End If
                    End If

                    ' ChildList entries go to ListProperties, not to the main field list.
                    Dim ctmd As New MetaDataField(transactionLevel, Nothing, String.Empty,
                        False, False, parentTypeName, propInf.Name, PropertyType.ChildList, False, False, 0)
                    metaDataList.ListProperties.Add(ctmd)
                ElseIf TypeOf dtoAttri Is DTOFieldArrayAttribute Then
                    Dim arrLength As Integer = CType(dtoAttri, DTOFieldArrayAttribute).ArrayLength
                    ' A changed size is keyed by the base DTO type and the property, e.g. "OrderDTO.Lines".
                    Dim overrideLength As Integer
                    If modifyArraySizes IsNot Nothing AndAlso modifyArraySizes.TryGetValue(baseDTOType & "." & propInf.Name, overrideLength) Then
                        arrLength = overrideLength
                    End If

                    ' Array property so need to create the main MetaData entry for the array 
                    ' and then call this process again to get its MetaData entries.
                    Dim mdf As New MetaDataField(transactionLevel, Nothing, String.Empty,
                        False, False, parentTypeName, propInf.Name, PropertyType.Array, False, False, 0)
                    ' Set after construction because the constructor takes no array length.
                    mdf.ArrayLength = arrLength
                    metaDataList.Add(mdf)
                    ' Recursively call this function to get all sub field metaData objects
                    Dim arrayMeta As New ArrayMetaData With {.Key = mdf.Key()}

                    If propInf.PropertyType.IsGenericType Then
                        Dim arrayDtoType As Type = propInf.PropertyType.GetGenericArguments()(0)
                        ' Generic list elements stay at the current transaction level, while
                        ' BusinessListBase elements below go one level deeper. Neither path adds a
                        ' TransactionGroups entry for the element type.
                        Me.ExtractPropertiesInformation(arrayMeta.MetaDataDefinition, arrayDtoType, transactionLevel, "")
                    Else
                        If propInf.PropertyType.BaseType.Name = GetType(BusinessListBase(Of )).Name Then
                            Dim arrayDtoType As Type = propInf.PropertyType.BaseType.GetGenericArguments()(0)
                            Me.ExtractPropertiesInformation(arrayMeta.MetaDataDefinition, arrayDtoType, transactionLevel + 1, "")
                        Else
                            ' Observed instance here where a weird virtual demo type was used with array being!
                            Throw New SystemException("Invalid type used for array:" & propAttrInf.PropInfo.Name)
                        End If
                    End If

                    ' Created on first use, so ArrayMetaDataList stays Nothing for a type without
                    ' array properties.
                    If metaDataList.ArrayMetaDataList Is Nothing Then
                        metaDataList.ArrayMetaDataList = New ArrayMetaDataList
                    End If
                    metaDataList.ArrayMetaDataList.Add(arrayMeta)
                Else
                    ' If COMPLEX property then need to extract the type from the DTO and
                    ' then get information on all its properties as well!
                    If dtoAttri.SpecialProperties.HasFlag(SpecialProperties.IsComplex) Then
                        ' Complex object type property so need to create the MetaData item for it and
                        ' then call this NOT recursively, bu extending the Key and staying within this
                        ' function.
                        Dim ctmd As New MetaDataField(transactionLevel, Nothing, String.Empty,
                            False, False, parentTypeName, propInf.Name, PropertyType.Complex, False, False, 0)
                        metaDataList.ComplexProperties.Add(ctmd)
                        ' Recursively call this function as a omplex DTO and we haven't incremented the transaction
                        ' level so they get serviced in the same transaction.
                        Me.ExtractPropertiesInformation(metaDataList, propInf.PropertyType, transactionLevel, parentTypeName & "." & propInf.Name, modifyArraySizes)
                    Else
                        ' If SUBLIST property then need to extract the type from the DTO and
                        ' then get information on all its properties as well!
                        If dtoAttri.SpecialProperties.HasFlag(SpecialProperties.IsSubList) Then
                            ' List(Of T) qualifies because its definition implements the
                            ' non-generic ICollection. Non-generic or other generic types throw
                            ' SubListTypeException.
                            If Not (propInf.PropertyType.IsGenericType AndAlso propInf.PropertyType.GetGenericTypeDefinition.GetInterfaces.Contains(GetType(ICollection))) Then
                                Throw New SubListTypeException(propAttrInf.PropInfo.Name)
                            End If
                            ' The field takes the element type, not the list type, so its
                            ' PropertyType describes one item.
                            Dim listItemType As Type = propInf.PropertyType.GetGenericArguments()(0)
                            Dim subListField As MetaDataField = CreateMdf(propInf.Name, listItemType, dtoAttri, parentTypeName, transactionLevel, baseDTOType)
                            If subListField IsNot Nothing Then
                                ' 22Sep2015: Fix for issue whereby a property in a complex object marked as a sublist was being picked only as a sublist and not also as a property.
                                '            So when sublists were created the relationship key for the sublist was pointing to a complex object and when the lists and properties merged, it was only
                                '            processing the lists and not the properties so the relationship was lost. A Sublist should always be a property herrin and a listin.
                                subListField.IsSublist = True
                                metaDataList.Add(subListField)
                            End If
                        ElseIf dtoAttri.SpecialProperties.HasFlag(SpecialProperties.IgnoreProperty) Then
                            ' As part of the Code3 work, some of the core DTO properties will be duplicated
                            ' in the code3 DTO, so we are now superceding these properties. In some instances
                            ' we want to expand a data type or change the "type" of a property, so we need to
                            ' ignore them so they don't get put into the export meta data and xml which are
                            ' set to short strings by default.
                            ' This tag is used to tell this export function to ignore this property.
                        Else
                            Dim propertyField As MetaDataField = CreateMdf(propInf.Name, propInf.PropertyType, dtoAttri, parentTypeName, transactionLevel, baseDTOType)
                            If propertyField IsNot Nothing Then
                                metaDataList.Add(propertyField)
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub ExtractDTOInformation(metaDataList As MetaDataDefinition, dtoType As Type, transactionLevel As Integer)
        Me.ExtractDTOInformation(metaDataList, dtoType, transactionLevel, "", Nothing)
    End Sub

    ' 12Jul2011: Added
    Private Sub ExtractDTOInformation(metaDataList As MetaDataDefinition, dtoType As Type, transactionLevel As Integer, baseType As String)
        Me.ExtractDTOInformation(metaDataList, dtoType, transactionLevel, baseType, Nothing)
    End Sub

    Private Sub ExtractDTOInformation(metaDataList As MetaDataDefinition, dtoType As Type, transactionLevel As Integer,
                                      baseType As String, modifyArraySizes As Dictionary(Of String, Integer))
        ' Properties are read first. Groups for child DTOs one level deeper are therefore added
        ' before this type's own group.
        Me.ExtractPropertiesInformation(metaDataList, dtoType, transactionLevel, baseType, modifyArraySizes)

        ' Finished collecting all the property information so check if there was a DTO attribute at the class
        ' level so we can capture the DTO description.
        Dim dtoDescription As String = String.Empty
        ' Passing False ignores a DTOTypeAttribute declared only on a base class.
        Dim customAttr() As Object = dtoType.GetCustomAttributes(GetType(DTOTypeAttribute), False)

        ' Make sure cater for no custom attributes.
        If customAttr.Length > 0 Then
            ' So just grab the first one.
            Dim dtoAttr As DTOTypeAttribute = CType(customAttr(0), DTOTypeAttribute)
            dtoDescription = dtoAttr.Description
        End If

        ' If there is already an entry for this transaction level then leave the existing description as the first one in taken.
        ' As it will then help promote single transaction objects over multiple when it comes to group transaction levels.
        If Not metaDataList.TransactionGroups.Contains(transactionLevel) Then
            ' One group per level: the first type to finish at a level names it, and later types
            ' at that level add nothing.
            metaDataList.TransactionGroups.Add(New GroupMetaData(transactionLevel, dtoType.Name, dtoDescription, dtoType))
        End If
    End Sub

    ''' <summary>
    ''' Same as the overload below, but reads the name, type and attribute from the cached entry.
    ''' </summary>
    Private Function CreateMdf(propAttrInf As PropsAndAttributesDTO, parentTypeName As String,
                               transactionLevel As Integer, baseDTOType As String) As MetaDataField
        Dim propInf As PropertyInfo = propAttrInf.PropInfo
        Dim dtoAttri As DTOFieldAttribute = propAttrInf.DTOFieldAttr

        Dim pt As PropertyType = Utils.PropertyToDataType(propInf.PropertyType)
        Dim newMDF As New MetaDataField With {
            .PropertyType = pt,
            .DataLength = dtoAttri.Length,
            .Description = dtoAttri.Description,
            .IsMandatory = (dtoAttri.SpecialProperties And SpecialProperties.Mandatory) = SpecialProperties.Mandatory,
            .IsReadonly = False,
            .Name = propInf.Name,
            .IsCompanyProperty = dtoAttri.IsCompanyProperty
        }
        newMDF.KeyRoot = parentTypeName
        newMDF.TransactionLevel = transactionLevel
        ' IsReadonly, set to False in the initializer, is replaced here by the IsReadonly flag.
        newMDF.IsReadonly = (dtoAttri.SpecialProperties.HasFlag(SpecialProperties.IsReadonly))
        ' 30Aug2011: Added
        newMDF.BaseDTOType = baseDTOType

        Return newMDF
    End Function

    Private Function CreateMdf(propertyName As String, propType As Type, dtoAttr As DTOFieldAttribute,
                               parentTypeName As String, transactionLevel As Integer, baseDTOType As String) As MetaDataField
        Dim pt As PropertyType = Utils.PropertyToDataType(propType)
        Dim newMDF As New MetaDataField With {
            .PropertyType = pt,
            .DataLength = dtoAttr.Length,
            .Description = dtoAttr.Description,
            .IsMandatory = (dtoAttr.SpecialProperties And SpecialProperties.Mandatory) = SpecialProperties.Mandatory,
            .IsReadonly = False,
            .Name = propertyName,
            .IsCompanyProperty = dtoAttr.IsCompanyProperty
        }
        newMDF.KeyRoot = parentTypeName
        newMDF.TransactionLevel = transactionLevel
        newMDF.IsReadonly = (dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsReadonly))
        ' 30Aug2011: Added
        newMDF.BaseDTOType = baseDTOType

        Return newMDF
    End Function

    Private Sub SetOverrideFromAttr(mdf As MetaDataField, overrideAttr As DTOFieldOverrideAttribute)
#Region "Using DTOFieldOverrideAttribute"
        ' This was the old technique for making class level overrides, which was a bit
        ' limited as only one attribute could be applied at class leve, so could only
        ' ever do one change per class, so changed to the technique that follows which
        ' just uses the attributes that are already available.
#End Region
        ' Now, just using the attributes that are already in the system, so
        ' now can use the same attribute even to change multiple properties
        ' within the same class. Used a with block for readability of the code, otherwise
        ' this was getting a little messy.
        With overrideAttr
            ' Only values the attribute actually sets are applied. A Nothing description or an
            ' empty nullable keeps the value already on the field.
            If .Description IsNot Nothing Then
                mdf.Description = .Description
            End If
            If .IsReadOnly.HasValue Then
                mdf.IsReadonly = .IsReadOnly.Value
            End If
            If .IsMandatory.HasValue Then
                mdf.IsMandatory = .IsMandatory.Value
            End If
            If .IsCompanyProperty.HasValue Then
                mdf.IsCompanyProperty = .IsCompanyProperty.Value
            End If
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Clears only the metadata cache. PropsAndAttributesCache, MetaDataExtractedCount and
    ''' CachedUsed are left as they are.
    ''' </summary>
    Public Sub ClearCache()
        Me._attrCache.Clear()
    End Sub

End Class
End Namespace
