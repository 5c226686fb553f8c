''' <summary>
''' Backs the multi-company selection control. It builds one selectable wrapper per allowed company
''' on first read and keeps a select-all flag in step with the individual rows. On OK it joins the
''' checked company codes with commas and closes the form through the FormServiceProvider, while
''' Cancel sets the result to Nothing. Callers read SelectedCompanies after the form closes; until
''' either command runs, it is Nothing.
''' </summary>
Public Class MultiCompanySelectionViewModel
    Inherits Prilelia.Excelerator.Shared.UserControls.ViewModelBase


    'start with list
    Private _companies As List(Of ExtendedCompanyDTO)
    Private _companyListProvider As ICompanyListProvider
    Private _formServiceProvider As FormServiceProvider

    Public Sub New(companyListProvider As ICompanyListProvider, formServiceProvider As FormServiceProvider)
        _companyListProvider = companyListProvider
        _formServiceProvider = formServiceProvider
    End Sub

    Public ReadOnly Property Companies As List(Of ExtendedCompanyDTO)
        Get
            ' The list is built once per view model and the same items are returned afterwards, so
            ' selections a caller sets before showing the form survive binding.
            If _companies Is Nothing Then
                _companies = New List(Of ExtendedCompanyDTO)

                For Each c In _companyListProvider.AllowedCompanies
                    _companies.Add(New ExtendedCompanyDTO(c))
                Next
                
            End If
            Return _companies
        End Get
    End Property

    Private _selectAll As Boolean
    Public Property SelectAll As Boolean
        Get
            Return _selectAll

        End Get
        Set(value As Boolean)
            ' Setting the flag checks or unchecks every row, and each row raises its own
            ' IsSelected change so the view updates row by row.
            _selectAll = value
            For Each c In Companies
                c.IsSelected = _selectAll
            Next

            OnPropertyChanged("SelectAll")
        End Set
    End Property


    Public _okCommand As System.Windows.Input.ICommand
    Public ReadOnly Property OKCommand As System.Windows.Input.ICommand
        Get
            If _okCommand Is Nothing Then
                _okCommand = New Prilelia.Excelerator.Shared.UserControls.RelayCommand(Sub(o)

                                                                      ' Joins company codes, not the descriptions exposed
                                                                      ' as Company, so checking A and C out of A, B and C
                                                                      ' gives "A,C".
                                                                      _selectedCompanies = String.Join(",", (From c In Companies Where c.IsSelected Select c._company.Company).ToArray)

                                                                      _formServiceProvider.Close()

                                                                  End Sub,
                                                                  Function(o)

                                                                      ' Each CanExecute query also recomputes SelectAll
                                                                      ' from the rows, so ticking the last unchecked row
                                                                      ' turns select-all on without going through the
                                                                      ' setter that would overwrite every row.
                                                                      _selectAll = Companies.All(Function(c) c.IsSelected)
                                                                      OnPropertyChanged("SelectAll")
                                                                      ' OK is enabled only while at least one company is
                                                                      ' checked.
                                                                      Return Companies.Any(Function(c) c.IsSelected)


                                                                  End Function)

            End If
            Return _okCommand
        End Get


    End Property

    Public _cancelCommand As System.Windows.Input.ICommand
    Private _selectedCompanies As String

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            If _cancelCommand Is Nothing Then
                _cancelCommand = New Prilelia.Excelerator.Shared.UserControls.RelayCommand(Sub(o)

                                                                          ' Nothing, not an empty string, marks a cancel, and
                                                                          ' the browse class returns it unchanged.
                                                                          _selectedCompanies = Nothing
                                                                          _formServiceProvider.Close()

                                                                      End Sub)

            End If
            Return _cancelCommand
        End Get
    End Property

    Public ReadOnly Property SelectedCompanies As String
        Get
            Return _selectedCompanies
        End Get
    End Property

End Class


Public Class ExtendedCompanyDTO
    Inherits Prilelia.Excelerator.Shared.UserControls.ViewModelBase

    Friend _company As Prilelia.IP.Types.PrileliaCompanyInterface

    Public Sub New(company As Prilelia.IP.Types.PrileliaCompanyInterface)
        _company = company
    End Sub

    Private _isSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            _isSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Company returns the description and Name returns the code; the browse class matches
    ''' preselection on Name.
    ''' </summary>
    Public ReadOnly Property Company As String
        Get

            Return _company.Description

        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _company.Company
        End Get
    End Property


End Class
