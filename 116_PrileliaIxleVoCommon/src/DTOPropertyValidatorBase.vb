Imports System.Reflection
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Framework
Imports Prilelia.API.Types
Imports Prilelia.API.Types.MetaData

''' <summary>
''' Checks the length, mandatory and read-only rules from metadata for the DTO's transaction
''' level. It then walks the child collection one level deeper at a time.
''' </summary>
Public Class DTOPropertyValidatorBase(Of T As BusinessDTO)
    Inherits API.Common.Validation.DTOValidatorBase(Of T)

    Private _MetaDataSource As API.Types.Interfaces.IMetaDataSource
    Public Property MetaDataSource() As API.Types.Interfaces.IMetaDataSource
        Get
            Return _MetaDataSource
        End Get
        Set(value As API.Types.Interfaces.IMetaDataSource)
            _MetaDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' Used only by CheckObject. Each validator instance has its own cache.
    ''' </summary>
    Protected PropsAndAttributesCache As New API.Types.MetaData.PropsAndAttributesCache()

    Private _WhoAmI As String = TypeName(Me)
    Public Overrides ReadOnly Property WhoAmI() As String
        Get
            Return _WhoAmI
        End Get
    End Property

    Protected Overrides Function InternalValidate(busObj As T) As Boolean
        Dim objType As Type = busObj.GetType

        ' MetaDataSource must be set. The metadata is fetched again on every validation.
        Dim metaDataDT As API.Types.MetaData.MetaDataDefinition = MetaDataSource.GetMetaData()
        ' Shared through the whole recursion, so each type's child collection is looked up by
        ' reflection only once per call.
        Dim minMaxAttribDTOCollection As New Dictionary(Of String, PropertyInfo)

        Call BeforeStartValidation(metaDataDT)

        ' Matched on the short type Name, without the namespace. SingleOrDefault throws if
        ' more than one group has that name.
        Dim transactionLevel As Integer = metaDataDT.TransactionGroups.SingleOrDefault(Function(x) x.TypeName = objType.Name).Level
        Return LengthValidationUsingTransactionLevel(metaDataDT, transactionLevel, busObj, minMaxAttribDTOCollection)
    End Function

    Protected Overridable Sub BeforeStartValidation(metaDataDefinition As API.Types.MetaData.MetaDataDefinition)

    End Sub

    ''' <summary>
    ''' Example: "Order.Customer" gives "Order". A name with no dot comes back whole.
    ''' </summary>
    Private Function GetRootType(ByVal dtoType As String) As String
        Return dtoType.Split(CChar("."))(0)
    End Function

    ''' <summary>
    ''' Fields whose KeyRoot equals baseTypeName are checked on busObj. Any other KeyRoot names
    ''' a nested property, which is checked by a recursive call when it holds a T, and through
    ''' ValidateObjectLength otherwise. The first failing field or nested group stops everything.
    ''' </summary>
    Protected Function CheckObject(busObj As T, _
                               metaDataList As IEnumerable(Of MetaData.MetaDataField), _
                               baseTypeName As String)

        Dim checkingKeyRoot As String = String.Empty
        Dim objType As Type = busObj.GetType
        Dim cachedProperties As List(Of PropsAndAttributesDTO) = PropsAndAttributesCache.GetCachedProperties(objType)
        For Each currentMetaData As MetaData.MetaDataField In metaDataList
            If Not currentMetaData.KeyRoot = baseTypeName Then
                ' Only the previous root is remembered. Fields that share a KeyRoot should
                ' therefore be consecutive, or that root is checked again for each run.
                If Not currentMetaData.KeyRoot = checkingKeyRoot Then
                    checkingKeyRoot = currentMetaData.KeyRoot

                    Dim listOfMetaDataWithThisKeyRoot = From x As MetaDataField In metaDataList Where x.KeyRoot = checkingKeyRoot

                    ' Example: KeyRoot "Order.Customer" with base "Order" gives the property
                    ' name "Customer".
                    Dim propertyName As String = currentMetaData.KeyRoot.Replace(String.Concat(baseTypeName, "."), String.Empty)

                    ' The KeyRoot must name a public property of busObj. Otherwise GetProperty
                    ' returns Nothing and GetValue throws.
                    Dim objectValue As Object = busObj.GetType.GetProperty(propertyName).GetValue(busObj, Nothing)

                    ' A nested value of another class than T has its fields checked where the
                    ' KeyRoot leads from busObj, with the messages on busObj, and every failure
                    ' of that group is reported before the stop.
                    If Not If(TypeOf objectValue Is T, CheckObject(CType(objectValue, T), listOfMetaDataWithThisKeyRoot, currentMetaData.KeyRoot), ValidateObjectLength(busObj, listOfMetaDataWithThisKeyRoot, busObj)) Then
                        Return False
                    End If
                End If
            Else
                'get the value of the property to validate
                Dim value As Object
                ' Indexing with (0) throws when no cached property has the field's name.
                value = (From piDTO As PropsAndAttributesDTO In cachedProperties _
                         Where piDTO.PropInfo.Name = currentMetaData.Name)(0).PropInfo.GetValue(busObj, Nothing)

                ' The checks run as length, then mandatory, then read-only, and the first
                ' failure returns at once. ValidateObjectLength instead runs every check.
                If Not ValidateLength(busObj, value, currentMetaData, busObj.SourceID) Then
                    Return False
                End If

                If Not ValidateMandatory(busObj, value, currentMetaData, busObj.SourceID) Then
                    Return False
                End If

                If Not ValidateReadOnly(busObj, value, currentMetaData, busObj.SourceID) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Only fields with DataLength &gt; 0 are taken, so mandatory and read-only rules apply
    ''' here only to fields that also have a length.
    ''' </summary>
    Protected Function LengthValidationUsingTransactionLevel(def As API.Types.MetaData.MetaDataDefinition,
                                                             currentLevel As Integer,
                                                             busObj As T,
                                                             childObjectExistCollection As IDictionary(Of String, PropertyInfo)) As Boolean
        Return LengthValidationUsingTransactionLevel(def, currentLevel, busObj, busObj, childObjectExistCollection)
    End Function

    Private Function LengthValidationUsingTransactionLevel(def As API.Types.MetaData.MetaDataDefinition,
                                                           currentLevel As Integer,
                                                           busObj As T,
                                                           objectToValidate As IBusinessObjectWithSource,
                                                           childObjectExistCollection As IDictionary(Of String, PropertyInfo)) As Boolean

        Dim fieldsAtLevel = From f In def Where f.TransactionLevel = currentLevel AndAlso f.DataLength > 0
        Dim listOfMetaDataField As IEnumerable(Of MetaDataField) = fieldsAtLevel.Select(Function(f) f)

        ' The first argument receives the messages and the last is where values are read. At
        ' the top level they are the same object.
        Dim isValid As Boolean = ValidateObjectLength(busObj, listOfMetaDataField.ToList, objectToValidate)
        ' Only the first CollectionObject property of the type is followed.
        Dim childObjectExistField As System.Reflection.PropertyInfo = ContainChildList(objectToValidate, childObjectExistCollection)

        If childObjectExistField Is Nothing Then
            Return isValid
        Else
            ' The collection property must not be Nothing, or the For Each throws.
            Dim data As System.Collections.IEnumerable = childObjectExistField.GetValue(objectToValidate, Nothing)
            For Each child As IBusinessObjectWithSource In data
                ' isValid stays False once any child fails. Every child is still visited, so
                ' all messages are gathered.
                isValid = If(Not LengthValidationUsingTransactionLevel(def, currentLevel + 1, busObj, child, childObjectExistCollection), False, isValid)
            Next

            Return isValid
        End If
    End Function

    ''' <summary>
    ''' Use Reflection the check if the business object contain a list of another business object
    ''' </summary>
    ''' <param name="objectToCheck">Object to check</param>
    ''' <returns>a list information about the list if exists, otherwise return Nothing</returns>
    Private Function ContainChildList(objectToCheck As IBusinessObjectWithSource,
                                      childObjectExistCollection As IDictionary(Of String, PropertyInfo)) As PropertyInfo
        Dim objType As Type = objectToCheck.GetType
        ' Keyed by the short type name. Types with the same Name in different namespaces share
        ' one entry.
        If childObjectExistCollection.Keys.Contains(objType.Name) Then
            Return childObjectExistCollection.Item(objType.Name)
        End If

        ' Inherited attributes are not read, and only the first DTOFieldAttribute on a
        ' property is looked at.
        Dim existingChildProperty = From p As System.Reflection.PropertyInfo In objectToCheck.GetType().GetProperties Where p.IsDefined(GetType(DTOFieldAttribute), False) AndAlso CType(p.GetCustomAttributes(GetType(DTOFieldAttribute), False)(0), DTOFieldAttribute).SpecialProperties = SpecialProperties.CollectionObject

        If existingChildProperty.Count > 0 Then
            childObjectExistCollection.Add(objectToCheck.GetType.Name, existingChildProperty(0))
            Return existingChildProperty(0)
        End If
        ' Nothing is cached as well, so a type with no collection is not scanned again.
        childObjectExistCollection.Add(objectToCheck.GetType.Name, Nothing)
        Return Nothing
    End Function

    '
    ' Summary:
    '     Validating the length of all property which have a length set in the metadata
    '
    ' Parameters:
    '   busObj:
    '     The business object to validate
    '
    '   mdfList:
    '     List of Metadata field (reference from metadata DTO) that will be used to validate
    '     the length
    '
    '
    ' Returns:
    '     False if validation fail, otherwise true
    Private Function ValidateObjectLength(busObj As T, _
                                          mdfList As IEnumerable(Of MetaData.MetaDataField),
                                          objectToValidate As IBusinessObjectWithSource) As Boolean
        Dim obj As Object = objectToValidate

        ' SourceId must convert to Integer, or CInt throws.
        Dim sourceID As Integer = CInt(objectToValidate.SourceId)
        Dim result As Boolean = True

        For Each mdf As MetaData.MetaDataField In mdfList
            'Find the object that has to validate using its keyroot in metadata
            obj = ReflectionHelper.GetObjectFromNestedProperty(objectToValidate, mdf.KeyRoot)

            'Get the value of the property to validate

            Dim value As Object
            ' Exactly one public property of obj must carry the field's name, or Single
            ' throws.
            value = (From pi As System.Reflection.PropertyInfo In GetCachedProperties(obj.GetType) _
                     Where pi.Name = mdf.Name).Single.GetValue(obj, Nothing)

            'Validate length
            If Not ValidateLength(busObj, value, mdf, sourceID) Then
                ' A failure is recorded but the loop goes on, so every field reports its own
                ' message.
                result = False
            End If

            'Validate Mandatory
            If Not ValidateMandatory(busObj, value, mdf, sourceID) Then
                result = False
            End If

            'Validate ReadOnly
            If Not ValidateReadOnly(busObj, value, mdf, sourceID) Then
                result = False
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Only TEXT fields with a length and a value are checked. Trailing spaces do not count:
    ''' "AB  " passes with DataLength 2, while "ABC" fails and the trimmed value is reported.
    ''' </summary>
    Protected Function ValidateLength(busObj As T, obj As Object, mdf As MetaData.MetaDataField, sourceID As Object) As Boolean
        'Validate Length

        If mdf.DataLength > 0 And mdf.PropertyType = PropertyType.String AndAlso obj IsNot Nothing Then

            Dim trimmedValue As String
            trimmedValue = CStr(obj).TrimEnd
            If trimmedValue.Length > mdf.DataLength Then
                AddMessage(busObj, "InvalidLengthString", sourceID, mdf.Key(), trimmedValue)
                Return False
            End If
        End If
        Return True
    End Function

    'Pair up with Metadata's Isreadonly...  in metadata there in only 1 ValidateForUpdate, in which UI use it for both create and update.  In business layer validator, we need 2 props for different within create and update
    Protected Overridable Function ValidateReadOnly(busObj As T, obj As Object, mdf As MetaData.MetaDataField, sourceID As Object) As Boolean
        ' Any non-Nothing value fails on a read-only field, even an empty string. The value is
        ' not compared with anything stored.
        Dim toFail As Boolean = False

        If mdf.IsReadonly AndAlso obj IsNot Nothing Then
            toFail = True
        End If

        If toFail Then
            AddMessage(busObj, "ReadonlyPropertyProvided", sourceID, mdf.Key(), Nothing)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only Nothing fails. An empty string, or zero in a value type, counts as present.
    ''' </summary>
    Protected Function ValidateMandatory(busObj As T, obj As Object, mdf As MetaData.MetaDataField, sourceID As Object) As Boolean
        'Validate mandatory
        Dim toFail As Boolean = False

        If mdf.IsMandatory AndAlso obj Is Nothing Then
            toFail = True
        End If

        If toFail Then
            AddMessage(busObj, "MandatoryDataMissing", sourceID, mdf.Key(), Nothing)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Keyed by the short type name. Types with the same Name in different namespaces share one
    ''' list.
    ''' </summary>
    Private _typePropertiesCache As New Dictionary(Of String, List(Of System.Reflection.PropertyInfo))
    Private Function GetCachedProperties(type As Type) As List(Of System.Reflection.PropertyInfo)
        Dim properties As List(Of System.Reflection.PropertyInfo) = Nothing

        If Not _typePropertiesCache.TryGetValue(type.Name, properties) Then
            properties = type.GetProperties.ToList
            _typePropertiesCache.Add(type.Name, properties)
        End If

        Return properties
    End Function

    ''' <summary>
    ''' Message parameters are always the field key and then the value. The value is Nothing for
    ''' mandatory and read-only messages.
    ''' </summary>
    Protected Overloads Sub AddMessage(ByVal objectToValidate As T, ByVal id As String, ByVal sourceID As Object, ByVal propName As String, ByVal propValue As String)
        AddMessage(objectToValidate, id, {propName, propValue}.ToList)
    End Sub


End Class
