Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Types
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Core
Imports Prilelia.API.Common.Validation

''' <summary>
''' Checks a business record against metadata fields for text length, required values and read-only
''' fields, following one child list per level. Failures are reported through AddMessage.
''' </summary>
Public Class DTOPropertyValidatorBase(Of T As BusinessDTO)
  Inherits DTOValidatorBase(Of T)

  Public Property MetaDataSource() As IMetaDataSource

  Protected PropsAndAttributesCache As New PropsAndAttributesCache

  ''' <summary>
  ''' TypeName gives the runtime class, so subclasses report their own name.
  ''' </summary>
  Private _WhoAmI As String = TypeName(Me)

  Private _typePropertiesCache As New Dictionary(Of String, List(Of System.Reflection.PropertyInfo))

    Public Overrides ReadOnly Property WhoAmI As String
        Get
            Return _WhoAmI
        End Get
    End Property

  ''' <summary>
  ''' The level comes from the one transaction group whose TypeName equals the runtime type name. No
  ''' match, or more than one, throws.
  ''' </summary>
  Protected Overrides Function InternalValidate(busObj As T) As Boolean
    Dim busObjType As Type = busObj.GetType()

    Dim MetaData As MetaDataDefinition = MetaDataSource.GetMetaData()

    ' Shared through the whole recursive walk, so each type's child-list property is looked up
    ' once per validation.
    Dim ChildObjects As New Dictionary(Of String, System.Reflection.PropertyInfo)

    'Do any work that needed to be done before starting validation
    BeforeStartValidation(MetaData)

    'Cache the Object Response Type Name from the Transaction Groups (there should only be one)...
    Dim CurrentTransactionLevel As Integer = (From group In MetaData.TransactionGroups Where group.TypeName = busObjType.Name).SingleOrDefault().Level

    Return LengthValidationUsingTransactionLevel(MetaData, CurrentTransactionLevel, busObj, ChildObjects)

  End Function

  ''' <summary>
  ''' Hook for subclasses. It runs after the metadata is loaded and before any field is checked.
  ''' </summary>
  Protected Overridable Sub BeforeStartValidation(metaDataDefinition As MetaDataDefinition)
  End Sub

  Private Function GetRootType(dtoType As String) As String
    ' Example: "Order.Lines" gives "Order". Text with no dot comes back whole.
    Return dtoType.Split("."c)(0)
  End Function


  ''' <summary>
  ''' Fields whose KeyRoot equals baseTypeName are checked on busObj itself. Any other root is
  ''' handled by recursing into the property it names, passing only that root's fields, when it
  ''' holds a T, and through ValidateObjectLength otherwise. Stops at the first failing field or
  ''' nested root.
  ''' </summary>
  Protected Function CheckObject(busObj As T, metaDataList As IEnumerable(Of MetaDataField), baseTypeName As String)

    Dim currentRoot As String = String.Empty

    Dim thisObjectType As Type = busObj.GetType()
    Dim propsCache = PropsAndAttributesCache.GetCachedProperties(thisObjectType)
    For Each entry As MetaDataField In metaDataList


      If entry.KeyRoot <> baseTypeName Then


        ' Only the previous root is remembered, so a root whose entries are not contiguous is
        ' recursed into again.
        ' Example: KeyRoot "Order.Customer" or "Order.Customer.Address" with base "Order" gives property "Customer".
        Dim propName = GetRootType(entry.KeyRoot.Replace(baseTypeName & ".", ""))
        Dim childRoot = baseTypeName & "." & propName
        If childRoot <> currentRoot Then
          currentRoot = childRoot

          Dim mdfNestedList = metaDataList.Where(Function(f) f.KeyRoot = currentRoot OrElse f.KeyRoot.StartsWith(currentRoot & ".", StringComparison.Ordinal))
          Dim obj = busObj.GetType().GetProperty(propName).GetValue(busObj, Nothing)
          ' A nested value of another class than T has its fields checked where their KeyRoots
          ' lead from busObj, with the messages on busObj.
          If Not If(TypeOf obj Is T, CheckObject(obj, mdfNestedList, currentRoot), ValidateObjectLength(busObj, mdfNestedList, busObj)) Then Return False

        Else
          Continue For
        End If

      Else

        Dim pi = propsCache.Where(Function(x) x.PropInfo.Name = entry.Name)(0)


        Dim propValue = pi.PropInfo.GetValue(busObj, Nothing)
        ' The first failed check returns, so each field yields at most one message here.
        If Not ValidateLength(busObj, propValue, entry, busObj.SourceID) Then Return False
        If Not ValidateMandatory(busObj, propValue, entry, busObj.SourceID) Then Return False
        If Not ValidateReadOnly(busObj, propValue, entry, busObj.SourceID) Then Return False
      End If

    Next

    Return True
  End Function

  Protected Function LengthValidationUsingTransactionLevel(def As MetaDataDefinition,
                                               currentLevel As Integer,
                                               busObj As T,
                                               childObjectExistCollection As IDictionary(Of String, System.Reflection.PropertyInfo)) As Boolean
    Return LengthValidationUsingTransactionLevel(def, currentLevel, busObj, busObj, childObjectExistCollection)
  End Function

  Private Function LengthValidationUsingTransactionLevel(def As MetaDataDefinition,
                                               currentLevel As Integer,
                                               busObj As T,
                                               objectToValidate As IBusinessObjectWithSource,
                                               childObjectExistCollection As IDictionary(Of String, System.Reflection.PropertyInfo)) As Boolean

    ' Only fields at this level with DataLength above zero are checked, so mandatory and read-only
    ' rules on fields without a length are not applied here.
    Dim validLengths As Boolean = ValidateObjectLength(busObj,
                                                   (From f In def Where f.TransactionLevel = currentLevel AndAlso f.DataLength > 0 Select f).ToList(),
                                                   objectToValidate)


    ' Only the first list-flagged property of each type is followed. Its items are checked at the
    ' next level down.
    Dim pi = ContainChildList(objectToValidate, childObjectExistCollection)
    If pi Is Nothing Then
      Return validLengths
    Else
      Dim children As System.Collections.IEnumerable = pi.GetValue(objectToValidate, Nothing)
      For Each child As IBusinessObjectWithSource In children
        ' Every child is checked even after a failure, so all messages are collected. The
        ' messages go to busObj; the values are read from the child, whatever its class.
        validLengths = If(LengthValidationUsingTransactionLevel(def, currentLevel + 1, busObj, child, childObjectExistCollection) = True, validLengths, False)
      Next
    End If

    Return validLengths

  End Function

  Private Function ContainChildList(objectToCheck As IBusinessObjectWithSource, childObjectExistCollection As IDictionary(Of String, System.Reflection.PropertyInfo)) As System.Reflection.PropertyInfo

    ' Keyed by short type name. A type without a list is stored as Nothing so it is not searched
    ' again.
    If childObjectExistCollection.Keys.Contains(objectToCheck.GetType().Name) Then
      Return childObjectExistCollection.Item(objectToCheck.GetType().Name)
    Else

      Dim objectProperties = objectToCheck.GetType().GetProperties()
      ' IsDefined comes first because indexing GetCustomAttributes(...)(0) fails on a property
      ' without the attribute.
      Dim result = objectProperties.Where(Function(p) _
                                            p.IsDefined(GetType(DTOFieldAttribute), False) AndAlso
         DirectCast(p.GetCustomAttributes(GetType(DTOFieldAttribute), False)(0), DTOFieldAttribute).SpecialProperties = SpecialProperties.ListProperty)

      If result.Count > 0 Then
        childObjectExistCollection.Add(objectToCheck.GetType().Name, result(0))
        Return result(0)
      Else
        childObjectExistCollection.Add(objectToCheck.GetType().Name, Nothing)
        Return Nothing
      End If

    End If
  End Function

  ''' <summary>
  ''' Validates values of all fields against the corresponding meta data attribute.
  '''   Performs validation of missing data along with length checking.
  ''' </summary>
  ''' <returns>
  ''' False if any problems are found.  InvalidLengthString is logged for each problem.
  ''' </returns>
  Private Function ValidateObjectLength(busObj As T, mdfList As IEnumerable(Of MetaDataField), objectToValidate As IBusinessObjectWithSource) As Boolean
    ' Keeps going after a failure so one call reports every bad field.
    Dim obj As Object = objectToValidate
    Dim sourceID As Integer = objectToValidate.SourceId
    Dim allValid As Boolean = True

    For Each mdf In mdfList


      ' KeyRoot selects the nested object that owns the field, and the value is read from that
      ' object.
      obj = ReflectionHelper.GetObjectFromNestedProperty(objectToValidate, mdf.KeyRoot)

      ' Single requires exactly one property with the field's name.
      Dim value As Object = GetCachedProperties(obj.GetType()).Where(Function(pi) pi.Name = mdf.Name).Single.GetValue(obj, Nothing)

      If Not ValidateLength(busObj, value, mdf, sourceID) Then allValid = False
      If Not ValidateMandatory(busObj, value, mdf, sourceID) Then allValid = False
      If Not ValidateReadOnly(busObj, value, mdf, sourceID) Then allValid = False
    Next
    Return allValid
  End Function


  ''' <summary>
  ''' Validates the length of data in the provided object against the MDF attribute that defines the
  ''' msximum length of the given data.
  ''' </summary>
  ''' <returns> Returns false if property type is String, data length is defined and actual length 
  ''' exceeds defined length.  Otherwise returns true.</returns>
  Protected Function ValidateLength(busObj As T, obj As Object, mdf As MetaDataField, sourceID As Object) As Boolean

    'If the length is defined for the string and and if the string length exceeds the maximum
    'length, add a validation error (InvalidLength) and validate it failed. 
    If mdf.DataLength > 0 And
      mdf.PropertyType = PropertyType.[String] AndAlso
      obj IsNot Nothing Then
      ' Trailing spaces are ignored. With DataLength 5, "ABC   " passes and "ABCDEF" fails.
      Dim trimmedValue As String = CType(obj, String).TrimEnd()
      If trimmedValue.Length > mdf.DataLength Then
        AddMessage(busObj, "InvalidLengthString", sourceID, mdf.Key(), trimmedValue)
        Return False
      End If
    End If

    Return True
  End Function

  Protected Overridable Function ValidateReadOnly(busObj As T, obj As Object, mdf As MetaDataField, sourceID As Object) As Boolean
    Dim isReadonlyAndHasvalue As Boolean = False
    ' Any value other than Nothing counts as provided, including an empty string or zero.
    If mdf.IsReadonly AndAlso obj IsNot Nothing Then isReadonlyAndHasvalue = True
    If isReadonlyAndHasvalue Then
      AddMessage(busObj, "ReadonlyPropertyProvided", sourceID, mdf.Key, Nothing)
      Return False
    End If
    Return True
  End Function

  Protected Function ValidateMandatory(busObj As T, obj As Object, mdf As MetaDataField, sourceID As Object) As Boolean
    'If the Mandatory field is not available, add a validation error (MandatoryDataMissing) and validate it failed. 
    Dim isMandatoryAndNoValue As Boolean = False
    ' Only Nothing counts as missing, so an empty string or zero passes.
    If mdf.IsMandatory AndAlso obj Is Nothing Then isMandatoryAndNoValue = True
    If isMandatoryAndNoValue Then
      AddMessage(busObj, "MandatoryDataMissing", sourceID, mdf.Key, Nothing)
      Return False
    End If
    Return True
  End Function


  Private Function GetCachedProperties(type As Type) As List(Of System.Reflection.PropertyInfo)

        Dim result As List(Of System.Reflection.PropertyInfo) = Nothing
        ' Keyed by short type name, so the first type seen under a name fills the entry.
        If Not _typePropertiesCache.TryGetValue(type.Name, result) Then
            result = type.GetProperties().ToList()
            _typePropertiesCache.Add(type.Name, result)
        End If

        Return result
    End Function

    Protected Overloads Sub AddMessage(objectToValidate As T, id As String, sourceID As Object, propName As String, propValue As String)
        ' Message arguments are the field key followed by the offending value, or Nothing where no
        ' value applies.
        AddMessage(objectToValidate, id, New String() {propName, propValue}.ToList())
    End Sub
End Class
