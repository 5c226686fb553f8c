' Builds one DesignerViewModel for a spreadsheet range designer and connects its delegates to the
' spreadsheet API, the range status tracker, the Excel metadata and the saved settings. The
' constructor stores these collaborators, creates the view model and points its callbacks at this
' class's AddRange, DeleteRange and row-count helpers. CreateViewModel refreshes the range
' statuses, calls SetUpTreeView and returns that same instance. When ranges are added, the
' requested row count is checked against ranges already on the sheet that have the same DTO type
' or header/detail kind. ConfigureMenuCommands attaches menu actions that open dialogs, change and
' save the designer or IO settings, and send every caught exception to the application handler.
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.UI
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf
Imports System.Windows.Forms
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Excelerator.ExcelInterface
Imports Prilelia.Wpf.Models
Imports System.Linq
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.API.Types.MetaData
Imports Prilelia.Wpf.Core
Imports Prilelia.DTO.Base
Namespace Prilelia.Excelerator.Shared.UserControls.Helper
Partial Public Class DesignerViewModelFactory
    ''' <summary>
    ''' Name of the workbook marker for the browse component. The constructor, AddBrowse,
    ''' RemoveBrowse and the AddBrowse toggle all test or change this one marker.
    ''' </summary>
    Private _browseComponentName As String
    ''' <summary>
    ''' Designer settings read once in the constructor. The menu toggles change this object in place
    ''' and then save it, and it is passed to every add, delete, resize and load call on the sheet.
    ''' </summary>
    Private _extendedAttributes As Designer.ExtendedRangeAttributes
    ''' <summary>
    ''' Spreadsheet IO settings from the configuration. Only ValidateLengthOnLoad is changed here,
    ''' through its menu toggle.
    ''' </summary>
    Private _spreadSpreadsheetIOConfiguration As ISpreadsheetIOConfiguration
    ''' <summary>
    ''' Tracks the ranges currently on the sheet. The sizing helpers read StatusList, and
    ''' SetRangesStatus must run after the sheet changes so that those reads stay current.
    ''' </summary>
    Private _rangeGroupStatus As IRangeGroupStatus
    Private _spreadsheetAPI As ISpreadsheetAPI
    ''' <summary>
    ''' Metadata indexed by full property name. Every status and RangeVM is turned back into its
    ''' field through this indexer.
    ''' </summary>
    Private _excelMetaData As MetaData.ExcelMetaData
    Private _appExceptionHandler As Action(Of Exception)
    Private _browseMarkerChangeHandler As Action(Of Boolean)
    Private _exConfiguration As IExConfiguration

    Private _sheetValidator As Func(Of List(Of ErrorMessageDTO))

    ''' <summary>
    ''' The single view model created in the constructor. CreateViewModel returns it on every call,
    ''' and AddRange updates its RangeSize.
    ''' </summary>
    Private _designerDataContext As DesignerViewModel
    ''' <summary>
    ''' While True, AddRange and DeleteRange return at once without touching the sheet.
    ''' </summary>
    Private _isLoading As Boolean

    Public Sub New(spreadsheetAPI As ISpreadsheetAPI, rangeGrpStatus As IRangeGroupStatus, excelMeta As MetaData.ExcelMetaData,
                   appExpHandler As Action(Of Exception), browseMarkerChangeHandler As Action(Of Boolean),
                   exConfiguration As IExConfiguration, sheetValidator As Func(Of List(Of ErrorMessageDTO)), browseComponentName As String)

        ' rangeGrpStatus, sheetValidator and browseComponentName are not checked here. A null
        ' sheetValidator is handled by the validation delegate below.
        Ensure.IsNotNull(NameOf(spreadsheetAPI), spreadsheetAPI)
        Ensure.IsNotNull(NameOf(excelMeta), excelMeta)
        Ensure.IsNotNull(NameOf(appExpHandler), appExpHandler)
        Ensure.IsNotNull(NameOf(browseMarkerChangeHandler), browseMarkerChangeHandler)
        Ensure.IsNotNull(NameOf(exConfiguration), exConfiguration)

        ' IsBrowseAdded shows whether the browse marker already existed in the workbook when the
        ' factory was built.
        _designerDataContext = New DesignerViewModel With {.IsBrowseAdded = spreadsheetAPI.IsMarkerAdded(browseComponentName), .CanEditRangeSize = True}

        _browseComponentName = browseComponentName

        _excelMetaData = excelMeta
        _rangeGroupStatus = rangeGrpStatus
        _spreadsheetAPI = spreadsheetAPI
        _appExceptionHandler = appExpHandler
        _sheetValidator = sheetValidator
        _exConfiguration = exConfiguration
        ' Both settings objects are fetched once and kept. Later toggles change these same
        ' instances before saving them.
        _extendedAttributes = exConfiguration.GetDesignerSettings()
        _spreadSpreadsheetIOConfiguration = exConfiguration.GetSpreadsheetIOSettings()
        _browseMarkerChangeHandler = browseMarkerChangeHandler

        ' The delegates let the view model reach the sheet and this factory without holding
        ' references to them.
        _designerDataContext.GetActiveSheetTotalRowsDelegate = AddressOf spreadsheetAPI.ActiveSheetTotalRows
        _designerDataContext.DeleteRangeFromSheetDelegate = AddressOf DeleteRange
        _designerDataContext.AddRangeToSheetDelegate = AddressOf AddRange
        ' Returns an empty list when no validator was supplied, so callers can always enumerate
        ' the result.
        _designerDataContext.ExternalRangeValidationDelegate =
            Function()
                Dim rtns As New List(Of ErrorMessageDTO)
                If sheetValidator IsNot Nothing Then
                    rtns.AddRange(sheetValidator())
                End If
                Return rtns
            End Function

        ' Rebuilds the statuses from the sheet and then reports whether a range for fullPropName
        ' is still present.
        _designerDataContext.ResetRangeStatusDelegate =
            Function(fullPropName)
                _rangeGroupStatus.ResetRangeStatus()
                _rangeGroupStatus.SetRangesStatus()

                Return _rangeGroupStatus.StatusList.Contains(fullPropName)
            End Function

        ' Looks up the field by its full name and selects its range on the sheet using the field's
        ' PropertyName.
        _designerDataContext.SelectRangeOnSheetDelegate =
            Sub(fullPropName As String)
                Dim metaDataItem As ExcelMetaDataField = excelMeta(fullPropName)
                _spreadsheetAPI.SelectRange(metaDataItem.PropertyName)
            End Sub

        _designerDataContext.ExceptionHandlerDelegate = appExpHandler
        _designerDataContext.AllowedNumberOfRowsToAdd = AddressOf GetPossibleRowsToAdd
    End Sub

    ''' <summary>
    ''' Lists the row counts offered for a range. It finds sheet ranges whose metadata has the same
    ''' BaseDTOType (Nothing counts as "") and the same header/detail indicator, takes the first of
    ''' them with more than one row, and offers that size plus 1. For example, a matching detail
    ''' range of 12 rows gives {12, 1}. If no matching range has more than one row, the list is
    ''' empty.
    ''' </summary>
    Private Function GetPossibleRowsToAdd(arg As RangeVM) As List(Of Integer)
        Dim metaDataItem As ExcelMetaDataField = _excelMetaData(arg.FullPropertyName)
        Dim selStatuses = _rangeGroupStatus.StatusList.Where(
            Function(x)
                Dim xMd As ExcelMetaDataField = _excelMetaData(x.PropertyName.FullName())
                Return (If(metaDataItem.BaseDTOType, "") = If(xMd.BaseDTOType, "")) AndAlso
                       (metaDataItem.ExcelData.HeaderDetailIndicator = xMd.ExcelData.HeaderDetailIndicator)
            End Function)
        ' Materialises the filtered statuses once, so Any and FirstOrDefault below do not run the
        ' filter twice.
        Dim selStatus() As RangeStatus = If(TryCast(selStatuses, RangeStatus()), selStatuses.ToArray)

        If selStatus.Any = True Then
            Dim status As RangeStatus = selStatus.FirstOrDefault(Function(x) x.RangeSize > 1)
            If status IsNot Nothing Then
                Dim allowedVals As List(Of Integer) = {status.RangeSize}.ToList
                If status.RangeSize <> 1 Then
                    allowedVals.Add(1)
                End If
                Return allowedVals
            End If
        End If
        Return New List(Of Integer)
    End Function

    ''' <summary>
    ''' Refreshes the range statuses from the sheet, then calls SetUpTreeView on the shared view
    ''' model. Every call returns the instance built in the constructor.
    ''' </summary>
    Public Function CreateViewModel() As DesignerViewModel
        If _spreadsheetAPI IsNot Nothing Then
            _rangeGroupStatus.SetRangesStatus()
            SetUpTreeView(_designerDataContext)
        End If

        Return _designerDataContext
    End Function

    ''' <summary>
    ''' Sends the row and column count of the selected block to the view model.
    ''' </summary>
    Private Sub OnSheetSelectionChanged(obj As Object, target As Excel.Range)
        _designerDataContext.ExternalSetRangeSize(target.Rows.Count, target.Columns.Count)
    End Sub

    ''' <summary>
    ''' The first range on the sheet that is not a Header range and has more than one row sets the
    ''' default size. For example, statuses [Header 1 row, Detail 10 rows] give 10. Otherwise the
    ''' default is 1.
    ''' </summary>
    Private Function GetDefaultRangeSize() As Integer
        For Each rangeItem As RangeStatus In _rangeGroupStatus.StatusList
            Dim metaDataItem As ExcelMetaDataField = _excelMetaData(rangeItem.PropertyName.FullName)
            If metaDataItem.ExcelData.HeaderDetailIndicator <> MetaData.HeadDetailInd.Header AndAlso rangeItem.RangeSize > 1 Then
                Return rangeItem.RangeSize
            End If
        Next

        Return 1
    End Function

    ''' <summary>
    ''' The first range whose field cannot be a header but is marked Header or HeaderDetail sets the
    ''' default header size, even when that size is 1. With no such range the result is 1. AddRange
    ''' uses it to decide whether to warn about sizes that do not match.
    ''' </summary>
    Private Function GetDefaultHeaderRangeSize() As Integer
        For Each rangeItem As RangeStatus In _rangeGroupStatus.StatusList
            Dim metaDataItem As ExcelBasicMetaDataField = _excelMetaData(rangeItem.PropertyName.FullName).ExcelData
            If metaDataItem.CanBeHeader = False Then
                If (metaDataItem.HeaderDetailIndicator = MetaData.HeadDetailInd.Header OrElse
                   metaDataItem.HeaderDetailIndicator = MetaData.HeadDetailInd.HeaderDetail) Then

                    Return rangeItem.RangeSize
                End If
            End If
        Next

        Return 1
    End Function

    ''' <summary>
    ''' Each handler catches its own exceptions and passes them to _appExceptionHandler. Each
    ''' toggle's IsXxxActive flag starts from the current settings, and a change is saved as soon as
    ''' it is made.
    ''' </summary>
    Private Sub ConfigureMenuCommands(viewModel As DesignerViewModel)
        viewModel.ResizeDetailRangesDelegate =
            Sub(x)
                ' Fast entry is stopped for the modal resize dialog. The Finally block restarts it
                ' only if it was running before, even when the resize throws.
                Dim addin As Boolean = _spreadsheetAPI.CheckFastEntry
                Try
                    If addin Then _spreadsheetAPI.StopFastEntry()
                    Dim resizeForm As New ResizeRangesForm() With {.ViewModel = New ResizeRangesViewModel()}
                    resizeForm.ShowDialog()

                    Dim data As ResizeRangesViewModel = DirectCast(resizeForm.ViewModel, ResizeRangesViewModel)
                    If data.Result = Enums.MessageBoxWindowResult.OK Then
                        Dim textSize As Integer = data.TextResize
                        ' The detail ranges are resized only when the user confirms with OK.
                        ' OnRangeSizeChanged then tells the view model that sizes on the sheet
                        ' have changed.
                        _spreadsheetAPI.ResizeDetailRanges(textSize, _extendedAttributes)
                        data.TextResize = textSize
                        _designerDataContext.OnRangeSizeChanged()
                    End If
                Catch ex As Exception
                    _appExceptionHandler(ex)
                Finally
                    If addin Then _spreadsheetAPI.StartFastEntry()
                End Try
            End Sub

        viewModel.SaveRangeDefinitionsDelegate =
            Sub(x)
                Try
                    ' Range definitions are saved as *.def files, and nothing is written if the
                    ' dialog is cancelled.
                    Dim sDialog As New SaveFileDialog()
                    sDialog.Filter = "Definition (*.def) |*.def"
                    sDialog.ValidateNames = True
                    If sDialog.ShowDialog = DialogResult.OK Then
                        _spreadsheetAPI.SaveToRangeDefinition(sDialog.FileName)
                    End If
                    sDialog = Nothing
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub
        viewModel.LoadRangeDefinitionsDelegate =
            Sub(x)
                Try
                    Dim oDialog As New OpenFileDialog()
                    oDialog.Filter = "Definition (*.def) |*.def"
                    If oDialog.ShowDialog() = DialogResult.OK Then
                        ' The tree is rebuilt and the browse marker is re-added only when
                        ' LoadRangeDefinition returns True.
                        If _spreadsheetAPI.LoadRangeDefinition(oDialog.FileName, _extendedAttributes) Then
                            SetUpTreeView(viewModel)
                            AddBrowse()
                        End If
                    End If
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try

            End Sub

        viewModel.RemoveOrphanRangesDelegate =
            Sub(x)
                Try

                    ' The candidate ranges come from RangeNamesViewModel. If there are none, the
                    ' user gets an information message and the removal form is not shown.
                    Dim deleteVM As New RangeNamesViewModel(_spreadsheetAPI)
                    If deleteVM.Ranges Is Nothing OrElse deleteVM.Ranges.Count = 0 Then
                        CustomMessage.ShowMessage("No unused ranges to delete.", "No ranges to delete...", MessageBoxIcon.Information)
                        Return
                    End If
                    Dim deleteForm As New RemoveUnusedRangesForm
                    deleteForm.RemoveUnusedRangesControl1.DataContext = deleteVM
                    deleteForm.ShowDialog()
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.UpdateSheetRangesDelegate =
            Sub(x)
                Try
                    ' The range names are updated only after the user answers Yes, and the tree is
                    ' rebuilt afterwards to show the new names.
                    If CustomMessage.ShowMessage("Are you sure you want to update the range names?", "Confirm...", MessageBoxIcon.Question, MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        _spreadsheetAPI.UpdateRangeVersion()
                        SetUpTreeView(viewModel)
                    End If
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.AddBrowseDelegate =
            Sub(x)
                Try

                    ' The toggle's IsActive value decides whether the browse marker is added or
                    ' removed.
                    If x.IsActive = True Then
                        AddBrowse()
                    Else
                        RemoveBrowse()
                    End If


                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub
        ' The toggle's initial state comes from the workbook marker, not from the saved settings.
        viewModel.IsAddBrowseActive = _spreadsheetAPI.IsMarkerAdded(_browseComponentName)

        viewModel.AddExcelFormatDelegate =
            Sub(x)
                Try
                    ' This and the toggles below follow one pattern: copy IsActive into one
                    ' settings flag, then save the whole settings object.
                    _extendedAttributes.AddCellFormat = x.IsActive
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsAddExcelFormatActive = _extendedAttributes.AddCellFormat

        viewModel.ValidateLengthOnLoadDelegate =
            Sub(x)
                Try
                    _spreadSpreadsheetIOConfiguration.ValidateLengthOnLoad = x.IsActive
                    _exConfiguration.SaveSpreadsheetIOSettings(_spreadSpreadsheetIOConfiguration)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsValidateLengthOnLoadActive = _spreadSpreadsheetIOConfiguration.ValidateLengthOnLoad

        viewModel.AddLengthValidationDelegate =
            Sub(x)
                Try
                    _extendedAttributes.AddValidation = x.IsActive
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsAddLengthValidationActive = _extendedAttributes.AddValidation

        viewModel.AddColumnHeadingDelegate =
            Sub(x)
                Try
                    _extendedAttributes.AddColumnHeadings = x.IsActive
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsAddColumnHeadingActive = _extendedAttributes.AddColumnHeadings

        viewModel.AddHeaderLabelsDelegate =
            Sub(x)
                Try
                    _extendedAttributes.AddHeaderLabels = x.IsActive
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsAddHeaderLabelsActive = _extendedAttributes.AddHeaderLabels

        viewModel.AddTooltipsDelegate =
            Sub(x)
                Try
                    _extendedAttributes.AddToolTips = x.IsActive
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsAddTooltipsActive = _extendedAttributes.AddToolTips

        viewModel.AddColourDelegate =
            Sub(x)
                Try
                    ' The colour dialog starts from the configured ColumnColours. The designer
                    ' settings are saved only when it closes with OK.
                    Dim colourFrm As New frmColourPallet With {.ColumnColours = _extendedAttributes.ColumnColours}
                    colourFrm.ShowDialog()

                    If colourFrm.DialogResult = DialogResult.OK Then
                        _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                    End If
                Catch ex As Exception
                    _appExceptionHandler.Invoke(ex)
                End Try
            End Sub

        viewModel.AutoShiftDelegate =
            Sub(x)
                Try
                    _extendedAttributes.AutoShiftOnRangeCreation = x.IsActive
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                Catch ex As Exception
                    _appExceptionHandler(ex)
                End Try
            End Sub

        viewModel.IsAutoShiftActive = _extendedAttributes.AutoShiftOnRangeCreation
    End Sub

    ''' <summary>
    ''' A range counts as a key range if its name equals KeyRange, appears in ExtraKeyRanges, or is
    ''' a key of NewExtraKeyRanges.
    ''' </summary>
    Private Function IsKeyRange(excelMetaDataList As MetaData.ExcelMetaData, fullRangeName As String) As Boolean
        If excelMetaDataList.KeyRange = fullRangeName Then
            Return True
        ElseIf excelMetaDataList.ExtraKeyRanges.Contains(fullRangeName) Then
            Return True
        ElseIf excelMetaDataList.NewExtraKeyRanges.ContainsKey(fullRangeName) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds a heading node for a display group. The temporary metadata field only carries the
    ''' group's ID and description into the RangeVM. BeginLoading and EndLoading surround the
    ''' assignments.
    ''' </summary>
    Private Function CreateRangeVMFromGroup(group As ExcelDisplayGroup) As RangeVM
        Dim group1 As New RangeVM()
        group1.BeginLoading()

        Dim field1 As New MetaData.ExcelMetaDataField With {.Name = group.ID, .Description = group.Description}
        With field1
            .ExcelData.Tooltip = group.Tooltip

            group1.Description = .Description
            group1.IsRangeGroupHeading = True
            group1.Name = .Name
        End With
        group1.EndLoading()
        Return group1
    End Function

    Private Function CreateRangeVMFromMetaData(excelMetaDataField As MetaData.ExcelMetaDataField, Optional isGroupHeading As Boolean = False) As RangeVM
        Dim rvm As New RangeVM
        PopulateRangeDetailsFromMetadata(rvm, excelMetaDataField, isGroupHeading)
        Return rvm
    End Function

    ''' <summary>
    ''' Copies a metadata field into a RangeVM between BeginLoading and EndLoading. The Excel
    ''' description is used, falling back to the field's own description when it is blank. RefersTo
    ''' is filled only when the range already exists on the sheet.
    ''' </summary>
    Private Sub PopulateRangeDetailsFromMetadata(rvm As RangeVM, excelMetaDataField As MetaData.ExcelMetaDataField, Optional isGroupHeading As Boolean = False)
        rvm.BeginLoading()
        rvm.Description = If(String.IsNullOrWhiteSpace(excelMetaDataField.ExcelData.Description), excelMetaDataField.Description, excelMetaDataField.ExcelData.Description)
        rvm.IsOnSheet = _rangeGroupStatus.PropertyExists(excelMetaDataField.PropertyName)

        If rvm.IsOnSheet Then
            rvm.RefersTo = _rangeGroupStatus.StatusList.Item(excelMetaDataField.PropertyName.FullName).RefersTo
        End If
        rvm.FullPropertyName = excelMetaDataField.PropertyName.FullName
        rvm.IsDownloadOnly = excelMetaDataField.ExcelData.SpecialProperties = ExcelSpecialProperties.DownloadOnly
        rvm.IsSublist = excelMetaDataField.IsSublist
        rvm.DataType = DataTypeDesc(excelMetaDataField.PropertyType)
        rvm.DataLength = excelMetaDataField.DataLength
        ' Converts the metadata indicator to the view's enum. Any other value, such as
        ' DefaultIfHeaderNotLoaded, leaves the RangeVM's indicator unchanged.
        Select Case excelMetaDataField.ExcelData.HeaderDetailIndicator
            Case MetaData.HeadDetailInd.Header
                rvm.HeaderDetailIndicator = EnumHeadDetailInd.Header
            Case MetaData.HeadDetailInd.Detail
                rvm.HeaderDetailIndicator = EnumHeadDetailInd.Detail
            Case MetaData.HeadDetailInd.HeaderDetail
                rvm.HeaderDetailIndicator = EnumHeadDetailInd.HeaderDetail
        End Select
        rvm.Name = excelMetaDataField.Name
        rvm.CanBeHeader = excelMetaDataField.ExcelData.CanBeHeader
        rvm.Mandatory = excelMetaDataField.IsMandatory
        rvm.IsKeyRange = IsKeyRange(_excelMetaData, excelMetaDataField.PropertyName.FullName)
        rvm.EndLoading()
    End Sub

    ''' <summary>
    ''' Any unrecognised indicator is described as "Detail".
    ''' </summary>
    Private Function HeadDetailDesc(headDetailInd As MetaData.HeadDetailInd) As String
        Select Case headDetailInd
            Case MetaData.HeadDetailInd.Header
                Return "Header"
            Case MetaData.HeadDetailInd.Detail
                Return "Detail"
            Case MetaData.HeadDetailInd.HeaderDetail
                Return "Header/Detail"
            Case Else
                Return "Detail"
        End Select
    End Function

    ''' <summary>
    ''' Any property type not listed is described as "String".
    ''' </summary>
    Private Function DataTypeDesc(dataType As API.Types.MetaData.PropertyType) As String
        Select Case dataType
            Case PropertyType.[String]
                Return "String"
            Case PropertyType.[Double]
                Return "Double"
            Case PropertyType.DateDto
                Return "Date"
            Case PropertyType.[Integer]
                Return "Integer"
            Case PropertyType.[Decimal]
                Return "Decimal"
            Case Else
                Return "String"
        End Select
    End Function

    ''' <summary>
    ''' Acts only when the marker is absent. The handler receives True if the marker is still
    ''' missing after the add, so a successful add passes False.
    ''' </summary>
    Private Sub AddBrowse()
        With _spreadsheetAPI
            If .IsMarkerAdded(_browseComponentName) = False Then
                .AddMarkerToWorkbook(_browseComponentName)
                _browseMarkerChangeHandler.Invoke(.IsMarkerAdded(_browseComponentName) = False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Acts only when the marker exists. The handler receives True once the marker is gone, so a
    ''' successful removal passes True.
    ''' </summary>
    Private Sub RemoveBrowse()
        With _spreadsheetAPI
            If .IsMarkerAdded(_browseComponentName) = True Then
                .DeleteMarkerFromWorkbook(_browseComponentName)
                _browseMarkerChangeHandler.Invoke(.IsMarkerAdded(_browseComponentName) = False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds a range for the selected cells after checking the requested row count. The metadata
    ''' lookup happens before the Try block, so a failure there goes to the caller rather than to
    ''' the exception handler.
    ''' </summary>
    Private Sub AddRange(rangeVM As RangeVM, rowsToAdd As Integer)
        Dim excelMetaDataField As ExcelMetaDataField = _excelMetaData(rangeVM.FullPropertyName)
        Try
            If _isLoading Then
                Exit Sub
            End If
            'For a header group you can not add more rows than one.
            If (excelMetaDataField.ExcelData.HeaderDetailIndicator = MetaData.HeadDetailInd.Header) Then
                rowsToAdd = 1
            End If

            ' The row count must lie between 0 and the active sheet's total rows. Zero is allowed
            ' through.
            If rowsToAdd > _spreadsheetAPI.ActiveSheetTotalRows OrElse rowsToAdd < 0 Then
                CustomMessage.ShowMessage("Invalid 'Rows to Add' " & rowsToAdd, "Error...", MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The comparison size comes from ranges already on the sheet. GetRangeSizeToAdd
            ' returns rowsToAdd unchanged when nothing matches.
            Dim checkRangeSize = GetRangeSizeToAdd(excelMetaDataField, rowsToAdd)
            ' For header-capable fields, the warning appears only when neither size is 1 and
            ' rowsToAdd differs from both the default header size and the comparison size, unless
            ' the field is a sublist. For example, adding 5 rows against an existing 10-row range
            ' when the default header size is 1 raises the prompt.
            If excelMetaDataField.ExcelData.CanBeHeader = True Then
                ' check the compatibility of two different header types 
                If rowsToAdd <> 1 AndAlso checkRangeSize <> 1 AndAlso rowsToAdd <> GetDefaultHeaderRangeSize() AndAlso rowsToAdd <> checkRangeSize AndAlso Not excelMetaDataField.IsSublist Then
                    If CustomMessage.ShowMessage($"Range size {rowsToAdd} does not match with similar range size {checkRangeSize}.{Environment.NewLine}Do you want to continue?", "Miss match range size...", MessageBoxIcon.Question, MessageBoxButtons.YesNo) = DialogResult.No Then
                        ' Answering No clears IsOnSheet so the view no longer shows the range as
                        ' placed.
                        rangeVM.IsOnSheet = False
                        Exit Sub
                    End If
                End If
            ElseIf excelMetaDataField.ExcelData.HeaderDetailIndicator <> MetaData.HeadDetailInd.Header AndAlso
                Not excelMetaDataField.IsSublist AndAlso
                rowsToAdd <> checkRangeSize AndAlso
                Not checkRangeSize = -1 Then
                ' For other non-header, non-sublist fields, any difference from the comparison
                ' size raises the prompt. For example, adding 5 rows where a 10-row range of the
                ' same DTO type exists asks the user.
                If CustomMessage.ShowMessage($"Range size {rowsToAdd} does not match with similar range size {checkRangeSize}.{Environment.NewLine}Do you want to continue?", "Miss match range size...", MessageBoxIcon.Question, MessageBoxButtons.YesNo) = DialogResult.No Then
                    rangeVM.IsOnSheet = False
                    Exit Sub

                End If
            End If

            Dim focusRange As RangeDetailsDTO = Nothing
            Dim appApi As ExcelSpreadsheetAPI = TryCast(_spreadsheetAPI, ExcelSpreadsheetAPI)
            ' When the API is the Excel implementation, the current selection must be an Excel
            ' Range. Other implementations add the range without this check.
            If appApi Is Nothing OrElse TypeName(appApi.CurrentApplication.Selection).ToString = "Range" Then

                focusRange = _spreadsheetAPI.AddSelectedRangeToSpreadsheet(excelMetaDataField, rowsToAdd, _extendedAttributes)
                rangeVM.SizeOnSheet = rowsToAdd
                rangeVM.RefersTo = focusRange.Address
            Else
                CustomMessage.ShowMessage("Please select a range on the spreadsheet first", "Error...", MessageBoxIcon.Error)
                Exit Sub
            End If
            ' With auto shift on, focus moves to the next cell after the new range.
            If _extendedAttributes.AutoShiftOnRangeCreation Then
                _spreadsheetAPI.FocusToNextCell(focusRange)
            End If

            ' The first range added sets the view model's RangeSize when it has none yet.
            If _designerDataContext.RangeSize < 1 Then
                _designerDataContext.RangeSize = rowsToAdd
            End If

        Catch ex As Exception
            ' On failure the statuses are rebuilt from the sheet. The range is shown as off the
            ' sheet only if it did not actually get created.
            _rangeGroupStatus.ResetRangeStatus()
            _rangeGroupStatus.SetRangesStatus()

            If _rangeGroupStatus.StatusList.Contains(excelMetaDataField.PropertyName.FullName) = False Then

                rangeVM.IsOnSheet = False
            End If

            _appExceptionHandler(ex)

        End Try


    End Sub

    ''' <summary>
    ''' Works out the size a new range should match. A HeaderDetail field asking for more than one
    ''' row, with no same-type range, takes the size of the first plain Detail range. A Detail field
    ''' takes the same-type size, then the first plain HeaderDetail range's size if that is over 1.
    ''' Any other field takes the same-type size. Otherwise the requested size comes back unchanged.
    ''' </summary>
    Private Function GetRangeSizeToAdd(excelMd As ExcelMetaDataField, checkRangeSize As Integer) As Long

        Dim size = GetRangeSizeOfSameType(excelMd.PropertyName.DTOType)
        If excelMd.ExcelData.HeaderDetailIndicator = MetaData.HeadDetailInd.HeaderDetail AndAlso checkRangeSize > 1 AndAlso size = -1 Then
            For Each rStatus In _rangeGroupStatus.StatusList()
                Dim metaDataItem As ExcelMetaDataField = _excelMetaData(rStatus.PropertyName.FullName)
                If metaDataItem.ExcelData.HeaderDetailIndicator = MetaData.HeadDetailInd.Detail AndAlso
                   metaDataItem.ExcelData.CanBeHeader = False AndAlso
                   metaDataItem.IsSublist = False Then

                    checkRangeSize = rStatus.RangeSize
                    Exit For
                End If
            Next
        ElseIf excelMd.ExcelData.HeaderDetailIndicator = MetaData.HeadDetailInd.Detail Then

            ' Example: a Detail field requesting 5 rows, with a same-type range of 10, compares
            ' against 10. If the first plain HeaderDetail range has 3 rows, the result becomes 3.
            If size <> -1 Then
                checkRangeSize = size
            End If

            For Each rStatus In _rangeGroupStatus.StatusList()
                Dim metaDataItem As ExcelBasicMetaDataField = _excelMetaData(rStatus.PropertyName.FullName).ExcelData
                If metaDataItem.HeaderDetailIndicator = MetaData.HeadDetailInd.HeaderDetail AndAlso
                   metaDataItem.CanBeHeader = False AndAlso
                   _excelMetaData(rStatus.PropertyName.FullName).IsSublist = False Then
                    If rStatus.RangeSize > 1 AndAlso rStatus.RangeSize <> checkRangeSize Then
                        checkRangeSize = rStatus.RangeSize
                    End If

                    ' The loop stops at the first plain HeaderDetail range whether or not its size
                    ' was taken.
                    Exit For
                End If
            Next
        Else
            If size <> -1 Then
                checkRangeSize = size
            End If
        End If

        Return checkRangeSize
    End Function

    ''' <summary>
    ''' Returns the row count of the first range on the sheet whose field has this BaseDTOType,
    ''' cannot be a header, and is not marked DefaultIfHeaderNotLoaded. It returns -1 when no such
    ''' range exists.
    ''' </summary>
    Private Function GetRangeSizeOfSameType(dtoType As String) As Integer
        Dim defValue As Integer = -1
        For Each rStatus In _rangeGroupStatus.StatusList
            Dim metaDataItem As ExcelMetaDataField = _excelMetaData(rStatus.PropertyName.FullName)
            If metaDataItem.BaseDTOType = dtoType AndAlso _
                metaDataItem.ExcelData.CanBeHeader = False AndAlso _
                metaDataItem.ExcelData.HeaderDetailIndicator <> MetaData.HeadDetailInd.DefaultIfHeaderNotLoaded Then

                Return rStatus.RangeSize
            End If
        Next
        Return defValue
    End Function

    ''' <summary>
    ''' Deletion is skipped while loading. The statuses are refreshed afterwards so that the sizing
    ''' helpers no longer see the removed range.
    ''' </summary>
    Private Sub DeleteRange(rangeVM As RangeVM)
        If _isLoading Then
            Return
        End If
        Dim excelMetaDataField As ExcelMetaDataField = _excelMetaData(rangeVM.FullPropertyName)
        _spreadsheetAPI.DeleteRangeFromSpreadsheet(excelMetaDataField.PropertyName, _extendedAttributes)
        _rangeGroupStatus.SetRangesStatus()
    End Sub

End Class
End Namespace
