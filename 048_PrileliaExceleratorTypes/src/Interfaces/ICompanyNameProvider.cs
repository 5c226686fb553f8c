/*
 * Gives the selected company, the current company's name, and the company detail chosen from the
 * menu.
 */
using Prilelia.API.Types.Models;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface ICompanyNameProvider
    {
        string GetSelectedCompany();
        string GetCurrentCompanyName();
        CompanyDetailDTO MenuSelectedCompany { get; }
    }
}
