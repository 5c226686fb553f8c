/*
 * Builds one Autofac container per test for the customer module's save API. It registers a cache
 * manager, the S200 and finance object bindings, the given licence check, a trader access check, a
 * message source over the UK trader map, any validator types passed in, and a CustomerSaveAPI with
 * IsExcelerator set. Build then connects the ISageApplication it resolves and sets the demo
 * company active before returning, so DAOs resolved afterwards read that company. CustomerSaveAPI
 * keeps the base save path but records account references in Saved instead of writing them, so a
 * test can see whether any row got past the licence gate.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.ObjectStore;

namespace Prilelia.Tests.FinanceServer
{
    // The one double: the licence check that the program hands to every business API.
    public class LicenceCheckDouble : ILicenceCheck
    {
        /// <summary>
        /// The default summary refuses. A check built with no arguments gives an unlicensed gate,
        /// and tests that need a licence replace Summary.
        /// </summary>
        public LicenceDataDTO Summary { get; set; } = new LicenceDataDTO { IsLicenced = false };
        /// <summary>
        /// Holds every product code asked for, in call order with repeats kept, so a test can
        /// assert exactly which codes the gate requested and how often.
        /// </summary>
        public List<string> AskedFor { get; } = new List<string>();

        /// <summary>
        /// Records the code, then returns the same Summary object whatever code is asked for.
        /// </summary>
        public LicenceDataDTO GetLicenceSummary(string productCode)
        {
            AskedFor.Add(productCode);
            return Summary;
        }

        /// <summary>
        /// Fixed at Standard, apart from whatever LicenceType the Summary carries.
        /// </summary>
        public LicenceType LicenceType => LicenceType.Standard;
    }

    public class CustomersLicence : LicenceService
    {
        /// <summary>
        /// The unlicensed test expects this code both in the exception message and as the only
        /// entry in AskedFor.
        /// </summary>
        public override string ProductCode => "ES200CUSSTPR";
        public override string EnterpriseProductCode => "ES200CUSENPR";
    }

    // A customer module's save API on 058's master API, as the customers server builds it.
    public class CustomerSaveAPI : MasterServerAPI<CustomerBaseDTO, CustomerDTO>
    {
        /// <summary>
        /// Account references in the order SaveSingleItem was reached. It stays empty when the save
        /// was refused before any row.
        /// </summary>
        public List<string> Saved { get; } = new List<string>();

        /// <summary>
        /// The DAO is cast with a direct cast, so a resolved ICustomerDAO that is not an
        /// IMasterDAO&lt;CustomerDTO&gt; throws InvalidCastException when the API is resolved.
        /// </summary>
        public CustomerSaveAPI(IAPIServiceAggregate aggregate, ICustomerDAO customerDAO, Prilelia.API.Common.Validation.DTOValidatorGroup group)
            : base(aggregate, (IMasterDAO<CustomerDTO>)customerDAO, group, null)
        {
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.Customers;

        protected override LicenceService LicenceServiceFactory() => new CustomersLicence();

        protected override PersistentObject GetData(string code) => null;

        /// <summary>
        /// Returns an empty ResultList and touches nothing, whatever codes are passed.
        /// </summary>
        public override ResultList Delete(List<string> codes) => new ResultList();

        /// <summary>
        /// Where the base save hands over each row: only the account reference is kept.
        /// </summary>
        protected override void SaveSingleItem(CustomerBaseDTO baseDTO, CustomerDTO dto) => Saved.Add(dto.AccountReference);
    }

    // The Sage session and the module's scope, joined as the add-in and its module factory join
    // them: the company and cache services of the shell, S200ServerModule's bindings and the
    // customer module's access check and message maps.
    public static class CustomerModule
    {
        /// <summary>
        /// Each call returns a new container that the caller owns and must dispose. The validator
        /// types are used twice: they are registered in the container, and they also form the
        /// validator group of the save API.
        /// </summary>
        public static IContainer Build(LicenceCheckDouble licence, params Type[] validators)
        {
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            // One cache manager is shared by everything resolved from this container.
            builder.Register(_ => new CacheManager()).As<ICacheManager>().SingleInstance();
            builder.RegisterModule(new S200ObjectBindings());
            builder.RegisterModule(new FinanceObjectBindings());
            // This instance is registered after the binding modules. Under Autofac's last-wins
            // rule it is the default ILicenceCheck even if a module registers another one.
            builder.RegisterInstance(licence).As<ILicenceCheck>();
            // One registration serves both access-check interfaces. Each resolve creates a new
            // instance, because no sharing is set.
            builder.Register(_ => new TraderModuleAccessCheck(new AuthorisationCheck())).As<IModuleAccessCheck, ITraderModuleAccessCheck>();
            // The message source knows only the UK trader map's texts.
            builder.Register<IMessageSource>(_ => new MessageSource(new List<Type> { typeof(traderMessageMapUK) }));
            foreach (var validator in validators)
            {
                // Each validator is registered as its own type so that CreateValidatorGroup can
                // resolve it from the component context.
                builder.RegisterType(validator);
            }
            // The Standard (Excelerator) product asks for its STPR product codes.
            builder.Register(c => new CustomerSaveAPI(c.Resolve<IAPIServiceAggregate>(), c.Resolve<ICustomerDAO>(),
                S200ObjectBindings.CreateValidatorGroup(validators, c.Resolve<IComponentContext>())) { IsExcelerator = true });
            var container = builder.Build();

            // The connection and the active company must be set before the container is handed
            // back; tests resolve DAOs straight after Build.
            var application = container.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            return container;
        }

        /// <summary>
        /// Sets SourceId to 1, 2, 3… in argument order, changing the DTOs passed in. For example,
        /// Batch(a, b, c) gives c SourceId 3, which is the row its errors report. No arguments
        /// gives an empty batch.
        /// </summary>
        public static CustomerBaseDTO Batch(params CustomerDTO[] customers)
        {
            var batch = new CustomerBaseDTO();
            var row = 1;
            foreach (var customer in customers)
            {
                customer.SourceId = row++;
                batch.CustomerList.Add(customer);
            }

            return batch;
        }
    }
}
