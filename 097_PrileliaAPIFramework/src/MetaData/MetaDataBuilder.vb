' Builds a MetaDataDefinition from lambdas that pick DTO properties, placing each field in the
' main list, the complex-property list or the child-list list according to its SpecialProperties
' flags. Every field is tagged with the transaction level of the group registered for its DTO
' type, so AddGroups(Of T) must be called for a type before any Add, AddArray, AddToList or
' AddComplexTypeToList for it, or GetLevel throws. Plain fields get their name, description,
' length and read-only and mandatory flags from CreateMetaDataField, while complex, child-list and
' array entries are built directly from the expression's key. The result is read back through
' GetMetaDataDefinition.
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.API.Types.MetaData
Imports System.Linq.Expressions

Namespace MetaData
    Public NotInheritable Class MetaDataBuilder
        Private ReadOnly _metaDataDefinition As New MetaDataDefinition

        Function GetMetaDataDefinition() As MetaDataDefinition
            Return _metaDataDefinition
        End Function

        ''' <summary>
        ''' The overloads below only fill in the defaults of the full Add: empty description, length
        ''' 0 and SpecialProperties.None.
        ''' </summary>
        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object))) As MetaDataField
            Return Add(expression, String.Empty, 0, SpecialProperties.None)
        End Function

        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String) As MetaDataField
            Return Add(expression, description, 0, SpecialProperties.None)
        End Function

        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal length As Integer) As MetaDataField
            Return Add(expression, String.Empty, length, SpecialProperties.None)
        End Function

        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal specialProperty As SpecialProperties) As MetaDataField
            Return Add(expression, String.Empty, 0, specialProperty)
        End Function

        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String, ByVal specialProperty As SpecialProperties) As MetaDataField
            Return Add(expression, description, 0, specialProperty)
        End Function

        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String, ByVal length As Integer) As MetaDataField
            Return Add(expression, description, length, SpecialProperties.None)
        End Function

        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal length As Integer, ByVal specialProperty As SpecialProperties) As MetaDataField
            Return Add(expression, String.Empty, length, specialProperty)
        End Function

        ''' <summary>
        ''' Flags are tested in the order ComplexType, ChildList, Array, so ComplexType wins when
        ''' several are set. A field whose only relevant flag is NotInUse is not stored and Nothing
        ''' is returned. Complex, child-list and array entries carry an empty description and zero
        ''' length, whatever was passed.
        ''' </summary>
        Public Function Add(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String, ByVal length As Integer, ByVal specialProperty As SpecialProperties) As MetaDataField
            Dim field As MetaDataField = Nothing
            If specialProperty.HasFlag(SpecialProperties.ComplexType) Then
                field = New MetaDataField(GetLevel(Of T), 0, "", False, False, GetType(T).Name, Utils.GetKey(expression.Body), PropertyType.Complex, False, False, 0)
                _metaDataDefinition.ComplexProperties.Add(field)
            ElseIf specialProperty.HasFlag(SpecialProperties.ChildList) Then
                field = New MetaDataField(GetLevel(Of T), 0, "", False, False, GetType(T).Name, Utils.GetKey(expression.Body), PropertyType.ChildList, False, False, 0)
                _metaDataDefinition.ListProperties.Add(field)
            ElseIf specialProperty.HasFlag(SpecialProperties.Array) Then
                field = New MetaDataField(GetLevel(Of T), 0, "", False, False, GetType(T).Name, Utils.GetKey(expression.Body), PropertyType.Array, False, False, 0)
                _metaDataDefinition.Add(field)
            ElseIf Not specialProperty.HasFlag(SpecialProperties.NotInUse) Then
                ' Only plain fields keep the given description, length, IsReadOnly and
                ' MandatoryData.
                field = CreateMetaDataField(expression, description, length, specialProperty, False)
                field.TransactionLevel = GetLevel(Of T)
                _metaDataDefinition.Add(field)
            End If
            Return field
        End Function

        Public Function Item(Of T)(ByVal expression As Expression(Of Func(Of T, Object))) As MetaDataField
            ' Looks the field up in the definition by the member name taken from the expression.
            Return Me._metaDataDefinition(Utils.GetMemberName(expression, Nothing))
        End Function

        ''' <summary>
        ''' The new field is passed to Utils.GetMemberName, and its KeyRoot and Name are read
        ''' afterwards. The DTO type name is the part of KeyRoot before the first dot, e.g.
        ''' "Order.Total" gives "Order"; with no dot, or a dot at position 0, the whole KeyRoot is
        ''' kept. A blank or whitespace description falls back to the field's Name.
        ''' </summary>
        Friend Shared Function CreateMetaDataField(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String, ByVal length As String, ByVal specialProperty As SpecialProperties, ByVal isArray As Boolean) As MetaDataField
            Dim expressionBody = expression.Body

            Dim setter As New MetaDataField
            Utils.GetMemberName(expression, setter)
            Dim dtoType As String = setter.KeyRoot
            Dim index As Integer = setter.KeyRoot.IndexOf(".")
            If index > 0 Then
                dtoType = setter.KeyRoot.Substring(0, index)
            End If

            setter.DataLength = length
            If String.IsNullOrWhiteSpace(description) Then
                description = setter.Name
            End If
            setter.IsReadonly = specialProperty.HasFlag(SpecialProperties.IsReadOnly)
            setter.IsMandatory = specialProperty.HasFlag(SpecialProperties.MandatoryData)
            setter.Description = description
            setter.BaseDTOType = dtoType

            Return setter
        End Function

        Public Function AddArray(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal size As Integer) As ArrayMetaData
            ' Uses the element count as the data length too, so AddArray(x, 5) equals AddArray(x,
            ' 5, 5).
            Return AddArray(expression, size, size)
        End Function

        Public Function AddArray(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal size As Integer, ByVal dataLength As Integer) As ArrayMetaData
            ' The array list is created on first use.
            If Me._metaDataDefinition.ArrayMetaDataList Is Nothing Then
                Me._metaDataDefinition.ArrayMetaDataList = New ArrayMetaDataList
            End If
            Dim setter As MetaDataField = New MetaDataField(GetLevel(Of T), 0, "", False, False, GetType(T).Name, Utils.GetKey(expression.Body), PropertyType.Array, False, False, 0)
            setter.TransactionLevel = GetLevel(Of T)
            setter.ArrayLength = size
            setter.DataLength = dataLength
            _metaDataDefinition.Add(setter)
            ' The ArrayMetaData shares the field's key and level, so it can be found again by the
            ' field's Key in ArrayMetaDataList, as the code generator does.
            Dim arrayMetaData As ArrayMetaData = New ArrayMetaData() With {
                .Key = setter.Key(),
                .Level = setter.TransactionLevel
                }
            Me._metaDataDefinition.ArrayMetaDataList.Add(arrayMetaData)
            Return arrayMetaData
        End Function

        ''' <summary>
        ''' Registers T at a transaction level. Calling it again with the same level and type
        ''' returns the existing group without changing its description; a level already held by
        ''' another type name throws.
        ''' </summary>
        Public Function AddGroups(Of T)(ByVal transactionLevel As Integer, ByVal description As String) As GroupMetaData
            If Not Me._metaDataDefinition.TransactionGroups.Contains(transactionLevel) Then
                Me._metaDataDefinition.TransactionGroups.Add(New GroupMetaData(transactionLevel, GetType(T).Name, description, GetType(T)))

                Dim level = (
                    From g In Me._metaDataDefinition.TransactionGroups
                    Where g.TypeName = GetType(T).Name
                    Select g)(0).Level

            Else
                If Me._metaDataDefinition.TransactionGroups(transactionLevel).TypeName <> GetType(T).Name Then
                    Throw New Exception(String.Format("Transaction level {0} is mapped to {1}. Cannot mapped to {2}", transactionLevel, Me._metaDataDefinition.TransactionGroups(transactionLevel).TypeName, GetType(T).Name))
                End If
            End If
            Return Me._metaDataDefinition.TransactionGroups(transactionLevel)
        End Function

        ''' <summary>
        ''' Groups are matched by the short type Name, so same-named types in different namespaces
        ''' get the same level; the first match wins.
        ''' </summary>
        Private Function GetLevel(Of T)() As Integer
            Dim grp As IEnumerable(Of GroupMetaData) = (From g In Me._metaDataDefinition.TransactionGroups
                                                        Where g.TypeName = GetType(T).Name
                                                        Select g)
            If grp Is Nothing OrElse grp.Count = 0 Then
                Throw New Exception(String.Format("Enter transaction group for type '{0}' before add to metadata list.", GetType(T).Name))
            End If

            Dim Level As Integer = grp(0).Level

            Return Level

        End Function

        ''' <summary>
        ''' Unlike Add with ChildList, the entry goes through CreateMetaDataField, so it keeps its
        ''' description and read-only and mandatory flags, and is stored only in ListProperties.
        ''' </summary>
        Public Function AddToList(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String, ByVal specialProperty As SpecialProperties) As Object
            Dim setter As MetaDataField = CreateMetaDataField(expression, description, 0, specialProperty, False)
            setter.TransactionLevel = GetLevel(Of T)
            _metaDataDefinition.ListProperties.Add(setter)
            Return setter
        End Function

        ''' <summary>
        ''' Same as AddToList, but the fully built field is stored in ComplexProperties.
        ''' </summary>
        Public Function AddComplexTypeToList(Of T)(ByVal expression As Expression(Of Func(Of T, Object)), ByVal description As String, ByVal specialProperty As SpecialProperties) As Object
            Dim setter As MetaDataField = CreateMetaDataField(expression, description, 0, specialProperty, False)
            setter.TransactionLevel = GetLevel(Of T)
            _metaDataDefinition.ComplexProperties.Add(setter)
            Return setter
        End Function
    End Class
End Namespace
