' Opens a multi-select company form, prechecks the companies named in the current company setting,
' and returns the confirmed selection as a comma-joined list of company codes. The view model
' closes the form through a FormServiceProvider that wraps this same form instance, and it holds
' the result that is read after ShowForm returns.
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.Shared.Data
Imports Prilelia.Excelerator.Shared.Forms

Namespace Browse
    Public Class MultiCompanySelectionBrowse : Implements IBrowseCompany

        Private _companyBrowse As MultiCompanySelectionForm

        Public Property CompanyListProvider As ICompanyListProvider
        Public Property CompanyNameProvider As ICompanyNameProvider
        Public Property Excelerator As ExceleratorBase

        Public Function BrowseCompany() As String Implements IBrowseCompany.BrowseCompany

            _companyBrowse = New MultiCompanySelectionForm()

            Dim vm = New MultiCompanySelectionViewModel(CompanyListProvider, New FormServiceProvider(_companyBrowse))

            'set companies
            If CompanyNameProvider IsNot Nothing Then
                ' The setting is split on commas with no trimming, so "A,B" prechecks codes A and
                ' B, while "A, B" leaves B unmatched because the entry is " B".
                Dim companyNames As List(Of String) = CompanyNameProvider.GetCurrentCompanyName().Split(Char.Parse(",")).ToList()
                If companyNames IsNot Nothing Then
                    For Each c In vm.Companies
                        If companyNames.Contains(c.Name) Then
                            c.IsSelected = True
                        End If
                    Next
                End If
            End If


            _companyBrowse.ShowForm(vm)


            Return vm.SelectedCompanies

        End Function

    End Class

End Namespace
