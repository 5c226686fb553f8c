' Browses one to four item types and copies the user's picks back from a starting Index, one row
' per item. DisplayBrowse rebuilds the form and Itemsources on each call. It then either takes a
' fast-entry shortcut, shows a no-data message, or shows the form and copies the picks on OK.
' InternalCheckCanBrowse provides the shortcut: a filter result of exactly one item is copied
' without the form. Each higher arity adds FilterRecord and CopyResult overloads and picks the
' filter from a source list's element type.
Imports Prilelia.Excelerator.[Shared].Forms

Namespace Prilelia.Excelerator.[Shared].BrowseCore
    Public MustInherit Class MultipleBrowseBase(Of T1)
        Inherits BrowseDataBase
        Implements IBrowseEvents

#Region " Events "
        ''' <summary>
        ''' Raised from SetDataSources with either the single ItemSource or the whole list from
        ''' GetData, so handlers must accept both shapes.
        ''' </summary>
        Public Event DataSourceSet(source As Object) Implements IBrowseEvents.DataSourceSet
        ''' <summary>
        ''' Raised once per copied row with its target index, only on the row-by-row path.
        ''' </summary>
        Public Event AfterCopyResult(index As Integer, item As Object) Implements IBrowseEvents.AfterCopyResult
#End Region

#Region " Abstract Methods "

        ''' <summary>
        ''' Returning Nothing makes SetDataSources fall back to the ItemSource property.
        ''' </summary>
        Protected MustOverride Function GetData() As List(Of IItemSource)
        ''' <summary>
        ''' Used by the fast-entry check: Nothing or more than one item opens the form, exactly one
        ''' item is copied directly, and an empty list moves on to other list types.
        ''' </summary>
        Protected MustOverride Function FilterRecord(value As String, checkValueInItems As IList(Of T1)) As IList
        Public MustOverride Sub CopyResult(useIndex As Integer, resultSet As T1)

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Multi-selection stays off unless a derived class turns it on; the form also needs
        ''' UseMultiSelection and no fast entry.
        ''' </summary>
        Protected Sub New()
            IsMultiSelectionAllowed = False
        End Sub

#End Region

#Region " Delegates "

        ''' <summary>
        ''' When set, selections go to this delegate with Index as the start instead of through
        ''' CopyResult per row, at the one- and two-type arities.
        ''' </summary>
        Public Delegate Sub OnSelectedMethodDelegate(selectedItems As List(Of T1), startIndex As Integer)
        Public Property OnSelectedMethodToInvoke As OnSelectedMethodDelegate

#End Region

#Region " Properties "

        Protected Property IsMultiSelectionAllowed As Boolean

        Public ReadOnly Property ColumnFactoryT1 As New ColumnFactory(Of T1)

        Public Property ItemSource As ItemSource(Of T1)

#End Region

