' Builds and caches a flattened metadata definition for a DTO type by reflecting over its DTOField
' and DTOType attributes, and compares or merges two DTO instances property by property.
' GetDTOInformation checks a shared cache keyed by full type name. On a miss it runs
' ExtractDTOInformation, which calls ExtractPropertiesInformation to walk each attributed
' property, and the CreateMDF overloads build each field. That walk recurses into child lists one
' transaction level deeper, into arrays through a separate per-array definition, and into complex
' types flattened under a dotted key root. The comparison methods walk the first object's
' attributed properties the same way and record a path of names for each difference: CompareDTO
' stops at the first difference, while CompareMergeDTO and CompareArray collect them all and fill
' in Nothing values on the new object.
Imports Prilelia.API.Types
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base.Attributes


#Region " Class MetadataManager "

Namespace MetaData

    ''' <summary>
    ''' Every member is Shared, so the cache and the counter are process-wide and outlive any single
    ''' caller until ClearCache empties the cache.
    ''' </summary>
    Public Class DTOUtils

        ''' <summary>
        ''' Incremented once per cache miss in either GetDTOInformation overload, so it counts
        ''' extractions rather than lookups; ClearCache does not reset it.
        ''' </summary>
        Public Shared MetaDataExtractedCount As Integer
        ''' <summary>
        ''' Maps a type's FullName to its completed definition, which is then returned as is to
        ''' every later caller of either GetDTOInformation overload.
        ''' </summary>
        Private Shared _attrCache As New Dictionary(Of String, MetaDataDefinition)

        ''' <summary>
        ''' Returns the definition for the type, building it at transaction level 0 with no array
        ''' size overrides on the first request and taking it from the cache afterwards.
        ''' </summary>
        Public Shared Function GetDTOInformation(ByVal type As Type) As MetaDataDefinition
            Dim retVal As MetaDataDefinition
            Dim list As New Dictionary(Of String, MetaDataField)

            ' The cache is keyed by the full type name, so types with the same Name in different
            ' namespaces get separate entries.
            If (_attrCache.ContainsKey(type.FullName) = True) Then
                retVal = _attrCache(type.FullName)
            Else
                retVal = New MetaDataDefinition
                ' Counted before extraction, so an extraction that throws is still counted but
                ' never reaches the Add below, and the next request tries again.
                MetaDataExtractedCount += 1
                Call DTOUtils.ExtractDTOInformation(retVal, type, 0)
                _attrCache.Add(type.FullName, retVal)
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Same as the other overload, but passes the size overrides down; because the cache key is
        ''' only the type name, a definition already cached is returned unchanged and the overrides
        ''' given here are not applied until ClearCache is called.
        ''' </summary>
        Public Shared Function GetDTOInformation(ByVal type As Type, ByVal modifyArraySizes As Dictionary(Of String, Integer)) As MetaDataDefinition
            Dim retVal As MetaDataDefinition
            Dim list As New Dictionary(Of String, MetaDataField)

            If (_attrCache.ContainsKey(type.FullName) = True) Then
                retVal = _attrCache(type.FullName)
            Else
                retVal = New MetaDataDefinition
                MetaDataExtractedCount += 1
                Call DTOUtils.ExtractDTOInformation(retVal, type, 0, "", modifyArraySizes)
                _attrCache.Add(type.FullName, retVal)
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Builds a bare field, with no key root or level, for one named property of a complex
        ''' type. Throws when the named property has no DTOField attribute, and also when no
        ''' property has that name, since retVal then stays Nothing.
        ''' </summary>
        Private Shared Function GetSingleDTOInformation(ByVal dtoType As Type, ByVal propertyName As String) As MetaDataField
            Dim pr As System.Reflection.PropertyInfo
            Dim retVal As MetaDataField
            For Each pr In dtoType.GetProperties()
                If pr.Name = propertyName Then
                    Dim attrs() As Object = pr.GetCustomAttributes(GetType(DTOFieldAttribute), False)
                    If attrs.Length > 0 Then
                        Dim dtoAttr As DTOFieldAttribute = CType(attrs(0), DTOFieldAttribute)
                        retVal = DTOUtils.CreateMDF(pr, dtoAttr)
                        Exit For
                    Else
                        Throw New Exception("DataMember(), DTOField attributes not found on ComplexType default property:" & propertyName)
                    End If
                End If
            Next

            If retVal Is Nothing Then
                Throw New Exception("Complex type default property not found:" & propertyName)
            End If

            Return retVal
        End Function

        ''' <summary>
        ''' Extract all properties of the DTO including any arrays and complex types
        ''' </summary>
        ''' <param name="metaDataList"></param>
        ''' <param name="dtoType"></param>
        ''' <param name="transactionLevel"></param>
        ''' <param name="baseType">If processing arrays or complex types</param>
        ''' <param name="arrayLength"></param>
        ''' <param name="modifyArraySizes"></param>
        ''' <remarks></remarks>
        Private Shared Sub ExtractPropertiesInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer, ByVal baseType As String, ByVal arrayLength As Integer, ByVal modifyArraySizes As Dictionary(Of String, Integer))
            Dim pr As System.Reflection.PropertyInfo
            ' With no base type the key root is the type's own Name, e.g. Order; for a complex
            ' type it is the dotted path passed in, e.g. Order.Address.
            Dim rootTypeName As String = If(String.IsNullOrWhiteSpace(baseType), dtoType.Name, baseType)
            Dim count As Integer

            count = 1

            'Strip off any further indeces to remain compatible with the client
            Dim symConstKey As String = rootTypeName
            ' symConstKey keeps only the part before the first dot, so Order.Address gives Order;
            ' the i > 0 test leaves a name that starts with a dot whole.
            Dim i As Integer = rootTypeName.IndexOf(".")
            If i > 0 Then
                symConstKey = rootTypeName.Substring(0, i)
            End If

            ' count is fixed at 1, so this loop runs once with arrayIndex 0.
            For arrayIndex As Integer = 0 To count - 1
                Dim baseName As String
                ' An arrayLength of -1 means the type is not an array element; any other value
                ' appends _1, so an element type named Line gets the key root Line_1.
                If arrayLength = -1 Then
                    baseName = rootTypeName
                Else
                    baseName = String.Format("{0}_{1}", rootTypeName, arrayIndex + 1)
                End If

                ' Properties without a DTOField attribute are skipped; the branches below are
                ' tried in order, so the business list flag wins over an array attribute, which
                ' wins over the complex type flag.
                For Each pr In dtoType.GetProperties()
                    Dim attrs() As Object = pr.GetCustomAttributes(GetType(DTOFieldAttribute), False)
                    If attrs.Length > 0 Then
                        Dim dtoAttr As DTOFieldAttribute = CType(attrs(0), DTOFieldAttribute)
                        If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsBusinessList) Then
                            Dim complexType As Type
                            ' The element type comes from the property's own generic argument,
                            ' else from a BusinessListBase base (first argument) or a
                            ' KeyedCollection base (second argument, the item type). Each case
                            ' recurses one transaction level deeper into the same definition, and
                            ' only the BusinessListBase case passes the size overrides on. Base
                            ' types are matched by Name alone, e.g. BusinessListBase`1, so
                            ' namespace and type arguments are not checked.
                            If pr.PropertyType.IsGenericType Then
                                complexType = pr.PropertyType.GetGenericArguments()(0)
                                ExtractDTOInformation(metaDataList, complexType, transactionLevel + 1)
                            ElseIf pr.PropertyType.BaseType.Name = GetType(Prilelia.DTO.Base.Core.BusinessListBase(Of )).Name Then
                                complexType = pr.PropertyType.BaseType.GetGenericArguments()(0)
                                ExtractDTOInformation(metaDataList, complexType, transactionLevel + 1, "", modifyArraySizes)
                            ElseIf pr.PropertyType.BaseType.Name = GetType(System.Collections.ObjectModel.KeyedCollection(Of ,)).Name Then
                                complexType = pr.PropertyType.BaseType.GetGenericArguments()(1)
                                ExtractDTOInformation(metaDataList, complexType, transactionLevel + 1)
                            End If

                            ' Maybe we also need an array for leaf nodes ????
                            Dim mddef As MetaDataField = New MetaDataField(transactionLevel, 0, "", False, False, baseName, pr.Name, PropertyType.ChildList, False, False, 0)
                            ' The list property itself becomes a ChildList field in
                            ' ListProperties, added after the child's fields and group, and added
                            ' even when none of the element branches above matched.
                            metaDataList.ListProperties.Add(mddef)
                        ElseIf TypeOf dtoAttr Is DTOFieldArrayAttribute Then
                            Dim pd As DTOFieldArrayAttribute = CType(dtoAttr, DTOFieldArrayAttribute)

                            ' Starts from the length declared on the attribute; an override entry
                            ' below replaces it.
                            Dim l As Integer = pd.ArrayLength
                            ' The lookup key is the root type name plus the property name, for
                            ' example "Order.Lines". For a nested complex type the root
                            ' already contains a dot, giving "Order.Address.Lines". Without an
                            ' entry the attribute's length stays.
                            If modifyArraySizes IsNot Nothing AndAlso modifyArraySizes.ContainsKey(rootTypeName & "." & pr.Name) Then
                                l = modifyArraySizes(rootTypeName & "." & pr.Name)
                            End If
                            ' The array property is a single Array field in the parent definition
                            ' carrying the final length, while its element layout goes into a
                            ' separate ArrayMetaData linked through this field's Key.
                            Dim mddef As MetaDataField = New MetaDataField(transactionLevel, 0, "", False, False, baseName, pr.Name, PropertyType.Array, False, False, 0)

                            ' Define an array of column values instead of a DTO
                            mddef.ArrayLength = l
                            Call metaDataList.Add(mddef)

                            'Create a child definition that defines the type of array
                            Dim arrayEntry As New ArrayMetaData With {.Key = mddef.Key}

                            ' A generic element type is flattened at the same level with no
                            ' suffix; a BusinessListBase element goes one level deeper with the
                            ' array length passed, so its fields get the key root ElementName_1.
                            ' Any other property type throws, after the Array field has already
                            ' been added to the parent.
                            If pr.PropertyType.IsGenericType Then  ' We have a generic e.g. System.DateTime
                                DTOUtils.ExtractPropertiesInformation(arrayEntry.MetaDataDefinition, pr.PropertyType.GetGenericArguments()(0), transactionLevel, "", -1, modifyArraySizes)
                            ElseIf pr.PropertyType.BaseType.Name = GetType(Prilelia.DTO.Base.Core.BusinessListBase(Of )).Name Then
                                Dim complexType As Type = pr.PropertyType.BaseType.GetGenericArguments()(0)
                                DTOUtils.ExtractPropertiesInformation(arrayEntry.MetaDataDefinition, complexType, transactionLevel + 1, "", l, modifyArraySizes)
                            Else
                                ' Do we allow business lists for arrays ?????
                                Throw New SystemException("Invalid type used for array:" & pr.Name)
                            End If

                            ' The array list is created on first use, so a definition with no
                            ' array properties keeps it Nothing.
                            If metaDataList.ArrayMetaDataList Is Nothing Then
                                metaDataList.ArrayMetaDataList = New ArrayMetaDataList
                            End If
                            metaDataList.ArrayMetaDataList.Add(arrayEntry)

                        ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsComplexType) Then
                            ' Process complex type and append to node using dot seperator
                            Dim mddef As MetaDataField = New MetaDataField(transactionLevel, 0, "", False, False, baseName, pr.Name, PropertyType.Complex, False, False, 0)

                            ' The complex property is recorded as a marker in ComplexProperties,
                            ' then its own properties are added to this same definition at the
                            ' same level, keyed under baseName.propName, e.g. Order.Address; each
                            ' deeper complex type extends the path by one more name.
                            metaDataList.ComplexProperties.Add(mddef)

                            ' Recursively extract the properties using baseName.propName as key
                            Call DTOUtils.ExtractPropertiesInformation(metaDataList, pr.PropertyType, transactionLevel, baseName & "." & pr.Name, -1, modifyArraySizes)
                        ElseIf Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsArrayElement) Then
                            ' Reached by plain fields and by any property whose flags matched none
                            ' of the branches above; a property flagged IsArrayElement that gets
                            ' this far is left out.
                            Dim isReadOnly As Boolean
                            ' Non-fixed-length strings are marked read-only in the definition.
                            isReadOnly = dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsNonFixedLengthString)
                            ' Process the DTOField attributes for the property and define column
                            Dim md As MetaDataField = DTOUtils.CreateMDF(pr, dtoAttr, baseName, transactionLevel, isReadOnly, symConstKey)
                            ' symConstKey goes in as BaseDTOType, so fields of nested complex
                            ' types still carry the outermost type name, e.g. Order.
                            metaDataList.Add(md)
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Shortcut with no key prefix and no size overrides; it is the form used for generic and
        ''' KeyedCollection child lists.
        ''' </summary>
        Private Shared Sub ExtractDTOInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer)
            ExtractDTOInformation(metaDataList, dtoType, transactionLevel, "", Nothing)
        End Sub

        ''' <summary>
        ''' Shortcut with a key prefix but no size overrides.
        ''' </summary>
        Private Shared Sub ExtractDTOInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer, ByVal baseType As String)
            ExtractDTOInformation(metaDataList, dtoType, transactionLevel, baseType, Nothing)
        End Sub

        ''' <summary>
        ''' This is called recursively to process the DTO schema at each transaction level and any contained arrays and complex types.
        ''' </summary>
        ''' <param name="metaDataList">The list of metadata properties for the dto being processed.</param>
        ''' <param name="dtoType">The DTO type to be processed.</param>
        ''' <param name="baseType">When processing arrays or complex types the RootType of the property used as a key prefix</param>
        ''' <remarks></remarks>
        Private Shared Sub ExtractDTOInformation(ByVal metaDataList As MetaDataDefinition, ByVal dtoType As Type, ByVal transactionLevel As Integer, ByVal baseType As String, ByVal modifyArraySizes As Dictionary(Of String, Integer))
            Dim retVal As String
            ' Fields are extracted before this level's group is added, so a child list's group one
            ' level deeper lands in TransactionGroups before its parent's group.
            ExtractPropertiesInformation(metaDataList, dtoType, transactionLevel, baseType, -1, modifyArraySizes)

            ' Get the description for the root node from the attribute
            retVal = String.Empty
            ' A type without a DTOType attribute gets an empty description.
            Dim attrbs() As Object = dtoType.GetCustomAttributes(GetType(DTOTypeAttribute), False)
            If attrbs.Length > 0 Then
                retVal = CType(attrbs(0), DTOTypeAttribute).Description
            End If

            'Add the group for the given level
            If Not metaDataList.TransactionGroups.Contains(transactionLevel) Then
                ' Only the first type seen at a level gets a group, so a second child list at the
                ' same level adds its fields but no group of its own.
                metaDataList.TransactionGroups.Add(New GroupMetaData(transactionLevel, dtoType.Name, retVal, dtoType))
            End If

        End Sub

        ''' <summary>
        ''' Fills the attribute-based parts of a field, with no key root or level. A generic
        ''' property type is named by its first argument, e.g. Nullable(Of Int32) gives Int32, and
        ''' that name is converted to PropertyType. CShort throws OverflowException for a Length
        ''' above 32767.
        ''' </summary>
        Private Shared Function CreateMDF(ByVal propInf As System.Reflection.PropertyInfo, ByVal dtoAttr As DTOFieldAttribute) As MetaDataField
            Dim dataTypeName As String
            Dim baseType As Type = propInf.PropertyType
            If baseType.IsGenericType Then
                dataTypeName = baseType.GetGenericArguments(0).Name
            Else
                dataTypeName = baseType.Name
            End If
            baseType = Nothing

            ' IsMandatory is a bitwise test of the IsMandatory flag within SpecialProperties, so
            ' other flags set alongside it do not affect the result.
            Return New MetaDataField With {.DataLength = CShort(dtoAttr.Length), _
                .Description = dtoAttr.Description, _
                .IsMandatory = CBool(CLng(dtoAttr.SpecialProperties) And CLng(SpecialProperties.IsMandatory)), _
                .IsReadonly = False, _
                .Name = propInf.Name, _
                .PropertyType = CType(dataTypeName, PropertyType), _
                .IsCompanyProperty = dtoAttr.IsCompanyProperty}

        End Function

        ''' <summary>
        ''' Delegates with isReadOnly set to False.
        ''' </summary>
        Private Shared Function CreateMDF(ByVal propInf As System.Reflection.PropertyInfo, ByVal dtoAttr As DTOFieldAttribute, ByVal parentTypeName As String, ByVal transactionLevel As Integer) As MetaDataField
            Return DTOUtils.CreateMDF(propInf, dtoAttr, parentTypeName, transactionLevel, False)
        End Function

        ''' <summary>
        ''' Adds the key root, transaction level and read-only state to the field built from the
        ''' attributes alone.
        ''' </summary>
        Private Shared Function CreateMDF(ByVal propInf As System.Reflection.PropertyInfo, ByVal dtoAttr As DTOFieldAttribute, ByVal parentTypeName As String, ByVal transactionLevel As Integer, ByVal isReadOnly As Boolean) As MetaDataField
            Dim retVal As MetaDataField = DTOUtils.CreateMDF(propInf, dtoAttr)

            retVal.KeyRoot = parentTypeName
            retVal.TransactionLevel = transactionLevel
            retVal.IsReadonly = isReadOnly

            Return retVal
        End Function

        ''' <summary>
        ''' Unlike the two-argument overload, the data type comes from Utils.PropertyToDataType
        ''' applied to the property type rather than from converting a type name; IsReadonly ends as
        ''' the isReadOnly argument.
        ''' </summary>
        Private Shared Function CreateMDF(ByVal propInf As System.Reflection.PropertyInfo, ByVal dtoAttr As DTOFieldAttribute, ByVal parentTypeName As String, ByVal transactionLevel As Integer, ByVal isReadOnly As Boolean, ByVal baseDTOType As String) As MetaDataField
            Dim type As PropertyType = Prilelia.API.Types.Utils.PropertyToDataType(propInf.PropertyType)
            Dim retVal As New MetaDataField()

            retVal.PropertyType = type
            retVal.DataLength = CShort(dtoAttr.Length)
            retVal.Description = dtoAttr.Description
            retVal.IsMandatory = CBool(CLng(dtoAttr.SpecialProperties) And CLng(SpecialProperties.IsMandatory))
            retVal.IsReadonly = False
            retVal.Name = propInf.Name
            retVal.IsCompanyProperty = dtoAttr.IsCompanyProperty

            retVal.KeyRoot = parentTypeName
            retVal.TransactionLevel = transactionLevel
            retVal.IsReadonly = isReadOnly
            retVal.BaseDTOType = baseDTOType

            Return retVal
        End Function

        ''' <summary>
        ''' Empties the cache so each type is extracted again on its next request; this is the only
        ''' way new array size overrides take effect for a type that is already cached.
        ''' </summary>
        Public Shared Sub ClearCache()
            _attrCache.Clear()
        End Sub

        <Obsolete("Superceeded by the DTOComparer class")>
        Public Overloads Shared Function CompareDTO(ByVal dtoExpected As Object,
                                                    ByVal dtoActual As Object) As DTOCompareResultItem
            ' Compares with no properties ignored.
            Return DTOUtils.CompareDTO(dtoExpected, dtoActual, Nothing)
        End Function

        <Obsolete("Superceeded by the DTOComparer class")>
        Public Overloads Shared Function CompareDTO(ByVal dtoExpected As Object,
                                                    ByVal dtoActual As Object,
                                                    ByVal ignoreProperties As List(Of String)) As DTOCompareResultItem
            ' The path starts with the actual object's type name, e.g. Order, and grows as the
            ' comparison descends.
            Return DTOUtils.CompareDTO(dtoExpected, dtoActual, {dtoActual.GetType().Name}.ToList(), ignoreProperties)
        End Function

        <Obsolete("Superceeded by the DTOComparer class")>
        Public Overloads Shared Function CompareDTO(ByVal dtoExpected As Object,
                                                    ByVal dtoActual As Object,
                                                    ByVal objectStack As List(Of String), ByVal ignoreProperties As List(Of String)) As DTOCompareResultItem
            Dim propInfTypes() As Reflection.PropertyInfo

            ' Walks the expected object's properties and returns at the first difference.
            ' ignoreProperties matches by bare name at every depth, e.g. Id skips Id on the root
            ' and on every nested object.
            propInfTypes = dtoExpected.GetType().GetProperties()

            For Each propInf As Reflection.PropertyInfo In propInfTypes
                Dim dtoAttrLst() As Object = propInf.GetCustomAttributes(GetType(DTOFieldAttribute), False)

                If ignoreProperties IsNot Nothing AndAlso ignoreProperties.Contains(propInf.Name) Then
                    Continue For
                End If
                If dtoAttrLst.Length > 0 Then
                    Dim dtoAttr As DTOFieldAttribute = CType(dtoAttrLst(0), DTOFieldAttribute)
                    ' Each property works on its own copy of the path, so names added here do not
                    ' leak into the next property.
                    Dim currentStack As List(Of String) = New List(Of String)(objectStack)
                    ' Plain fields only; properties flagged IsArrayElement or
                    ' IsNonFixedLengthString are not compared by any branch.
                    If Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsArrayElement) AndAlso
                       Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsBusinessList) AndAlso
                       Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsComplexType) AndAlso
                       Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsNonFixedLengthString) Then

                        Dim propertyValueExpected = propInf.GetValue(dtoExpected, Nothing)
                        Dim propertyValueActual = propInf.GetValue(dtoActual, Nothing)
                        currentStack.Add(propInf.Name)
                        Dim valueType As Type = propInf.PropertyType
                        If propInf.PropertyType.IsGenericType Then
                            valueType = propInf.PropertyType.GetGenericArguments()(0)
                        End If
                        Dim baseType As Type = propInf.PropertyType
                        If propInf.PropertyType.IsGenericType Then
                            baseType = propInf.PropertyType.GetGenericArguments()(0)
                        End If

                        ' Strings that are both Nothing, empty or whitespace count as equal, e.g.
                        ' Nothing against two spaces; otherwise the values are compared.
                        If baseType.Equals(GetType(String)) Then
                            If Not String.IsNullOrWhiteSpace(CStr(propertyValueExpected)) Or
                                Not String.IsNullOrWhiteSpace(CStr(propertyValueActual)) Then
                                If propertyValueExpected <> propertyValueActual Then
                                    Return New DTOCompareResultItem(propertyValueExpected, propertyValueActual, currentStack)
                                End If
                            End If
                        Else
                            ' The <> on two Object values is resolved at run time by the types of
                            ' the boxed values.
                            If propertyValueExpected <> propertyValueActual Then
                                Return New DTOCompareResultItem(propertyValueExpected, propertyValueActual, currentStack)
                            End If
                        End If
                    ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsComplexType) Then

                        Dim propertyValueExpected = propInf.GetValue(dtoExpected, Nothing)
                        Dim propertyValueActual = propInf.GetValue(dtoActual, Nothing)

                        ' The complex property's name is added to the path with a Complex type:
                        ' prefix.
                        currentStack.Add("Complex type:" & propInf.Name)

                        Dim ct As DTOCompareResultItem = DTOUtils.CompareDTO(propertyValueExpected, propertyValueActual, currentStack, ignoreProperties)
                        If Not ct.Identicial Then
                            Return ct
                        End If

                    ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsBusinessList) Then

                        Dim collExpected As ICollection = CType(propInf.GetValue(dtoExpected, Nothing), ICollection)
                        Dim collActual As ICollection = CType(propInf.GetValue(dtoActual, Nothing), ICollection)

                        String.Format("List are different sizes for property{0} Expected:{1} dtoActual:{2}", propInf.Name, collExpected.Count, collActual.Count)

                        ' A size mismatch is reported as the two counts, with the path ending in
                        ' the property name and Count.
                        If collExpected.Count <> collActual.Count Then
                            currentStack.Add(propInf.Name)
                            currentStack.Add("Count")
                            Return New DTOCompareResultItem(collExpected.Count, collActual.Count, currentStack)
                        End If

                        Dim posCtr As Integer = 0
                        currentStack.Add(propInf.Name)
                        currentStack.Add("Line:" & (posCtr + 1).ToString)

                        ' Items are paired by position, and the first item that differs ends the
                        ' whole comparison.
                        For Each objExpected In collExpected
                            Dim dto As DTOCompareResultItem
                            dto = DTOUtils.CompareDTO(objExpected, collActual.Cast(Of Object)()(posCtr), currentStack, ignoreProperties)
                            If Not dto.Identicial Then
                                Return dto
                            End If
                            posCtr += 1
                        Next
                    End If
                End If
            Next
            Return New DTOCompareResultItem
        End Function

        Public Overloads Shared Function CompareMergeDTO(ByVal dtoExisting As Object,
                                                         ByVal dtoNew As Object) As List(Of DTOCompareResultItem)
            ' The path starts with the new object's type name, and no properties are ignored.
            Return DTOUtils.CompareMergeDTO(dtoExisting, dtoNew, {dtoNew.GetType().Name}.ToList(), Nothing)
        End Function

        Public Overloads Shared Function CompareMergeDTO(ByVal dtoExisting As Object,
                                                         ByVal dtoNew As Object,
                                                         ByVal ignoreProperties As List(Of String)) As List(Of DTOCompareResultItem)
            Return DTOUtils.CompareMergeDTO(dtoExisting, dtoNew, {dtoNew.GetType().Name}.ToList(), ignoreProperties)
        End Function

        Public Overloads Shared Function CompareMergeDTO(ByVal dtoExisting As Object,
                                                         ByVal dtoNew As Object,
                                                         ByVal objectStack As List(Of String),
                                                         ByVal ignoreProperties As List(Of String)) As List(Of DTOCompareResultItem)
            Dim propInfTypes() As Reflection.PropertyInfo

            ' Walks the existing object's properties and collects every difference instead of
            ' stopping at the first. It also merges: a plain property that is Nothing on the new
            ' object is given the existing value and is not reported. Non-nullable value types are
            ' boxed and never Nothing, so they are always compared.
            propInfTypes = dtoExisting.GetType().GetProperties()

            Dim compResults As List(Of DTOCompareResultItem) = New List(Of DTOCompareResultItem)

            For Each propInf As Reflection.PropertyInfo In propInfTypes
                Dim dtoAttrLst() As Object = propInf.GetCustomAttributes(GetType(DTOFieldAttribute), False)

                If ignoreProperties IsNot Nothing AndAlso ignoreProperties.Contains(propInf.Name) Then
                    Continue For
                End If
                If dtoAttrLst.Length > 0 Then
                    Dim dtoAttr As DTOFieldAttribute = CType(dtoAttrLst(0), DTOFieldAttribute)
                    Dim currentStack As List(Of String) = New List(Of String)(objectStack)
                    ' Properties carrying an array attribute are sent to CompareArray instead of
                    ' the plain-field branch.
                    Dim isArray = TypeOf dtoAttr Is DTOFieldArrayAttribute
                    If Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsArrayElement) AndAlso
                       Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsBusinessList) AndAlso
                       Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsComplexType) AndAlso
                       Not dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsNonFixedLengthString) AndAlso
                       Not isArray Then

                        Dim existingValue = propInf.GetValue(dtoExisting, Nothing)
                        Dim newValue = propInf.GetValue(dtoNew, Nothing)
                        currentStack.Add(propInf.Name)
                        Dim valueType As Type = propInf.PropertyType
                        If propInf.PropertyType.IsGenericType Then
                            valueType = propInf.PropertyType.GetGenericArguments()(0)
                        End If
                        Dim baseType As Type = propInf.PropertyType
                        If propInf.PropertyType.IsGenericType Then
                            baseType = propInf.PropertyType.GetGenericArguments()(0)
                        End If

                        If baseType.Equals(GetType(String)) Then
                            ' The copy into dtoNew happens instead of a comparison, so a Nothing
                            ' new value is filled in and never reported.
                            If newValue Is Nothing Then
                                propInf.SetValue(dtoNew, existingValue, Nothing)
                            Else
                                If Not String.IsNullOrWhiteSpace(CStr(existingValue)) Or
                                    Not String.IsNullOrWhiteSpace(CStr(newValue)) Then
                                    If existingValue <> newValue Then
                                        compResults.Add(New DTOCompareResultItem(existingValue, newValue, currentStack))
                                    End If
                                End If
                            End If
                        Else
                            If newValue Is Nothing Then
                                propInf.SetValue(dtoNew, existingValue, Nothing)
                            Else
                                If existingValue <> newValue Then
                                    compResults.Add(New DTOCompareResultItem(existingValue, newValue, currentStack))
                                End If
                            End If
                        End If
                    ElseIf isArray Then
                        ' CompareArray receives objectStack, which still matches currentStack here
                        ' because nothing has been added to the copy yet.
                        compResults.AddRange(CompareArray(dtoExisting, dtoNew, objectStack, ignoreProperties, propInf))
                    ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsComplexType) Then
                        Dim existingValue = propInf.GetValue(dtoExisting, Nothing)
                        Dim newValue = propInf.GetValue(dtoNew, Nothing)

                        currentStack.Add("Complex type:" & propInf.Name)


                        ' Differences found in the nested object are appended to this level's list
                        ' rather than returned on their own.
                        compResults.AddRange(DTOUtils.CompareMergeDTO(existingValue, newValue, currentStack, ignoreProperties))

                    ElseIf dtoAttr.SpecialProperties.HasFlag(SpecialProperties.IsBusinessList) Then

                        Dim collExisting As ICollection = CType(propInf.GetValue(dtoExisting, Nothing), ICollection)
                        Dim collNew As ICollection = CType(propInf.GetValue(dtoNew, Nothing), ICollection)

                        ' A size mismatch is recorded, but the items are still compared by
                        ' position, for the positions that both lists hold.
                        If collExisting.Count <> collNew.Count Then
                            currentStack.Add(propInf.Name)
                            currentStack.Add("Count")
                            compResults.Add(New DTOCompareResultItem(collExisting.Count, collNew.Count, currentStack))
                        End If

                        Dim posCtr As Integer = 0
                        currentStack.Add(propInf.Name)
                        currentStack.Add("Line:" & (posCtr + 1).ToString)

                        ' Take(collNew.Count) over the existing list pairs only the shared
                        ' positions, e.g. 3 existing and 2 new items give one Count result and two
                        ' item comparisons, and the extra existing item is not examined.
                        For Each objExisting In collExisting.Cast(Of Object)().Take(collNew.Count)
                            ' Find corresponding object where key values are the same then merge else add
                            Dim dto As Object = objExisting
                            ' The new item is fetched by position from the new list and merged in
                            ' place through the recursive call.
                            compResults.AddRange(DTOUtils.CompareMergeDTO(dto, collNew.Cast(Of Object)()(posCtr), currentStack, ignoreProperties))
                            posCtr += 1
                        Next
                    End If
                End If
            Next
            Return compResults
        End Function

        ''' <summary>
        ''' Compares one array property of two objects. A Nothing array against a non-empty one is
        ''' reported as counts with 0 for the missing side, differing lengths as both counts, and
        ''' equal lengths item by item through CompareMergeDTO. Both Nothing, or Nothing against an
        ''' empty array, produces no result.
        ''' </summary>
        Private Shared Function CompareArray(dtoExisting As Object, dtoNew As Object, objectStack As List(Of String), ignoreProperties As List(Of String), ByVal propInf As Reflection.PropertyInfo) As List(Of DTOCompareResultItem)
            Dim collExisting As ICollection = CType(propInf.GetValue(dtoExisting, Nothing), ICollection)
            Dim collNew As ICollection = CType(propInf.GetValue(dtoNew, Nothing), ICollection)
            Dim results As New List(Of DTOCompareResultItem)
            Dim currentStack As List(Of String) = New List(Of String)(objectStack)

            ' The Array type: prefix marks the path, and the Count cases below add the property
            ' name again before Count.
            currentStack.Add("Array type:" & propInf.Name)


            If collNew Is Nothing AndAlso
                collExisting IsNot Nothing AndAlso collExisting.Count > 0 Then
                currentStack.Add(propInf.Name)
                currentStack.Add("Count")
                results.Add(New DTOCompareResultItem(collExisting.Count, 0, currentStack))
            ElseIf collNew IsNot Nothing AndAlso collNew.Count > 0 AndAlso
                collExisting Is Nothing Then
                currentStack.Add(propInf.Name)
                currentStack.Add("Count")
                results.Add(New DTOCompareResultItem(0, collNew.Count, currentStack))
            ElseIf collNew IsNot Nothing AndAlso collExisting IsNot Nothing AndAlso collNew.Count <> collExisting.Count Then
                currentStack.Add(propInf.Name)
                currentStack.Add("Count")
                results.Add(New DTOCompareResultItem(collExisting.Count, collNew.Count, currentStack))
            ElseIf collNew IsNot Nothing AndAlso collExisting IsNot Nothing Then
                ' Arrays of one length are compared element by element.
                Dim posCtr As Integer = 0
                ' Items are compared through their DTOField-marked properties, so an item type
                ' with no such properties yields no differences.
                For Each objExisting In collExisting
                    results.AddRange(DTOUtils.CompareMergeDTO(objExisting, collNew.Cast(Of Object)()(posCtr), currentStack, ignoreProperties))
                    posCtr += 1
                Next
            End If

            Return results
        End Function

    End Class

End Namespace

#End Region
