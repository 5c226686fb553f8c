Imports System.IO
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Designer
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Logging

Namespace Prilelia.Excelerator.SpreadsheetInterface
    ''' <summary>
    ''' Provides the shared spreadsheet logic behind ISpreadsheetAPI and the designer members it
    ''' also implements. Concrete subclasses supply the sheet-level operations through the
    ''' MustOverride members. The base class combines them into range validation, renaming after a
    ''' version change, detection of unused defined names, detail-range resizing, heading selection
    ''' and cell focus movement. ExcelMetaData, SpreadsheetIO, SpreadsheetIOAPI, RangeGroupStatus
    ''' and RangeNames must all be assigned before these methods run. RangeGroupStatus is the shared
    ''' state: it holds each range's presence and size, plus the ValidationErrors list that
    ''' ValidateRanges clears and refills on every call.
    ''' </summary>
    Public MustInherit Class SpreadsheetAPIBase
        Implements ISpreadsheetAPI

        Public Delegate Sub RangeAddTooltipErrorDelegate(ByRef iStage As Short)
        Public Delegate Sub RangeAddValidationErrorDelegate()
        Public Delegate Sub Rebind()

        Public Property ExcelMetaData As ExcelMetaData
        Public Property SpreadsheetIO As ISpreadsheetIO
        Public Property SpreadsheetIOAPI As SpreadsheetIOAPI
        Public Property RangeGroupStatus As IRangeGroupStatus
        Public Property RangeNames As IRangeNames

        Public Event ValueEnteredEvent As ISpreadsheetAPI.ValueEnteredEventEventHandler Implements ISpreadsheetAPI.ValueEnteredEvent

        Public Property RebindRange As Rebind Implements ISpreadsheetAPI.RebindRange
        Public Property RangeAddValidationErrorHandler As RangeAddValidationErrorDelegate Implements ISpreadsheetAPI.RangeAddValidationErrorHandler
        Public Property RangeAddTooltipErrorHandler As RangeAddTooltipErrorDelegate Implements ISpreadsheetAPI.RangeAddTooltipErrorHandler

        Protected MustOverride Sub ValidateRange(rngAtt As RangeStatus)
        Public MustOverride Sub CorrectRangeNames() Implements ISpreadsheetAPI.CorrectRangeNames
        Public MustOverride Sub GetEnteredCompany(ByRef company As String) Implements ISpreadsheetAPI.GetEnteredCompany
        Public MustOverride Sub StartFastEntry() Implements ISpreadsheetAPI.StartFastEntry
        Public MustOverride Sub StopFastEntry() Implements ISpreadsheetAPI.StopFastEntry
        Public MustOverride Function UndefinedRangeExist(propertyName As String) As Boolean Implements ISpreadsheetAPI.UndefinedRangeExist
        Public MustOverride Sub CopySheet(newSheetName As String) Implements ISpreadsheetAPI.CopySheet
        Public MustOverride Sub RenameSheet(newName As String) Implements ISpreadsheetAPI.RenameSheet
        Protected MustOverride ReadOnly Property SheetName As String
        Public MustOverride Sub SaveToRangeDefinition(fileName As String) Implements ISpreadsheetDesignerAPI.SaveToRangeDefinition
        Public MustOverride Function LoadRangeDefinition(fileName As String, extendedAttributes As ExtendedRangeAttributes) As Boolean Implements ISpreadsheetDesignerAPI.LoadRangeDefinition
        Public MustOverride Function AddSelectedRangeToSpreadsheet(excelRangeMetaData As ExcelMetaDataField, rowsToAdd As Integer, defaultExtendedAttributes As ExtendedRangeAttributes) As RangeDetailsDTO Implements ISpreadsheetDesignerAPI.AddSelectedRangeToSpreadsheet
        Public MustOverride ReadOnly Property CheckFastEntry As Boolean Implements ISpreadsheetAPI.CheckFastEntry
        Protected MustOverride Sub UpdateRangeName(sheetNameToUse As String, currentRangeName As String, rangeNameToUse As String)
        Public MustOverride Function CreateWorksheet(afterWorkseeht As String, worksheetName As String) As Boolean Implements ISpreadsheetAPI.CreateWorksheet
        Public MustOverride Sub DeleteRange(rangeName As String, extendedAttributes As ExtendedRangeAttributes) Implements ISpreadsheetAPI.DeleteRange
        Public MustOverride Function ActiveSheetTotalRows() As Integer Implements ISpreadsheetDesignerAPI.ActiveSheetTotalRows
        Public MustOverride Sub AddMarkerToWorkbook(marker As String) Implements ISpreadsheetDesignerAPI.AddMarkerToWorkbook
        Public MustOverride Sub DeleteMarkerFromWorkbook(marker As String) Implements ISpreadsheetDesignerAPI.DeleteMarkerFromWorkbook
        Public MustOverride Sub CopyWorkbook(fullPath As String) Implements ISpreadsheetAPI.CopyWorkbook
        Protected MustOverride Function GetFileExtention() As String
        Public MustOverride Function DateFormat() As String Implements ISpreadsheetAPI.DateFormat
        Public MustOverride Function GetUndefinedStringRangeValue(propertyName As String, index As Integer) As String Implements ISpreadsheetAPI.GetUndefinedStringRangeValue
        Public MustOverride Sub ClearCurrentRow() Implements ISpreadsheetAPI.ClearCurrentRow
        Public MustOverride Function IsMarkerAdded(component As String) As Boolean Implements ISpreadsheetDesignerAPI.IsMarkerAdded
        Protected MustOverride Sub ResizeDetailRange(excelMeta As ExcelMetaDataField, newSize As Integer, extendedAttributes As ExtendedRangeAttributes)
        Public MustOverride Sub SelectLineOnSheet(offset As Integer) Implements ISpreadsheetAPI.SelectLineOnSheet
        Public MustOverride Function SelectRange(propertyName As PropertyName) As RangeDetailsDTO Implements ISpreadsheetDesignerAPI.SelectRange
        Public MustOverride Sub SuspendFastEntry() Implements ISpreadsheetAPI.SuspendFastEntry
        Public MustOverride Sub ResumeFastEntry() Implements ISpreadsheetAPI.ResumeFastEntry
        Protected MustOverride Function MoveCellDirection(rows As Integer, columns As Integer) As Boolean
        Public MustOverride Function IsEditing() As Boolean Implements ISpreadsheetAPI.IsEditing

        ''' <summary>
        ''' Lets subclasses publish ValueEnteredEvent, because in VB only the declaring class can
        ''' use RaiseEvent on an event.
        ''' </summary>
        Protected Sub RaiseValueEnteredEvent(enteredValue As String)
            RaiseEvent ValueEnteredEvent(enteredValue)
        End Sub

        ''' <summary>
        ''' Renames defined names that still carry a previous-version range name so they use the
        ''' property's current full name. Metadata and workbook names are kept in step, and range
        ''' statuses are refreshed once at the end.
        ''' </summary>
        Public Overridable Sub UpdateRangeVersion() Implements ISpreadsheetDesignerAPI.UpdateRangeVersion
            ' Does nothing when the spreadsheet IO is not in a valid state, so no names or
            ' metadata are touched.
            If Not SpreadsheetIO.ValidState Then
                Return
            End If

            ' Uses the prefix of the sheet currently open in SpreadsheetIO, so only that sheet's
            ' prefix is stripped before matching.
            Dim multiTabPrefix As String = ExcelRangeNames.MultiTabSheetPrefix(SpreadsheetIO.SheetName)

            Dim names = SpreadsheetIO.DefinedNameList()
            For Each name As String In names
                Dim unprefixedName = name
                ' IndexOf returning 0 means the defined name begins with the prefix. Only then is
                ' the prefix removed, so the bare name can be compared with metadata.
                If unprefixedName.IndexOf(multiTabPrefix, 0) = 0 Then
                    unprefixedName = unprefixedName.Replace(multiTabPrefix, String.Empty)
                End If

                ' Matches on either the old ExcelData range name or the previous full range name.
                ' When several metadata items match, only the first one is used below.
                Dim rangeProperty =
                        From item In ExcelMetaData
                        Where item.ExcelData.PreviousVersionRangeName = unprefixedName OrElse item.PreviousFullRangeNameToUse = unprefixedName

                If rangeProperty.Count > 0 Then
                    ' Updates the metadata's RangeName before renaming the workbook name, so both
                    ' refer to the same full name. The prefix is passed as the sheet name to use,
                    ' which puts it back on the renamed range.
                    rangeProperty(0).RangeName = rangeProperty(0).PropertyName.FullName()
                    UpdateRangeName(multiTabPrefix, name, rangeProperty(0).PropertyName.FullName())
                End If
            Next
            ' Status is rebuilt after the loop rather than per rename, so each rename is seen only
            ' in this single refresh.
            RangeGroupStatus.UpdateRangeStatus(False)
        End Sub

        ''' <summary>
        ''' Reports two kinds of defined names. The first kind ends with a metadata RangeName but
        ''' whose leftover part is not any sheet's multi-tab prefix. The second kind is any name
        ''' SpreadsheetIO reports as not a valid range. For example, prefix P plus range R is kept,
        ''' while X plus R with X not a prefix is reported.
        ''' </summary>
        Public Function GetUnusedRanges() As List(Of String) Implements ISpreadsheetAPI.GetUnusedRanges
            Dim unusedRanges As New List(Of String)()
            Dim sheets = SpreadsheetIO.GetSheetsName()
            Dim multiTabPrefixes As List(Of String) =
                    sheets.Select(Function(sName) ExcelRangeNames.MultiTabSheetPrefix(sName)).ToList()

            Dim actualName As String
            Dim rangeNameToUse As String = String.Empty
            ' Each defined name is checked against every metadata item. A name that ends with no
            ' RangeName at all never sets suffixMatched, so only the validity test can report it.
            For Each definedName In SpreadsheetIO.DefinedNameList()
                Dim foundMatchingRange = False
                Dim suffixMatched = False
                For Each emd In ExcelMetaData
                    If definedName.EndsWith(emd.RangeName) Then
                        rangeNameToUse = emd.RangeName
                        foundMatchingRange = True
                    End If
                    ' A suffix match counts only when removing the range name leaves exactly a
                    ' known sheet prefix. That case stops the search with foundMatchingRange still
                    ' True, which keeps the name off the list.
                    If foundMatchingRange Then
                        actualName = Replace(definedName, rangeNameToUse, "")
                        If multiTabPrefixes.Contains(actualName) Then
                            Exit For
                        Else
                            ' Records that some suffix matched without a valid prefix. The found
                            ' flag is reset so a later metadata item can still produce a proper
                            ' prefix match.
                            suffixMatched = True
                            foundMatchingRange = False
                        End If
                    End If
                Next
                If suffixMatched AndAlso Not foundMatchingRange Then
                    unusedRanges.Add(definedName)
                End If

                ' The Contains check stops a name that was already reported by the suffix test
                ' from being added twice.
                If Not SpreadsheetIO.IsValidRange(definedName) AndAlso Not unusedRanges.Contains(definedName) Then
                    unusedRanges.Add(definedName)
                End If
            Next
            Return unusedRanges
        End Function

        ''' <summary>
        ''' Leaves every property Nothing. The caller must assign them before using any method that
        ''' reads ExcelMetaData or RangeGroupStatus.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(excelMetaDataValue As ExcelMetaData)
            ' Writes the auto-property's backing field directly, which sets ExcelMetaData without
            ' going through the setter.
            _ExcelMetaData = excelMetaDataValue
        End Sub

        ''' <summary>
        ''' Designer entry point. It uses the throwing mode, so the first problem surfaces as an
        ''' exception instead of a list.
        ''' </summary>
        Public Sub ValidateRanges() Implements ISpreadsheetDesignerAPI.ValidateRanges
            ValidateRanges(True)
        End Sub

        ''' <summary>
        ''' Empty by default, so overlap checking happens only in subclasses that override it.
        ''' </summary>
        Protected Overridable Sub CheckOverLappingRanges(throwExceptionOnError As Boolean)
        End Sub

        ''' <summary>
        ''' Clears the shared error list and then runs the checks in a fixed order. Mandatory ranges
        ''' are checked first and can throw straight away. Statuses and sizes are then rebuilt,
        ''' because the overlap, exclusivity and sub-list checks read StatusList and RangeSize. The
        ''' returned list is RangeGroupStatus's own collection, so the next call clears it.
        ''' </summary>
        Public Overridable Function ValidateRanges(throwExceptionOnError As Boolean) As List(Of ErrorMessageDTO) Implements ISpreadsheetDesignerAPI.ValidateRanges
            RangeGroupStatus.ValidationErrors.Clear()

            CheckMandatoryRanges(throwExceptionOnError)
            RangeGroupStatus.SetRangesStatus()
            RangeGroupStatus.ValidateRangeSize()
            CheckOverLappingRanges(throwExceptionOnError)
            CheckMutuallyExclusiveRanges()
            CheckSubLists()

            ' The exclusivity and sub-list checks only record errors. In throwing mode they
            ' surface here, and only the first collected description goes into the exception.
            If RangeGroupStatus.ValidationErrors.Count > 0 Then
                If throwExceptionOnError Then
                    Throw New SheetValidationException(RangeGroupStatus.ValidationErrors(0).Description)
                End If
            End If

            ' Per-range checks belong to the subclass. An exception is either rethrown or recorded
            ' under the range's full property name, so in non-throwing mode every range is still
            ' visited.
            For Each rngAtt As RangeStatus In RangeGroupStatus.StatusList
                Try
                    ValidateRange(rngAtt)
                Catch ex As Exception
                    If throwExceptionOnError Then
                        Throw
                    Else
                        RangeGroupStatus.ValidationErrors.Add(
                                New ErrorMessageDTO() With
                            {.Description = ex.Message, .MessageId = rngAtt.PropertyName.FullName()})
                    End If
                End Try
            Next
            Return RangeGroupStatus.ValidationErrors
        End Function

        ''' <summary>
        ''' Flags any sub-list that is present on the sheet when another present range at the same
        ''' transaction level spans more than one row. For example, a sub-list at level 2 next to a
        ''' three-row level-2 range gives one error.
        ''' </summary>
        Protected Overridable Sub CheckSubLists()
            For Each subListRange In From item In ExcelMetaData Where item.IsSublist
                If RangeGroupStatus.PropertyExists(subListRange.RangeName) Then
                    For Each presentGroupMember As RangeStatus In
                            (From item In RangeGroupStatus.StatusList
                             Where
                                 item.RangeSize > 1 AndAlso
                                 item.PropertyName.FullName() <> subListRange.RangeName)

                        ' Looks up the other range's metadata by full property name to compare
                        ' transaction levels. The first conflict ends the inner loop, so each
                        ' sub-list yields at most one error.
                        If ExcelMetaData(presentGroupMember.PropertyName.FullName()).TransactionLevel =
                           subListRange.TransactionLevel Then
                            Dim msg As String =
                                    $"Cannot use a simple list like {subListRange.RangeName} if its transaction group has ranges with multiple rows"

                            RangeGroupStatus.ValidationErrors.Add(
                                    New ErrorMessageDTO() With
                                    {
                                        .Description = msg,
                                        .MessageId = subListRange.Key,
                                        .Context = subListRange.Description
                                    })

                            ' found at least one, exit
                            Exit For
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each pair is an error only when both its Key and its Value exist on the sheet. The
        ''' message is filed under the Key.
        ''' </summary>
        Protected Overridable Sub CheckMutuallyExclusiveRanges()
            For Each pairOfExclusives In ExcelMetaData.MutuallyExclusiveRanges
                If Not RangeGroupStatus.PropertyExists(pairOfExclusives.Key) OrElse
                   Not RangeGroupStatus.PropertyExists(pairOfExclusives.Value) Then
                    Continue For
                End If
                Dim msg As String =
                        $"Cannot have both range {pairOfExclusives.Key} and range {pairOfExclusives.Value} present on the sheet"
                RangeGroupStatus.ValidationErrors.Add(
                        New ErrorMessageDTO() With
                        {
                            .Description = msg,
                            .MessageId = pairOfExclusives.Key
                        })
            Next
        End Sub

        ''' <summary>
        ''' Reports every mandatory metadata item whose full property name is not present on the
        ''' sheet. In throwing mode it stops at the first one, using the item's Name.
        ''' </summary>
        Protected Sub CheckMandatoryRanges(throwExceptionOnError As Boolean)
            For Each excelMeta In ExcelMetaData
                If Not excelMeta.IsMandatory OrElse RangeGroupStatus.PropertyExists(excelMeta.PropertyName.FullName()) Then
                    Continue For
                End If
                ' Prefers the ExcelData description for display and falls back to the item's own
                ' Description when that is blank or whitespace.
                Dim entryName As String =
                        If(String.IsNullOrWhiteSpace(excelMeta.ExcelData.Description), excelMeta.Description,
                           excelMeta.ExcelData.Description)

                If throwExceptionOnError Then
                    Throw New MandatoryRangeMissingExException(excelMeta.Name)
                Else
                    RangeGroupStatus.ValidationErrors.Add(
                            New ErrorMessageDTO() With
                            {
                                .Description =
                                    $"'{entryName}' is mandatory range and it does not exist on the sheet.",
                                .MessageId = excelMeta.PropertyName.FullName(),
                                .Context =
                                    entryName &
                                    If(excelMeta.IsDownloadOnly OrElse
                                       excelMeta.ExcelData.SpecialProperties =
                                       ExcelSpecialProperties.IsDownloadOnly, "(Download Only)", String.Empty)
                            })
                End If
            Next
        End Sub

        ''' <summary>
        ''' Deletes the range under its full range name, then marks it absent and resets statuses.
        ''' This keeps RangeGroupStatus consistent with the sheet, unlike DeleteRanges.
        ''' </summary>
        Public Sub DeleteRangeFromSpreadsheet(ByRef propertyName As PropertyName,
                                              extendedAttributes As ExtendedRangeAttributes) _
            Implements ISpreadsheetDesignerAPI.DeleteRangeFromSpreadsheet
            Dim excelMeta As ExcelMetaDataField = ExcelMetaData(propertyName.FullName())
            ' Delete the range
            DeleteRange(RangeNames.FullRangeName(excelMeta), extendedAttributes)
            RangeGroupStatus.SetRangeNotExists(excelMeta.PropertyName)
            Me.DesignChanged()
        End Sub

        ''' <summary>
        ''' Defaults to False, and only subclasses can change it. IsBrowsePresent exposes it
        ''' read-only.
        ''' </summary>
        Protected InternalIsBrowsePresent As Boolean = False

        Public ReadOnly Property IsBrowsePresent As Boolean Implements ISpreadsheetAPI.IsBrowsePresent
            Get
                Return Me.InternalIsBrowsePresent
            End Get
        End Property

        ''' <summary>
        ''' The extension is appended with no separator, so any dot must come from GetFileExtention.
        ''' Path.Combine then joins the folder and the file name.
        ''' </summary>
        Public Function BuildFilePath(filePath As String, fileName As String) As String _
            Implements ISpreadsheetAPI.BuildFilePath
            Return Path.Combine(filePath, (fileName + Me.GetFileExtention))
        End Function

        ''' <summary>
        ''' Called after structural edits so that cached range statuses are rebuilt from the sheet.
        ''' </summary>
        Protected Sub DesignChanged()
            RangeGroupStatus.ResetRangeStatus()
        End Sub

        ''' <summary>
        ''' Sizes of zero or below are ignored. Fast entry is stopped for the resize and restarted
        ''' only if it was running before.
        ''' </summary>
        Public Sub ResizeDetailRanges(ByRef newSize As Integer,
                                      extendedAttributes As ExtendedRangeAttributes) _
            Implements ISpreadsheetDesignerAPI.ResizeDetailRanges
            If newSize <= 0 Then
                Exit Sub
            End If

            Dim fastEntry As Boolean = (Me.CheckFastEntry)
            If fastEntry Then
                StopFastEntry()
            End If

            ' we are in design so we need to be able to pick up something another designer might
            ' have done....a default or actual 
            For Each excelRangeMetaData In ExcelMetaData
                '  all detail and group info is mapped through the excelRangeMetaData object
                If RangeGroupStatus.PropertyExists(excelRangeMetaData.PropertyName) Then
                    ' Only present ranges marked Detail or HeaderDetail are resized. Header-only
                    ' ranges keep their size.
                    If (excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.HeaderDetail Or
                        excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.Detail) Then
                        ResizeDetailRange(excelRangeMetaData, newSize, extendedAttributes)
                    End If
                End If
            Next
            ' Sizes changed on the sheet, so statuses and size validation are recomputed before
            ' fast entry resumes.
            RangeGroupStatus.SetRangesStatus()
            RangeGroupStatus.ValidateRangeSize()

            If fastEntry Then
                StartFastEntry()
            End If
        End Sub

        ''' <summary>
        ''' Adjusts the two ByRef flags to suit the range's kind and row count, and stores the
        ''' chosen heading text in the metadata. Header-only ranges keep labels only for one row.
        ''' HeaderDetail keeps labels for one row and column headings otherwise. Detail keeps column
        ''' headings, unless it can be a header and has one row, in which case it gets labels
        ''' instead.
        ''' </summary>
        Public Sub SetRangeHeading(excelRangeMetaData As ExcelMetaDataField, ByRef addColumnHeadings As Boolean,
                                   ByRef addHeaderLabels As Boolean, rowCount As Integer)
            Dim aHeading As String

            ' The copy is needed because the next check clears addHeaderLabels for Detail ranges,
            ' and the CanBeHeader case must restore the caller's original value.
            Dim addHeaderLabelsCopy As Boolean = addHeaderLabels

            If Not excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.Detail And
               Not excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.HeaderDetail Then
                addColumnHeadings = False
            End If

            If rowCount <> 1 Or excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.Detail Then
                addHeaderLabels = False
            End If

            If excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.HeaderDetail And rowCount = 1 Then
                addColumnHeadings = False
            End If

            If excelRangeMetaData.ExcelData.HeaderDetailIndicator = HeadDetailInd.Detail _
               AndAlso excelRangeMetaData.ExcelData.CanBeHeader AndAlso rowCount = 1 Then
                addColumnHeadings = False
                addHeaderLabels = addHeaderLabelsCopy
            End If

            If addColumnHeadings Or addHeaderLabels Then
                ' Heading text falls back from RangeHeading to Description and then to the range
                ' name with underscores replaced by spaces. For example, "Due_Date" becomes "Due
                ' Date". Writing it back means later calls find it in RangeHeading.
                If excelRangeMetaData.ExcelData.RangeHeading <> "" Then
                    aHeading = excelRangeMetaData.ExcelData.RangeHeading
                ElseIf excelRangeMetaData.ExcelData.Description <> "" Then
                    aHeading = excelRangeMetaData.ExcelData.Description
                Else
                    aHeading = Replace(excelRangeMetaData.RangeName, "_", " ")
                End If
                excelRangeMetaData.ExcelData.RangeHeading = aHeading
            End If

            ' Column headings take precedence, so on return at most one of the two flags is True.
            If addColumnHeadings Then
                addHeaderLabels = False
            End If
        End Sub

        ''' <summary>
        ''' After a range is added, moves the selection once: by one row for single-row ranges,
        ''' otherwise by one column. It keeps moving by one column while InAnyRange returns
        ''' something, stopping after 100 further moves or when a move fails.
        ''' </summary>
        Public Sub FocusToNextCell(addedRange As RangeDetailsDTO) Implements ISpreadsheetDesignerAPI.FocusToNextCell
            Dim col As Integer
            Dim loopControll As Integer

            If MoveCellDirection(addedRange.RowCount = 1, True) Then
                loopControll = 1

                While Me.SpreadsheetIOAPI.InAnyRange(col) IsNot Nothing
                    If loopControll > 100 OrElse
                       Not MoveCellDirection(addedRange.RowCount = 1, False) Then
                        Exit While
                    End If
                    loopControll += 1
                End While
            End If
        End Sub

        ''' <summary>
        ''' The Boolean arguments pick this overload over the abstract Integer one. Only the first
        ''' move for a header range changes the row; every other move advances one column.
        ''' </summary>
        Protected Function MoveCellDirection(isHeader As Boolean, firstTime As Boolean) As Boolean
            If isHeader AndAlso firstTime Then
                Return MoveCellDirection(1, 0)
            Else
                Return MoveCellDirection(0, 1)
            End If
        End Function

        ''' <summary>
        ''' Each name is expanded to its full range name and deleted with default attributes.
        ''' RangeGroupStatus is not updated here.
        ''' </summary>
        Public Sub DeleteRanges(deleteRangeNames As List(Of String)) Implements ISpreadsheetAPI.DeleteRanges
            For Each rangeName As String In deleteRangeNames
                Me.DeleteRange(RangeNames.FullRangeName(rangeName), New ExtendedRangeAttributes)
            Next
        End Sub

        ''' <summary>
        ''' No-op by default, so messages are shown only by subclasses that override it.
        ''' </summary>
        Public Overridable Sub ShowMessage(message As String) Implements ISpreadsheetAPI.ShowMessage
        End Sub
    End Class
End Namespace