#Region " Methods "

        ''' <summary>
        ''' Order matters: factory, empty source list, ConfigureBrowse, SetDataSources, then the
        ''' shortcut, the no-data check, or the form followed by copying.
        ''' </summary>
        Public Overrides Sub DisplayBrowse()
            ' A factory assigned before the call is kept; one is created only when none exists.
            If BrowseFormFactory Is Nothing Then
                BrowseFormFactory = New BrowseFormFactory
            End If
            BrowseForm = Nothing
            BrowseForm = BrowseFormFactory.CreateBrowseForm

            ' SetDataSources only appends, so clearing here keeps sources from piling up across
            ' repeated calls.
            Itemsources.Clear()
            ConfigureBrowse()
            SetDataSources()

            ' Blank fast entry shows and copies nothing; a check returning False has already
            ' copied its single match.
            If IsFastEntry Then
                If String.IsNullOrWhiteSpace(EnteredValue) OrElse
                        Not InternalCheckCanBrowse() Then
                    BrowseForm = Nothing
                    Exit Sub
                End If
            End If

            ' The first source's caption becomes the title only when nothing earlier set one.
            If (String.IsNullOrWhiteSpace(BrowseForm.Title)) AndAlso
                    (Itemsources.Count > 0) Then
                BrowseForm.Title = Itemsources(0).Caption
            End If
            BrowseForm.FilterTextSearch = EnteredValue
            BrowseForm.SetDataSource(Itemsources)

            ' One non-empty source is enough: with sources of 0 and 3 items the form is shown, and
            ' with all at 0 the no-data message ends the call without copying.
            Dim hasData As Boolean = False
            For Each itemSource In Itemsources
                If itemSource.Items.Count > 0 Then
                    hasData = True
                End If
            Next
            If Not hasData Then
                BrowseForm.DisplayNoData()
                Exit Sub
            End If

            ' Fast entry always forces single selection, whatever the two flags say.
            BrowseForm.IsMultiSelectionAllowed = (Not IsFastEntry) AndAlso IsMultiSelectionAllowed AndAlso
            UseMultiSelection
            BrowseForm.Display()

            If BrowseForm.IsOK Then
                InternalCopyResults()
            End If
        End Sub

        ''' <summary>
        ''' Returns True when the form should be shown and False when a single match was already
        ''' copied. Sources whose list type already gave zero matches are skipped, so of two List(Of
        ''' T1) sources only the first is filtered when it finds nothing.
        ''' </summary>
        Protected Overridable Function _
            InternalCheckCanBrowse() As Boolean
            Dim processedItems As New List(Of String)
            For Each itemSrc In Itemsources
                If Not processedItems.Contains(itemSrc.Items.GetType.ToString) Then
                    Dim checkValueInItems = FilterRecord(EnteredValue, itemSrc.Items)
                    ' A filter returning Nothing opts out of the shortcut, and the form opens.
                    If checkValueInItems Is Nothing Then
                        Return True
                    End If
                    Select Case checkValueInItems.Count
                        ' Exactly one match: the source is marked confirmed and the item selected,
                        ' so InternalCopyResults copies it as if it had been picked in the form.
                        Case 1
                            itemSrc.IsOk = True
                            itemSrc.SelectedData.Add(checkValueInItems(0))
                            InternalCopyResults()
                            Return False
                        Case Is > 1
                            Return True
                        Case Else
                            ' Zero matches: remember the list type and try the remaining sources.
                            processedItems.Add(itemSrc.Items.GetType.ToString)
                    End Select
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' SelectedData is cleared on each source added, so picks from an earlier call do not carry
        ''' over.
        ''' </summary>
        Protected Overrides Sub SetDataSources()
            Dim data As List(Of IItemSource) = GetData()

            If data Is Nothing Then
                If ItemSource Is Nothing Then
                    Throw New Exception("Item source required.")
                End If
                ItemSource.SelectedData.Clear()
                Itemsources.Add(ItemSource)
                RaiseEvent DataSourceSet(ItemSource)
            Else
                ' Here the event fires before the sources are added, while the single-source
                ' branch fires after adding.
                RaiseEvent DataSourceSet(data)
                For Each itemSource In data
                    itemSource.SelectedData.Clear()
                    Itemsources.Add(itemSource)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Shared by the form's OK path and the fast-entry single-match path; only sources with
        ''' IsOk contribute.
        ''' </summary>
        Protected Overridable Sub InternalCopyResults()
            If OnSelectedMethodToInvoke IsNot Nothing Then
                ' The delegate receives the T1 selections of every confirmed source, and
                ' AfterCopyResult is not raised.
                Dim selectedItems As New List(Of T1)
                For Each data In Itemsources
                    If data.IsOk Then
                        For Each s In data.SelectedData
                            If TypeOf s Is T1 Then selectedItems.Add(DirectCast(s, T1))
                        Next
                    End If
                Next
                OnSelectedMethodToInvoke.Invoke(selectedItems, Index)
            Else
                ' Rows are numbered consecutively from Index across all confirmed sources: Index 5
                ' with two picks in A, B unconfirmed and one pick in C copies to 5, 6 and 7.
                Dim currentIndex = Index
                For Each data In Itemsources
                    If data.IsOk Then
                        For Each s In data.SelectedData
                            ' Each confirmed item goes through CopyResult and then AfterCopyResult
                            ' before the index advances.
                            CopyResult(currentIndex, s)
                            RaiseAfterCopyResultSet(currentIndex, s)
                            currentIndex += 1
                        Next
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Empty overridable hook, called after the source list is cleared and before
        ''' SetDataSources.
        ''' </summary>
        Protected Overrides Sub ConfigureBrowse()
        End Sub

#Region " Helpers "
        ''' <summary>
        ''' An event can only be raised by its declaring class, so the derived arities raise
        ''' AfterCopyResult through this helper.
        ''' </summary>
        Protected Sub RaiseAfterCopyResultSet(ByVal rowIndex As Integer, ByVal item As Object)
            RaiseEvent AfterCopyResult(rowIndex, item)
        End Sub
#End Region

#End Region

    End Class

    ''' <summary>
    ''' Adds a second item type; each source's list element type selects which FilterRecord overload
    ''' handles it.
    ''' </summary>
    Public MustInherit Class MultipleBrowseBase(Of T1, T2)
        Inherits MultipleBrowseBase(Of T1)

        Public MustOverride Overloads Sub CopyResult(useIndex As Integer, resultSet As T2)
        Protected MustOverride Overloads Function FilterRecord(value As String, checkValueInItems As IList(Of T2)) As IList

        Public ReadOnly Property ColumnFactoryT2 As New ColumnFactory(Of T2)

        ''' <summary>
        ''' Same flow as the single-type check, except the filter is chosen from the first generic
        ''' argument of the list's runtime type. Any list that is not of T1 is cast to IList(Of T2),
        ''' and the cast throws for an unrelated list.
        ''' </summary>
        Protected Overrides Function InternalCheckCanBrowse() As Boolean
            Dim processedItems As New List(Of String)
            For Each itemSrc In Itemsources
                If Not processedItems.Contains(itemSrc.Items.GetType.ToString) Then
                    Dim checkValueInItems As Object
                    If itemSrc.Items.GetType.GetGenericArguments()(0) Is GetType(T1) Then
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T1)))
                    Else
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T2)))
                    End If
                    If checkValueInItems Is Nothing Then
                        Return True
                    End If
                    Select Case checkValueInItems.Count
                        Case 1
                            itemSrc.IsOk = True
                            itemSrc.SelectedData.Add(checkValueInItems(0))
                            InternalCopyResults()
                            Return False
                        Case Is > 1
                            Return True
                        Case Else
                            processedItems.Add(itemSrc.Items.GetType.ToString)
                    End Select
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' When OnSelectedMethodToInvoke is set the base version is used; otherwise rows are
        ''' copied and AfterCopyResult is raised, as in the T3 and T4 versions.
        ''' </summary>
        Protected Overrides Sub InternalCopyResults()
            ' With a delegate set, only T1 items reach it, and T2 picks in confirmed sources are
            ' left out of the list.
            If OnSelectedMethodToInvoke IsNot Nothing Then
                MyBase.InternalCopyResults()
                Exit Sub
            End If
            Dim currentIndex = Index
            For Each data In Itemsources
                If data.IsOk Then
                    For Each s In data.SelectedData
                        ' Here s is Object and two overloads apply, so the call is resolved at run
                        ' time by the item's actual type.
                        CopyResult(currentIndex, s)
                        RaiseAfterCopyResultSet(currentIndex, s)
                        currentIndex += 1
                    Next
                End If
            Next
        End Sub

    End Class

    Public MustInherit Class MultipleBrowseBase(Of T1, T2, T3)
        Inherits MultipleBrowseBase(Of T1, T2)

        Public MustOverride Overloads Sub CopyResult(useIndex As Integer, resultSet As T3)
        Protected MustOverride Overloads Function FilterRecord(value As String, checkValueInItems As IList(Of T3)) As IList

        Public ReadOnly Property ColumnFactoryT3 As New ColumnFactory(Of T3)

        ''' <summary>
        ''' At this arity OnSelectedMethodToInvoke is not consulted: every confirmed item is copied
        ''' by row and raises AfterCopyResult.
        ''' </summary>
        Protected Overrides Sub InternalCopyResults()
            Dim currentIndex = Index
            For Each data In Itemsources
                If data.IsOk Then
                    For Each s In data.SelectedData
                        CopyResult(currentIndex, s)
                        RaiseAfterCopyResultSet(currentIndex, s)
                        currentIndex += 1
                    Next
                End If
            Next
        End Sub

        Protected Overrides Function InternalCheckCanBrowse() As Boolean
            Dim processedItems As New List(Of String)
            For Each itemSrc In Itemsources
                If Not processedItems.Contains(itemSrc.Items.GetType.ToString) Then
                    Dim checkValueInItems As Object
                    If itemSrc.Items.GetType.GetGenericArguments()(0) Is GetType(T1) Then
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T1)))
                    ElseIf itemSrc.Items.GetType.GetGenericArguments()(0) Is GetType(T2) Then
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T2)))
                    Else
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T3)))
                    End If

                    If checkValueInItems Is Nothing Then
                        Return True
                    End If

                    Select Case checkValueInItems.Count
                        Case 1
                            itemSrc.IsOk = True
                            itemSrc.SelectedData.Add(checkValueInItems(0))
                            InternalCopyResults()
                            Return False
                        Case Is > 1
                            Return True
                        Case Else
                            processedItems.Add(itemSrc.Items.GetType.ToString)
                    End Select
                End If
            Next
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Adds a fourth item type; dispatch and copying follow the three-type version with one more
    ''' branch.
    ''' </summary>
    Public MustInherit Class MultipleBrowseBase(Of T1, T2, T3, T4)
        Inherits MultipleBrowseBase(Of T1, T2, T3)

        Public MustOverride Overloads Sub CopyResult(useIndex As Integer, resultSet As T4)
        Protected MustOverride Overloads Function FilterRecord(value As String, checkValueInItems As IList(Of T4)) As IList

        Public ReadOnly Property ColumnFactoryT4 As New ColumnFactory(Of T4)

        Protected Overrides Sub InternalCopyResults()
            Dim currentIndex = Index
            For Each data In Itemsources
                If data.IsOk Then
                    For Each s In data.SelectedData
                        CopyResult(currentIndex, s)
                        RaiseAfterCopyResultSet(currentIndex, s)
                        currentIndex += 1
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' A list whose element type is none of T1 to T3 falls to the T4 branch, including lists of
        ''' unrelated types, which then fail the cast.
        ''' </summary>
        Protected Overrides Function InternalCheckCanBrowse() As Boolean
            Dim processedItems As New List(Of String)
            For Each itemSrc In Itemsources
                If Not processedItems.Contains(itemSrc.Items.GetType.ToString) Then
                    Dim checkValueInItems As Object
                    If itemSrc.Items.GetType.GetGenericArguments()(0) Is GetType(T1) Then
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T1)))
                    ElseIf itemSrc.Items.GetType.GetGenericArguments()(0) Is GetType(T2) Then
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T2)))
                    ElseIf itemSrc.Items.GetType.GetGenericArguments()(0) Is GetType(T3) Then
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T3)))
                    Else
                        checkValueInItems = FilterRecord(EnteredValue, DirectCast(itemSrc.Items, IList(Of T4)))
                    End If

                    If checkValueInItems Is Nothing Then
                        Return True
                    End If

                    Select Case checkValueInItems.Count
                        Case 1
                            itemSrc.IsOk = True
                            itemSrc.SelectedData.Add(checkValueInItems(0))
                            InternalCopyResults()
                            Return False
                        Case Is > 1
                            Return True
                        Case Else
                            processedItems.Add(itemSrc.Items.GetType.ToString)
                    End Select
                End If
            Next
            Return True
        End Function
    End Class

End Namespace
