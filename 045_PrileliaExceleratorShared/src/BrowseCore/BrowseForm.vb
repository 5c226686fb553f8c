' Modal WPF dialog that hosts a BrowseControl and exposes it through IBrowseForm. A caller sets
' the title, filter text, fields and starting row, hands over item sources with SetDataSource, and
' then calls Display, which blocks in ShowDialog until the form closes. The form's starting size
' comes from the primary screen's working area, and positive override values replace it. OK can
' come from the view model's command, the btnOK button or the control's exit handler. Each of
' these goes through OnOKSelected and sets IsOK, so derived forms can hook in at one place.
Imports Prilelia.Excelerator.Shared.Interfaces
Imports Prilelia.Excelerator.Shared.UserControls
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.UI
Imports Prilelia.Excelerator.UI.ViewModels
Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Shared.BrowseCore

Public Class BrowseForm
    Inherits ValidationFormWithAsync(Of BrowseControl)
    Implements IBrowseForm

#Region " Declarations "

    Private _FilterTextSearch As String
    ''' <summary>
    ''' -1 means no override, and SetSize applies only values above zero.
    ''' </summary>
    Private _overrideWidth As Int32 = -1
    Private _SelectedIndex As Integer
    Private _FieldsToShow As IEnumerable(Of ExtendedBrowseFieldMetadata)
    Private _overrideHeight As Int32 = -1
    Private _isOk As Boolean
    ''' <summary>
    ''' Guards against attaching the control's event handlers again when SetDataSource is called
    ''' more than once.
    ''' </summary>
    Private _handlersAttached As Boolean


    Public Sub New()
        ' -1 keeps Display from forcing a grid selection.
        SelectedIndex = -1
        ' The view model's OK command calls back into ActionOnOk, which routes to the overridable
        ' OnOKSelected.
        Dim vm = New BrowseFormViewModel(AddressOf ActionOnOk)
        vm.Caption = "Browse Data"
        vm.Buttons = Wpf.Enums.MessageBoxWindowButtons.OKCancel

        ViewModel = vm
    End Sub

    Private Sub ActionOnOk(obj As ValidationViewModel)
        OnOKSelected()
    End Sub

#End Region

#Region " Overrides "
    Protected ReadOnly Property BrowseControl() As BrowseControl
        Get
            Return UserControlToShow
        End Get
    End Property

    Protected Overrides Sub InitForm()
        MyBase.InitForm()

        ' lets the dialog form have a percentage of the screen up to a max
        Me.MaxWidth = (Screen.PrimaryScreen.WorkingArea.Width * 0.9)  'give a small margin each side of the screen
        ' For a working area 1920 pixels wide, MaxWidth is 1728 and the starting Width is 1344.
        Me.Width = (Screen.PrimaryScreen.WorkingArea.Width * 0.7)      'give some percentage to start off
        Me.Height = (Screen.PrimaryScreen.WorkingArea.Height * 0.7)    '70% of the screen
        ' OnExit marks the form OK, runs the selection logic and closes it.
        Me.BrowseControl.CloseHandler = New BrowseControl.ExitHandler(AddressOf OnExit)
    End Sub
#End Region

#Region " Properties "

    Public Property FilterTextSearch As String Implements IBrowseForm.FilterTextSearch
        Get
            Return Me._FilterTextSearch
        End Get
        Set(ByVal value As String)
            Me._FilterTextSearch = value
        End Set
    End Property

    Public Property OverrideWidth As Integer Implements IBrowseForm.OverrideWidth
        Get
            Return Me._overrideWidth
        End Get
        Set(ByVal value As Integer)
            Me._overrideWidth = value
            ' Resizes at once, so OverrideWidth 0 or -1 leaves the current width as it is.
            Me.SetSize()
        End Set
    End Property

    Public Property SelectedIndex As Integer Implements IBrowseForm.SelectedIndex
        Get
            Return Me._SelectedIndex
        End Get
        Set(ByVal value As Integer)
            Me._SelectedIndex = value
        End Set
    End Property

    Public Property FieldsToShow As IEnumerable(Of ExtendedBrowseFieldMetadata) Implements IBrowseForm.FieldsToShow
        Get
            Return Me._FieldsToShow
        End Get
        Set(ByVal value As IEnumerable(Of ExtendedBrowseFieldMetadata))
            Me._FieldsToShow = value
        End Set
    End Property

    Public Property OverrideHeight As Integer Implements IBrowseForm.OverrideHeight
        Get
            Return Me._overrideHeight
        End Get
        Set(ByVal value As Integer)
            Me._overrideHeight = value
            Me.SetSize()
        End Set
    End Property

    ''' <summary>
    ''' For example, OverrideHeight 500 with OverrideWidth -1 sets Height to 500 and leaves Width
    ''' unchanged.
    ''' </summary>
    Private Sub SetSize()
        If OverrideHeight > 0 Then
            Height = OverrideHeight
        End If
        If OverrideWidth > 0 Then
            Width = OverrideWidth
        End If
    End Sub

#End Region

#Region " Methods "
    Public Sub DisplayNoData() Implements IBrowseForm.DisplayNoData
        Wpf.CustomMessage.ShowMessage("No data is available", "No data...", MessageBoxIcon.Exclamation, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
    End Sub

    Public Sub DisplayError(ByVal errorMessage As String, ByVal title As String) Implements IBrowseForm.DisplayError
        Wpf.CustomMessage.ShowMessage(errorMessage, title, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
    End Sub

    Public Property IsMultiSelectionAllowed As Boolean Implements IBrowseForm.IsMultiSelectionAllowed
        Get
            Return BrowseControl.IsMultiSelectionAllowed
        End Get
        Set(ByVal value As Boolean)
            BrowseControl.IsMultiSelectionAllowed = value
        End Set
    End Property

    Public Sub Display() Implements IBrowseForm.Display

        ' Applied before ShowDialog because that call blocks until the dialog closes.
        If SelectedIndex >= 0 Then Me.BrowseControl.grdSource.SelectedIndex = SelectedIndex

        Me.BrowseControl.FieldList = FieldsToShow
        'show form
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Wraps the single source in a list and uses the list overload, so all data loading follows
    ''' one path.
    ''' </summary>
    Public Sub SetDataSource(Of T)(ByVal item As ItemSource(Of T)) Implements IBrowseForm.SetDataSource
        Dim col = New List(Of IItemSource)
        col.Add(item)
        SetDataSource(col)
    End Sub

    Public Sub SetDataSource(ByVal item As IItemSource) Implements IBrowseForm.SetDataSource
        Dim col = New List(Of IItemSource)
        col.Add(item)
        SetDataSource(col)
    End Sub

    Public Sub SetDataSource(items As System.Collections.Generic.List(Of Forms.IItemSource)) Implements IBrowseForm.SetDataSource

        ' Clears the control's sources and refreshes the grid before the new list is assigned, so
        ' the grid does not show rows from an earlier load.
        BrowseControl.ItemSources = Nothing
        BrowseControl.grdSource.Refresh(False, True, True, True, True)

        BrowseControl.ItemSources = items
        Me.BrowseControl.filterTextBox.Text = FilterTextSearch
        ' The caption is read from the base class's Title, not from this class's Title property.
        ViewModel.Caption = MyBase.Title

        ' Filter text and sources are updated on every call, but the event handlers are attached
        ' only on the first call.
        If _handlersAttached Then Return
        _handlersAttached = True
        AddHandler BrowseControl.VisibleFieldListChanged, Sub(fields, item) RaiseEvent OnFieldsSelectionChange(fields, item)
        AddHandler BrowseControl.OrderChanged, Sub(fields) RaiseEvent OnOrderChanged(fields)
        ' Copies the control's validity into the view model and re-queries the OK command, so OK
        ' is enabled only while the selection is valid.
        AddHandler BrowseControl.CanExecuteOk, Sub(isValid)
                                                   DirectCast(ViewModel, BrowseFormViewModel).IsValid = isValid
                                                   DirectCast(ViewModel, BrowseFormViewModel).OKCommand.RaiseCanExecuteChanged()
                                               End Sub
    End Sub

    Public Event OnFieldsSelectionChange As IBrowseForm.OnFieldsSelectionChangeEventHandler Implements IBrowseForm.OnFieldsSelectionChange

    Public Event OnOrderChanged As IBrowseForm.OnOrderChangedEventHandler Implements IBrowseForm.OnOrderChanged

#End Region

#Region " Properties Implementation "

    Public ReadOnly Property IsOK() As Boolean Implements IBrowseForm.IsOK
        Get
            Return Me._isOk
        End Get
    End Property
#End Region

#Region " Methods Implementation "
    Private _BrowseTitle As String
    Public Property Title() As String Implements IBrowseForm.Title
        Get
            Return Me._BrowseTitle
        End Get
        Set(ByVal value As String)
            Me._BrowseTitle = value
        End Set
    End Property

    ''' <summary>
    ''' btnOK runs the OK path, and every other button only closes the form, leaving IsOK as it was.
    ''' </summary>
    Protected Overrides Sub OnButtonClick(sender As Button)

        If sender.Name = "btnOK" Then
            OnOKSelected()
            Me._isOk = True
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' The value argument is not used, and the form is always treated as OK.
    ''' </summary>
    Private Sub OnExit(value As Boolean)
        Me._isOk = True
        OnOKSelected()
        Me.Close()
    End Sub

    ''' <summary>
    ''' In single-selection mode, the control is told to pick one record before the form is marked
    ''' OK.
    ''' </summary>
    Protected Overridable Sub OnOKSelected()
        If Not Me.BrowseControl.IsMultiSelectionAllowed Then
            Me.BrowseControl.SelectSingleRecord()
        End If
        Me._isOk = True
    End Sub

    Public Sub RefreshData(Of T)(item As IItemSource) Implements IBrowseForm.RefreshData
        ' Passes the source straight to the control, without touching the dialog.
        Me.BrowseControl.RefreshData(item)
    End Sub

#End Region


End Class

End Namespace
