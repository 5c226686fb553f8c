/*
 * Customer data access merges the generic trader and master DTO contracts with customer browsing
 * and head office accounts. It adds Sage customer lookups, and it resolves pricing, finance
 * charge, discount group and layout settings from text or numeric keys.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Sage.Accounting;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SalesLedger;

namespace Prilelia.Sage200.Finance.Server.SalesLedger
{
    public interface ICustomerDAO : ITraderDAO<CustomerDTO>, IMasterDAO<CustomerDTO>
    {
        List<CustomerBrowseDTO> GetCustomers(bool activeStatus);
        CustomerBrowseDTO GetCustomer(string reference);
        CustomerDiscountGrp GetCustomerPromotions(string reference);
        Customer GetCustomerData(string reference);
        List<CustomerBrowseDTO> GetHeadOfficeAccounts();
        List<object> CustomerByFieldsAsObjects(BrowseGetDataArgs dataArgs);
        PersistentCustomer FindPersistentCustomer(string accountNo);
        object FindStatementLayout(string name);
        OrderValueDiscount FindOrderValueDiscount(string name);
        /// <summary>
        /// Looks up a finance charge by its decimal percentage rather than by a name.
        /// </summary>
        FinanceCharge FindFinanceCharge(decimal financeChargePercentage);
        PriceBand FindPriceBand(string priceBandName);

        /// <summary>
        /// Checks a value against one analysis code slot of a Sage Customer that has already been
        /// fetched, such as the one from GetCustomerData.
        /// </summary>
        bool ValidateAnalysisCode(Customer customer, int analysisCodeIndex, string analysisCodeValue);
        CustomerDiscountGroup FindDiscountGroup(string discountGroupName);
        object FindHeadOfficeLayout(string name);
    }
}
