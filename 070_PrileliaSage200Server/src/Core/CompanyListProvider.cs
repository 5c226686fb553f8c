/*
 * Supplies company lists from the Sage application, either through the current session or straight
 * from the Sage companies factory.
 */
using System.Collections.Generic;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.API.Types.Models;

using Prilelia.Sage200.Server.Utility;
namespace Prilelia.Sage200.Server.Core
{
    public class CompanyListProvider:ICompaniesListProvider
    {
        public CompanyListProvider(ISageApplication application)
        {
            _application = application;
        }

        public Types.ISessionContext SessionContext { get; set; }

        public List<Prilelia.API.Types.Models.CompanyDetailDTO> Companies()
        {
            // SessionContext must be assigned before this call; the context is set first so the
            // application lists companies for that session.
            SessionContext.SetContext();
            return _application.GetAvailableCompanies();
        }

        public List<CompanyDetailDTO> GetAllCompanies()
        {
            // Reads every company from the Sage factory without setting any session context first.
            return Sage.Accounting.SystemManager.CompaniesFactory.Factory.CreateNew().ConvertToCompanyList();
        }

        private ISageApplication _application;
}
}
