using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.Common.DataAccess;
using Sage.Common.Logging;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Trader
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    /// <summary>
    /// Represents the exception thrown for customer maintenance when the users try to
    /// get new account number after the number cycle of the account reference is exhausted.
    /// </summary>
    public class AutoGenerateReferenceException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AutoGenerateReferenceException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public AutoGenerateReferenceException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    /// Base class for traders API that has all impacted methods for both supplier and customers
    /// </summary>
    /// <typeparam name="TBaseDTO">The type of the base dto.</typeparam>
    /// <typeparam name="TDTO">The type of the DTO.</typeparam>
    /// <typeparam name="TSingleVal">The type of the single val.</typeparam>
    [DataContract]
    public abstract class TraderServerAPI<TBaseDTO, TDTO, TSingleVal> : MasterServerAPI<TBaseDTO, TDTO>, ITraderAPI<TDTO>
        where TBaseDTO : TraderBaseDTO
        where TDTO : TraderDTO, new()
        where TSingleVal : DTOValidatorGroup, new()
    {
        private readonly ICurrencySDAO _currencySDAO;
        private readonly INextValueProvider _traderNextValueProvider;
        /// <summary>
        /// Defines the trader's DAO object
        /// </summary>
        protected readonly ITraderDAO<TDTO> TraderDAO;
        /// <summary>
        /// Defines the analysis codes DAO object.
        /// </summary>
        protected readonly IAnalysisCodesSDAO AnalysisCodesSDAO;

        /// <summary>
        /// Method to obtain ICustomFields support
        /// </summary>
        [IgnoreDataMember]
        public ICustomFieldsSupport CustomFieldsSupport { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="TraderServerAPI{TBaseDTO, TDTO, TSingleVal}" /> class.
        /// </summary>
        /// <param name="apiServiceAggregate">The API service aggregate.</param>
        /// <param name="currencySDAO">The currency sdao.</param>
        /// <param name="traderNextValueProvider">The trader next value provider.</param>
        /// <param name="traderDAO">The trader dao.</param>
        /// <param name="singleValidatorGroup">The single validator group.</param>
        /// <param name="analysisCodesSDAO">The analysis codes sdao.</param>
        /// <param name="printingService">Printing Service object</param>
        protected TraderServerAPI(IAPIServiceAggregate apiServiceAggregate, ICurrencySDAO currencySDAO, INextValueProvider traderNextValueProvider, ITraderDAO<TDTO> traderDAO, DTOValidatorGroup singleValidatorGroup, IAnalysisCodesSDAO analysisCodesSDAO, IPrintingService printingService)
            : base(apiServiceAggregate, traderDAO, singleValidatorGroup, printingService)
        {
            // Every dependency is checked here so a missing binding fails at construction rather
            // than on the first save, delete or lookup that needs it.
            _currencySDAO = currencySDAO ?? throw new ArgumentNullException("currencySDAO");
            _traderNextValueProvider = traderNextValueProvider ?? throw new ArgumentNullException("traderNextValueProvider");
            TraderDAO = traderDAO ?? throw new ArgumentNullException("traderDAO");
            AnalysisCodesSDAO = analysisCodesSDAO ?? throw new ArgumentNullException("analysisCodesSDAO");
        }

        /// <summary>
        /// Returns a list of names for the account's analysis codes.
        /// </summary>
        /// <returns>
        /// The names for the account's analysis codes.
        /// </returns>
        public List<AnalysisCodeMappingDTO> GetAnalysisCodeLabels()
        {
            RegisterInstancesAndReset();
            return TraderDAO.GetAnalysisCodeLabels();
        }

        /// <summary>
        /// Gets the analysis codes.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns>
        /// A list storing analysis codes
        /// </returns>
        public abstract List<Prilelia.DTO.Base.CodeAndNameDTO> GetAnalysisCodes(short index);

        /// <summary>
        /// Gets the roles.
        /// </summary>
        /// <returns>
        /// A dropdown list containing roles
        /// </returns>
        public abstract List<Prilelia.DTO.Base.CodeAndNameDTO> GetRoles();

        /// <summary>
        /// Overridden method to save the trader.
        /// </summary>
        /// <param name="baseDTO">The base dto.</param>
        /// <param name="item">The item.</param>
        protected override void SaveSingleItem(TBaseDTO baseDTO, TDTO item)
        {
            Trader traderObject = (Trader)item.SageObject;

            // A reference is only drawn from the next-value provider when the caller left it blank
            // and asked for auto-generation; a reference the caller supplied is never replaced.
            if (string.IsNullOrWhiteSpace(item.AccountReference))
            {
                if (baseDTO.AutoGenerateReference.GetValueOrDefault())
                {
                    item.AccountReference = _traderNextValueProvider.GetNextValue();
                }
            }
            // The reference is copied onto the Sage object only for a new trader, so an existing
            // account keeps its stored reference even if the DTO carries a different one.
            if (traderObject.IsNew && !(string.IsNullOrWhiteSpace(item.AccountReference)))
            {
                traderObject.Reference = item.AccountReference;
            }
            // Custom fields are ended after Update so they are written against the saved trader
            // object.
            traderObject.Update();
            if (CustomFieldsSupport != null)
            {
                CustomFieldsSupport.EndUpdate(traderObject, item);
            }
            // GenerateAccountReference runs after the update; when it reports a generated
            // reference, the value read back from the trader is copied to the DTO so the caller
            // sees the final account number.
            if (GenerateAccountReference(traderObject))
            {
                item.AccountReference = traderObject.Reference;
            }
            item.UpdateStatus = DTO.Base.UpdateStatusEnum.Saved;
        }

        /// <summary>
        /// Generates the account reference.
        /// </summary>
        /// <param name="trader">The trader.</param>
        /// <returns>True if a trader reference is generated; otherwise false.</returns>
        public abstract bool GenerateAccountReference(Trader trader);

        /// <summary>
        /// Deletes the specified trader list.
        /// </summary>
        /// <param name="traders">The trader list.</param>
        /// <returns>
        /// The result list containing trader reference and associated information.
        /// </returns>
        public override Prilelia.Sage200.Server.Types.ResultList Delete(List<string> traders)
        {
            // Deletion runs in two passes: every reference is validated first, and only those that
            // passed are deleted afterwards, so one failing account does not stop the others.
            RegisterInstancesAndReset();
            Dictionary<string, Trader> deleteTraders = new Dictionary<string, Trader>();
            ResultList resultList = new ResultList();
            foreach (string traderReference in traders)
            {
                Trader trader = GetTrader(traderReference);
                if (trader == null)
                {
                    // An unknown reference throws out of the whole call before any delete happens,
                    // unlike validation failures, which are reported per account.
                    throw new Exception("Invalid account reference : " + traderReference);
                }
                try
                {
                    // MainAddress is read so that a failure loading it is caught below and
                    // reported as a failed row for this account.
                    Address referenceCheck = trader.MainAddress;
                    trader.ValidateDelete();
                    // If the delete-start event declines, the method returns null at once: no
                    // trader is deleted, including ones already validated, and the caller gets no
                    // result list.
                    if (!RaiseDeleteStartEvent(CurrentModule, trader))
                    {
                        return null;
                    }
                    // A duplicate reference in the input throws from Dictionary.Add inside the
                    // try, so the repeat is reported as a failed row while the first entry stays
                    // queued.
                    deleteTraders.Add(traderReference, trader);
                    // The row is marked deleted before the actual delete in the second pass; an
                    // exception there escapes and the returned list is lost.
                    resultList.Add(new Prilelia.Sage200.Server.Types.ResultDTO() { IsDelete = true, Reference = traderReference, Name = "Account deleted." });
                }
                catch (Exception ex)
                {
                    resultList.Add(new Prilelia.Sage200.Server.Types.ResultDTO() { Reference = traderReference, IsDelete = false, Name = ex.Message });
                }
            }
            foreach (KeyValuePair<string, Trader> tempTrader in deleteTraders)
            {
                // Each trader gets its own transaction, so traders deleted earlier stay deleted if
                // a later one fails.
                using (PersistentObjectTransaction transaction = new PersistentObjectTransaction(RollbackStorageType.InMemory))
                {
                    tempTrader.Value.Delete();
                    RaiseDeleteEndEvent(CurrentModule, tempTrader.Value);
                    transaction.Commit();
                }
            }
            return resultList;
        }

        /// <summary>
        /// Gets the licence name.
        /// </summary>
        /// <returns>String containing the licence name</returns>
        protected abstract string GetLicenceName();

        /// <summary>
        /// Gets the trader from the reference.
        /// </summary>
        /// <param name="trader">The trader reference.</param>
        /// <returns>The trader instance.</returns>
        protected abstract Trader GetTrader(string trader);

        /// <summary>
        /// Returns whether the Autogenerate Accounts setting is on or not.
        /// </summary>
        /// <returns>
        /// True if the AutoGenerateAccounts setting is on; otherwise false.
        /// </returns>
        public abstract bool GetGenerateAccountsSetting();

        /// <summary>
        /// Gets the credit bureau.
        /// </summary>
        /// <returns>Credit bureau list.</returns>
        public List<BureauDTO> GetCreditBureau()
        {
            RegisterInstancesAndReset();
            // One BureauDTO is produced for each credit bureau record, carrying its name, web
            // site, checking URL and default flag.
            return SYSCreditBureausFactory.Factory.CreateNew().Cast<SYSCreditBureau>().Select<SYSCreditBureau, BureauDTO>(
                creditBureau => new BureauDTO(creditBureau.Name, creditBureau.WebSite, creditBureau.CheckingURL, creditBureau.IsDefault)).ToList();
        }

        /// <summary>
        /// Gets the credit position.
        /// </summary>
        /// <returns>Credit position list.</returns>
        public List<Prilelia.DTO.Base.CodeAndNameDTO> GetCreditPosition()
        {
            RegisterInstancesAndReset();
            // The name column shows "Yes" for the default credit position and is empty for every
            // other one.
            return SYSCreditPositionsFactory.Factory.CreateNew().Cast<SYSCreditPosition>().Select<SYSCreditPosition, Prilelia.DTO.Base.CodeAndNameDTO>(
                creditPosition => new Prilelia.DTO.Base.CodeAndNameDTO(creditPosition.Name, creditPosition.IsDefault ? "Yes" : string.Empty)).ToList();
        }

        /// <summary>
        /// Gets the currencies.
        /// </summary>
        /// <returns>List of currencies</returns>
        public List<Prilelia.DTO.Base.CodeAndNameDTO> GetCurrencies()
        {
            RegisterInstancesAndReset();
            return _currencySDAO.GetFinancialCurrencies();
        }

        /// <summary>
        /// Gets the active status.
        /// </summary>
        /// <returns>List of active status</returns>
        private List<Prilelia.DTO.Base.CodeAndNameDTO> GetActiveStatus()
        {
            RegisterInstancesAndReset();
            return TraderDAO.GetActiveStatus();
        }

        /// <summary>
        /// Returns the order priorities in a list
        /// </summary>
        /// <returns>List of order priorities</returns>
        public List<CodeAndNameDTO> GetOrderPriorities()
        {
            RegisterInstancesAndReset();
            List<CodeAndNameDTO> orderPriorities = new List<CodeAndNameDTO>();
            // The blank first entry lets no priority be chosen; then character codes 65 to 90 add
            // the letters A to Z, 27 entries in all.
            orderPriorities.Add(new CodeAndNameDTO(String.Empty, String.Empty));
            for (int i = 65; i <= 90; i++)
            {
                orderPriorities.Add(new CodeAndNameDTO(Convert.ToChar(i).ToString(), String.Empty));
            }
            return orderPriorities;
        }

        /// <summary>
        /// Gets the payment terms.
        /// </summary>
        /// <returns>List of Payment terms</returns>
        public List<Prilelia.DTO.Base.CodeAndNameDTO> GetPaymentTerms()
        {
            RegisterInstancesAndReset();
            // The code is the enum member's name and the display name drops the "PaymentDueFrom"
            // text from it; a name lacking that text is shown unchanged.
            return Enum.GetValues(typeof(TraderPaymentDueFromEnum)).Cast<TraderPaymentDueFromEnum>().Select<TraderPaymentDueFromEnum, CodeAndNameDTO>(
            value => new DTO.Base.CodeAndNameDTO(
                value.ToString(),
                Enum.GetName(typeof(TraderPaymentDueFromEnum), value).Replace("PaymentDueFrom", string.Empty))).ToList();
        }

        /// <summary>
        /// Gets the salutations.
        /// </summary>
        /// <returns>The list of salutations.</returns>
        public List<CodeAndNameDTO> GetSalutations()
        {
            RegisterInstancesAndReset();
            Salutations salutations = SalutationsFactory.Factory.CreateNew();
            // Read-uncommitted with paging turned off returns every salutation in one read without
            // waiting on locks held by open transactions.
            salutations.IsolationLevel = IsolationLevel.ReadUncommitted;
            salutations.Query.AllowPaging = AllowPagingType.False;
            return (salutations.Cast<Salutation>().Where(item => item != null)).Select<Salutation, CodeAndNameDTO>(item => new CodeAndNameDTO(item.Code, string.Empty)).ToList();
        }

        /// <summary>
        /// Gets the list of traders.
        /// </summary>
        /// <param name="activeStatus">if set to <c>true</c> [active status].</param>
        /// <returns>The list of traders matching the criteria supplied.</returns>
        public abstract List<TraderForBrowseDTO> GetTraders(bool activeStatus);

        /// <summary>
        /// Gets the trader active status.
        /// </summary>
        /// <returns>The trader active status.</returns>
        List<Prilelia.DTO.Base.CodeAndNameDTO> ITraderAPI.GetActiveStatus()
        {
            return GetActiveStatus();
        }

        /// <summary>
        /// Downloads data for customers and suppliers.
        /// </summary>
        /// <param name="masterDataServiceArgs">The master data service arguments.</param>
        /// <returns>Customers and suppliers data</returns>
        public abstract IEnumerable<TraderDTO> Downloads(MasterDataServiceArgs masterDataServiceArgs);
    }
}
