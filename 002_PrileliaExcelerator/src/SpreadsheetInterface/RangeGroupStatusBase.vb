Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.SpreadsheetInterface

    ''' <summary>
    ''' Tracks which ranges exist on the sheet and their row counts. It also holds the checked size
    ''' of each transaction group and the warnings found. Subclasses fill StatusList in
    ''' SetRangesStatus.
    ''' </summary>
    Public MustInherit Class RangeGroupStatusBase
        Implements IRangeGroupStatus

        Public Property ExcelMetaData As ExcelMetaData
        Public Property SpreadsheetIO As ISpreadsheetIO
        Public Property RangeNames As ExcelRangeNames

        ''' <summary>
        ''' Created on first read, so callers never get Nothing. Checks only append to it and never
        ''' clear it.
        ''' </summary>
        Private Property _validationErrors As List(Of DTO.Base.ErrorMessageDTO)
        Public ReadOnly Property ValidationErrors As List(Of DTO.Base.ErrorMessageDTO) Implements IRangeGroupStatus.ValidationErrors
            Get
                If _validationErrors Is Nothing Then
                    _validationErrors = New List(Of DTO.Base.ErrorMessageDTO)
                End If
                Return _validationErrors
            End Get
        End Property

        ''' <summary>
        ''' Set only by CheckRangeSizes. It is 0 until that runs.
        ''' </summary>
        Private _largestRangeSize As Integer
        Public ReadOnly Property LargestRangeSize As Integer Implements IRangeGroupStatus.LargestRangeSize
            Get
                Return _largestRangeSize
            End Get
        End Property

        ''' <summary>
        ''' Key is the index into ExcelMetaData.TransactionGroups. Value is that group's size from
        ''' CheckTransactionLevelRangeSizes, or -1 when the group has no qualifying range.
        ''' </summary>
        Private _groupSizes As Dictionary(Of Integer, Integer)

        Public ReadOnly Property GroupSizes As Dictionary(Of Integer, Integer) Implements IRangeGroupStatus.GroupSizes
            Get
                If _groupSizes Is Nothing Then
                    _groupSizes = New Dictionary(Of Integer, Integer)
                End If
                Return _groupSizes
            End Get
        End Property

        Private _statusList As RangeStatusList

        Public ReadOnly Property StatusList As RangeStatusList Implements IRangeGroupStatus.StatusList
            Get
                If _statusList Is Nothing Then
                    _statusList = New RangeStatusList
                End If
                Return _statusList
            End Get
        End Property

        Protected Property _discontinuedPropertiesFound As List(Of API.Types.MetaData.DiscontinuedProperty)

        Public ReadOnly Property DiscontinuedPropertiesFound As List(Of API.Types.MetaData.DiscontinuedProperty) Implements IRangeGroupStatus.DiscontinuedPropertiesFound
            Get
                If _discontinuedPropertiesFound Is Nothing Then
                    _discontinuedPropertiesFound = New List(Of API.Types.MetaData.DiscontinuedProperty)
                End If
                Return _discontinuedPropertiesFound
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when no group has more than one row, or when no tracked range matches
        ''' that group's size.
        ''' </summary>
        Public Function GetMultiLinePresentRange() As PropertyName Implements IRangeGroupStatus.GetMultiLinePresentRange
            With GroupSizes.Where(Function(x) x.Value > 1)
                Dim matchingStatuses = From sts In Me.StatusList
                             Where sts.RangeSize = .First.Value

                ' AndAlso matters here. The query reads .First lazily, so Count must run only
                ' after Any has confirmed a multi-row group; otherwise First throws
                ' InvalidOperationException.
                If (.Any AndAlso matchingStatuses.Count > 0) Then
                    Return matchingStatuses.First.PropertyName
                End If
            End With
            Return Nothing
        End Function

        Public MustOverride Sub SetRangesStatus() Implements IRangeGroupStatus.SetRangesStatus
        ''' <summary>
        ''' For the given transaction level check that all ranges have the same number of rows
        ''' </summary>
        ''' <param name="dtoType">name of the transaction level - must be the same for all ranges</param>
        ''' <remarks>
        ''' Is also used to determine the row count that should be thrown into the table if the current sheet has no data (ie. main row count is 0) 
        ''' Work out the size of each group and put it in a dictionary for the group index. Also make sure that it is 1 or is the same size as every other range in
        ''' the newly added group.
        ''' ValidationError added is due to inconsistent sized ranges in the same data tables.
        ''' </remarks>
        Protected Overridable Function CheckTransactionLevelRangeSizes(dtoType As String) As Integer
            ' -1 means no non-header range has been seen. It is also returned when the level has
            ' none.
            Dim rangeSize As Integer = -1
            Dim previousName As String = String.Empty
            Dim haveNonHeaderRange As Boolean = False
            Dim haveHeaderRange As Boolean = False

            For Each sts In StatusList
                Dim metaField As ExcelMetaDataField = ExcelMetaData(sts.PropertyName.FullName)
                ' Only ranges of this level that have a header/detail indicator and are not
                ' sublists take part.
                If metaField.BaseDTOType = dtoType AndAlso metaField.ExcelData.HeaderDetailIndicator <> HeadDetailInd.None AndAlso Not metaField.IsSublist Then
                    Dim currentSize As Integer = sts.RangeSize
                    ' A header-capable range with exactly one row counts as a header and is not
                    ' compared. With any other row count it is compared like a detail range.
                    If metaField.ExcelData.CanBeHeader And currentSize = 1 Then
                        haveHeaderRange = True
                    Else
                        ' Each range is compared only with the previous non-header range. Example:
                        ' sizes 3, 5, 3 give two warnings, while 3, 3, 5 give one.
                        If rangeSize <> -1 And rangeSize <> currentSize Then
                            Dim valError As DTO.Base.WarningMessageDTO = New DTO.Base.WarningMessageDTO() With {.MessageId = "TransactionLevelDifferentSizes",
                                                                                                                .Description = $"Range {sts.PropertyName.Name} and {previousName} have the same transaction level but have different sizes",
                                                                                                                .Context = $"{If(String.IsNullOrWhiteSpace(metaField.ExcelData.Description), metaField.Description, metaField.ExcelData.Description)}{If(metaField.IsDownloadOnly OrElse metaField.ExcelData.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly, "(Download Only)", String.Empty)}"}
                            ValidationErrors.Add(valError)
                        End If
                        previousName = metaField.RangeName
                        rangeSize = currentSize
                        haveNonHeaderRange = True
                    End If
                End If
            Next

            ' Example: only one-row header ranges gives 1, no qualifying range gives -1, and
            ' otherwise the size of the last non-header range.
            If haveHeaderRange And Not haveNonHeaderRange Then
                Return 1
            Else
                Return rangeSize
            End If

        End Function

        ''' <summary>
        ''' Re-reads every tracked range's row count from the sheet. This overwrites the size
        ''' recorded by SetRangeExists.
        ''' </summary>
        Private Sub SetRangeSizes()
            For Each status As RangeStatus In Me.StatusList
                Dim excelMeta As ExcelMetaDataField = ExcelMetaData(status.PropertyName.FullName)
                status.RangeSize = SpreadsheetIO.GetRowCount(RangeNames.FullRangeName(excelMeta))
            Next

        End Sub

        Protected InternalIsSetRangesDone As Boolean

        Public Sub UpdateRangeStatus(isRangesDone As Boolean) Implements IRangeGroupStatus.UpdateRangeStatus
            ' The flag is set before SetRangesStatus so the override can see it. Sizes are read
            ' afterwards so ranges it added are included.
            InternalIsSetRangesDone = isRangesDone
            SetRangesStatus()
            SetRangeSizes()
        End Sub

        ''' <summary>
        ''' Check that for each transaction level group, it is either of size 1 or has the same size on the sheet for all values
        ''' </summary>
        Protected Overridable Sub CheckRangeSizes()
            Dim RangeSize As Long = -1
            Dim currentSize As Integer
            ' Sizes are refreshed first so the check uses the sheet's current row counts.
            SetRangeSizes()
            ' Cleared because Add below throws on an index already present from an earlier call.
            GroupSizes.Clear()

            ' Reset so a shrinking sheet lowers it. It stays 0 when every group is -1 or 0.
            _largestRangeSize = 0
            ' Groups are walked from the highest index down, and each is compared only with the
            ' group checked just before it, single-cell groups left out. Example: sizes 4, -1, 6
            ' give no warning, because -1 suspends the comparison; 4, 1, 4 give none either.
            For index = ExcelMetaData.TransactionGroups.Count - 1 To 0 Step -1
                Dim transactionGroup = ExcelMetaData.TransactionGroups.Item(index)

                currentSize = CheckTransactionLevelRangeSizes(transactionGroup.TypeName)
                GroupSizes.Add(index, currentSize)
                If currentSize > 1 And currentSize <> RangeSize And RangeSize <> -1 Then
                    Dim warn As DTO.Base.WarningMessageDTO = New DTO.Base.WarningMessageDTO() With {.MessageId = "RangeStatusDifferentSizesInGroup", .Description = "Ranges must either be a single cell or the same number of cells", .Context = "Different size of ranges"}
                    ValidationErrors.Add(warn)
                End If
                If currentSize > _largestRangeSize Then
                    _largestRangeSize = currentSize
                End If

                If currentSize <> 1 Then RangeSize = currentSize
            Next

        End Sub

        Public Sub ValidateRangeSize() Implements IRangeGroupStatus.ValidateRangeSize
            CheckRangeSizes()
        End Sub

        Public Function PropertyExists(Of T)(expression As System.Linq.Expressions.Expression(Of Func(Of T, Object))) As Boolean Implements IRangeGroupStatus.PropertyExists
            Return StatusList.Contains(Utils.GetFullPropertyName(expression))
        End Function

        Public Function PropertyExists(propertyName As PropertyName) As Boolean Implements IRangeGroupStatus.PropertyExists
            Return StatusList.Contains(propertyName.FullName)
        End Function

        Public Function PropertyExists(propertyName As String) As Boolean Implements IRangeGroupStatus.PropertyExists
            Return StatusList.Contains(propertyName)
        End Function

        Protected ReadOnly Property IsSetRangesDone As Boolean
            Get
                Return InternalIsSetRangesDone
            End Get
        End Property
        ''' <summary>
        ''' Force the range status to get fully reloaded (might be new transaction level ranges that have been added
        ''' </summary>
        Public Sub ResetRangeStatus() Implements IRangeGroupStatus.ResetRangeStatus
            ' Only clears the flag. Existing statuses stay until the next UpdateRangeStatus.
            InternalIsSetRangesDone = False
        End Sub

        ''' <summary>
        ''' Does nothing for a range already tracked, so its first recorded size stands until
        ''' SetRangeSizes.
        ''' </summary>
        Public Sub SetRangeExists(excelBasic As ExcelBasicMetaDataField) Implements IRangeGroupStatus.SetRangeExists
            If Not PropertyExists(excelBasic.PropertyName) Then
                Dim used As Boolean = False
                Dim size As Integer = SpreadsheetIO.GetRowCount(RangeNames.FullRangeName(excelBasic.PropertyName))
                ' UsedAsHeader is true only for a header-capable range of exactly one row.
                If excelBasic.CanBeHeader Then
                    used = size = 1
                End If
                StatusList.Add(New RangeStatus(excelBasic.PropertyName, size, used))
            End If

        End Sub
        Public Sub SetRangeNotExists(propertyName As PropertyName) Implements IRangeGroupStatus.SetRangeNotExists
            If PropertyExists(propertyName) Then
                StatusList.Remove(propertyName.FullName)
            End If

        End Sub

        Public Sub New()

        End Sub

        ''' <summary>
        ''' SpreadsheetIO and RangeNames still have to be set before any member that reads the
        ''' sheet.
        ''' </summary>
        Public Sub New(ByVal excelMetaData As ExcelMetaData)
            _ExcelMetaData = excelMetaData
        End Sub

        ''' <summary>
        ''' For the given object type, if the rangeSize is consistent, return it.
        ''' </summary>
        Public Function GetRangeSizeOfSameType(
                               propertyName As PropertyName) As Integer Implements IRangeGroupStatus.GetRangeSizeOfSameType

            ' Uses the property's DTOType as the transaction level. Mismatches are also appended
            ' to ValidationErrors as a side effect.
            Return CheckTransactionLevelRangeSizes(propertyName.DTOType)

        End Function

    End Class

End Namespace
