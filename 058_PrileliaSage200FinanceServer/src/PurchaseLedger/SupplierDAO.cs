/*
 * Reads Sage 200 purchase-ledger suppliers and returns them as DTOs in three shapes. Browse lists
 * come from SupplierView collections, sorted by account number and optionally limited to account
 * status 0. They are either mapped into SupplierBrowseDTO or passed to the base class's
 * selected-code and large-data-set helpers. Full records are built through TraderDAO hook
 * overrides, which cast the Trader back to Supplier and copy bank, factor house, payment group,
 * attachment and memo data. The MasterDAO hooks supply one supplier by code or the whole
 * collection for GetDTOs, and factor house and payment group lookups round it out.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Types.Browse;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.Common.Expressions;
using Sage.Common.Helper;
using Sage.MMS.View.Data.PurchaseLedger;
using Sage.ObjectStore;
using SageFactorHouse = Sage.Accounting.PurchaseLedger.FactorHouse;
using SagePaymentGroup = Sage.Accounting.PurchaseLedger.PaymentGroup;

#endregion

namespace Prilelia.Sage200.Finance.Server.PurchaseLedger
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    public class SupplierDAO : TraderDAO<SupplierDTO>, ISupplierDAO
    {

        #region Members

        /// <summary>
        /// Holds the base currency symbol after the first lookup, cached per DAO instance.
        /// </summary>
        private string _baseCurrencySymbol;

        #endregion

        #region Constructors

        public SupplierDAO(IDAOServiceAggregate daoServiceAggregate, IModuleAccessCheck moduleAccessCheck)
            : base(daoServiceAggregate, moduleAccessCheck)
        {


        }

        #endregion

        #region ISupplierDAO Members

        public List<SupplierBrowseDTO> GetSuppliers(bool activeStatus)
        {

            // Each row is a SupplierView that arrives in account-number order, and activeStatus
            // true limits the rows to status 0 accounts.
            return GetViews(activeStatus).Cast<Sage.MMS.View.Data.PurchaseLedger.SupplierView>().Select(view => CreateSupplierFromSageSupplier((SupplierView)view)).ToList();
        }


        public List<object> SuppliersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            List<object> valuesInFields = new List<object>();
            var supplierViews = new SupplierViews();



            //Get the fields which are on the view
            var viewFields = new SupplierView().Fields.Where(f => dataArgs.GetTheseFields.Contains(f.Name)).ToList();
            //Get the fields which aren't on the view
            var fieldsOffView = dataArgs.GetTheseFields.Where(f => viewFields.All(vf => (vf.Name ?? "") != (f ?? "")));

            var fieldToGetterMap = new Dictionary<Field, Func<Field, SupplierView, object>>();


            //Construct a Dictionary of the fields which are on the view to their function to acquire the correct value from the the view
            foreach (var field in viewFields)
            {
                fieldToGetterMap.Add(field, ExtensionMethods.GetValueFromField);

            }




            if (dataArgs.GetTheseCodes != null)
            {
                //Check if we only want the records with these codes
                var inFilter = InFilter.CreateNew("SupplierAccountNumber", InOperator.In, dataArgs.GetTheseCodes.ToArray());
                supplierViews.Query.Filters.Add(inFilter);
            }

            if (dataArgs.GetTheseCodes != null)

            {
                // This path returns before the status filter and sort are added, so requested
                // codes come back whatever their account status. The lambda turns element 0 of the
                // list it receives into the code string.
                return ProcessSelectedCodes(dataArgs, supplierViews, DefaultCreateResultSet, list => list[0].ToString(), dataArgs.GetTheseFields, "SupplierAccountNumber");
            }



            // The as cast yields null for a plain BrowseGetDataArgs, which then skips the status
            // filter and includes inactive accounts.
            var suppliersDataArgs = dataArgs as ActiveBrowseGetDataArgs;

            // The filter is added only when the version is above 19 and GetInactive is false. For
            // example, version 19, or GetInactive true, returns every account.
            if (SageVersionProvider.SageVersion > 19 && suppliersDataArgs != null && suppliersDataArgs.GetInactive == false)
            {

                //Get the Active filter to return only the accounts required for the account status'.

                supplierViews.Query.Filters.Add(new Filter("SYSAccountStatusID", FilterOperator.Equals, 0));

            }

            // The sort is added before ProcessLargeDataSet runs, so the rows reach it in
            // account-number order.
            supplierViews.Query.Sorts.Add(new Sort("SupplierAccountNumber"));

            return ProcessLargeDataSet(dataArgs, supplierViews, DefaultCreateResultSet, dataArgs.GetTheseFields);



        }

        #endregion

        protected override object GetKey(object supplier)
        {
            // The cast expects a SupplierView, and any other object throws InvalidCastException.
            return ((SupplierView)supplier).SupplierAccountNumber;
        }





        #region Support Methods

        private ViewCollection GetViews(bool activeStatus)
        {

            // Each call builds a new collection, so filters added here never leak into another
            // query.
            ViewCollection supplierViewS = new Sage.MMS.View.Data.PurchaseLedger.SupplierViews();
            supplierViewS.Query.Sorts.Add(new Sort("SupplierAccountNumber"));

            if (activeStatus)
            {
                // Status 0 is the same filter the field-based browse applies when inactive
                // accounts are not wanted.
                supplierViewS.Query.Filters.Add(new Filter("SYSAccountStatusID", FilterOperator.Equals, 0));
            }

            return supplierViewS;
        }



        /// <summary>
        /// This attempts to retrieve the base currency symbol
        /// </summary>
        /// <returns>the Base Currency Symbol</returns>
        /// <remarks>This caches the value, so we won't incur the performance hit multiple times</remarks>

        private string BaseCurrencySymbol()
        {
            // A null or empty symbol is never kept, so a base currency without a symbol is fetched
            // again on every call.
            if (!String.IsNullOrEmpty(_baseCurrencySymbol))
                return _baseCurrencySymbol;

            var baseCurrency = FinancialCurrencyFactory.Factory.GetBaseCurrency();
            _baseCurrencySymbol = baseCurrency.Symbol;
            return _baseCurrencySymbol;
        }

        #region Supporting Methods

        private SupplierBrowseDTO CreateSupplierFromSageSupplier(SupplierView sageSupplier)
        {
            SupplierBrowseDTO dto = new SupplierBrowseDTO();

            dto.AccountName = sageSupplier.SupplierAccountName;
            dto.AccountReference = sageSupplier.SupplierAccountNumber;
            dto.ShortName = sageSupplier.SupplierAccountShortName;
            dto.CreditLimit = sageSupplier.CreditLimit;
            dto.Balance = sageSupplier.AccountBalance;
            // The on-hold flag is turned into text through the VB Conversions helper rather than
            // kept as a bool.
            dto.OnHold = Conversions.ToString(sageSupplier.AccountIsOnHold);
            dto.EarlySettlementDiscountPercent = sageSupplier.EarlySettlementDiscountPercent;
            dto.EarlySettlementDiscountDays = sageSupplier.DaysEarlySettlementDiscApplies;

            // The nested nominal DTO is filled through the reference the browse DTO already holds;
            // no new object is assigned.
            FinancialNominalAccountDTO nominalAccountDTO = dto.DefaultNominalCodeDTO;
            nominalAccountDTO.AccountReference = sageSupplier.DefaultNominalAccountNumber;
            nominalAccountDTO.CostCentre = sageSupplier.DefaultNominalCostCentre;
            nominalAccountDTO.Department = sageSupplier.DefaultNominalDepartment;

            // Available credit is the limit minus the balance. For example, a limit of 5000 and a
            // balance of 1200 gives 3800, and a balance above the limit gives a negative figure.
            dto.AvailableCredit = sageSupplier.CreditLimit - sageSupplier.AccountBalance;
            dto.Telephone = sageSupplier.ContactTelephone;
            dto.Postcode = sageSupplier.PostCode;

            dto.AnalysisCode1 = sageSupplier.AnalysisCode1;
            dto.AnalysisCode2 = sageSupplier.AnalysisCode2;
            dto.AnalysisCode3 = sageSupplier.AnalysisCode3;
            dto.AnalysisCode4 = sageSupplier.AnalysisCode4;
            dto.AnalysisCode5 = sageSupplier.AnalysisCode5;
            dto.AnalysisCode6 = sageSupplier.AnalysisCode6;
            dto.AnalysisCode7 = sageSupplier.AnalysisCode7;
            dto.AnalysisCode8 = sageSupplier.AnalysisCode8;
            dto.AnalysisCode9 = sageSupplier.AnalysisCode9;
            dto.AnalysisCode10 = sageSupplier.AnalysisCode10;

            dto.AnalysisCode11 = sageSupplier.AnalysisCode11;
            dto.AnalysisCode12 = sageSupplier.AnalysisCode12;
            dto.AnalysisCode13 = sageSupplier.AnalysisCode13;
            dto.AnalysisCode14 = sageSupplier.AnalysisCode14;
            dto.AnalysisCode15 = sageSupplier.AnalysisCode15;
            dto.AnalysisCode16 = sageSupplier.AnalysisCode16;
            dto.AnalysisCode17 = sageSupplier.AnalysisCode17;
            dto.AnalysisCode18 = sageSupplier.AnalysisCode18;
            dto.AnalysisCode19 = sageSupplier.AnalysisCode19;
            dto.AnalysisCode20 = sageSupplier.AnalysisCode20;


            return dto;
        }



        #region DAO methods


        public Supplier GetSupplier(string reference)
        {
            // Fetches by the factory's own key. FindSupplier instead queries on the Reference
            // field.
            return SupplierFactory.Factory.Fetch(reference);
        }



        public Supplier FindSupplier(string accountReference)
        {
            var suppliers = SuppliersFactory.Factory.CreateNew();
            suppliers.Query.Filters.Add(new Filter("Reference", accountReference));
            // Find runs the filtered query, and First is read from the collection it fills.
            suppliers.Find();

            return suppliers.First;
        }
        #endregion


        protected override SupplierDTO CreateDtoInstance()
        {
            // PopulateExtra casts the dto back to SupplierDTO, so that cast relies on instances
            // coming from here.
            return new SupplierDTO();
        }


        protected override void PopulateAttachment(Trader trader, TraderDTO dto)
        {
            //Taken into account of changes in Sage 200 2013. PAs now have a default of 10 
            var supplier = (Supplier)trader;

            // Attachments are capped at 10. With 13 attachments, only the first 10 are copied.
            // With 3, only Attachment1 to Attachment3 are set and the rest stay as they were.
            for (int n = 1, loopTo = supplier.Attachments.Count > 10 ? 10 : supplier.Attachments.Count; n <= loopTo; n++)
            {
                // The loop counter n runs from 1, so item n-1 of the zero-based collection fills
                // slot n.
                var attachment = supplier.Attachments[n - 1].Fields["FriendlyName"].GetString();
                switch (n)
                {
                    case 1:
                        {
                            dto.Attachment1 = attachment;
                            break;
                        }

                    case 2:
                        {
                            dto.Attachment2 = attachment;
                            break;
                        }

                    case 3:
                        {
                            dto.Attachment3 = attachment;
                            break;
                        }

                    case 4:
                        {
                            dto.Attachment4 = attachment;
                            break;
                        }

                    case 5:
                        {
                            dto.Attachment5 = attachment;
                            break;
                        }

                    case 6:
                        {
                            dto.Attachment6 = attachment;
                            break;
                        }

                    case 7:
                        {
                            dto.Attachment7 = attachment;
                            break;
                        }

                    case 8:
                        {
                            dto.Attachment8 = attachment;
                            break;
                        }

                    case 9:
                        {
                            dto.Attachment9 = attachment;
                            break;
                        }

                    case 10:
                        {
                            dto.Attachment10 = attachment;
                            break;
                        }
                }
            }
        }


        protected override void PopulateExtra(Trader trader, TraderDTO dto)
        {
            var supplier = (Supplier)trader;
            // Both casts assume the Supplier and SupplierDTO pairing that CreateDtoInstance sets
            // up.
            var supplierDTO = (SupplierDTO)dto;

            // Bank details come only from the supplier's primary bank record.
            supplierDTO.SortCode = supplier.PrimaryBank.BankSortCode;
            supplierDTO.AccountNumber = supplier.PrimaryBank.BankAccountReference;
            supplierDTO.AccountName = supplier.PrimaryBank.BankAccountName;
            supplierDTO.BankPaymentReference = supplier.PrimaryBank.PaymentReference;
            supplierDTO.IBAN = supplier.PrimaryBank.IBANNumber;
            supplierDTO.SwiftNumber = supplier.PrimaryBank.BICNumber;

            supplierDTO.RollNumber = supplier.PrimaryBank.RollNumber;
            supplierDTO.BACSReference = supplier.PrimaryBank.BACSReference;
            supplierDTO.AdditionalReference = supplier.PrimaryBank.AdditionalReference;
            supplierDTO.NonUKSortCode = supplier.PrimaryBank.NonUKSortCode;

            supplierDTO.FactorHouseName = supplier.FactorHouse.Name;
            supplierDTO.FactorHousePostCode = supplier.FactorHouse.PostCode;
            supplierDTO.FactorHouseTelephone = supplier.FactorHouse.Telephone;

            // The payment group code is cast to int to fit the DTO field.
            supplierDTO.PaymentGroup = (int)supplier.SupplierPaymentGroup.PaymentGroup.Code;
            supplierDTO.PaymentGroupDescription = supplier.SupplierPaymentGroup.PaymentGroup.Description;
        }


        protected override void PopulateMemo(Trader trader, TraderDTO dto)
        {
            var supplier = (Supplier)trader;

            // A null memo collection leaves every memo slot untouched.
            if (supplier.Memos == null)
                return;

            // Memos use the same 10-slot cap and n-1 indexing as the attachments.
            for (int n = 1, loopTo = supplier.Memos.Count > 10 ? 10 : supplier.Memos.Count; n <= loopTo; n++)
            {
                var memo = supplier.Memos[n - 1];
                switch (n)
                {
                    case 1:
                        {
                            dto.Memo1.Text = memo.Note;
                            // Date drops the time of day, so LastUpdated keeps only the calendar
                            // day of the stamp.
                            dto.Memo1.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 2:
                        {
                            dto.Memo2.Text = memo.Note;
                            dto.Memo2.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 3:
                        {
                            dto.Memo3.Text = memo.Note;
                            dto.Memo3.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 4:
                        {
                            dto.Memo4.Text = memo.Note;
                            dto.Memo4.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 5:
                        {
                            dto.Memo5.Text = memo.Note;
                            dto.Memo5.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 6:
                        {
                            dto.Memo6.Text = memo.Note;
                            dto.Memo6.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 7:
                        {
                            dto.Memo7.Text = memo.Note;
                            dto.Memo7.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 8:
                        {
                            dto.Memo8.Text = memo.Note;
                            dto.Memo8.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 9:
                        {
                            dto.Memo9.Text = memo.Note;
                            dto.Memo9.LastUpdated = memo.DateStamp.Date;
                            break;
                        }

                    case 10:
                        {
                            dto.Memo10.Text = memo.Note;
                            dto.Memo10.LastUpdated = memo.DateStamp.Date;
                            break;
                        }
                }
            }
        }


        #endregion

        #region Master DAO
        /// <summary>
        /// Needed for master download
        /// </summary>
        protected override string GetEntityClassName => "Sage.Accounting.PurchaseLedger.Supplier";

        public override object GetSageObjectForCode(string code)
        {
            // MasterDAO.GetDTOs calls this once per requested code and skips any null it returns.
            return SupplierFactory.Factory.Fetch(code);
        }

        public override IMetaDataObjectCollection GetSageCollectionObject()
        {
            // Returns a new collection that GetDTOs enumerates in full when no codes are given.
            return SuppliersFactory.Factory.CreateNew();
        }

        #endregion


        #endregion

        #region ISupplierBulkSendDAO Implementation

        public PersistentSupplier FindPersistentSupplier(string accountNo)
        {
            // The empty PersistentSupplier is used only to run Find with the account-number query.
            var supplier = new PersistentSupplier();
            var filterCriteria = new Query();
            filterCriteria.Filters.Add(new Filter("SupplierAccountNumber", accountNo));

            // The first match is cast to PersistentSupplier.
            return (PersistentSupplier)supplier.Find(filterCriteria).First;
        }

        #endregion

        #region ISageSupplierOperations implementation



        public List<FactorHouseDTO> GetFactorHouses()
        {

            var factorHouseViews = FactorHousesFactory.Factory.CreateNew();

            // Each factor house maps TheirReference to Reference. PostCode is always set to an
            // empty string.
            var factorHouses = factorHouseViews.Cast<SageFactorHouse>().Select(f => new FactorHouseDTO
            {
                Name = f.Name,
                Reference = f.TheirReference,
                PostCode = "",

                Telephone = f.Telephone
            }).ToList();

            // A blank entry goes in at index 0, so the list is never empty and its first item is
            // never a real factor house.
            factorHouses.Insert(0, new FactorHouseDTO { Name = string.Empty });

            return factorHouses;

        }

        public List<PaymentGroupDTO> GetSupplierPaymentGroups()
        {

            var returnList = new List<PaymentGroupDTO>();

            // Payment groups are read from the purchase module's ledger, not fetched on their own.
            var purchaseModule = PurchaseModuleFactory.Factory.Fetch();

            foreach (SagePaymentGroup paymentGroup in purchaseModule.Ledger.PaymentGroups)
            {

                var paymentGroupDTO = new PaymentGroupDTO();

                paymentGroupDTO.Code = (int)paymentGroup.Code;
                paymentGroupDTO.Description = paymentGroup.Description;
                paymentGroupDTO.SummarisePayments = paymentGroup.SummarisePayments;
                paymentGroupDTO.IsElectronic = paymentGroup.IsElectronic;
                // The payment type enum is turned into display text through EnumHelper.
                paymentGroupDTO.PaymentType = EnumHelper.EnumToText(paymentGroup.PaymentType);

                returnList.Add(paymentGroupDTO);

            }

            return returnList;

        }


        #endregion

    }
}
