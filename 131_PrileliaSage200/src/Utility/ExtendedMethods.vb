' Converts a Sage company collection into a list of company DTOs that carry only each company's
' name; an empty collection gives an empty list.
Imports Prilelia.API.Types.Models
Imports Sage.Accounting.SystemManager

Namespace Utility
Public Module ExtendedMethods

  Public Function ConvertToCompanyList(ByVal sageCompanyList As Companies) As Generic.List(Of CompanyDetailDTO)

    Dim _companyList As New Generic.List(Of CompanyDetailDTO)
    For Each company As Sage.Accounting.Company In sageCompanyList

      Dim itemAsDTO As New CompanyDetailDTO
      itemAsDTO.Name = company.Name

      _companyList.Add(itemAsDTO)
    Next

    Return _companyList
  End Function
End Module
End Namespace
