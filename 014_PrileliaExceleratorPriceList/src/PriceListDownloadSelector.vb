' Backs a dialog for choosing price lists to download. Each PriceListDownload row holds a price
' list Name and, in POP mode, an Account, and on first read looks up its matching browse entry,
' which supplies the Description. The view model holds the SOP and POP rows and closes through the
' handler it is given. Cancel unticks every row first, so the rows' IsSelected flags are the
' dialog's result.
Imports System.Collections.ObjectModel
Imports Prilelia.Excelerator.Shared
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.Wpf.Models

Public Class PriceListDownload
    Inherits BaseViewModel
    Public Property IsSelected As Boolean

    Private _Name As String

    Public Property Name As String
        Get
            Return _Name
        End Get

        Set(ByVal value As String)
            _Name = value

        End Set
    End Property

    ''' <summary>
    ''' Cached browse entry for this row, filled lazily by the SelectedPriceListItem getter or set
    ''' directly, and read by Description.
    ''' </summary>
    Private _selectedItem As PriceListBrowseDTO

    ''' <summary>
    ''' The setter discards the value, so the text always comes from the cached entry, or is empty
    ''' when none is resolved.
    ''' </summary>
    Public Property Description As String
        Get
            If _selectedItem IsNot Nothing Then
                Return _selectedItem.Description
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)

        End Set
    End Property

    Public ReadOnly Property PriceListType As String
        Get

            ' Any mode other than PriceListPOP reports SOP.
            If PriceListMode <> EnumPriceListMode.PriceListPOP Then
                Return "SOP"
            Else
                Return "POP"
            End If
        End Get
    End Property

    Private _account As String
    Public Property Account As String
        Get
            Return _account
        End Get
        Set(value As String)
            _account = value
            OnPropertyChanged("Account")
        End Set
    End Property

    Public Property PriceListMode As EnumPriceListMode

    Public Property SOPPriceList As ObservableCollection(Of PriceListBrowseDTO)

    Public Property POPPriceList As ObservableCollection(Of PriceListBrowseDTO)

    ''' <summary>
    ''' ShowDropdown and ShowTextBlock are always opposite: download mode shows the dropdown, and
    ''' any other mode shows the plain text block.
    ''' </summary>
    Public ReadOnly Property ShowDropdown() As Windows.Visibility
        Get

            If Not IsDownloadMode Then
                Return Windows.Visibility.Collapsed
            Else
                Return Windows.Visibility.Visible
            End If
        End Get

    End Property

    Public ReadOnly Property ShowTextBlock() As Windows.Visibility
        Get

            If Not IsDownloadMode Then
                Return Windows.Visibility.Visible
            Else
                Return Windows.Visibility.Collapsed
            End If
        End Get

    End Property

    Public Property IsDownloadMode As Boolean

    Public Property SelectedPriceListItem As PriceListBrowseDTO

        Get
            ' Lookup runs only while nothing is cached and Name is not blank. A failed match
            ' leaves the cache empty, so the next read searches again, and the list for the
            ' current mode must already be assigned.
            If _selectedItem Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Name) Then
                If Me.PriceListMode = EnumPriceListMode.PriceListPOP Then
                    ' POP entries match on both code and account, with a missing Account treated
                    ' as empty: Name "A1" with Account Nothing picks the first entry with Code
                    ' "A1" and Account "". SOP entries match on code alone.
                    _selectedItem = Me.POPPriceList.Where(Function(f) f.Code = Me.Name AndAlso f.Account = If(Me.Account, String.Empty)).FirstOrDefault
                Else
                    _selectedItem = Me.SOPPriceList.Where(Function(f) f.Code = Me.Name).FirstOrDefault
                End If

                OnPropertyChanged("Description")
            End If

            Return _selectedItem
        End Get
        Set(value As PriceListBrowseDTO)
            _selectedItem = value
            ' Copies the chosen entry's account so a later POP lookup matches it, while setting
            ' Nothing leaves Account as it was.
            If _selectedItem IsNot Nothing Then Account = _selectedItem.Account
            OnPropertyChanged("SelectedPriceListItem")
            OnPropertyChanged("Description")
        End Set
    End Property

End Class

Public Class PriceListDownloadSelectorViewModel
    Inherits BaseViewModel

    Public Delegate Sub CloseHandler()

    Public CloseMe As CloseHandler

    Private _SOPDownloadPriceLists As List(Of PriceListDownload)

    Public Property SOPDownloadPriceLists As List(Of PriceListDownload)
        Get
            Return _SOPDownloadPriceLists
        End Get
        Set(ByVal value As List(Of PriceListDownload))
            _SOPDownloadPriceLists = value
        End Set
    End Property

    Private _POPDownloadPriceLists As List(Of PriceListDownload)

    Public Property POPDownloadPriceLists As List(Of PriceListDownload)
        Get
            Return _POPDownloadPriceLists
        End Get
        Set(ByVal value As List(Of PriceListDownload))
            _POPDownloadPriceLists = value
        End Set
    End Property

    Private _OKCommand As System.Windows.Input.ICommand

    Public Property OKCommand As System.Windows.Input.ICommand
        Get
            Return _OKCommand
        End Get
        Set(ByVal value As System.Windows.Input.ICommand)
            _OKCommand = value
        End Set
    End Property

    Private _CancelCommand As System.Windows.Input.ICommand
    Public Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return _CancelCommand
        End Get
        Set(ByVal value As System.Windows.Input.ICommand)
            _CancelCommand = value
        End Set
    End Property


    ''' <summary>
    ''' OK's enabling check reads both row lists, so both must be non-null whenever it runs, and it
    ''' is true when any row in either list is ticked.
    ''' </summary>
    Public Sub New(closeHandler As CloseHandler)

        'Make OK Command
        OKCommand = New [Shared].UserControls.RelayCommand(AddressOf OnOk, Function() Me.SOPDownloadPriceLists.Any(Function(p) p.IsSelected) OrElse Me.POPDownloadPriceLists.Any(Function(p) p.IsSelected))
        'Make Cancel Command
        CancelCommand = New [Shared].UserControls.RelayCommand(AddressOf OnCancel)

        CloseMe = closeHandler
    End Sub


    ''' <summary>
    ''' Unticking every row before closing means whoever reads the rows afterwards sees no
    ''' selection.
    ''' </summary>
    Friend Sub OnCancel(ByVal obj As Object)

        For Each p In SOPDownloadPriceLists
            p.IsSelected = False
        Next
        For Each p In POPDownloadPriceLists
            p.IsSelected = False
        Next
        CloseMe.Invoke()
    End Sub

    ''' <summary>
    ''' Closes without touching the rows, leaving the ticked ones as the result.
    ''' </summary>
    Public Sub OnOk(ByVal obj As Object)
        CloseMe.Invoke()
    End Sub

End Class
