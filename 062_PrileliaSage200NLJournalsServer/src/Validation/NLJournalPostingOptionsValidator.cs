/*
 * Checks the journal's PostingOptions and writes the matching settings onto the Sage batch entry
 * held in SageObject. An empty option becomes SINGLE, which must carry no recurrence data or
 * reversing date. REVERSING needs a reversing date and marks the entry as reversing. RECURRING
 * fills in monthly dates when none are given, requires the date count to match NoOfRecurrences and
 * adds each date to the entry, treating duplicate or earlier dates as warnings.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.NominalLedger;
using Sage.Common.DataAccess;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalPostingOptionsValidator : DTOWarningValidator<NLJournalDTO>
    {
        /// <summary>
        /// HOLD and POST are the journal types NLJournalTypeValidator accepts; SINGLE, REVERSING
        /// and RECURRING are the posting options handled below.
        /// </summary>
        internal const string Hold = "HOLD";
        internal const string Post = "POST";

        internal const string Single = "SINGLE";
        internal const string Reversing = "REVERSING";
        internal const string Recurring = "RECURRING";
        public NLJournalPostingOptionsValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(NLJournalDTO objectToValidate)
        {
            var valid = true;
            if (string.IsNullOrEmpty(objectToValidate.PostingOptions))
            {
                objectToValidate.PostingOptions = Single;
            }

            // Cast before the switch; the SINGLE branch does not use it, the other branches write
            // to it.
            var sageJournal = (PendingNominalBatchEntry) objectToValidate.SageObject;
            switch (objectToValidate.PostingOptions ?? "")
            {
                case Single:
                    // Any recurring dates, a positive recurrence count or a reversing date make a
                    // single journal fail, with the recurrence check done first.
                    if (objectToValidate.RecurringDates != null && objectToValidate.RecurringDates.Count > 0 ||
                        (objectToValidate.NoOfRecurrences ?? 0) > 0)
                    {
                        AddMessage("NotARecurringJournal", (Expression<Func<NLJournalDTO, object>>)null);
                        return false;
                    }
                        
                    if (objectToValidate.ReversingDate != null)
                    {
                        AddMessage("NotAReverseJournal", (Expression<Func<NLJournalDTO, object>>)null);
                        return false;
                    }
                    return true;
                case Reversing:
                    // A missing date adds a message but the entry is still set to reversing;
                    // ReverseDate then gets new DateTime(0), the DateTime minimum, and false is
                    // returned at the end.
                    if (objectToValidate.ReversingDate == null)
                    {
                        AddMessage("ReversingDateNull", (Expression<Func<NLJournalDTO, object>>) null);
                        valid = false;
                    }
                    sageJournal.JournalType = EnumJournalType.jtReverse;
                    sageJournal.ReverseDate = objectToValidate.ReversingDate ?? new DateTime(0);
                    break;
                case Recurring:
                    // Null is stored back as 0, so the count comparison below always applies.
                    objectToValidate.NoOfRecurrences = objectToValidate.NoOfRecurrences ?? 0; //Can be null when using the API
                    if (objectToValidate.NoOfRecurrences > 0)
                    {
                        if (objectToValidate.RecurringDates == null || objectToValidate.RecurringDates.Count == 0)
                        {
                            // Dates are chained one month at a time from JournalDate: day 15 with
                            // three recurrences gives the 15th of the next three months. Each step
                            // starts from the previous result, so day 31 clipped to 30 in a 30-day
                            // month stays 30 afterwards.
                            DateTime? recurringDate = objectToValidate.JournalDate.Value.AddMonths(1);
                            int counter = 1;
                            while (counter <= objectToValidate.NoOfRecurrences)
                            {
                                objectToValidate.RecurringDates.Add(recurringDate.Value);
                                recurringDate = recurringDate.Value.AddMonths(1);
                                counter++;
                            }
                        }
                    }

                    // Supplied dates must match the count exactly: two recurrences with three
                    // dates fails, and so does zero recurrences with any dates.
                    var recurringDatesCount = objectToValidate.RecurringDates.Count;
                    //number of dates must match the number of recurrences specified
                    if (objectToValidate.NoOfRecurrences != null &&
                        objectToValidate.NoOfRecurrences != recurringDatesCount)
                    {
                        AddMessage("NumberOfRecurrenceDateMismatch",
                            (Expression<Func<NLJournalDTO, object>>)null);
                        return false;
                    }
                    
                     // clear them now before adding new recurring journals so that we do not have
                    // any duplicates when a hold journal is overwritten.
                    if (objectToValidate.HoldJournalExist)
                    {
                        sageJournal.RecurringDates.Clear();
                    }
                   
                    sageJournal.JournalType = EnumJournalType.jtRecurring;
                    foreach (var d in objectToValidate.RecurringDates)
                    {
                        try
                        {
                            // Failures are caught per date, so after an accepted warning the loop
                            // moves on to the next date.
                            var ent = (RecurringNominalJournalEntryDate) sageJournal.RecurringDates.AddNew();
                            ent.RecurringDate = d;
                        }
                        catch (Ex10440Exception)//Duplicate date
                        {
                            // IgnoreRecurringDatesErrors skips the warning entirely; otherwise a
                            // warning that is not accepted stops at once, leaving dates already
                            // added on the entry.
                            if (!objectToValidate.IgnoreRecurringDatesErrors && !IgnoreWarning(objectToValidate, "DuplicateRecurringDate", (Expression<Func<NLJournalDTO, object>>)null))
                            {
                                return false;
                            }
                        }
                        catch (Ex10437Exception) //Previous date entered
                        {
                            if (!objectToValidate.IgnoreRecurringDatesErrors && !IgnoreWarning(objectToValidate, "RecurringPreviousDate", (Expression<Func<NLJournalDTO, object>>)null))
                            {
                                return false;
                            }
                        }
                        catch
                        {
                            throw;
                        }
                    }
                    break;
                // An unknown option fails but, unlike the other failures, falls through to the
                // shared return.
                default:
                    valid = false;
                    AddMessage("InvalidPostingType",objectToValidate.PostingOptions);
                    break;
            }
            // False here comes only from a missing reversing date or an unknown option; every
            // other failure returns directly.
            return valid;
        }
    }
}
