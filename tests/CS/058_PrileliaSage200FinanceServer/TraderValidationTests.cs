/*
 * Checks the currency rule on three customers of one batch. The first is an existing account with
 * an unchanged currency, the second an existing account whose currency is changed, and the third a
 * new account with a currency the company lacks. Each row is validated through a validator group
 * built from the container. The errors land on the batch's ErrorList carrying their rows'
 * SourceIds, and the message mapper then turns them into text.
 */
using System.Linq;
using Autofac;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server;
using Xunit;

namespace Prilelia.Tests.FinanceServer
{
    // The trader rules of the customer and supplier jobs, against the stand-in's demo company.
    public class TraderValidationTests
    {
        [Fact]
        public void CurrencyRulesComeBackOnTheirRowsInWords()
        {
            // A Standard, licensed summary keeps the licence check out of the way.
            var licensed = new LicenceCheckDouble { Summary = new LicenceDataDTO { IsLicenced = true, LicenceType = LicenceType.Standard } };
            using (var container = CustomerModule.Build(licensed, typeof(CurrencyValidator)))
            {
                var customers = container.Resolve<ICustomerDAO>();
                // An existing account keeps its currency; a new one takes a currency the company has.
                var same = new CustomerDTO { AccountReference = "ABB001", Currency = "GBP", SageObject = customers.GetCustomerData("ABB001") };
                var changed = new CustomerDTO { AccountReference = "BRO001", Currency = "EUR", SageObject = customers.GetCustomerData("BRO001") };
                var unknown = new CustomerDTO { AccountReference = "NEW001", Currency = "XYZ", SageObject = Sage.Accounting.SalesLedger.CustomerFactory.Factory.CreateNew() };
                // Batch must run before Validate: it gives the rows SourceIds 1 to 3, and those
                // are the values the errors carry.
                var batch = CustomerModule.Batch(same, changed, unknown);
                // This group is built here from the container and is separate from the one inside
                // CustomerSaveAPI.
                var group = S200ObjectBindings.CreateValidatorGroup(new[] { typeof(CurrencyValidator) }, container);
                var mapper = container.Resolve<IMessageMapper>();

                Assert.True(group.Validate(same));
                Assert.False(group.Validate(changed));
                Assert.False(group.Validate(unknown));

                // Row 1 passes and adds nothing, so only rows 2 and 3 appear, in validation order.
                Assert.Equal(new[] { 2, 3 }, batch.ErrorList.Select(e => (int)e.SourceId));
                // MapErrorMessage fills each Description in place; the assertion after it reads
                // those texts.
                batch.ErrorList.ForEach(mapper.MapErrorMessage);
                Assert.Equal(new[]
                {
                    "Currency cannot be changed after the account has been made active or filed",
                    "Unable to save the account as currency is not valid"
                }, batch.ErrorList.Select(e => e.Description));
            }
        }
    }
}
