' Shows a modal company picker filled from the allowed companies and returns the chosen company's
' code, or an empty string when no choice was confirmed. The form reports back through the OK and
' exit callbacks, which set the state that is read after ShowDialog returns.
Imports Prilelia.Excelerator.Core
Imports Prilelia.Excelerator.Shared.Data
Imports Prilelia.Excelerator.Shared.Forms

Namespace Browse
    Public Class CompanyBrowse : Implements IBrowseCompany

        Private _companyBrowse As FrmCompanyBrowse
        Public Property CompanyListProvider As ICompanyListProvider
        Private _selectedCompany As ExcelCompaniesDTO


        Public Function BrowseCompany() As String Implements IBrowseCompany.BrowseCompany

            ' The installer registers this class as a singleton, so without this reset a cancelled
            ' dialog would return the company chosen on a previous call.
            _selectedCompany = Nothing

            _companyBrowse = New FrmCompanyBrowse
            _companyBrowse.ExitHandler = AddressOf OnExit
            _companyBrowse.OKHandler = AddressOf OnOk

            _companyBrowse.DataSource = CreateCompanyList()
            _companyBrowse.ShowDialog()

            If _selectedCompany IsNot Nothing Then
                Return _selectedCompany.Company
            Else
                Return String.Empty
            End If

        End Function

        Private Sub OnExit()

        End Sub

        Private Function CreateCompanyList() As List(Of ExcelCompaniesDTO)

            Dim companyList = New List(Of ExcelCompaniesDTO)

            For Each company In CompanyListProvider.AllowedCompanies
                companyList.Add(New ExcelCompaniesDTO With {.Company = company.Company, .Description = company.Description})
            Next

            Return companyList

        End Function

        Private Sub OnOk()
            ' Only the OK callback stores a choice; OnExit does nothing, so closing the form any
            ' other way leaves the result as an empty string.
            _selectedCompany = _companyBrowse.SelectedCompany
        End Sub
    End Class
End Namespace
