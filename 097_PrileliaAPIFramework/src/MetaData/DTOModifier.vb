Imports System
Imports System.Reflection
Imports System.ServiceModel
Imports Prilelia.API.Framework.Validation
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types.MetaData

Namespace MetaData
    ''' <summary>
    ''' Clears every property that the metadata marks read-only on a business record and on each
    ''' nested child list, one transaction level per nesting depth.
    ''' </summary>
    Public Class DTOModifier

        Sub New(metaDataSource As IMetaDataSource)

            Me.MetaDataSource = metaDataSource

        End Sub

        ''' <summary>
        ''' Leaves MetaDataSource as Nothing, so it must be assigned before SetNullsForReadonly is
        ''' called.
        ''' </summary>
        Sub New()

        End Sub

#Region " Properties "

        'MetaData Provider
        Public Property MetaDataSource As IMetaDataSource

#End Region


#Region " Methods "

        '''<summary>
        '''Will get all the fields for the transaction level of the DTO object and : 
        '''  - For evey field with the IsReadonly flag set to true: set the value of the property to null
        '''</summary>
        Public Sub SetNullsForReadonly(objectToValidate As Object)

            'Grab the type of the object to be validated
            Dim ci As Type = objectToValidate.GetType

            'Get the MetaData for the current class
            Dim rawMdd As MetaDataDefinition = Me.MetaDataSource.GetMetaData

            'Get the current transaction level of the object to validate
            Dim level As Integer = (From x In rawMdd.TransactionGroups
                                    Where x.TypeName = ci.Name).SingleOrDefault().Level

            'Start validating @ the current transaction level
            SetNullsForReadonlyUsingTransactionLevel(rawMdd, level, CType(objectToValidate, IBusinessObjectWithSource))

        End Sub


        ''' <summary>
        ''' Private/Protected Sub, used to iterate thru down the meta-data children to
        ''' validation data based on the current transaction level
        ''' </summary>
        ''' <param name="def"></param>
        ''' <param name="currentLevel"></param>
        ''' <param name="objectToValidate"></param>
        Protected Sub SetNullsForReadonlyUsingTransactionLevel(def As MetaDataDefinition, currentLevel As Integer, objectToValidate As IBusinessObjectWithSource)

            'Get the list of fields on the given Transaction level
            Dim mdfList = From f In def
                          Where f.TransactionLevel = currentLevel AndAlso f.DataLength > 0 Select f

            'List up all the validations
            SetObjectReadonly(mdfList.ToList, objectToValidate)

            'how many transaction levels further?
            Dim childObjectExistCollection As New Dictionary(Of String, PropertyInfo)
            ' Only the first property whose DTOFieldAttribute has SpecialProperties = HasList is
            ' followed; any other list property on the same type is not visited.
            Dim matchingChildProperty As PropertyInfo = ContainChildList(objectToValidate, childObjectExistCollection)
            If matchingChildProperty IsNot Nothing Then
                ' Every element must implement IBusinessObjectWithSource, or the cast in the For
                ' Each fails.
                Dim childObjectCollection As IEnumerable = CType(matchingChildProperty.GetValue(objectToValidate, Nothing), IEnumerable)

                For Each o As IBusinessObjectWithSource In childObjectCollection
                    ' Each nested list is one transaction level deeper, so the children of a level
                    ' 1 record are handled with the level 2 fields.
                    SetNullsForReadonlyUsingTransactionLevel(def, currentLevel + 1, o)
                Next
            End If

        End Sub

        'Will set the Nullable Value readonly properties to null
        Private Sub SetObjectReadonly(mdfList As IEnumerable(Of MetaDataField), objectToValidate As IBusinessObjectWithSource)

            'Get the value corresponding to the current description
            'The value we are going to validate can be firther down in the tree
            Dim value As Object = objectToValidate

            'Loop all the validation an set the value on the object to Null
            For Each mdf In mdfList

                'Store it to be safe validation can be done in next line it self
                Dim mdf1 As MetaDataField = mdf

                ' KeyRoot can point further down the tree, so the property is looked up and
                ' cleared on the nested object it leads to rather than on objectToValidate.
                value = Validation.ReflectionHelper.GetObjectFromNestedProperty(objectToValidate, mdf.KeyRoot)
                ' An unset nested object has nothing to clear.
                If value Is Nothing Then Continue For

                'Get the property from the object for the actual validation
                Dim propertyCollection = From p In GetCachedProperties(value.GetType)
                                         Where (p.Name = mdf1.Name)

                'Set to nothing if readonly
                If mdf.IsReadonly Then propertyCollection.Single.SetValue(value, Nothing)

            Next

        End Sub

        'Check if the object contains a List property
        Private Function ContainChildList(objectToCheck As IBusinessObjectWithSource, _
                                                childObjectExistCollection As IDictionary(Of String, PropertyInfo)) As PropertyInfo

            'Checks if property is already processed
            If childObjectExistCollection.Keys.Contains(objectToCheck.GetType.Name) Then

                ' The cached entry can be Nothing when this type was already found to have no list
                ' property.
                Return childObjectExistCollection.Item(objectToCheck.GetType.Name)

            Else

                'Get all the property list as key-value pair
                Dim pi As PropertyInfo() = objectToCheck.GetType().GetProperties()

                'Check if any property exists
                Dim p = From pk In pi
                        Where (pk.IsDefined(GetType(DTOFieldAttribute), False)) _
                            AndAlso CType(pk.GetCustomAttributes(GetType(DTOFieldAttribute), False)(0), DTOFieldAttribute).SpecialProperties = SpecialProperties.HasList Select pk

                'Log if the child exist and no need to check further for the similar DTO
                If p.Count > 0 Then
                    childObjectExistCollection.Add(objectToCheck.GetType.Name, p(0))
                    Return p.ElementAtOrDefault(0)
                Else
                    ' Nothing is recorded too, so a type without a list is not scanned again
                    ' through the same dictionary.
                    childObjectExistCollection.Add(objectToCheck.GetType.Name, Nothing)
                    Return Nothing
                End If

            End If

        End Function

        ''' <summary>
        ''' Keyed by type, and kept for the life of this instance.
        ''' </summary>
        Private _typePropertiesCache As New Dictionary(Of String, List(Of PropertyInfo))
        Private Function GetCachedProperties(ByVal type As Type) As List(Of PropertyInfo)
            Dim ret As List(Of PropertyInfo) = Nothing
            If Not _typePropertiesCache.TryGetValue(type.FullName, ret) Then
                ret = type.GetProperties.ToList
                _typePropertiesCache.Add(type.FullName, ret)
            End If
            Return ret
        End Function

#End Region

    End Class
End Namespace
