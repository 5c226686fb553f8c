' Runs a single-column picker. DisplayBrowse loads rows through the subclass's GetData and runs
' ConfigureBrowse once per instance. It then tries to resolve the entered value to one row, and
' either writes that row straight back under fast entry or opens a browse form and copies what the
' user selects. SupportsV2FilterAnticipation chooses the matching path: GetLikelyFilterEffect or
' FilterRecord. Copying goes through InternalCopyResults, which hands the rows to
' OnSelectedMethodToInvoke when it is set and otherwise writes each row's PrimaryColumnValue down
' consecutive lines from Index. ItemSource holds the loaded items and the selection, which the
' form and the copy step share.
Imports Prilelia.Excelerator.[Shared].Forms
Imports Prilelia.Excelerator.[Shared].Interfaces
Imports Prilelia.Excelerator.[Shared].BrowseCore


Namespace Prilelia.Excelerator.[Shared].BrowseCore

    Public MustInherit Class SimpleBrowseBase(Of T)
        Inherits BrowseDataBase
        Implements IBrowseEvents

        Public Event DataSourceSet(ByVal source As Object) Implements IBrowseEvents.DataSourceSet
        Public Event AfterCopyResult(rowIndex As Integer, item As Object) Implements IBrowseEvents.AfterCopyResult

        Public ReadOnly Property ColumnFactory As New ColumnFactory(Of T)

        ''' <summary>
        ''' Hook for the non-anticipating match path. DisplayBrowse acts on the result only when it
        ''' holds exactly one row, and the default Nothing counts as no match.
        ''' </summary>
        Protected Overridable Function FilterRecord(ByVal value As String, ByVal checkValueInItems As IList(Of T)) As IList
            Return Nothing
        End Function


        ''' <summary>
        ''' Scans the items in order and remembers the last row whose PrimaryColumnValue contains
        ''' the trimmed value, ignoring case. It stops at the first exact match and returns that
        ''' row's index in rowFullyMatched. With rows "AB" and "ABC" and value "a", both rows
        ''' contain it and neither matches exactly, so matchedRow ends as Nothing. With value "ab",
        ''' row 0 matches exactly, giving matchedRow "AB" and index 0.
        ''' </summary>
        Protected Overridable Sub GetLikelyFilterEffect(ByVal value As String, ByVal checkValueInItems As IList(Of T), ByRef matchedRow As T, ByRef rowFullyMatched As Integer)
            matchedRow = Nothing
            rowFullyMatched = -1

            ' When the feature is off, both outputs keep their nothing-found defaults.
            If Not SupportsV2FilterAnticipation Then Exit Sub

            Dim valueCount As Integer = 0
            Dim valueToMatch = value.Trim
            Dim index = -1
            For Each anItem In checkValueInItems
                index += 1
                If PrimaryColumnValue(anItem) IsNot Nothing Then
                    If PrimaryColumnValue(anItem).IndexOf(valueToMatch, StringComparison.OrdinalIgnoreCase) >= 0 Then
                        matchedRow = anItem
                        valueCount += 1
                    End If
                    If String.Equals(PrimaryColumnValue(anItem), valueToMatch, StringComparison.OrdinalIgnoreCase) Then
                        rowFullyMatched = index
                        matchedRow = anItem
                        Exit For
                    End If
                End If
            Next
            ' Several partial hits without an exact one are ambiguous, so no row is offered.
            If valueCount > 1 And rowFullyMatched <= 0 Then matchedRow = Nothing ' too many anyway

        End Sub


        Protected Overridable Property IsMultiSelectionAllowed As Boolean = False
        Protected Overridable ReadOnly Property OverrideWidth As Integer
            Get
                Return 0
            End Get
        End Property
        Protected Overridable ReadOnly Property OverrideHeight As Integer
            Get
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Decides whether DisplayBrowse calls GetLikelyFilterEffect or FilterRecord, and it also
        ''' gates GetLikelyFilterEffect itself.
        ''' </summary>
        Protected Overridable ReadOnly Property SupportsV2FilterAnticipation As Boolean = False

        ''' <summary>
        ''' When set, this receives the selected rows and Index in place of the default cell
        ''' writing.
        ''' </summary>
        Public Property OnSelectedMethodToInvoke As MultipleBrowseBase(Of T).OnSelectedMethodDelegate

        Protected Overridable Function PrimaryColumnValue(ByVal dto As T) As String
            Return Nothing
        End Function

        Public Property ItemSource As ItemSource(Of T)

        ''' <summary>
        ''' ConfigureBrowse runs only on an instance's first DisplayBrowse, while the data is
        ''' reloaded every time.
        ''' </summary>
        Private _configurationDone As Boolean = False

        Protected _browseForm As IBrowseForm

        Public Overrides Sub DisplayBrowse()
            ' Cleared so that GetBrowseForm builds a fresh form from the factory on each display.
            _browseForm = Nothing
            If ItemSource Is Nothing Then ItemSource = New ItemSource(Of T)
            Me.SetDataSources()

            If Not _configurationDone Then
                Me.ConfigureBrowse()
                _configurationDone = True
            End If

            Dim selectedItems = ItemSource.SelectedData
            ' Selections left over from a previous display must not be copied again.
            selectedItems.Clear()

            Dim rowFullyMatched As Integer = -1
            Dim matchedRow As T = Nothing
            If Not String.IsNullOrWhiteSpace(EnteredValue) Then
                If SupportsV2FilterAnticipation Then
                    GetLikelyFilterEffect(EnteredValue, ItemSource.Items, matchedRow, rowFullyMatched)
                Else
                    Dim matchingRows = FilterRecord(EnteredValue, ItemSource.Items)
                    If matchingRows IsNot Nothing Then
                        If matchingRows.Count = 1 Then
                            matchedRow = CType(matchingRows(0), T)
                        End If
                    End If
                End If

            End If

            ' Under fast entry, a resolved row skips the form entirely and is written at once.
            If IsFastEntry And Not matchedRow Is Nothing Then
                InternalCopyResults(New List(Of T) From {matchedRow})
                Exit Sub
            End If

            ' An exact match is shown by preselecting its row further down rather than by
            ' filtering, so the form opens unfiltered.
            If DontFilterIfOneFound Then
                If rowFullyMatched >= 0 Then
                    EnteredValue = "" ' remove the value !!!
                End If
            End If


            Me.CreateBrowseForm()

            ' When both lists are empty there is nothing to pick, so the form shows its no-data
            ' state and nothing is copied.
            If ItemSource.SourceData.Count = 0 AndAlso ItemSource.SelectedData?.Count = 0 Then
                Me.BrowseForm.DisplayNoData()
                Exit Sub
            End If

            If rowFullyMatched >= 0 Then Me.BrowseForm.SelectedIndex = rowFullyMatched
            Me.BrowseForm.Display()

            ' Only an accepted form copies anything; a cancelled one leaves the sheet untouched.
            If Me.BrowseForm.IsOK Then Me.InternalCopyResults()

        End Sub

        Protected Overridable Sub CreateBrowseForm()
            Me.BrowseForm = Me.GetBrowseForm()
            Me.BrowseForm.FilterTextSearch = Me.EnteredValue
            Me.BrowseForm.Title = ItemSource.Caption
            Me.BrowseForm.SetDataSource(ItemSource)
            ' Multi-selection needs all three conditions: no fast entry, the subclass allowing it
            ' and the user option turned on.
            Me.BrowseForm.IsMultiSelectionAllowed = (Not Me.IsFastEntry AndAlso Me.IsMultiSelectionAllowed AndAlso Me.UseMultiSelection)
            Me.BrowseForm.OverrideWidth = OverrideWidth
            Me.BrowseForm.OverrideHeight = OverrideHeight
        End Sub

        Protected Overridable Function GetBrowseForm() As IBrowseForm
            If _browseForm Is Nothing Then
                ' The factory is created on first use, with the default implementation.
                If Me.BrowseFormFactory Is Nothing Then Me.BrowseFormFactory = New BrowseFormFactory
                Return Me.BrowseFormFactory.CreateBrowseForm()
            Else
                Return Me._browseForm
            End If
        End Function

        Protected Overridable Sub InternalCopyResults()
            InternalCopyResults(ItemSource.SelectedData)

        End Sub

        ' this will copy to the current source sheet and column
        Protected Overridable Sub InternalCopyResults(selectedData As IList(Of T))
            ' The delegate takes over completely, so no per-row CopyResults calls run and no cells
            ' are written.
            If OnSelectedMethodToInvoke IsNot Nothing Then
                OnSelectedMethodToInvoke.Invoke(selectedData, Me.Index)
                Exit Sub
            End If

            Dim lineIndex As Integer = 0
            For Each result In selectedData
                Me.CopyResults(Me.Index + lineIndex, result)
                lineIndex += 1
            Next

        End Sub

        Protected Overridable Sub CopyResults(ByVal lineIndex As Integer, ByVal resultSet As T)
            ' Writes the primary column text into the column named by the current range.
            PutValue(lineIndex, Me.CurrentRange.RangeName, PrimaryColumnValue(resultSet))
        End Sub

        Protected MustOverride Function GetData() As IList(Of T)

        Protected Overrides Sub SetDataSources()

            PublishMessage("Loading data")
            ' The message is hidden even if GetData throws, and the exception still propagates.
            ' DataSourceSet is raised only after a successful load.
            Try
                ItemSource.Items = GetData()
            Catch ex As Exception
                Throw
            Finally
                Me.HidePublishMessage()
            End Try

            RaiseEvent DataSourceSet(ItemSource)

        End Sub

        Protected Overrides Sub ConfigureBrowse()

        End Sub

        ''' <summary>
        ''' Lets subclasses raise AfterCopyResult from their own copy code, because an event can
        ''' only be raised in its declaring class.
        ''' </summary>
        Protected Sub RaiseAfterCopyResultSet(ByVal rowIndex As Integer, ByVal item As T)
            RaiseEvent AfterCopyResult(rowIndex, item)
        End Sub

    End Class

End Namespace
