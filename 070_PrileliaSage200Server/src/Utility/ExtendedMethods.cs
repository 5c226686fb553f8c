/*
 * Turns a Sage company collection into a list of company DTOs, copying only each company's name in
 * enumeration order; an empty collection gives an empty list.
 */
using Sage.Common.Collections.Generic;
using System.Collections.Generic;
using Prilelia.API.Types.Models;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Server.Utility
{
    public static class ExtendedMethods
    {
        public static List<CompanyDetailDTO> ConvertToCompanyList(this Companies sageCompanyList)
        {
            var companyDtoList = new List<CompanyDetailDTO>();
            foreach (Sage.Accounting.Company company in sageCompanyList)
            {
                var compDto = new CompanyDetailDTO
                {
                    Name = company.Name
                };

                companyDtoList.Add(compDto);
            }
            return companyDtoList;
        }
    }
}
