' Checks a business object against field metadata from MetaDataSource, recording an error action
' for each string that is too long, each mandatory value that is missing and each read-only value
' that is supplied. Validate clears earlier actions and finds the root object's transaction level.
' LengthValidationUsingTransactionLevel then checks the fields at that level and recurses into the
' object's child list at the next level. Property lists are cached per validator instance by type
' full name. Child-list properties are cached per Validate call by type short name.
Imports System.Reflection
Imports Spring.Expressions
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes

Namespace Validation
Public Class DTOPropertyValidator(Of T As IBusinessObjectWithSource)
    Inherits DTOValidator(Of T)

    Private _MetaDataSource As IMetaDataSource

    ''' <summary>
    ''' Must be set before Validate runs, which calls GetMetaData on it directly.
    ''' </summary>
    Public Property MetaDataSource As IMetaDataSource
        Get
            Return _MetaDataSource
        End Get
        Set(ByVal value As IMetaDataSource)
            _MetaDataSource = value
        End Set
    End Property

    Protected Overrides Function Validate(ByVal objectToValidate As T) As Boolean
        Dim objectType As Type = objectToValidate.GetType()
        ' Clearing drops messages from a previous run, so the actions hold only this object's
        ' failures.
        Me.Actions.Clear()
        Dim MetaDef As MetaDataDefinition = MetaDataSource.GetMetaData()

        ' Shared by every recursive call of this run, so each type's child-list property is looked
        ' up by reflection only once per Validate.
        Dim childObjectExistCollection As New Dictionary(Of String, Reflection.PropertyInfo)

        ' Hook that lets subclasses inspect or adjust the definition before any field is checked.
        BeforeStartValidation(MetaDef)

        ' The group is matched on the runtime type's short name, without namespace, and its Level
        ' selects which fields apply to the root object.
        Dim rootTransactionLevelOfDTOToValidate As Integer = MetaDef.TransactionGroups.SingleOrDefault(Function(x) x.TypeName = objectType.Name).Level

        Return LengthValidationUsingTransactionLevel(MetaDef, rootTransactionLevelOfDTOToValidate, objectToValidate, childObjectExistCollection)
    End Function

    Protected Overridable Sub BeforeStartValidation(ByVal metaDataDefinition As MetaDataDefinition)

    End Sub

    ''' <summary>
    ''' Returns the text before the first dot: "Order.Lines" gives "Order", and a name with no dot
    ''' comes back whole.
    ''' </summary>
    Private Function GetRootType(ByVal dtoType As String) As String
        Dim DTOTypeParts As String() = dtoType.Split("."c)
        Return DTOTypeParts(0)
    End Function

    ''' <summary>
    ''' Fields whose KeyRoot equals baseTypeName are checked on busObj itself. Any other KeyRoot
    ''' names a nested property: its fields are gathered and checked recursively with that KeyRoot
    ''' as the new base. The method returns False at the first failure, so at most one message is
    ''' added. The declared result is Object, but only Booleans are returned.
    ''' </summary>
    Protected Function CheckObject(ByVal busObj As IBusinessObjectWithSource, ByVal metaDataList As IEnumerable(Of MetaDataField), ByVal baseTypeName As String) As Object
        Dim lastPropertyLoopedThrough As String = String.Empty

        Dim BusType As Type = busObj.GetType()

        Dim CachedProperties As List(Of PropertyInfo) = GetCachedProperties(BusType)
        For Each mdf As MetaDataField In metaDataList
            'Get current root element type
            Dim currentType As String = mdf.KeyRoot


            'Check if metadata is adressing the root of the object
            If Not currentType = baseTypeName Then
                'Ignore nested object that have already been validated 
                If Not currentType = lastPropertyLoopedThrough Then

                    ' Only the latest KeyRoot is remembered, so a nested group is skipped only
                    ' when its fields follow one another in metaDataList.
                    lastPropertyLoopedThrough = mdf.KeyRoot
                    Dim FilteredMetaDatafields As IEnumerable(Of MetaDataField) = metaDataList.Where(Function(x) x.KeyRoot = lastPropertyLoopedThrough)
                    ' With base "Order" and KeyRoot "Order.Customer", the property read is
                    ' "Customer".
                    Dim ObjectProperty As String = mdf.KeyRoot.Replace(baseTypeName + ".", "")
                    Dim Obj As Object = busObj.GetType.GetProperty(ObjectProperty).GetValue(busObj, Nothing)
                    If Not CheckObject(Obj, FilteredMetaDatafields, mdf.KeyRoot) Then
                        Return False
                    End If
                Else
                    Continue For
                End If
            Else
                ' Checks run in the order length, mandatory, read-only, and the first failure ends
                ' the whole walk.
                Dim bdtoValue As Object = CachedProperties.Where(Function(p) p.Name = mdf.Name)(0).GetValue(busObj, Nothing)
                If Not ValidateLength(bdtoValue, mdf, busObj.SourceId) Then
                    Return False
                Else
                    If Not ValidateMandatory(bdtoValue, mdf, busObj.SourceId) Then
                        Return False
                    Else
                        If Not ValidateReadOnly(bdtoValue, mdf, busObj.SourceId) Then
                            Return False
                        End If
                    End If

                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns False if this object or any descendant in the child-list chain fails. Each level is
    ''' one deeper than its parent: root at level 1, its children at 2, grandchildren at 3.
    ''' </summary>
    Protected Function LengthValidationUsingTransactionLevel(ByVal def As MetaDataDefinition, ByVal currentLevel As Integer, ByVal objectToValidate As IBusinessObjectWithSource, ByVal childObjectExistCollection As IDictionary(Of String, Reflection.PropertyInfo)) As Boolean


        ' Only fields with a positive DataLength are selected, so on this path a field without a
        ' length also gets no mandatory or read-only check.
        Dim propList As List(Of MetaDataField) = (From f As MetaDataField In def Where f.TransactionLevel = currentLevel AndAlso f.DataLength > 0 Select f).ToList
        Dim ret As Boolean = ValidateObjectLength(propList, objectToValidate)

        Dim childProperty As PropertyInfo = ContainChildList(objectToValidate, childObjectExistCollection)
        If childProperty Is Nothing Then
            Return ret
        Else

            ' For Each converts each element to IBusinessObjectWithSource, so the list must hold
            ' only such objects.
            Dim childValue As IEnumerable = CType(childProperty.GetValue(objectToValidate, Nothing), IEnumerable)
            For Each childObject As IBusinessObjectWithSource In childValue
                ' Once any child fails, ret stays False, but the remaining children are still
                ' validated so all their messages are collected.
                ret = If(LengthValidationUsingTransactionLevel(def, currentLevel + 1, childObject, childObjectExistCollection) = False, False, ret)
            Next
            Return ret

        End If
    End Function

    ''' <summary>
    ''' Finds the first property carrying a DTOFieldAttribute whose SpecialProperties is ChildList,
    ''' or returns Nothing. The answer, including Nothing, is stored under the type's short name so
    ''' later objects of that type skip reflection.
    ''' </summary>
    Private Function ContainChildList(ByVal objectToCheck As IBusinessObjectWithSource, ByVal childObjectExistCollection As IDictionary(Of String, PropertyInfo)) As PropertyInfo
        If childObjectExistCollection.Keys.Contains(objectToCheck.GetType().Name) Then
            Return childObjectExistCollection(objectToCheck.GetType().Name)
        End If

        Dim propertyInfoArray As PropertyInfo() = objectToCheck.GetType().GetProperties()
        ' Only the first DTOFieldAttribute declared directly on each property is examined.
        Dim childPropertyInfo As IEnumerable(Of PropertyInfo) = propertyInfoArray.Where(Function(p) p.IsDefined(GetType(DTOFieldAttribute), False) AndAlso CType(p.GetCustomAttributes(GetType(DTOFieldAttribute), False)(0), DTOFieldAttribute).SpecialProperties = SpecialProperties.ChildList)

        If childPropertyInfo.Count > 0 Then
            childObjectExistCollection.Add(objectToCheck.GetType().Name, childPropertyInfo(0))
            Return childPropertyInfo(0)
        Else
            ' Storing Nothing records that the type has no child list, so the check at the top
            ' returns Nothing next time.
            childObjectExistCollection.Add(objectToCheck.GetType().Name, Nothing)
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' All three checks run for every field without stopping, so every failure is recorded. The
    ''' result is False if any check failed.
    ''' </summary>
    Private Function ValidateObjectLength(ByVal mdfList As IEnumerable(Of MetaDataField), ByVal objectToValidate As IBusinessObjectWithSource) As Boolean
        Dim value As Object = objectToValidate
        Dim intSourceID As Integer = objectToValidate.SourceId
        Dim ret As Boolean = True


        For Each mdf As MetaDataField In mdfList

            ' KeyRoot "Order.Customer" resolves to the object's Customer property value; a KeyRoot
            ' with no dot means the object itself.
            value = GetObjectFromNestedProperty(objectToValidate, mdf.KeyRoot)

            Dim objValue As Object = Nothing
            ' If an object on the KeyRoot path is Nothing, the field value counts as Nothing: a
            ' mandatory field then fails while the length and read-only checks pass.
            If value IsNot Nothing Then
                Dim cachedProperties As List(Of PropertyInfo) = GetCachedProperties(value.GetType())

                ' Single requires exactly one property with the field's name on the resolved
                ' object's type.
                objValue = cachedProperties.Where(Function(pi) pi.Name = mdf.Name).Single().GetValue(value, Nothing)
            End If
            If Not ValidateLength(objValue, mdf, intSourceID) Then
                ret = False
            End If

            If Not ValidateMandatory(objValue, mdf, intSourceID) Then
                ret = False
            End If

            If Not ValidateReadOnly(objValue, mdf, intSourceID) Then
                ret = False
            End If

        Next
        Return ret

    End Function

    ''' <summary>
    ''' Applies only to String fields with a positive DataLength, and trailing whitespace is
    ''' ignored. With DataLength 5, "abc   " trims to length 3 and passes, while "abcdef" has length
    ''' 6 and fails, with the trimmed text reported. Nothing always passes.
    ''' </summary>
    Protected Function ValidateLength(ByVal obj As Object, ByVal mdf As MetaDataField, ByVal sourceID As Object) As Boolean
        Dim hasDataLength = mdf.DataLength > 0 And mdf.PropertyType = PropertyType.String

        If hasDataLength Then
            If Not obj Is Nothing Then
                Dim trimmedValue As String = CType(obj, String).TrimEnd()
                If trimmedValue.Length > mdf.DataLength Then
                    Me.AddMessage("InvalidLengthString", sourceID, mdf.Key(), trimmedValue)
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Any supplied value fails a read-only field, including an empty string.
    ''' </summary>
    Protected Function ValidateReadOnly(ByVal obj As Object, ByVal mdf As MetaDataField, ByVal sourceID As Object) As Boolean
        Dim ErrorIsOn As Boolean = False

        If mdf.IsReadonly Then
            If Not obj Is Nothing Then
                ErrorIsOn = True
            End If
        End If

        If ErrorIsOn Then
            Me.AddMessage("ReadonlyPropertyProvided", sourceID, mdf.Key(), Nothing)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only Nothing counts as missing, so an empty string passes a mandatory field.
    ''' </summary>
    Protected Function ValidateMandatory(ByVal obj As Object, ByVal mdf As MetaDataField, ByVal sourceID As Object) As Boolean
        Dim ErrorIsOn As Boolean = False

        If mdf.IsMandatory Then
            If obj Is Nothing Then
                ErrorIsOn = True
            End If
        End If

        If ErrorIsOn Then
            Me.AddMessage("MandatoryDataMissing", sourceID, mdf.Key(), Nothing)
            Return False
        End If

        Return True
    End Function

    'Dictionary to cache type properties
    Private ReadOnly _typePropertiesCache As New Dictionary(Of String, List(Of PropertyInfo))
    ''' <summary>
    ''' The cache is keyed by type and kept for the validator's lifetime.
    ''' </summary>
    Private Function GetCachedProperties(ByVal type As Type) As List(Of PropertyInfo)
        Dim properties As List(Of PropertyInfo) = Nothing
        ' Keyed by FullName, so same-named types in different namespaces get separate entries.
        If Not _typePropertiesCache.TryGetValue(type.FullName, properties) Then
            properties = type.GetProperties().ToList()
            _typePropertiesCache.Add(type.FullName, properties)
        End If
        Return properties
    End Function

    ''' <summary>
    ''' The message uses the default providers. Its parameters are string literal nodes rather than
    ''' parsed expressions: first the field key, then the value when one is given.
    ''' </summary>
    Protected Sub AddMessage(ByVal id As String, ByVal sourceID As Object, ByVal propName As String, ByVal propValue As String)
        Dim _msg As New DTOErrorMessageSource(Of T)(id, Me.DefaultProviders)
        _msg.SourceID = sourceID

        Dim parameters = New List(Of Expression)({New Expression()})
        parameters(0).addChild(New StringLiteralNode() With {.Text = propName})
        If propValue IsNot Nothing Then
            parameters.Add(New Expression())
            parameters(1).addChild(New StringLiteralNode() With {.Text = propValue})
        End If

        _msg.Parameters = parameters.ToArray()

        Me.Actions.Add(_msg)
    End Sub

    ''' <summary>
    ''' Empty, so a message built through the base AddParameters gets no leading base-property
    ''' parameters.
    ''' </summary>
    Protected Overrides ReadOnly Property BaseProperties As String()
        Get
            Return New String() {}
        End Get
    End Property
End Class

''' <summary>
''' The first segment of the path names the starting object itself and is skipped.
''' "Order.Customer.Address" returns obj.Customer.Address, and "Order" returns obj. Nothing is
''' returned as soon as an object along the path is Nothing.
''' </summary>
Public Module ReflectionHelper
    Public Function GetObjectFromNestedProperty(ByVal obj As Object, ByVal nestedPropertyName As String) As Object
        Dim propertiesArray As String() = nestedPropertyName.Split("."c)
        If propertiesArray.Length = 1 Then
            Return obj
        Else
            Dim currentApexObject As Object = obj
            For index As Integer = 1 To propertiesArray.Length - 1
                If currentApexObject Is Nothing Then Return Nothing
                currentApexObject = currentApexObject.GetType().GetProperty(propertiesArray(index)).GetValue(currentApexObject, Nothing)
            Next
            Return currentApexObject
        End If
    End Function
End Module
End Namespace
