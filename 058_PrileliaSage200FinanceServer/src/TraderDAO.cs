/*
 * Maps Sage 200 trader records into trader DTOs; subclasses choose the concrete DTO type and
 * entity class name, and fill attachments, memos and extra data. CreateDTOFromSageObject always
 * copies the core fields and adds each optional group only when the download options are null or
 * name that group. Contacts and their roles go into fixed numbered slots. The class also serves
 * lookup lists: contact roles for sales or purchase, analysis code labels for the entity, and the
 * two active status values, which match the strings the ActiveStatus extension returns.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.Financials;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Sage200.Finance.Server
{
    public abstract class TraderDAO<TDTO> : MasterDAO<TDTO>, ITraderDAO<TDTO>
        where TDTO : TraderDTO, new ()
    {
        public TraderDAO(IDAOServiceAggregate daoServiceAggregate, IModuleAccessCheck moduleAccessCheck)
                                : base(daoServiceAggregate, moduleAccessCheck)
        {
        }
        /// <summary>
        /// Returns the roles used for sales contacts when isSales is true, otherwise those for
        /// purchase contacts; the role goes in Code, and Name is Yes for the default role and empty
        /// for the rest.
        /// </summary>
        public List<CodeAndNameDTO> GetRoles(bool isSales)
        {
            if (isSales)
            {
                return SYSTraderContactRolesFactory.Factory.FetchRolesUsedForSalesContacts(false)
                                                    .Cast<SYSTraderContactRole>()
                                                    .Select(role => new CodeAndNameDTO(role.Role,
                                                            role.IsDefaultRole ? "Yes" : String.Empty)).ToList();
            }
            return SYSTraderContactRolesFactory.Factory.FetchRolesUsedForPurchaseContacts(false)
                                        .Cast<SYSTraderContactRole>()
                                        .Select(role => new CodeAndNameDTO(role.Role,
                                                role.IsDefaultRole ? "Yes" : String.Empty)).ToList();

        }

        /// <summary>
        /// Casts the object to a Sage trader, so callers must pass one. Null download options fill
        /// every group; otherwise only the listed groups are filled, while fields outside any group
        /// are copied every time.
        /// </summary>
        protected override TDTO CreateDTOFromSageObject(object sageObject, DownloadOptions downloadOptions)
        {
            Sage.Accounting.TradeLedger.Trader trader = (Sage.Accounting.TradeLedger.Trader)sageObject;
            // Nested objects written later (DefaultNominalCode, SpareData, AnalysisCodesDTO,
            // contact and role slots) are not created here, so the instance from CreateDtoInstance
            // must already hold them.
            TDTO traderDTO = CreateDtoInstance();

            traderDTO.AccountReference = trader.Reference;
            traderDTO.Name = trader.Name;
            traderDTO.ShortName = trader.ShortName;	
            traderDTO.OnHold = trader.OnHold;

            // Every group check uses Groups?. so a null Groups list skips that group.
            if (downloadOptions == null || downloadOptions.Groups?.Contains("TradingAccount") == true)
            {
                PopulateTradingAccountRelatedFields(trader, traderDTO);
            }

            traderDTO.TelephoneCountryCode = trader.MainTelephoneCountryCode;
            traderDTO.TelephoneAreaCode = trader.MainTelephoneAreaCode;
            traderDTO.TelephoneNumber = trader.MainTelephoneSubscriberNumber;
            traderDTO.FaxCountryCode = trader.MainFaxCountryCode;
            traderDTO.FaxAreaCode = trader.MainFaxAreaCode;
            traderDTO.FaxNumber = trader.MainFaxSubscriberNumber;
            traderDTO.Website = trader.MainWebSite;

            if (downloadOptions == null || downloadOptions.Groups?.Contains("Address") == true)
            {
                TraderDAO<TDTO>.PopulateAddress(trader, traderDTO);
            }

            if (downloadOptions == null || downloadOptions.Groups?.Contains("Contacts") == true)
            {
                PopulateContacts(trader, traderDTO, downloadOptions);
            }

            if (downloadOptions == null || downloadOptions.Groups?.Contains("CountryCode") == true)
            {
                // Only the country's code and the default tax code's name are kept, not the full
                // objects.
                traderDTO.CountryCode = trader.CountryCode.Code;
            }
            if (downloadOptions == null || downloadOptions.Groups?.Contains("DefaultTaxCode") == true)
            {
                traderDTO.DefaultTaxCode = trader.DefaultTaxCode.Name;
            }
            
            traderDTO.TaxNumber = trader.TaxRegistrationCode;
            traderDTO.MonthsToKeepTransactions = (int)trader.MonthsToKeepTransactions;
            // The three parts of the default nominal code are copied whatever the options; its
            // name and description need a separate lookup and come only with the
            // DefaultNominalCodeDetail group.
            traderDTO.DefaultNominalCode.AccountReference = trader.DefaultNominalAccountNumber; 
            traderDTO.DefaultNominalCode.CostCentre = trader.DefaultNominalCostCentre;
            traderDTO.DefaultNominalCode.Department = trader.DefaultNominalDepartment;
            
            if (downloadOptions == null || downloadOptions.Groups?.Contains("DefaultNominalCodeDetail") == true)
            {
                NominalCode nominalCode = NominalCodesFactory.Fetch(trader.DefaultNominalCode);
                // If the lookup finds no nominal code, name and description keep the values the
                // DTO already had.
                if (nominalCode != null)
                {
                    traderDTO.DefaultNominalCode.Name = nominalCode.Name;
                    traderDTO.DefaultNominalCode.Description = nominalCode.Description;
                }
            }

            // Sage numeric values are cast here: the discount percent to double, the day counts to
            // int.
            traderDTO.SettlementDiscount = (double)trader.EarlySettlementDiscountPercent;
            traderDTO.SettlementDiscountDays = (int)trader.EarlySettlementDiscountDays;
            traderDTO.PaymentTerms = (int)trader.PaymentTermsDays;

            if (downloadOptions == null || downloadOptions.Groups?.Contains("CreditInfo") == true)
            {
                PopulateCreditInfoRelatedFields(trader, traderDTO);
            }

            traderDTO.OrderPriority = trader.OrderPriority;
            // Takes the enum member's name and strips PaymentDueFrom, so a member named
            // PaymentDueFromX is sent as X.
            traderDTO.PaymentTermBasis = Enum.GetName(typeof(TraderPaymentDueFromEnum), trader.PaymentTermsBasis).Replace("PaymentDueFrom",String.Empty);

            // Attachments belong to no group and are filled on every call.
            PopulateAttachment(trader, traderDTO);

            // Like the groups above, a null Groups list skips these.
            if (downloadOptions == null || downloadOptions.Groups?.Contains("Memo") == true)
            {
                PopulateMemo(trader, traderDTO);
            }

            if (downloadOptions == null || downloadOptions.Groups?.Contains("Extra") == true)
            {
                PopulateExtra(trader, traderDTO);
            }

            if (downloadOptions == null || downloadOptions.Groups?.Contains("AnalysisCode") == true)
            {
                PopulateAnalysisCodes(trader, traderDTO);
            }

            if (downloadOptions == null || downloadOptions.Groups?.Contains("SpareData") == true)
            {
                PopulateSpareData(trader, traderDTO);
            }

            return traderDTO;
        }
        private void PopulateTradingAccountRelatedFields(Sage.Accounting.TradeLedger.Trader trader, TDTO traderDTO)
        {
            traderDTO.Currency = trader.TradingAccount.Currency.CurrencyISOCode.Code;
            traderDTO.CreditLimit = (double)trader.TradingAccount.CreditLimit;
            traderDTO.Balance = (double)trader.TradingAccount.Balance;
            // Uses the same name stripping as PaymentTermBasis, removing TradingAccountType from
            // the enum member's name.
            traderDTO.AccountType = Enum.GetName(typeof(EnumTradingAccountType), trader.TradingAccount.TradingAccountType).Replace("TradingAccountType", String.Empty);

            // Status and reason are filled only when the Sage version is above 19; on older
            // versions both keep their DTO defaults.
            if (SageVersionProvider.SageVersion > 19)
            {
                // ActiveStatus is the extension method at the end of this file, which reads the
                // account status key.
                traderDTO.ActiveStatus = trader.ActiveStatus();

                // fetch the 'StatusReason' field from trading account and add the reason field to the DTO.
                traderDTO.Reason = trader.TradingAccount.Fields["StatusReason"].Value.ToString();
            }
        }

        private void PopulateCreditInfoRelatedFields(Sage.Accounting.TradeLedger.Trader trader, TDTO traderDTO)
        {
            // Each date goes through GetDateValue, so an unset date arrives as null rather than
            // DateTime.MinValue.
            traderDTO.AccountOpenedDate = GetDateValue(trader.CreditInfo.AccountOpened);
            traderDTO.LastCreditReviewDate = GetDateValue(trader.CreditInfo.LastCreditReview);
            traderDTO.NextCreditReviewDate = GetDateValue(trader.CreditInfo.NextCreditReview);
            traderDTO.ApplicationDate = GetDateValue(trader.CreditInfo.ApplicationDate);
            traderDTO.DateReceived = GetDateValue(trader.CreditInfo.DateReceived);

            // Memo is set only when a credit memo note exists; otherwise it keeps its earlier
            // value.
            if (trader.CreditInfo.TraderCreditMemoNote != null)
            {
                traderDTO.Memo = trader.CreditInfo.TraderCreditMemoNote.Note;
            }
            traderDTO.TradingTerms = trader.CreditInfo.TradingTerms;
            traderDTO.CreditReference = trader.CreditInfo.CreditReference;
            traderDTO.Bureau = trader.CreditInfo.SYSCreditBureau.Name;
            traderDTO.CreditPosition = trader.CreditInfo.SYSCreditPosition.Name;
            traderDTO.TermsAgreed = trader.CreditInfo.TermsAgreed;
        }

        private static void PopulateAddress(Sage.Accounting.TradeLedger.Trader trader, TDTO traderDTO)
        {
            traderDTO.Address1 = trader.MainAddress.AddressLine1;
            traderDTO.Address2 = trader.MainAddress.AddressLine2;
            traderDTO.Address3 = trader.MainAddress.AddressLine3;
            traderDTO.Address4 = trader.MainAddress.AddressLine4;
            traderDTO.PostCode = trader.MainAddress.PostCode;
            // City, county and country code are copied only when the system uses segmented
            // addresses; the setting is fetched on each call.
            if (SystemSettingFactory.Factory.Fetch().UseSegmentedAddress)
            {
                traderDTO.City = trader.MainAddress.City;
                traderDTO.County = trader.MainAddress.County;
                traderDTO.CompanyCountryCode = trader.MainAddress.AddressCountryCode.Code;
            }
        }

        private void PopulateContacts(Sage.Accounting.TradeLedger.Trader trader, TDTO traderDTO, DownloadOptions downloadOptions)
        {
            // Fills at most 10 slots. With 12 contacts the limit is 9, so indexes 0 to 9 are
            // copied; with 3 contacts it is 2; with none it is -1 and the loop does nothing.
            // Contacts past the tenth are left out.
            var contactLimit = trader.TraderContacts.Count > 10 ? 9 : (trader.TraderContacts.Count - 1);
            for (int i = 0; i <= contactLimit; i++)
            {
                // Slot i+1 receives contact i, and continue moves the loop to the next index.
                switch (i)
                {
                    case 0:
                        PopulateContact(traderDTO.Contact1, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 1:
                        PopulateContact(traderDTO.Contact2, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 2:
                        PopulateContact(traderDTO.Contact3, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 3:
                        PopulateContact(traderDTO.Contact4, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 4:
                        PopulateContact(traderDTO.Contact5, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 5:
                        PopulateContact(traderDTO.Contact6, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 6:
                        PopulateContact(traderDTO.Contact7, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 7:
                        PopulateContact(traderDTO.Contact8, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 8:
                        PopulateContact(traderDTO.Contact9, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;
                    case 9:
                        PopulateContact(traderDTO.Contact10, (TraderContact)trader.TraderContacts[i], downloadOptions);
                        continue;

                };
            }
        }
        /// <summary>
        /// Bits, numbers and texts are copied as they are; only the dates are checked.
        /// </summary>
        private void PopulateSpareData(Sage.Accounting.TradeLedger.Trader trader, TraderDTO traderDto)
        {
            var spareData= traderDto.SpareData;
            spareData.SpareBit1 = trader.SpareBool1;
            spareData.SpareBit2 = trader.SpareBool2;
            spareData.SpareBit3 = trader.SpareBool3;
            // A spare date equal to default(DateTime) counts as unset, and the DTO's value is left
            // unchanged.
            if (trader.SpareDate1 != default(DateTime)) spareData.SpareDate1 = trader.SpareDate1;
            if (trader.SpareDate2 != default(DateTime)) spareData.SpareDate2 = trader.SpareDate2;
            if (trader.SpareDate3 != default(DateTime)) spareData.SpareDate3 = trader.SpareDate3;
            spareData.SpareNumber1 = trader.SpareNumber1;
            spareData.SpareNumber2 = trader.SpareNumber2;
            spareData.SpareNumber3 = trader.SpareNumber3;
            spareData.SpareText1 = trader.SpareText1;
            spareData.SpareText2 = trader.SpareText2;
            spareData.SpareText3 = trader.SpareText3;
        }

        /// <summary>
        /// Subclass hooks: the DTO factory and the fill steps for attachment, memo and extra data.
        /// The attachment step runs on every mapping; memo and extra run only for their groups.
        /// </summary>
        protected abstract TDTO CreateDtoInstance();

        protected abstract void PopulateAttachment(Sage.Accounting.TradeLedger.Trader trader, TraderDTO dto);

        protected abstract void PopulateMemo(Sage.Accounting.TradeLedger.Trader trader, TraderDTO dto);

        protected abstract void PopulateExtra(Sage.Accounting.TradeLedger.Trader trader, TraderDTO dto);

        /// <summary>
        /// DateTime.MinValue marks an unset date and becomes null; any other value is returned as
        /// is.
        /// </summary>
        private DateTime? GetDateValue(DateTime value)
        {
            return value.Equals(DateTime.MinValue) ? null : (DateTime?)value;
        }

        private void PopulateAnalysisCodes(Sage.Accounting.TradeLedger.Trader trader, TraderDTO traderDTO)
        {
            traderDTO.AnalysisCodesDTO.AnalysisCode1 = trader.AnalysisCode1;
            traderDTO.AnalysisCodesDTO.AnalysisCode2 = trader.AnalysisCode2;
            traderDTO.AnalysisCodesDTO.AnalysisCode3 = trader.AnalysisCode3;
            traderDTO.AnalysisCodesDTO.AnalysisCode4 = trader.AnalysisCode4;
            traderDTO.AnalysisCodesDTO.AnalysisCode5 = trader.AnalysisCode5;
            traderDTO.AnalysisCodesDTO.AnalysisCode6 = trader.AnalysisCode6;
            traderDTO.AnalysisCodesDTO.AnalysisCode7 = trader.AnalysisCode7;
            traderDTO.AnalysisCodesDTO.AnalysisCode8 = trader.AnalysisCode8;
            traderDTO.AnalysisCodesDTO.AnalysisCode9 = trader.AnalysisCode9;
            traderDTO.AnalysisCodesDTO.AnalysisCode10 = trader.AnalysisCode10;
            traderDTO.AnalysisCodesDTO.AnalysisCode11 = trader.AnalysisCode11;
            traderDTO.AnalysisCodesDTO.AnalysisCode12 = trader.AnalysisCode12;
            traderDTO.AnalysisCodesDTO.AnalysisCode13 = trader.AnalysisCode13;
            traderDTO.AnalysisCodesDTO.AnalysisCode14 = trader.AnalysisCode14;
            traderDTO.AnalysisCodesDTO.AnalysisCode15 = trader.AnalysisCode15;
            traderDTO.AnalysisCodesDTO.AnalysisCode16 = trader.AnalysisCode16;
            traderDTO.AnalysisCodesDTO.AnalysisCode17 = trader.AnalysisCode17;
            traderDTO.AnalysisCodesDTO.AnalysisCode18 = trader.AnalysisCode18;
            traderDTO.AnalysisCodesDTO.AnalysisCode19 = trader.AnalysisCode19;
            traderDTO.AnalysisCodesDTO.AnalysisCode20 = trader.AnalysisCode20;
        }

        /// <summary>
        /// Name fields are always copied; each contact channel and the roles are copied only when
        /// options are null or name the matching Contact group.
        /// </summary>
        private void PopulateContact(ContactDTO contactDTO, TraderContact contact, DownloadOptions downloadOptions)
        {
            // The key's database value is turned into text and parsed; if it is not a valid long,
            // PrimaryKey becomes null.
            contactDTO.PrimaryKey = long.TryParse(Convert.ToString(contact.PrimaryKey.DbValue), out Int64 primaryKey) ? (long?) primaryKey : default(long?);
            contactDTO.Salutation = contact.Salutation.Description;
            contactDTO.FirstName = contact.FirstName;
            contactDTO.MiddleName = contact.MiddleName;
            contactDTO.LastName = contact.LastName;

            // These checks use Groups directly rather than Groups?., so non-null options need a
            // non-null Groups list here.
            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactTelephone"))
            {
                contactDTO.TelephoneCountry = contact.DefaultTelephone.ValueCountryCode;
                contactDTO.TelephoneArea = contact.DefaultTelephone.ValueAreaCode;
                contactDTO.TelephoneNumber = contact.DefaultTelephone.ValueSubscriberNumber;
            }

            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactMobile"))
            {
                contactDTO.MobileCountry = contact.DefaultMobile.ValueCountryCode;
                contactDTO.MobileArea = contact.DefaultMobile.ValueAreaCode;
                contactDTO.MobileNumber = contact.DefaultMobile.ValueSubscriberNumber;
            }

            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactFax"))
            {
                contactDTO.FaxCountry = contact.DefaultFax.ValueCountryCode;
                contactDTO.FaxArea = contact.DefaultFax.ValueAreaCode;
                contactDTO.FaxNumber = contact.DefaultFax.ValueSubscriberNumber;
            }

            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactEmail"))
            {
                contactDTO.Email = contact.DefaultEmail.Value;
            }

            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactWebsite"))
            {
                contactDTO.Website = contact.DefaultWebsite.Value;
            }

            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactIsDefault"))
            {
                contactDTO.IsDefault = contact.IsDefaultContact;
            }
            
            if (downloadOptions == null || downloadOptions.Groups.Contains("ContactRoleInfo"))
            {
                // Same cap pattern as the contacts, but with five slots: 7 roles give a limit of 4
                // and indexes 0 to 4; 2 roles give a limit of 1.
                int contactRoleLimit = contact.TraderContactRoles.Count > 5 ? 4 : (contact.TraderContactRoles.Count - 1);
                for (int i = 0; i <= contactRoleLimit; i++)
                {
                    switch (i)
                    {
                        case 0:
                            PopulateRole(contactDTO.Role1, contact.TraderContactRoles[i]);
                            continue;
                        case 1:
                            PopulateRole(contactDTO.Role2, contact.TraderContactRoles[i]);
                            continue;
                        case 2:
                            PopulateRole(contactDTO.Role3, contact.TraderContactRoles[i]);
                            continue;
                        case 3:
                            PopulateRole(contactDTO.Role4, contact.TraderContactRoles[i]);
                            continue;
                        case 4:
                            PopulateRole(contactDTO.Role5, contact.TraderContactRoles[i]);
                            continue;
                    };
                }
            }
        }

        /// <summary>
        /// Copies the role name and whether this contact is the preferred one for that role.
        /// </summary>
        private void PopulateRole(RoleDTO roleDTO, TraderContactRole role)
        {
            roleDTO.Role =role.RoleName;
            roleDTO.PreferredContact =role.IsPreferredContact;
        }

        /// <summary>
        /// Class name used by GetAnalysisCodeLabels to fetch this entity's analysis code mappings.
        /// </summary>
        protected abstract string GetEntityClassName { get; }

        /// <summary>
        /// Builds one DTO per mapping, pairing the user-facing label with the analysis code
        /// property it labels.
        /// </summary>
        public List<AnalysisCodeMappingDTO> GetAnalysisCodeLabels()
        {
            List<AnalysisCodeMappingDTO> analysisCodeLabels = new List<AnalysisCodeMappingDTO>();

            // Casts the returned collection to PersistentObjectCollection and each item to
            // AnalysisCodeMapping while iterating.
            foreach (AnalysisCodeMapping mapping in (PersistentObjectCollection)AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(this.GetEntityClassName))
            {
                analysisCodeLabels.Add(new AnalysisCodeMappingDTO { FriendlyPropertyName = mapping.FriendlyPropertyName, AnalysisCodePropertyName = mapping.PropertyName });
            }

            return analysisCodeLabels;
        }

        /// <summary>
        /// Fixed list whose codes are the two values the ActiveStatus extension can return.
        /// </summary>
        public List<CodeAndNameDTO> GetActiveStatus()
        {
            return new List<CodeAndNameDTO>()
            {
                new CodeAndNameDTO() { Code = "Active", Name = "Active" },
                new CodeAndNameDTO() { Code = "Hidden", Name = "Hidden" }
            };
        }

    }

    public static class TraderDAOExtensionMethods
    {
        /// <summary>
        /// A non-zero SYSAccountStatusDbKey on the trading account means Hidden; zero means Active.
        /// </summary>
        public static string ActiveStatus(this Sage.Accounting.TradeLedger.Trader trader)
        {
            if (Conversions.ToInteger(trader.TradingAccount.Fields["SYSAccountStatusDbKey"].Value) != 0)
            {
                return "Hidden";
            }
            return "Active";
        }
    }
}
