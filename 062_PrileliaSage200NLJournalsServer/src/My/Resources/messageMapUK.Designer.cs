using System;

namespace Prilelia.Sage200.NLJournals.Server.My.Resources
{
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0")]
    internal class messageMapUK
    {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal messageMapUK()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Prilelia.Sage200Enterprise.NLJournals.messageMapUK", typeof(messageMapUK).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static string CannotAllowGroup
        {
            get
            {
                return ResourceManager.GetString("CannotAllowGroup", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to This is a closed journal date {0}.
        /// </summary>
        internal static string ClosedJournalDate
        {
            get
            {
                return ResourceManager.GetString("ClosedJournalDate", resourceCulture);
            }
        }

        internal static string DoesntAllowJournalEntry
        {
            get
            {
                return ResourceManager.GetString("DoesntAllowJournalEntry", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Journal with this narrative already exist.
        /// </summary>
        internal static string DuplicateJournalNarrative
        {
            get
            {
                return ResourceManager.GetString("DuplicateJournalNarrative", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to You have entered the next date in sequence to be processed within the recurring {0}. 
        ///Because the chosen date is the same as the date of the next instance of the serial, no changes have been made.
        /// </summary>
        internal static string DuplicateRecurringDate
        {
            get
            {
                return ResourceManager.GetString("DuplicateRecurringDate", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to {0}.
        /// </summary>
        internal static string Generic
        {
            get
            {
                return ResourceManager.GetString("Generic", resourceCulture);
            }
        }

        internal static string HoldJournalExist
        {
            get
            {
                return ResourceManager.GetString("HoldJournalExist", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The Ignore Manual Entry Amount option is on for the Nominal Account {0} {1} {2}. 
        ///The amount will be set to zero. Do you wish to continue? 
        /// </summary>
        internal static string IgnoreManualEntryAmount
        {
            get
            {
                return ResourceManager.GetString("IgnoreManualEntryAmount", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The journal type {0} code is invalid.
        /// </summary>
        internal static string InvalidJournalType
        {
            get
            {
                return ResourceManager.GetString("InvalidJournalType", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Nominal Account {0} {1} {2} does not exist - journal detail not saved.
        /// </summary>
        internal static string InvalidNominalCode
        {
            get
            {
                return ResourceManager.GetString("InvalidNominalCode", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Invalid posting type has been passed.
        /// </summary>
        internal static string InvalidPostingType
        {
            get
            {
                return ResourceManager.GetString("InvalidPostingType", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The tax code {0} {1} is invalid.
        /// </summary>
        internal static string InvalidTaxCode
        {
            get
            {
                return ResourceManager.GetString("InvalidTaxCode", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The tax type {0} is invalid.
        /// </summary>
        internal static string InvalidTaxType
        {
            get
            {
                return ResourceManager.GetString("InvalidTaxType", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to You have entered the transaction analysis code &apos;{0}&apos;, which is not valid.
        /// </summary>
        internal static string InvalidTransactionAnalysis
        {
            get
            {
                return ResourceManager.GetString("InvalidTransactionAnalysis", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The transaction date {0} is not valid it must be later than the previous journal / bkp. This needs to be anyway but reported appropriately for the custom app.
        /// </summary>
        internal static string InvalidTransactionDate
        {
            get
            {
                return ResourceManager.GetString("InvalidTransactionDate", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Journal Details.
        /// </summary>
        internal static string JournalDetails
        {
            get
            {
                return ResourceManager.GetString("JournalDetails", resourceCulture);
            }
        }

        internal static string JournalDoesNotBalance
        {
            get
            {
                return ResourceManager.GetString("JournalDoesNotBalance", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to You have entered an instrument number {0} which already exists.
        /// </summary>
        internal static string JournalNumberEntered
        {
            get
            {
                return ResourceManager.GetString("JournalNumberEntered", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to You MUST enter a title for this Journal.
        /// </summary>
        internal static string JournalTitleNotEntered
        {
            get
            {
                return ResourceManager.GetString("JournalTitleNotEntered", resourceCulture);
            }
        }

        internal static string NLJournalBalanceValidator_ToleranceIsLessThanDifference
        {
            get
            {
                return ResourceManager.GetString("NLJournalBalanceValidator.ToleranceIsLessThanDifference", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The journal is not a recurring journal..
        /// </summary>
        internal static string NotARecurringJournal
        {
            get
            {
                return ResourceManager.GetString("NotARecurringJournal", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The journal is not a reverse journal..
        /// </summary>
        internal static string NotAReverseJournal
        {
            get
            {
                return ResourceManager.GetString("NotAReverseJournal", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The number of Recurrence Journal Date does not match the required number of occurrences of the recurring journal..
        /// </summary>
        internal static string NumberOfRecurrenceDateMismatch
        {
            get
            {
                return ResourceManager.GetString("NumberOfRecurrenceDateMismatch", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The journal date {0} must be within the current Financial Year.
        /// </summary>
        internal static string OutOfFinancialYear
        {
            get
            {
                return ResourceManager.GetString("OutOfFinancialYear", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Recurring Date should be current date or after recurring date..
        /// </summary>
        internal static string RecurringPreviousDate
        {
            get
            {
                return ResourceManager.GetString("RecurringPreviousDate", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The Recurring Date Should Not Be Null For A Recurring Journal..
        /// </summary>
        internal static string RecurringsDateNull
        {
            get
            {
                return ResourceManager.GetString("RecurringsDateNull", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to The Reversing Date Should Not Be Null For A Reverse Journal..
        /// </summary>
        internal static string ReversingDateNull
        {
            get
            {
                return ResourceManager.GetString("ReversingDateNull", resourceCulture);
            }
        }

        /// <summary>
        ///   Looks up a localized string similar to Tax Code {0} {1} is invalid for when "Tax Not Allowed" is selected on Tax Control Accounts tab. It applies to P&amp;L Account {2} {3} {4}. To continue, either select a Tax Type other than No Tax or remove the Tax code..
        /// </summary>
        internal static string TaxNotAllowed
        {
            get
            {
                return ResourceManager.GetString("TaxNotAllowed", resourceCulture);
            }
        }
    }
}
