' Backs a range-designer panel. It holds a tree of ranges (ChildRanges), a list of validation
' errors, a range size and a flat menu built from callbacks that the host supplies. The host sets
' the Action(Of MenuOption) properties and the Is...Active flags first, then calls AddMenuItems,
' which copies their current values into MenuOption entries appended to Options. Changes to the
' Errors collection created in the constructor are pushed into the tree as HasError and
' ErrorMessage on matching ranges, and the header and expanded state are announced again to
' bindings. BackupRangeSize and RestoreRangeSize keep one earlier positive size that can be put
' back later.
Imports Prilelia.Logging
Imports Prilelia.Wpf
Imports Prilelia.Wpf.Async
Imports Prilelia.Wpf.Models
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading
Imports System.Windows

Namespace Prilelia.Excelerator.Shared.UserControls.Helper
Public Class DesignerViewModel
Inherits BaseViewModel

    ''' <summary>
    ''' Title of the first header entry that AddMenuItems places in Options.
    ''' </summary>
    Private Const en_Menu_Tools As String = "Tools"

    ''' <summary>
    ''' Options and Errors start empty. The CollectionChanged handler is attached only to this
    ''' Errors instance, so a collection assigned later through the Errors setter does not update
    ''' range error flags.
    ''' </summary>
    Public Sub New()
        Options = New List(Of MenuOption)
        Errors = New ObservableCollection(Of RangeErrorViewModel)
        AddHandler Errors.CollectionChanged, AddressOf ErrorsCollectionChanged
        ' The CancelCommand wrapper supplies the cancellation token that the async lambda passes
        ' on to Utilities.RunProcessAsync when it opens the help page.
        Dim cancelCmd As New CancelCommand()
        HelpCommand = New AsyncCommand(cancelCmd.Wrap(Async Function(o As Object, token As CancellationToken)
                                                           Await Utilities.RunProcessAsync("https://www.vendor.example/excelerator-help/customise-excelerator#configure-designer", token)
                                                       End Function))
        ' Only BindableRangeDTO arguments are handled. Headers and ranges already on the sheet are
        ' ignored. Any other range has IsOnSheet set to True and is then passed to its own
        ' AddRangeHandler, so a second double-click on it does nothing.
        RangesDoubleClick = New RelayCommand(Sub(o As Object)
                                                 If o IsNot Nothing Then
                                                     Dim rng = TryCast(o, BindableRangeDTO)
                                                     If rng IsNot Nothing AndAlso Not rng.IsHeader AndAlso Not rng.IsOnSheet Then
                                                         rng.IsOnSheet = Not rng.IsOnSheet
                                                         rng.AddRangeHandler.Invoke(rng)
                                                     End If
                                                 End If
                                             End Sub)
    End Sub

    Private _rangeSize As Integer
    ''' <summary>
    ''' Every set raises a change notification, even when the value is unchanged. BackupRangeSize
    ''' and RestoreRangeSize read and write this property.
    ''' </summary>
    Property RangeSize As Integer
        Get
            Return _rangeSize
        End Get
        Set(value As Integer)
            _rangeSize = value
            OnPropertyChanged("RangeSize")
        End Set
    End Property
    ''' <summary>
    ''' Root of the range tree. Header entries hold their own ChildRanges, which FindRange and
    ''' ResetRangesAsValid walk recursively.
    ''' </summary>
    Private _childRanges As ObservableCollection(Of BindableRangeDTO) = New ObservableCollection(Of BindableRangeDTO)
    Property ChildRanges As ObservableCollection(Of BindableRangeDTO)
        Get
            Return _childRanges
        End Get
        Set(value As ObservableCollection(Of BindableRangeDTO))
            _childRanges = value
            OnPropertyChanged("ChildRanges")
        End Set
    End Property

    Private _canEditRangeSize As Boolean
    ''' <summary>
    ''' Plain notifying flag with no logic here. Whatever sets it decides whether the size can be
    ''' edited.
    ''' </summary>
    Property CanEditRangeSize As Boolean
        Get
            Return _canEditRangeSize
        End Get
        Set(value As Boolean)
            _canEditRangeSize = value
            OnPropertyChanged("CanEditRangeSize")
        End Set
    End Property

    Private _selectedRowsSize As Integer
    Property SelectedRowsSize As Integer
        Get
            Return _selectedRowsSize
        End Get
        Set(value As Integer)
            _selectedRowsSize = value
            OnPropertyChanged("SelectedRowsSize")
        End Set
    End Property

    ''' <summary>
    ''' Last positive RangeSize saved by BackupRangeSize. It stays 0 until a positive size is saved,
    ''' and while it is 0 RestoreRangeSize does nothing.
    ''' </summary>
    Private _lastRangeSize As Integer
    ''' <summary>
    ''' Zero or negative sizes are not saved. For example, if 5 is backed up, then the size is set
    ''' to 0 and backed up again, a restore still gives 5.
    ''' </summary>
    Public Sub BackupRangeSize()
        If (Me.RangeSize > 0) Then
            Me._lastRangeSize = Me.RangeSize
        End If
    End Sub

    Public Sub RestoreRangeSize()
        If (Me._lastRangeSize > 0) Then
            Me.RangeSize = Me._lastRangeSize
        End If
    End Sub

    ''' <summary>
    ''' Computed from IsBrowseAdded and has no setter, so the IsBrowseAdded setter raises its change
    ''' notification.
    ''' </summary>
    Public ReadOnly Property BrowseButtonContent As String
        Get
            If (Me.IsBrowseAdded) Then
                Return "Delete Browse"
            Else
                Return "Add Browse"
            End If
        End Get
    End Property

    Private _isBrowseAdded As Boolean
    Public Property IsBrowseAdded() As Boolean
        Get
            Return _isBrowseAdded
        End Get
        Set(ByVal value As Boolean)
            _isBrowseAdded = value
            OnPropertyChanged("IsBrowseAdded")
            OnPropertyChanged("BrowseButtonContent")
        End Set
    End Property

    ''' <summary>
    ''' True only when Errors exists and holds at least one item. It is recomputed on each read, so
    ''' its notifications come from the Errors setter and ErrorsCollectionChanged.
    ''' </summary>
    Public ReadOnly Property IsExpanded As Boolean
        Get
            Return If(Errors IsNot Nothing AndAlso Errors.Count > 0, True, False)
        End Get
    End Property

    Public ReadOnly Property ValidationHeader As String
        Get
            ' With three errors this gives "Validation Summary - 3 Errors". A missing or empty
            ' list gives "No Errors".
            Return If(Errors IsNot Nothing AndAlso Errors.Count > 0, "Validation Summary - " & Errors.Count & " Errors", "No Errors")
        End Get
    End Property

    Private _errors As ObservableCollection(Of RangeErrorViewModel)

    Property Errors As ObservableCollection(Of RangeErrorViewModel)
        Get
            Return _errors
        End Get
        Set(value As ObservableCollection(Of RangeErrorViewModel))
            _errors = value
            OnPropertyChanged("Errors")
            OnPropertyChanged("IsExpanded")
            OnPropertyChanged("ValidationHeader")
        End Set
    End Property

    ''' <summary>
    ''' Callback supplied by the host. AddMenuItems copies whichever delegate is set at the time it
    ''' runs into MenuOption.OnSelected, so setting these properties afterwards does not change
    ''' entries that already exist.
    ''' </summary>
    Private _ResizeDetailRanges As Action(Of MenuOption)

    Public Property ResizeDetailRanges As Action(Of MenuOption)
        Get
            Return _ResizeDetailRanges
        End Get
        Set(value As Action(Of MenuOption))
            _ResizeDetailRanges = value
        End Set
    End Property

    Private _SaveRangeDefinitions As Action(Of MenuOption)

    Public Property SaveRangeDefinitions As Action(Of MenuOption)
        Get
            Return _SaveRangeDefinitions
        End Get
        Set(value As Action(Of MenuOption))
            _SaveRangeDefinitions = value
        End Set
    End Property

    Private _LoadRangeDefinitions As Action(Of MenuOption)

    Public Property LoadRangeDefinitions As Action(Of MenuOption)
        Get
            Return _LoadRangeDefinitions
        End Get
        Set(value As Action(Of MenuOption))
            _LoadRangeDefinitions = value
        End Set
    End Property

    Private _RemoveOrphanRanges As Action(Of MenuOption)

    Public Property RemoveOrphanRanges As Action(Of MenuOption)
        Get
            Return _RemoveOrphanRanges
        End Get
        Set(value As Action(Of MenuOption))
            _RemoveOrphanRanges = value
        End Set
    End Property
    Private _UpdateSheetRanges As Action(Of MenuOption)

    Public Property UpdateSheetRanges As Action(Of MenuOption)
        Get
            Return _UpdateSheetRanges
        End Get
        Set(value As Action(Of MenuOption))
            _UpdateSheetRanges = value
        End Set
    End Property


    Private _AddBrowse As Action(Of MenuOption)

    Public Property AddBrowse As Action(Of MenuOption)
        Get
            Return _AddBrowse
        End Get
        Set(value As Action(Of MenuOption))
            _AddBrowse = value
        End Set
    End Property

    ''' <summary>
    ''' Starting checked state for the Add Browse entry. It is read only when AddMenuItems runs and,
    ''' like the other Is...Active flags, raises no change notification.
    ''' </summary>
    Private _IsAddBrowseActive As Boolean

    Public Property IsAddBrowseActive As Boolean
        Get
            Return _IsAddBrowseActive
        End Get
        Set(value As Boolean)
            _IsAddBrowseActive = value
        End Set
    End Property

    Private _AddExcelFormat As Action(Of MenuOption)

    Public Property AddExcelFormat As Action(Of MenuOption)
        Get
            Return _AddExcelFormat
        End Get
        Set(value As Action(Of MenuOption))
            _AddExcelFormat = value
        End Set
    End Property


    Private _IsAddExcelFormatActive As Boolean

    Public Property IsAddExcelFormatActive As Boolean
        Get
            Return _IsAddExcelFormatActive
        End Get
        Set(value As Boolean)
            _IsAddExcelFormatActive = value
        End Set
    End Property


    Private _ValidateLengthOnLoad As Action(Of MenuOption)

    Public Property ValidateLengthOnLoad As Action(Of MenuOption)
        Get
            Return _ValidateLengthOnLoad
        End Get
        Set(value As Action(Of MenuOption))
            _ValidateLengthOnLoad = value
        End Set
    End Property


    Private _IsValidateLengthOnLoadActive As Boolean

    Public Property IsValidateLengthOnLoadActive As Boolean
        Get
            Return _IsValidateLengthOnLoadActive
        End Get
        Set(value As Boolean)
            _IsValidateLengthOnLoadActive = value
        End Set
    End Property

    Private _AddLengthValidation As Action(Of MenuOption)

    Public Property AddLengthValidation As Action(Of MenuOption)
        Get
            Return _AddLengthValidation
        End Get
        Set(value As Action(Of MenuOption))
            _AddLengthValidation = value
        End Set
    End Property


    Private _IsAddLengthValidationActive As Boolean

    Public Property IsAddLengthValidationActive As Boolean
        Get
            Return _IsAddLengthValidationActive
        End Get
        Set(value As Boolean)
            _IsAddLengthValidationActive = value
        End Set
    End Property

    Private _AddColumnHeading As Action(Of MenuOption)

    Public Property AddColumnHeading As Action(Of MenuOption)
        Get
            Return _AddColumnHeading
        End Get
        Set(value As Action(Of MenuOption))
            _AddColumnHeading = value
        End Set
    End Property


    Private _IsAddColumnHeadingActive As Boolean

    Public Property IsAddColumnHeadingActive As Boolean
        Get
            Return _IsAddColumnHeadingActive
        End Get
        Set(value As Boolean)
            _IsAddColumnHeadingActive = value
        End Set
    End Property


    Private _AddHeaderLabels As Action(Of MenuOption)

    Public Property AddHeaderLabels As Action(Of MenuOption)
        Get
            Return _AddHeaderLabels
        End Get
        Set(value As Action(Of MenuOption))
            _AddHeaderLabels = value
        End Set
    End Property

    Private _IsAddHeaderLabelsActive As Boolean

    Public Property IsAddHeaderLabelsActive As Boolean
        Get
            Return _IsAddHeaderLabelsActive
        End Get
        Set(value As Boolean)
            _IsAddHeaderLabelsActive = value
        End Set
    End Property

    Private _AddTooltips As Action(Of MenuOption)

    Public Property AddTooltips As Action(Of MenuOption)
        Get
            Return _AddTooltips
        End Get
        Set(value As Action(Of MenuOption))
            _AddTooltips = value
        End Set
    End Property


    Private _IsAddTooltipsActive As Boolean

    Public Property IsAddTooltipsActive As Boolean
        Get
            Return _IsAddTooltipsActive
        End Get
        Set(value As Boolean)
            _IsAddTooltipsActive = value
        End Set
    End Property


    Private _AddColour As Action(Of MenuOption)

    Public Property AddColour As Action(Of MenuOption)
        Get
            Return _AddColour
        End Get
        Set(value As Action(Of MenuOption))
            _AddColour = value
        End Set
    End Property


    Private _AutoShift As Action(Of MenuOption)

    Public Property AutoShift As Action(Of MenuOption)
        Get
            Return _AutoShift
        End Get
        Set(value As Action(Of MenuOption))
            _AutoShift = value
        End Set
    End Property


    Private _IsAutoShiftActive As Boolean

    Public Property IsAutoShiftActive As Boolean
        Get
            Return _IsAutoShiftActive
        End Get
        Set(value As Boolean)
            _IsAutoShiftActive = value
        End Set
    End Property


    ''' <summary>
    ''' Adds a Tools header and its image entries, then an Options header followed mostly by
    ''' checkbox entries whose checked state comes from the Is...Active flags. Headers carry no
    ''' action. Options is appended to and never cleared, so a second call duplicates every entry.
    ''' </summary>
    Sub AddMenuItems()
        'Tools
        CreateMenuItem(True, en_Menu_Tools, False, False, String.Empty, Nothing, False)
        ' Image paths are component resource paths inside the shared assembly. Tools entries never
        ' show a checkbox and always start inactive.
        CreateMenuItem(False, "Resize Detail Ranges", False, True, "/Prilelia.Excelerator.Shared;component/Images/resize.png", Me.ResizeDetailRanges, False, "Change all the sizes of the detail ranges already added to the spreadsheet")
        CreateMenuItem(False, "Save Range Definition", False, True, "/Prilelia.Excelerator.Shared;component/Images/save_definition.png", Me.SaveRangeDefinitions, False, "Save where ranges have been added to the spreadsheet so that they can be applied to another spreadsheet")
        CreateMenuItem(False, "Load Range Definition", False, True, "/Prilelia.Excelerator.Shared;component/Images/load_definition.png", LoadRangeDefinitions, False, "Load a saved range definition and apply it to this spreadshhet")
        CreateMenuItem(False, "Remove Orphan Ranges", False, True, "/Prilelia.Excelerator.Shared;component/Images/remove_orphan.png", Me.RemoveOrphanRanges, False, "Remove range definitions that are no longer valid")
        CreateMenuItem(False, "Update Sheet Ranges", False, True, "/Prilelia.Excelerator.Shared;component/Images/update_ranges.png", Me.UpdateSheetRanges, False, "Update old range names to the latest version.  This is only needed for templates designed using an earlier version of Excelerator")

        'Options
        CreateMenuItem(True, "Options", False, False, String.Empty, Nothing, False)
        ' Some entries pass the callback without Me; both forms read the same instance properties.
        CreateMenuItem(False, "Add Browse", True, False, String.Empty, AddBrowse, Me.IsAddBrowseActive, "Add a browse marker for this module to this workbook")
        CreateMenuItem(False, "Add Excel Format To Range", True, False, String.Empty, AddExcelFormat, Me.IsAddExcelFormatActive, "Format ranges added to the spreadsheet using the defined format")
        CreateMenuItem(False, "Validate Length On Load", True, False, String.Empty, Me.ValidateLengthOnLoad, Me.IsValidateLengthOnLoadActive, "Validate Length for text type ranges on reading from sheet.")
        CreateMenuItem(False, "Add Length Validation", True, False, String.Empty, AddLengthValidation, Me.IsAddLengthValidationActive, "Add Excel length validation for text type ranges. This will prevent text that is too long being entered into a cell as it is entered")
        CreateMenuItem(False, "Add Column Heading", True, False, String.Empty, AddColumnHeading, Me.IsAddColumnHeadingActive, "Automatically add a label at the top of column ranges (those with multiple rows)")
        CreateMenuItem(False, "Add Header Labels", True, False, String.Empty, AddHeaderLabels, Me.IsAddHeaderLabelsActive, "Automatically add a label to the left of single cell ranges")
        CreateMenuItem(False, "Add Tool Tips", True, False, String.Empty, AddTooltips, Me.IsAddTooltipsActive, "Add tooltip text to be displayed when a cell in an added range is selected")
        ' Add Colour sits in the Options group but shows an image instead of a checkbox, and it
        ' always starts inactive.
        CreateMenuItem(False, "Add Colour", False, True, "/Prilelia.Excelerator.Shared;component/Images/add_colour.png", AddColour, False, "Add colour to ranges when they are entered")
        CreateMenuItem(False, "Auto shift", True, False, String.Empty, AutoShift, Me.IsAutoShiftActive, "Automatically select the next column to the right after adding a range (or below if creating header ranges)")
    End Sub

    ''' <summary>
    ''' Overload for entries without a tooltip. It passes an empty string, which the main overload
    ''' turns into Nothing.
    ''' </summary>
    Private Function CreateMenuItem(isHeader As Boolean, title As String, showCheckbox As Boolean, showImage As Boolean, imagePath As String, action As Action(Of MenuOption), isActive As Boolean) As MenuOption
        Return CreateMenuItem(isHeader, title, showCheckbox, showImage, imagePath, action, isActive, "")
    End Function

    Private Function CreateMenuItem(isHeader As Boolean, title As String, showCheckbox As Boolean, showImage As Boolean, imagePath As String, action As Action(Of MenuOption), isActive As Boolean, tooltipText As String) As MenuOption
        Dim menuOption As New MenuOption
        menuOption.Title = title
        menuOption.IsHeader = isHeader
        menuOption.ShowCheckBox = showCheckbox
        menuOption.ShowImage = showImage
        menuOption.ImagePath = imagePath
        menuOption.OnSelected = action
        menuOption.IsActive = isActive
        ' Blank or whitespace-only tooltip text becomes Nothing, so the entry has no tooltip at
        ' all instead of an empty one.
        menuOption.TooltipText = If(String.IsNullOrWhiteSpace(tooltipText), Nothing, tooltipText)
        ' Each entry is appended to Options as well as returned. AddMenuItems ignores the returned
        ' value.
        Options.Add(menuOption)

        Return menuOption
    End Function

    ''' <summary>
    ''' Set once in the constructor to open the help page. Its setter raises no change notification.
    ''' </summary>
    Private _HelpCommand As IPrileliaCommand
    Public Property HelpCommand As IPrileliaCommand
        Get
            Return _HelpCommand
        End Get
        Set(ByVal value As IPrileliaCommand)
            _HelpCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps HasError and ErrorMessage on the range tree in step with Errors. Each error is matched
    ''' to a range by comparing the error's Range with that range's ExcelMetaDataField.RangeName.
    ''' </summary>
    Private Sub ErrorsCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' A Reset (for example from Clear) carries no old items, so every non-header range in the
        ' tree is marked valid. ErrorMessage is not cleared on this path.
        If (e.Action = NotifyCollectionChangedAction.Reset) Then
            ResetRangesAsValid(Me.ChildRanges)
        End If

        If e.Action = NotifyCollectionChangedAction.Add Then
            ' Errors with a blank Range, or with a name that matches no range, stay in the list
            ' but flag nothing. If two ranges share a name, only the first one FindRange reaches
            ' is flagged.
            For Each i As RangeErrorViewModel In e.NewItems
                Dim rngName = i.Range
                If Not String.IsNullOrWhiteSpace(rngName) Then
                    Dim selectedRange = FindRange(rngName, Me.ChildRanges)
                    If selectedRange IsNot Nothing Then
                        selectedRange.HasError = True
                        selectedRange.ErrorMessage = i.ErrorDescription
                    End If
                End If
            Next
        End If
        ' Each removed item resets its matching range to no error. The entries still left in
        ' Errors are not checked.
        If e.Action = NotifyCollectionChangedAction.Remove Then
            For Each i As RangeErrorViewModel In e.OldItems
                Dim rngName = i.Range
                If Not String.IsNullOrWhiteSpace(rngName) Then
                    Dim selectedRange = FindRange(rngName, Me.ChildRanges)
                    If selectedRange IsNot Nothing Then
                        selectedRange.HasError = False
                        selectedRange.ErrorMessage = ""
                    End If
                End If
            Next

        End If

        ' Replace and Move actions change no range flags, but they still reach these
        ' notifications, so the header text and expanded state are refreshed for every kind of
        ' change.
        MyBase.RaisePropertyChanged(New PropertyChangedEventArgs("ValidationHeader"))
        OnPropertyChanged("IsExpanded")
        OnPropertyChanged("ValidationHeader")
    End Sub

    ''' <summary>
    ''' Recurses into header entries without changing the headers themselves. Only leaf ranges get
    ''' HasError cleared.
    ''' </summary>
    Private Sub ResetRangesAsValid(rngList As ObservableCollection(Of BindableRangeDTO))
        For Each rng As BindableRangeDTO In rngList
            If rng.IsHeader Then
                ResetRangesAsValid(rng.ChildRanges)
            Else
                rng.HasError = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search. A header's children are searched before the header's own name is
    ''' compared, so a matching child wins over its header. Returns Nothing when nothing in the tree
    ''' matches.
    ''' </summary>
    Private Function FindRange(rangeName As String, rngList As ObservableCollection(Of BindableRangeDTO)) As BindableRangeDTO
        Dim selectedRine As BindableRangeDTO = Nothing
        For Each rng As BindableRangeDTO In rngList
            If rng.IsHeader Then
                selectedRine = FindRange(rangeName, rng.ChildRanges)
                If selectedRine IsNot Nothing Then
                    Return selectedRine
                End If
            End If
            If rng.ExcelMetaDataField.RangeName = rangeName Then
                Return rng
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Text bound for display, with notification on every set. Nothing else in this class reads it.
    ''' </summary>
    Private _rangeDescription As String
    Public Property RangeDescription As String
        Get
            Return _rangeDescription
        End Get
        Set(ByVal value As String)
            _rangeDescription = value
            OnPropertyChanged("RangeDescription")
        End Set
    End Property

    ''' <summary>
    ''' Flat list in which each header entry is followed by the items of its group, in the order
    ''' AddMenuItems adds them. The setter raises no notification.
    ''' </summary>
    Private _Options As List(Of MenuOption)
    Public Property Options() As List(Of MenuOption)
        Get
            Return _Options
        End Get
        Set(value As List(Of MenuOption))
            _Options = value
        End Set
    End Property


    ''' <summary>
    ''' Set in the constructor to the double-click command that places a range on the sheet.
    ''' </summary>
    Private _RangesDoubleClick As IPrileliaCommand
    Public Property RangesDoubleClick As IPrileliaCommand
        Get
            Return _RangesDoubleClick
        End Get
        Set(ByVal value As IPrileliaCommand)
            _RangesDoubleClick = value
        End Set
    End Property


End Class
End Namespace
