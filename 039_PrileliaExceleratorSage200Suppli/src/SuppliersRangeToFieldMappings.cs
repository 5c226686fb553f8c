/*
 * Pairs each supplier range name from SuppliersRanges with a SupplierDTO member name. Every key
 * and value is built from nameof or string concatenation, so the table holds no data read at run
 * time. The single method returns a new dictionary on every call, and no state is shared between
 * calls.
 */
using Prilelia.DTO.Base.Standard.StandardRanges.Suppliers;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    /// <summary>
    /// Holds no fields, so every instance returns the same table.
    /// </summary>
    public class SuppliersRangeToFieldMappings
    {
        /// <summary>
        /// The collection initializer adds entries with Add, so a repeated key throws
        /// ArgumentException when the method runs; the keys as written are distinct. Lookups use
        /// the default ordinal, case-sensitive comparer, so "Email" does not find the EMail entry.
        /// Beyond the shared names already noted, Name and ContactName both give "Name", and
        /// PaymentDayofMonth gives the bare "DayOfMonth". The ten spare character ranges, listed in
        /// rising order of the number in their names, map in that order to SpareChar1 through
        /// SpareChar10; SpareCharField50 gives "SpareChar1" and SpareCharField1000 gives
        /// "SpareChar10".
        /// </summary>
        public Dictionary<string,string> GetSupplierViewMappings<T>()
        {
            // nameof yields only the last identifier, so nameof(SupplierDTO.Person.Surname) is
            // "Surname" and nameof(SupplierDTO.Analysis.Field1) is "Field1", not a dotted path.
            // Several values here are therefore bare member names, and two ranges can map to the
            // same name: Person and ContactLastName both give "Surname", and Balance and
            // RunningBalance both give "AccountBalance". Only the account reference and
            // default nominal code entries build compound names by hand, e.g. "AccountRefCode" and
            // "DefaultNominalCode.Name". Renaming a DTO member changes the value here with it, but
            // renaming a SuppliersRanges member changes the key, so any lookup by the old range
            // name stops matching.
            var columnMappings = new Dictionary<string, string>
            {
                { nameof(SuppliersRanges.SupplierAccountReference),            nameof(SupplierDTO.AccountRef) + "Code" },
                { nameof(SuppliersRanges.SupplierAccountReferenceDescription), nameof(SupplierDTO.AccountRef) + "Name" },
                { nameof(SuppliersRanges.Name),     nameof(SupplierDTO.Name) },
                { nameof(SuppliersRanges.Company),  nameof(SupplierDTO.IsCompany)},
                { nameof(SuppliersRanges.Person),   nameof(SupplierDTO.Person.Surname)},
                { nameof(SuppliersRanges.ContactFirstName),   nameof(SupplierDTO.Person.ForeName)},
                { nameof(SuppliersRanges.ContactLastName),    nameof(SupplierDTO.Person.Surname)},
                { nameof(SuppliersRanges.Titles),   nameof(SupplierDTO.Person.Title)},
                { nameof(SuppliersRanges.Status),   nameof(SupplierDTO.IsClosed)},
                { nameof(SuppliersRanges.Balance),                              nameof(SupplierDTO.AccountBalance) },
                { nameof(SuppliersRanges.Analysis1),                            nameof(SupplierDTO.Analysis.Field1) },
                { nameof(SuppliersRanges.Analysis2),                            nameof(SupplierDTO.Analysis.Field2) },
                { nameof(SuppliersRanges.Analysis3),                            nameof(SupplierDTO.Analysis.Field3) },
                { nameof(SuppliersRanges.Analysis4),                            nameof(SupplierDTO.Analysis.Field4) },
                { nameof(SuppliersRanges.Analysis5),                            nameof(SupplierDTO.Analysis.Field5) },
                { nameof(SuppliersRanges.Analysis6),                            nameof(SupplierDTO.Analysis.Field6) },
                { nameof(SuppliersRanges.Analysis7),                            nameof(SupplierDTO.Analysis.Field7) },
                { nameof(SuppliersRanges.Analysis8),                            nameof(SupplierDTO.Analysis.Field8) },
                { nameof(SuppliersRanges.Analysis9),                            nameof(SupplierDTO.Analysis.Field9) },
                { nameof(SuppliersRanges.Analysis10),                           nameof(SupplierDTO.Analysis.Field10)},
                { nameof(SuppliersRanges.SpareCharField50),                     nameof(SupplierDTO.SpareChar1) },
                { nameof(SuppliersRanges.SpareCharField60),                     nameof(SupplierDTO.SpareChar2) },
                { nameof(SuppliersRanges.SpareCharField70),                     nameof(SupplierDTO.SpareChar3) },
                { nameof(SuppliersRanges.SpareCharField80),                     nameof(SupplierDTO.SpareChar4) },
                { nameof(SuppliersRanges.SpareCharField100),                    nameof(SupplierDTO.SpareChar5) },
                { nameof(SuppliersRanges.SpareCharField150),                    nameof(SupplierDTO.SpareChar6) },
                { nameof(SuppliersRanges.SpareCharField200),                    nameof(SupplierDTO.SpareChar7) },
                { nameof(SuppliersRanges.SpareCharField300),                    nameof(SupplierDTO.SpareChar8) },
                { nameof(SuppliersRanges.SpareCharField500),                    nameof(SupplierDTO.SpareChar9) },
                { nameof(SuppliersRanges.SpareCharField1000),                   nameof(SupplierDTO.SpareChar10)},
                { nameof(SuppliersRanges.SpareDateField1),                      nameof(SupplierDTO.SpareDate1) },
                { nameof(SuppliersRanges.SpareDateField2),                      nameof(SupplierDTO.SpareDate2) },
                { nameof(SuppliersRanges.SpareDateField3),                      nameof(SupplierDTO.SpareDate3) },
                { nameof(SuppliersRanges.SpareFloatField1),                     nameof(SupplierDTO.SpareFloat1) },
                { nameof(SuppliersRanges.SpareFloatField2),                     nameof(SupplierDTO.SpareFloat2) },
                { nameof(SuppliersRanges.SpareFloatField3),                     nameof(SupplierDTO.SpareFloat3) },
                { nameof(SuppliersRanges.SpareFloatField4),                     nameof(SupplierDTO.SpareFloat4) },
                { nameof(SuppliersRanges.AddressLine1),                         nameof(SupplierDTO.Address.Building) },
                { nameof(SuppliersRanges.AddressLine2),                         nameof(SupplierDTO.Address.Street) },
                { nameof(SuppliersRanges.AddressLine3),                         nameof(SupplierDTO.Address.Line3) },
                { nameof(SuppliersRanges.AddressLine4),                         nameof(SupplierDTO.Address.Line4) },
                { nameof(SuppliersRanges.AddressLine5),                         nameof(SupplierDTO.Address.Line5) },
                { nameof(SuppliersRanges.CreditLimit),                          nameof(SupplierDTO.CreditLimit) },
                { nameof(SuppliersRanges.Notes),                                nameof(SupplierDTO.MemoLines) },
                { nameof(SuppliersRanges.DeliverTo),                            nameof(SupplierDTO.Delivery.DelName) },
                { nameof(SuppliersRanges.DropCount),                            nameof(SupplierDTO.Delivery.NumberOfDropsRequired) },
                { nameof(SuppliersRanges.VATRegNo),                             nameof(SupplierDTO.VATRegNumber) },
                { nameof(SuppliersRanges.EECRegNo),                             nameof(SupplierDTO.EECRegNumber) },
                { nameof(SuppliersRanges.CountryOfOrigin),                      nameof(SupplierDTO.CountryCode) },
                { nameof(SuppliersRanges.TrendingAccount),                      nameof(SupplierDTO.TradingAccountCode) },
                { nameof(SuppliersRanges.RunningBalance),                       nameof(SupplierDTO.AccountBalance) },
                { nameof(SuppliersRanges.DefaultTaxCode),                       nameof(SupplierDTO.DefaultTaxRateCode) },
                { nameof(SuppliersRanges.PaymentTerms),                         nameof(SupplierDTO.PaymentTermsList) },
                { nameof(SuppliersRanges.PaymentDayofMonth),                    nameof(SupplierDTO.NaturalLedgers.Invoice.DayOfMonth) },
                { nameof(SuppliersRanges.PaymentMonthNotes),                    nameof(SupplierDTO.MonthInCode) },
                { nameof(SuppliersRanges.Priority),                             nameof(SupplierDTO.PriceCategoryId) },
                { nameof(SuppliersRanges.DefaultNominalCode),                   nameof(SupplierDTO.DefaultNominalCode) },
                { nameof(SuppliersRanges.DefaultNominalCodeName),               nameof(SupplierDTO.DefaultNominalCode) + "." + nameof(FinancialNominalAccountDTO.Name) },
                { nameof(SuppliersRanges.DefaultNominalCodeDescription),        nameof(SupplierDTO.DefaultNominalCode) + "." + nameof(FinancialNominalAccountDTO.Description) },
                { nameof(SuppliersRanges.DefaultDepartmentCode),                nameof(SupplierDTO.DefaultDepartmentCode) },
                { nameof(SuppliersRanges.DefaultBankAccountCode),               nameof(SupplierDTO.PaymentBankAccount) },
                { nameof(SuppliersRanges.ExportBankCash),                       nameof(SupplierDTO.ExportBankCash) },
                { nameof(SuppliersRanges.ProtectionStatus),                     nameof(SupplierDTO.ProtectionStatus) },
                { nameof(SuppliersRanges.DefaultIncoTerms),                     nameof(SupplierDTO.DefaultIncoTerms) },
                { nameof(SuppliersRanges.OurAccountNumberAt),                   nameof(SupplierDTO.OurAccountNumber) },
                { nameof(SuppliersRanges.CreditStatus),                         nameof(SupplierDTO.CreditStatus)},
                { nameof(SuppliersRanges.EMail),                                nameof(SupplierDTO.Contact.Emails) },
                { nameof(SuppliersRanges.AddressType),                          nameof(SupplierDTO.Address.Type) },
                { nameof(SuppliersRanges.Telephone),                            nameof(SupplierDTO.Contact.TelePhone) },
                { nameof(SuppliersRanges.Fax),                                  nameof(SupplierDTO.Contact.Fax) },
                { nameof(SuppliersRanges.Website),                              nameof(SupplierDTO.Contact.WebSites)},
                { nameof(SuppliersRanges.DataChanged),                           nameof(SupplierDTO.DateChanged) },
                { nameof(SuppliersRanges.ContactRecord),                        nameof(SupplierDTO.Contacts) },
                { nameof(SuppliersRanges.ContactName),                          nameof(SupplierDTO.ContactEntryInfo.Name) },
                { nameof(SuppliersRanges.ContactYourRef),                       nameof(SupplierDTO.ContactEntryInfo.YourRefNo)},
                { nameof(SuppliersRanges.ContactRole),                          nameof(SupplierDTO.ContactEntryInfo.Role)},
                { nameof(SuppliersRanges.RemittanceAdvice),                     nameof(SupplierDTO.RemittanceAdviceType)}
            };

            // A new dictionary is returned on each call, so a caller may add or remove entries
            // without changing what the next call returns. The values cannot be inverted into a
            // reverse map as they stand, because "Surname", "AccountBalance" and "Name" each
            // appear twice, so an inverse would have to choose one range per value or throw on
            // Add.
            return columnMappings;
        }
    }
}
