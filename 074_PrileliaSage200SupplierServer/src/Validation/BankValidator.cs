/*
 * Copies bank details from a supplier DTO onto the primary bank record of the Sage supplier held
 * in its SageObject, and checks the sort code and account number along the way. A null DTO field
 * leaves the stored value as it is. A non-null field is written only when it differs from the
 * stored value, and null and empty count as equal. A bad sort code or account number adds a
 * message and is not written, and the result becomes false. The other fields are still copied.
 */
using System;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PurchaseLedger;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
    public class BankValidator : DTOValidatorBase<SupplierDTO>
    {
        protected override bool InternalValidate(SupplierDTO objectToValidate)
        {
            var valid = true;
            // SageObject must already hold a Sage supplier; any other type makes this cast throw.
            var supplier = (Sage.Accounting.PurchaseLedger.Supplier) objectToValidate.SageObject;
            if (objectToValidate.SortCode != null)
            {
                var sortCode = objectToValidate.SortCode.Trim();
                // The trimmed input is compared with the stored value before its dashes are
                // removed. So input 12-34-56 against a stored 123456 counts as a change, is
                // validated, and is written back as 123456.
                if ((supplier.PrimaryBank.BankSortCode ?? "") != (sortCode ?? ""))
                {
                    // ValidateSortCode can rewrite sortCode through ref, so the value written
                    // below is the dash-free form. Whitespace-only input trims to empty, passes,
                    // and clears the stored sort code.
                    if (!ValidateSortCode(ref sortCode))
                    {
                        valid = false;
                    }
                    else
                    {
                        supplier.PrimaryBank.BankSortCode = sortCode;
                    }
                }
            }
            if (objectToValidate.AccountNumber != null)
            {
                if ((supplier.PrimaryBank.BankAccountReference ?? "") !=
                    (objectToValidate.AccountNumber.Trim() ?? ""))
                {
                    // The trimmed number is also stored back on the DTO, so the message and later
                    // readers see it without surrounding spaces. Blank input passes IsNumeric and
                    // clears the stored account number.
                    objectToValidate.AccountNumber = objectToValidate.AccountNumber.Trim();
                    if (!IsNumeric(objectToValidate.AccountNumber))
                    {
                        AddMessage("InvalidAccountNumber", objectToValidate.AccountNumber);
                        valid = false;
                    }
                    else
                    {
                        supplier.PrimaryBank.BankAccountReference = objectToValidate.AccountNumber;
                    }
                }
            }
            if (objectToValidate.AccountName != null)
            {
                // This field and the ones after it are copied as given, with no trimming or format
                // checks.
                if ((supplier.PrimaryBank.BankAccountName ?? "") != (objectToValidate.AccountName ?? ""))
                {
                    supplier.PrimaryBank.BankAccountName = objectToValidate.AccountName;
                }
            }
            if (objectToValidate.BankPaymentReference != null)
            {
                if ((supplier.PrimaryBank.PaymentReference ?? "") !=
                    (objectToValidate.BankPaymentReference ?? ""))
                {
                    supplier.PrimaryBank.PaymentReference = objectToValidate.BankPaymentReference;
                }
            }
            if (objectToValidate.IBAN != null)
            {
                if ((supplier.PrimaryBank.IBANNumber ?? "") != (objectToValidate.IBAN ?? ""))
                {
                    supplier.PrimaryBank.IBANNumber = objectToValidate.IBAN;
                }
            }
            if (objectToValidate.SwiftNumber != null)
            {
                if ((supplier.PrimaryBank.BICNumber ?? "") != (objectToValidate.SwiftNumber ?? ""))
                {
                    supplier.PrimaryBank.BICNumber = objectToValidate.SwiftNumber;
                }
            }
            if (objectToValidate.RollNumber != null)
            {
                if ((supplier.PrimaryBank.RollNumber ?? "") != (objectToValidate.RollNumber ?? ""))
                {
                    supplier.PrimaryBank.RollNumber = objectToValidate.RollNumber;
                }
            }
            if (objectToValidate.BACSReference != null)
            {
                if ((supplier.PrimaryBank.BACSReference ?? "") != (objectToValidate.BACSReference ?? ""))
                {
                    supplier.PrimaryBank.BACSReference = objectToValidate.BACSReference;
                }
            }
            if (objectToValidate.AdditionalReference != null)
            {
                if ((supplier.PrimaryBank.AdditionalReference ?? "") !=
                    (objectToValidate.AdditionalReference ?? ""))
                {
                    // Only this field goes through ReplaceNewLineCharacter before it is stored.
                    supplier.PrimaryBank.AdditionalReference =
                        objectToValidate.AdditionalReference.ReplaceNewLineCharacter();
                }
            }
            if (objectToValidate.NonUKSortCode != null)
            {
                if ((supplier.PrimaryBank.NonUKSortCode ?? "") != (objectToValidate.NonUKSortCode ?? ""))
                {
                    supplier.PrimaryBank.NonUKSortCode = objectToValidate.NonUKSortCode;
                }
            }
            return valid;
        }

        /// <summary>
        /// Checks a sort code and, through ref, hands back its dash-free form. Blank input is
        /// accepted and left unchanged. If the text has any dash, it must be exactly eight
        /// characters with dashes at positions 2 and 5, as in 12-34-56. The dashes are then removed
        /// before the length and digit checks, so one input can add several messages. Example:
        /// 12-3456 fails the format check, strips to 123456 and passes the rest, but the result
        /// stays false.
        /// </summary>
        private bool ValidateSortCode(ref string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return true;
            }
            
            var valid = true;
            if (value.Any(x => x.ToString() == "-"))
            {
                if (value.Length != 8 ||
                    value.ElementAt(2).ToString() != "-" ||
                    value.ElementAt(5).ToString() != "-")
                {
                    AddMessage("SortCodeNotFormatted", value);
                    valid = false;
                }

                value = value.Replace("-", string.Empty);
            }
            if (value.Length != 6)
            {
                AddMessage("InvalidSortCodeLength", value);
                valid = false;
            }
            if (!IsNumeric(value))
            {
                AddMessage("InvalidSortCode", value);
                valid = false;
            }
            return valid;
        }

        /// <summary>
        /// Blank or whitespace text counts as numeric, so an empty value is accepted. Otherwise
        /// every character must satisfy char.IsNumber.
        /// </summary>
        public bool IsNumeric(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return true;
            }
            return value.All(x => char.IsNumber(x));
        }

        /// <summary>
        /// Works like IsNumeric but also allows '.' characters. Blank text passes.
        /// </summary>
        public bool IsDecimalNumber(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return true;
            }
            return value.All(x => char.IsNumber(x) || '.' == x);
        }
    }
}
