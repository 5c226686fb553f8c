/*
 * Checks which spreadsheet ranges of a nominal ledger journal are in use and reports invalid
 * combinations as error messages, then appends the messages from the base range checks. Range
 * presence is read from the range group status cache. The recurrence pair on the journal is always
 * checked, while the value, credit and debit columns of journal lines are checked only when detail
 * ranges exist. Each message's source is the full property name of a range involved.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Ledger;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.NLJournals
{
  public class NLJournalsRangeStatusValidator : RangeStatusValidator
  {
    public NLJournalsRangeStatusValidator(ISpreadsheetIO spreadsheetIo, IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IExcelMetaDataCache excelMetaDataCache) : base(spreadsheetIo, rangeGroupStatusCache, excelMetaDataCache)
    {
    }

    protected override List<ErrorMessageDTO> InternalValidateRanges(bool throwExceptionOnError)
    {
      var messages = new List<ErrorMessageDTO>();

      ((IReadonlyExcelMetaDataCache)ExcelMetaDataCache).GetData();

      var statuses = RangeGroupStatusCache.GetData();

      var countRecurrencesExists = statuses.PropertyExists<NLJournalDTO>(x => x.NoOfRecurrences);
      var recurringDatesExists = statuses.PropertyExists<NLJournalDTO>(x => x.RecurringDates);
      // True when exactly one of the two recurrence ranges is present. The message points at the
      // one that is present, so RecurringDates alone gives the source RecurringDates.
      if ((countRecurrencesExists && !recurringDatesExists) || (!countRecurrencesExists && recurringDatesExists))
      {
        var message = new ErrorMessageDTO("MustUseAllRecurringRanges", "You must use no of recurrences with recurring dates.");
        if (recurringDatesExists)
        {
          message.SourceId = ExUtils.GetFullPropertyName<NLJournalDTO>(x => x.RecurringDates);
        }
        else
        {
          message.SourceId = ExUtils.GetFullPropertyName<NLJournalDTO>(x => x.NoOfRecurrences);
        }
        messages.Add(message);
      }


      if (RangeStatusFunctions.DetailRangesExist((IReadonlyExcelMetaDataCache)ExcelMetaDataCache, RangeGroupStatusCache))
      {
        var valueExists = statuses.PropertyExists<NLJournalDetailDTO>(x => x.Value);
        var creditExists = statuses.PropertyExists<NLJournalDetailDTO>(x => x.CreditAmount);
        var debitExists = statuses.PropertyExists<NLJournalDetailDTO>(x => x.DebitAmount);
        // Both operands are plain bools, so the non-short-circuit | gives the same result as ||.
        if (valueExists && (creditExists | debitExists))
        {
          var valueErrorMessage = new ErrorMessageDTO("CannotCombineDebitCreditValue", "If you use the Value range, you cannot use the DebitAmount or the CreditAmount");
          valueErrorMessage.SourceId = ExUtils.GetFullPropertyName<NLJournalDetailDTO>(x => x.Value);
          messages.Add(valueErrorMessage);
        }

        // Only the value and credit flags are tested here. With the debit range alone, this
        // message and the pairing message below are both added. With credit alone, only the
        // pairing message is added.
        if (!valueExists && !creditExists)
        {
          var errorMessage = new ErrorMessageDTO("MustUseValueOrCreditDebit", "You must include either the value range, or the credit and debit ranges");
          errorMessage.SourceId = ExUtils.GetFullPropertyName<NLJournalDetailDTO>(x => x.Value);
          messages.Add(errorMessage);
        }

        // Fires when exactly one of credit and debit is present, and the source names the absent
        // one. For example, debit only points to CreditAmount.
        if ((creditExists && !debitExists) || (debitExists && !creditExists))
        {
          var errorMessage = new ErrorMessageDTO("MustUseCreditAndDebit", "If using credit and debit ranges, you must use both");
          if (debitExists)
          {
            errorMessage.SourceId = ExUtils.GetFullPropertyName<NLJournalDetailDTO>(x => x.CreditAmount);
          }
          else
          {
            errorMessage.SourceId = ExUtils.GetFullPropertyName<NLJournalDetailDTO>(x => x.DebitAmount);
          }
          messages.Add(errorMessage);
        }
      }
      // throwExceptionOnError is used only by the base checks, whose messages follow this class's
      // messages in the list.
      messages.AddRange(base.InternalValidateRanges(throwExceptionOnError));
      return messages;
    }
  }
}
