' Compares two DTO instances of the same shape property by property through reflection, collecting
' differences as DTOCompareResultItem entries in a DTOCompareResults and, when MergeData is set,
' copying existing values into the new DTO where it lacks them. CompareDTO seeds a path stack and
' calls InternalCompareDTO, which walks the cached property list of the existing object's runtime
' type. Each property is routed by its DTOField attribute flags to CompareProperty, CompareArray,
' CompareList or a recursive call for nested objects. By default every finding passes through
' DifferenceFound, which applies IgnoreProperties before ProcessDifferenceFound records it, and
' CreateObjectList turns each item's path stack into a dotted name. Most steps are Overridable,
' and the delegate properties let callers replace property, list, array and changed-value handling
' without subclassing.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Prilelia.API.Types
Imports Prilelia.API.Types.MetaData
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Namespace MetaData

    Public Class DTOComparer
        Implements IDTOComparer
        ''' <summary>
        ''' When set, replaces the default handling of a changed value entirely; the delegate
        ''' receives the path without the property name appended and decides itself what goes into
        ''' the difference list.
        ''' </summary>
        Public Property DifferentValueAction() As DifferentValueFoundDelegate
        ''' <summary>
        ''' These three hooks, when set, replace the bodies of CompareArray, CompareList and
        ''' CompareProperty for every property routed there, at any nesting depth.
        ''' </summary>
        Public Property CompareArrayAction() As ComparisonDelegate
        Public Property CompareListAction() As ComparisonDelegate
        Public Property ComparePropertyAction() As ComparisonDelegate
        ''' <summary>
        ''' When False, the default, properties without a DTOField attribute are not compared at
        ''' all.
        ''' </summary>
        Public Property AllProperties() As Boolean Implements IDTOComparer.AllProperties
        ''' <summary>
        ''' When True, a value missing from the new DTO is copied over from the existing one and
        ''' logged in MergedItems instead of being reported as missing; arrays also get missing
        ''' elements added.
        ''' </summary>
        Public Property MergeData() As Boolean Implements IDTOComparer.MergeData
        ''' <summary>
        ''' Checked only after attributed properties, and it ends the current level once any
        ''' difference is present.
        ''' </summary>
        Public Property StopOnFirstDifference() As Boolean Implements IDTOComparer.StopOnFirstDifference
        ''' <summary>
        ''' Matched against the bare property name, not the path, so a name here silences that
        ''' property at every nesting depth; Nothing means nothing is ignored.
        ''' </summary>
        Public Property IgnoreProperties() As List(Of String) Implements IDTOComparer.IgnoreProperties
        Private _columnsComparedCount As Integer
        Private _rowsComparedCount As Integer
        ''' <summary>
        ''' Incremented for every recorded item, merged items included, and never reset, so it
        ''' accumulates across CompareDTO calls on the same instance.
        ''' </summary>
        Private _differencesCount As Integer
        ''' <summary>
        ''' Accumulates the same way for differences dropped by IgnoreProperties.
        ''' </summary>
        Private _differencesIgnored As Integer

        ''' <summary>
        ''' Created per comparer, so property lookups are cached per instance and reused for nested
        ''' DTOs and array elements of the same type.
        ''' </summary>
        Protected PropsAndAttributesCache As PropsAndAttributesCache = New PropsAndAttributesCache()

        ''' <summary>
        ''' The path starts with the new DTO's type name, so dtoNew must not be Nothing;
        ''' JoinedPropName later drops this first entry.
        ''' </summary>
        Public Function CompareDTO(dtoExisting As Object, dtoNew As Object) As DTOCompareResults Implements IDTOComparer.CompareDTO
            Return CompareDTO(Of Object)(dtoExisting, dtoNew, New String() {dtoNew.GetType().Name}.ToList())
        End Function

        ''' <summary>
        ''' extraInfo becomes the first stack entry ahead of the type name, so joined paths keep the
        ''' type name, e.g. {"import","Order","Qty"} gives "Order.Qty".
        ''' </summary>
        Public Function CompareDTO(dtoExisting As Object, dtoNew As Object, extraInfo As String) As DTOCompareResults Implements IDTOComparer.CompareDTO
            Return CompareDTO(Of Object)(dtoExisting, dtoNew, New String() {extraInfo, dtoNew.GetType().Name}.ToList())
        End Function

        ''' <summary>
        ''' A fresh results object per call; the passed stack is the base path of every recorded
        ''' item.
        ''' </summary>
        Public Overridable Function CompareDTO(Of T)(dtoExisting As T, dtoNew As T, objectStack As List(Of String)) As DTOCompareResults
            Dim results As New DTOCompareResults()
            InternalCompareDTO(results, dtoExisting, dtoNew, objectStack)
            Return results
        End Function

        ''' <summary>
        ''' True only for a plain scalar field: any of the SkipProperty, List, Object or UpdateOnly
        ''' flags, or an array attribute, returns False so the caller tries its other branches.
        ''' </summary>
        Protected Function ProcessThisAttr(dtoAttr As DTOFieldAttribute, isArray As Boolean) As Boolean
            If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.SkipProperty) Then Return False
            If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.List) Then Return False
            If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.Object) Then Return False
            If dtoAttr.SpecialProperties.HasFlag(SpecialProperties.UpdateOnly) Then Return False
            If isArray Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Properties come from the existing object's runtime type and are read from both objects
        ''' with the same PropertyInfo, so dtoNew must expose the same properties; nested objects
        ''' and array elements re-enter here with a longer stack.
        ''' </summary>
        Protected Overridable Sub InternalCompareDTO(Of T)(compareResults As DTOCompareResults, dtoExisting As T, dtoNew As T, objectStack As List(Of String))
            Dim lst As List(Of PropsAndAttributesDTO) = PropsAndAttributesCache.GetCachedProperties(dtoExisting.GetType())

            For Each PAD As PropsAndAttributesDTO In lst
                Dim propInf As PropertyInfo = PAD.PropInfo
                If Not DoNotCompare(PAD) Then
                    If PAD.DtoFieldAttr Is Nothing And AllProperties Then
                        CompareProperty(compareResults, dtoExisting, dtoNew, objectStack, PAD)
                    ElseIf PAD.DtoFieldAttr IsNot Nothing Then
                        Dim attr As DTOFieldAttribute = PAD.DtoFieldAttr
                        ' A copy, so the nested-object branch can append the property name without
                        ' changing the caller's stack.
                        Dim objStack As List(Of String) = New List(Of String)(objectStack)
                        Dim isArray = TypeOf attr Is DTOFieldArrayAttribute
                        ' SkipProperty or Exclude only keeps a property out of this plain
                        ' comparison; if it is also not an array and has no Object, List or
                        ' UpdateOnly flag, every branch below is passed over and nothing is
                        ' compared.
                        If ProcessThisAttr(attr, isArray) AndAlso Not attr.SpecialProperties.HasFlag(SpecialProperties.Exclude) Then
                            CompareProperty(compareResults, dtoExisting, dtoNew, objectStack, PAD)

                        ElseIf isArray Then
                            CompareArray(compareResults, dtoExisting, dtoNew, objectStack, PAD)

                        ElseIf attr.SpecialProperties.HasFlag(SpecialProperties.Object) Then
                            ' For a nested object only presence is compared when one side is
                            ' Nothing, reporting a marker text for the side that exists; when both
                            ' exist the comparison recurses with the property name on the path.
                            Dim existingValue As Object = propInf.GetValue(dtoExisting, Nothing)
                            Dim newValue As Object = propInf.GetValue(dtoNew, Nothing)

                            objStack.Add(propInf.Name)
                            If existingValue Is Nothing And newValue IsNot Nothing Then
                                DifferentValueFound(Nothing, "Not nothing", PAD, objStack, compareResults.Differences)
                            End If

                            If existingValue IsNot Nothing And newValue Is Nothing Then
                                DifferentValueFound("Not nothing", Nothing, PAD, objStack, compareResults.Differences)
                            End If

                            If existingValue IsNot Nothing AndAlso newValue IsNot Nothing Then
                                InternalCompareDTO(compareResults, existingValue, newValue, objStack)
                            End If


                        ElseIf attr.SpecialProperties.HasFlag(SpecialProperties.List) Then
                            ' CompareList receives the caller's own stack rather than the copy
                            ' made above.
                            CompareList(compareResults, dtoExisting, dtoNew, objectStack, PAD)

                        ElseIf attr.SpecialProperties.HasFlag(SpecialProperties.UpdateOnly) Then
                            ' UpdateOnly properties go through the same list comparison.
                            CompareList(compareResults, dtoExisting, dtoNew, objectStack, PAD)

                        End If
                        ' Counts every difference collected so far, including those from deeper
                        ' levels, so once one exists each enclosing level also returns at its next
                        ' attributed property.
                        If StopOnFirstDifference And compareResults.Differences.Count > 0 Then
                            Return
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Override point that can skip any property before the attribute checks; the base version
        ''' skips nothing.
        ''' </summary>
        Protected Overridable Function DoNotCompare(propAttrInf As PropsAndAttributesDTO) As Boolean
            Return False
        End Function
        ''' <summary>
        ''' The path copy below is shared by three callbacks, and at most one of them runs per
        ''' property, so the name is appended once.
        ''' </summary>
        Protected Overridable Sub CompareProperty(Of T)(results As DTOCompareResults, dtoExisting As T, dtoNew As T, objectStack As List(Of String), propAttrInf As PropsAndAttributesDTO)
            If ComparePropertyAction IsNot Nothing Then
                ComparePropertyAction.Invoke(results, dtoExisting, dtoNew, objectStack, propAttrInf)
            Else
                Dim propInf As PropertyInfo = propAttrInf.PropInfo
                Dim existingValue As Object
                Dim newValue As Object
                existingValue = propInf.GetValue(dtoExisting, Nothing)
                newValue = propInf.GetValue(dtoNew, Nothing)
                Dim tempObjStack As List(Of String) = New List(Of String)(objectStack)
                ComparePropertyValues(existingValue, newValue, propInf, Sub() MissingValueFound(existingValue, newValue, propAttrInf, tempObjStack, results.Differences), Sub() DifferentValueFound(existingValue, newValue, propAttrInf, tempObjStack, results.Differences), Sub()
                                                                                                                                                                                                                                                                               ' Merging writes the existing value into dtoNew and
                                                                                                                                                                                                                                                                               ' records it in MergedItems rather than in
                                                                                                                                                                                                                                                                               ' Differences.
                                                                                                                                                                                                                                                                               MergeValue(propInf, dtoNew, existingValue)
                                                                                                                                                                                                                                                                               MergedValueFound(existingValue, propAttrInf, tempObjStack, results.MergedItems)
                                                                                                                                                                                                                                                                           End Sub)
            End If
        End Sub

        ''' <summary>
        ''' Callers supply the action for each outcome, which lets CompareList reuse this for value
        ''' elements. For a generic property type its first type argument is tested, so Nullable(Of
        ''' Double) is handled as Double and List(Of String) as String.
        ''' </summary>
        Protected Sub ComparePropertyValues(existingValue As Object, newValue As Object, propInf As PropertyInfo, missingFoundFunc As Action, differenceFoundFunc As Action, mergeFunc As Action)
            Dim propertyType As Type = propInf.PropertyType
            If propInf.PropertyType.IsGenericType Then propertyType = propInf.PropertyType.GetGenericArguments(0)

            If propertyType.Equals(GetType(System.String)) Then 'string 
                If newValue Is Nothing Then
                    ' With MergeData a missing string is merged even when the existing one is
                    ' Nothing too, writing Nothing back and still logging a merged item.
                    If MergeData Then  'merge from existing
                        mergeFunc.Invoke()
                    Else
                        If existingValue IsNot Nothing Then
                            missingFoundFunc.Invoke()
                        End If
                    End If
                Else
                    'Compare strings

                    If Not String.IsNullOrWhiteSpace(CStr(existingValue)) Or Not String.IsNullOrWhiteSpace(CStr(newValue)) Then
                        ' Two blank or whitespace-only values, e.g. an empty existing string
                        ' against "  ", fail the test above and raise no difference.
                        If existingValue <> newValue Then
                            differenceFoundFunc.Invoke()
                        End If
                    End If
                End If
            Else
                ' Unlike strings, a non-string merge happens only when there is an existing value
                ' to copy.
                If newValue Is Nothing Then
                    If MergeData Then 'merge
                        If existingValue IsNot Nothing Then
                            mergeFunc.Invoke()
                        End If
                    Else

                        If existingValue IsNot Nothing Then
                            missingFoundFunc.Invoke()
                        End If
                    End If
                Else
                    ' Both operands are typed Object, so this comparison is late-bound on their
                    ' runtime values.
                    If existingValue <> newValue Then
                        ' Doubles are compared again after NewRound with 8 on both sides, a
                        ' Nothing existing value becoming 0, so values that agree after that
                        ' rounding raise no difference.
                        If propertyType.Equals(GetType(Double)) Then
                            existingValue = If(existingValue Is Nothing, 0, Prilelia.API.Types.Utils.NewRound(CDbl(existingValue), 8))
                            newValue = Prilelia.API.Types.Utils.NewRound(CDbl(newValue), 8)
                        End If
                        If existingValue <> newValue Then 'Don't fire a difference for a nullable date when existingValue is nothing and newValue is the zero OA date
                            If Not ((propInf.PropertyType.Equals(GetType(Date?)) OrElse propInf.PropertyType.Equals(GetType(DateTime?))) AndAlso existingValue Is Nothing AndAlso newValue = Date.FromOADate(0)) Then
                                differenceFoundFunc.Invoke()
                            End If

                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reflection write onto the new DTO, so the property must have a setter.
        ''' </summary>
        Protected Overridable Sub MergeValue(Of T)(propInf As PropertyInfo, dtoNew As T, existingValue As Object)
            propInf.SetValue(dtoNew, existingValue, Nothing)

        End Sub
        ''' <summary>
        ''' The default path appends the property name to the given stack in place and records a
        ''' Different item.
        ''' </summary>
        Protected Overridable Sub DifferentValueFound(existingValue As Object, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            If DifferentValueAction IsNot Nothing Then
                DifferentValueAction.Invoke(existingValue, newValue, propAttrInf, tempObjStack, diffList)
            Else
                tempObjStack.Add(propAttrInf.PropInfo.Name)
                DifferenceFound(DTODifferenceType.Different, existingValue, newValue, propAttrInf, tempObjStack, diffList)
            End If
        End Sub
        ''' <summary>
        ''' Has no delegate hook; the item carries the existing value with a new value of Nothing.
        ''' </summary>
        Protected Overridable Sub MissingValueFound(existingValue As Object, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            tempObjStack.Add(propAttrInf.PropInfo.Name)
            DifferenceFound(DTODifferenceType.Missing, existingValue, newValue, propAttrInf, tempObjStack, diffList)
        End Sub
        ''' <summary>
        ''' Logged with the Missing type into whichever list is passed, MergedItems when called from
        ''' CompareProperty, and still counted in _differencesCount.
        ''' </summary>
        Protected Overridable Sub MergedValueFound(existingValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            tempObjStack.Add(propAttrInf.PropInfo.Name)
            DifferenceFound(DTODifferenceType.Missing, existingValue, Nothing, propAttrInf, tempObjStack, diffList)
        End Sub
        ''' <summary>
        ''' Ignored items are counted but never reach the list, so they also cannot trigger
        ''' StopOnFirstDifference.
        ''' </summary>
        Protected Overridable Sub DifferenceFound(differenceType As DTODifferenceType, existingValue As Object, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            If IgnoreProperties IsNot Nothing AndAlso IgnoreProperties.Contains(propAttrInf.PropInfo.Name) Then
                _differencesIgnored += 1
            Else
                ProcessDifferenceFound(differenceType, existingValue, newValue, propAttrInf, tempObjStack, diffList)
            End If
        End Sub

        ''' <summary>
        ''' The single place where result items are created and counted, so an override here sees
        ''' every recorded finding.
        ''' </summary>
        Protected Overridable Sub ProcessDifferenceFound(differenceType As DTODifferenceType, existingValue As Object, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            Dim compResultItem As New DTOCompareResultItem(differenceType, existingValue, newValue, propAttrInf, tempObjStack)
            diffList.Add(compResultItem)
            _differencesCount += 1
        End Sub

        ''' <summary>
        ''' Different counts give one DifferentCount item, e.g. 3 existing against 2 new records (3,
        ''' 2) and no element is compared; equal non-zero counts are compared position by position.
        ''' </summary>
        Protected Overridable Sub CompareList(results As DTOCompareResults, dtoExisting As Object, dtoNew As Object, objectStack As List(Of String), propAttrInf As PropsAndAttributesDTO)
            If CompareListAction IsNot Nothing Then
                CompareListAction.Invoke(results, dtoExisting, dtoNew, objectStack, propAttrInf)
            Else
                Dim propInf As PropertyInfo = propAttrInf.PropInfo
                Dim existingList As ICollection
                Dim newList As ICollection
                existingList = CType(propInf.GetValue(dtoExisting, Nothing), ICollection)

                newList = CType(propInf.GetValue(dtoNew, Nothing), ICollection)
                ' An empty (Nothing) list counts as no elements, as in CompareArray.
                Dim existingCount As Integer = If(existingList Is Nothing, 0, existingList.Count)
                Dim newCount As Integer = If(newList Is Nothing, 0, newList.Count)
                If existingCount <> newCount Then
                    ' Appended to the caller's stack in place, so the name stays there after this
                    ' method returns.
                    objectStack.Add(propInf.Name)
                    DifferenceFound(DTODifferenceType.DifferentCount, existingCount, newCount, propAttrInf, objectStack, results.Differences)
                ElseIf existingCount > 0 Then
                    Dim i As Integer = 0
                    For Each dto As Object In existingList
                        If i < newList.Count Then
                            Dim foundDif As Boolean = False
                            ' The element segment is 1-based, e.g. "Items_1" for the first
                            ' element.
                            objectStack.Add(propInf.Name & "_" & (i + 1).ToString())
                            If dto.GetType.IsClass Then
                                ' Class elements recurse on this same stack; foundDif becomes True
                                ' only if the nested pass left extra entries on it, which the
                                ' in-place list handling does, since the other branches work on
                                ' copies.
                                Dim curCount = objectStack.Count
                                InternalCompareDTO(results, dto, newList(i), objectStack)
                                If objectStack.Count > curCount Then foundDif = True
                            Else
                                ' Value elements reuse ComparePropertyValues with the list
                                ' property, so its first type argument picks string or non-string
                                ' handling and merging does nothing; each callback pops the last
                                ' entry, by default the name appended by the Found method, keeping
                                ' the element segment.
                                ComparePropertyValues(dto, newList(i), propInf, Sub()
                                                                                    MissingValueFound(dto, newList(i), propAttrInf, objectStack, results.Differences)
                                                                                    foundDif = True
                                                                                    objectStack.RemoveAt(objectStack.Count - 1)
                                                                                End Sub,
                                             Sub()
                                                 DifferentValueFound(dto, newList(i), propAttrInf, objectStack, results.Differences)
                                                 foundDif = True
                                                 objectStack.RemoveAt(objectStack.Count - 1)
                                             End Sub,
                                             Sub()
                                             End Sub)
                            End If
                            ' With no difference the element segment is popped, so the next
                            ' element starts from the same base path.
                            If Not foundDif Then objectStack.RemoveAt(objectStack.Count - 1)
                        End If
                        i += 1
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Elements are IArrayElement items matched by ArrayOffset, not position: existing offsets
        ''' {1,2,3} against new {2,3,4} report offset 1 as missing, compare 2 and 3 recursively, and
        ''' report 4 as extra.
        ''' </summary>
        Protected Overridable Sub CompareArray(results As DTOCompareResults, dtoExisting As Object, dtoNew As Object, objectStack As List(Of String), propInfAttr As PropsAndAttributesDTO)

            If CompareArrayAction IsNot Nothing Then
                CompareArrayAction.Invoke(results, dtoExisting, dtoNew, objectStack, propInfAttr)
            Else
                Dim propInf As PropertyInfo = propInfAttr.PropInfo
                Dim A As IList = CType(propInf.GetValue(dtoExisting, Nothing), IList)
                Dim B As IList = CType(propInf.GetValue(dtoNew, Nothing), IList)
                ' The copy leaves the caller's stack untouched.
                Dim tempStack As New List(Of String)(objectStack)
                tempStack.Add(propInf.Name)
                ' With MergeData a new collection of the property's own type is built by passing
                ' the existing list to its constructor, and is set on dtoNew.
                If B Is Nothing AndAlso A IsNot Nothing AndAlso A.Count > 0 Then ' no given array so add one with existing values upcount
                    If MergeData Then
                        B = Nothing
                        B = CType(Activator.CreateInstance(propInf.PropertyType, New Object() {A}), IList)
                        propInf.SetValue(dtoNew, B, Nothing)
                    Else
                        DifferenceFound(DTODifferenceType.DifferentCount, A.Count, 0, propInfAttr, tempStack, results.Differences)
                    End If
                Else
                    ' Only a non-empty new array against a Nothing existing one is reported here;
                    ' a Nothing side facing a Nothing or empty side records nothing.
                    If B IsNot Nothing AndAlso B.Count > 0 AndAlso A Is Nothing Then
                        DifferenceFound(DTODifferenceType.DifferentCount, 0, B.Count, propInfAttr, tempStack, results.Differences)
                    Else

                        If B IsNot Nothing AndAlso A IsNot Nothing Then
                            Dim i As Integer = 0
                            For Each elem As IArrayElement In A
                                Dim foundNewElement As IArrayElement = Nothing
                                ' If several new elements share the offset, the last match is
                                ' kept.
                                For Each arrElem In From arrElem1 In B.Cast(Of Object).Select(Function(arrElem1) CType(arrElem1, IArrayElement)) Where arrElem1.ArrayOffset = elem.ArrayOffset
                                    foundNewElement = arrElem
                                Next
                                If foundNewElement Is Nothing Then
                                    If MergeData Then
                                        ' The added element's offset exists in the existing array,
                                        ' so the reverse pass below does not report it as extra.
                                        B.Add(elem)
                                    Else
                                        MissingElementFound(elem.ArrayOffset, propInfAttr, tempStack, results.Differences)
                                    End If
                                Else
                                    Dim tempStack2 As List(Of String) = tempStack
                                    ' "Line:" uses the 1-based position in the existing array, not
                                    ' the element's offset.
                                    Dim tempStack0 As List(Of String) = CreateTempStack(tempStack2, "Line:" & (i + 1).ToString())

                                    InternalCompareDTO(results, elem, foundNewElement, tempStack0)
                                End If

                                i += 1
                            Next
                            'Find extra elements in the new array
                            i = 0
                            ' Reverse pass: new elements whose offset has no match in the existing
                            ' array.
                            For Each elem As IArrayElement In B
                                Dim foundOldElement As IArrayElement = Nothing
                                For Each arrElem In From arrElem1 In A.Cast(Of Object).Select(Function(arrElem1) CType(arrElem1, IArrayElement)) Where arrElem1.ArrayOffset = elem.ArrayOffset
                                    foundOldElement = arrElem
                                Next
                                If foundOldElement Is Nothing Then
                                    ExtraNewArrayElement(elem, propInfAttr, tempStack, results.Differences)
                                End If
                                i += 1
                            Next
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' The path gains "Missing element:" plus the offset; the item carries the offset as
        ''' existing value and 0 as new.
        ''' </summary>
        Protected Overridable Sub MissingElementFound(arrayOffset As Integer, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            Dim tempList As List(Of String) = CreateTempStack(tempObjStack, "Missing element:" & arrayOffset)
            DifferenceFound(DTODifferenceType.ArrayElement, arrayOffset, 0, propAttrInf, tempList, diffList)
        End Sub

        ''' <summary>
        ''' Mirrors the missing case with 0 as existing and the offset as new value, but adds no
        ''' extra path segment.
        ''' </summary>
        Protected Overridable Sub ExtraNewArrayElement(newValue As IArrayElement, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
            DifferenceFound(DTODifferenceType.ArrayElement, 0, newValue.ArrayOffset, propAttrInf, tempObjStack, diffList)
        End Sub
        ''' <summary>
        ''' Returns a copy with one more entry, leaving the base stack unchanged.
        ''' </summary>
        Private Function CreateTempStack(baseStack As List(Of String), message1 As String) As List(Of String)
            Return New List(Of String)(baseStack) From {
                       message1
                   }
        End Function

        Public Sub New(mergeData As Boolean)
            Me.MergeData = mergeData
        End Sub
        Public Sub New(ignoreProperties As List(Of String))
            Me.IgnoreProperties = ignoreProperties
        End Sub
        Public Sub New(mergeData As Boolean, ignoreProperties As List(Of String))
            Me.MergeData = mergeData
            Me.IgnoreProperties = ignoreProperties
        End Sub


        ''' <summary>
        ''' Unset options stay False and Nothing, so unattributed properties are skipped, nothing is
        ''' merged and nothing is ignored.
        ''' </summary>
        Public Sub New()
        End Sub

#Region "Helper Methods"

        ''' <summary>
        ''' Produces one dotted path per item, in the same order as the items.
        ''' </summary>
        Public Shared Function CreateObjectList(sourceList As List(Of DTOCompareResultItem)) As List(Of String)
            Return sourceList.Select(Function(f) JoinedPropName(f)).ToList()
        End Function
        ''' <summary>
        ''' Skips ObjectStack(0) and joins the rest with dots, e.g. {"Order","Lines_2","Qty"} gives
        ''' "Lines_2.Qty"; a one-entry stack yields an empty string.
        ''' </summary>
        Private Shared Function JoinedPropName(item As DTOCompareResultItem) As String
            Dim newPropName As String = String.Empty
            With item
                For i As Integer = 1 To .ObjectStack.Count - 1

                    newPropName &= If(i > 1, ".", "") & .ObjectStack(i)
                Next

                Return newPropName
            End With
        End Function

#End Region

        ''' <summary>
        ''' Matches the parameters of CompareProperty, CompareList and CompareArray, so a hook gets
        ''' the same inputs as the method it replaces.
        ''' </summary>
        Public Delegate Sub ComparisonDelegate(results As DTOCompareResults, dtoExisting As Object, dtoNew As Object, objectStack As List(Of String), propInf As PropsAndAttributesDTO)
        ''' <summary>
        ''' Matches the parameters of DifferentValueFound, which invokes it in place of its default
        ''' recording.
        ''' </summary>
        Public Delegate Sub DifferentValueFoundDelegate(existingValue As Object, newValue As Object, propAttrInf As PropsAndAttributesDTO, tempObjStack As List(Of String), diffList As List(Of DTOCompareResultItem))
    End Class
End Namespace
