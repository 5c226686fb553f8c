/*
 * Maps the ten memo slots of a stock DTO onto the memo notes of an existing Sage stock item by
 * position, so Memo1 pairs with the first note and Memo10 with the tenth. InternalValidate passes
 * each slot to SetMemos. SetMemos edits a matching note in place, and puts removals and new notes
 * into two instance lists. The queued removals are applied first and the additions after, once
 * every slot has been examined. A SageAccountingException raised along the way becomes a
 * validation message and a false result.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.Stock;
using System.Collections.Generic;
using Prilelia.Sage200.Server.Validation;
using Prilelia.DTO.Base;
using Sage.Accounting.Exceptions;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class AttachmentAndMemoValidator : DTOValidatorBase<StockDto>
    {
        private ISageVersionProvider _sageVersionProvider;
        private IDateTimeProvider _dateTimeProvider;
        /// <summary>
        /// Both lists are filled by SetMemos during one InternalValidate call and cleared at its
        /// start, so entries never carry over from an earlier stock item.
        /// </summary>
        private List<StockItemMemoNote> _memosToBeRemove = new List<StockItemMemoNote>();
        private List<StockItemMemoNote> _memosToAdd = new List<StockItemMemoNote>();

        public AttachmentAndMemoValidator(ISageVersionProvider sageVersionProvider,
                                          IDateTimeProvider dateTimeProvider)
        {
            _sageVersionProvider = sageVersionProvider;
            _dateTimeProvider = dateTimeProvider;
        }

        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var result = true;
            var stockItem = (StockItem)objectToValidate.SageObject;

            try
            {
                _memosToBeRemove.Clear();
                _memosToAdd.Clear();

                // Slot numbers run 1 to 10 and go to SetMemos as a one-based position into
                // MemoNotes.
                for (var i = 1; i <= 10; i++)
                {
                    MemoDTO dto = null;

                    switch (i)
                    {
                        case 1:
                            dto = objectToValidate.Memo1;
                            break;
                        case 2:
                            dto = objectToValidate.Memo2;
                            break;
                        case 3:
                            dto = objectToValidate.Memo3;
                            break;
                        case 4:
                            dto = objectToValidate.Memo4;
                            break;
                        case 5:
                            dto = objectToValidate.Memo5;
                            break;
                        case 6:
                            dto = objectToValidate.Memo6;
                            break;
                        case 7:
                            dto = objectToValidate.Memo7;
                            break;
                        case 8:
                            dto = objectToValidate.Memo8;
                            break;
                        case 9:
                            dto = objectToValidate.Memo9;
                            break;
                        case 10:
                            dto = objectToValidate.Memo10;
                            break;
                    }

                    if (!SetMemos(stockItem, dto, i))
                    {
                        result = false;
                    }
                }

                // Removal waits until all ten slots are read, because removing inside the loop
                // would shift the positions SetMemos reads and a later slot would be compared
                // against the wrong note.
                foreach (var item in _memosToBeRemove)
                {
                    stockItem.MemoNotes.Remove(item);
                }

                // New notes are added only after the removals have been applied.
                foreach (var item in _memosToAdd)
                {
                    stockItem.MemoNotes.Add(item);
                }

                return result;
            }
            catch (SageAccountingException ex)
            {
                AddMessage(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Sets memos into the stock, if memo has value then it will be parsed, otherwise it will be removed.
        /// </summary>
        /// <param name="stock">Stock to be saved.</param>
        /// <param name="memo">Memo DTO.</param>
        /// <param name="index">Memo index.</param>
        /// <returns>Result of memo parsing and update.</returns>
        private bool SetMemos(StockItem stock, MemoDTO memo, int index)
        {
            //If the DTO is null or no memo text the Memo don't need parse.
            if (memo == null || memo.MemoText == null || stock.IsNew)
            {
                // Memos are skipped entirely for a stock item that has not been saved yet.
                return true;
            }

            StockItemMemoNote accountMemo = null;

            // A slot within the existing notes is paired with that note. For example, with three
            // notes, index 2 reads MemoNotes[1], while index 5 finds no note and falls through to
            // create one.
            if (stock.MemoNotes.Count >= index)
            {
                accountMemo = stock.MemoNotes[index - 1];

                //Check if memo already is the same
                if ((accountMemo.Note ?? "") == (memo.MemoText.Trim() ?? "") &&
                    accountMemo.IsActive == (memo.IsActive != "N"))
                {
                    // When the trimmed text equals the stored note and the active flag matches,
                    // nothing changes and the date stamp is kept. Any IsActive value other than
                    // "N" counts as active.
                    return true;
                }

                if (string.IsNullOrWhiteSpace(memo.MemoText))
                {
                    // Blank text against an existing note queues that note for removal instead of
                    // saving an empty note.
                    _memosToBeRemove.Add(accountMemo);

                    return true;
                }
            }

            if (string.IsNullOrWhiteSpace(memo.MemoText))
            {
                // Blank text for a slot beyond the existing notes has nothing to remove or create.
                return true;
            }

            if (accountMemo == null)
            {
                // The new note is only queued for adding below, not inserted now.
                accountMemo = (StockItemMemoNote)stock.MemoNotes.MemoNoteFactory.CreateNew();
            }

            accountMemo.MemoType = EnumAccountMemoType.Comment;
            accountMemo.Note = memo.MemoText.ReplaceNewLineCharacter();
            // An existing note is edited in place, so only new notes need queuing. The date stamp
            // is refreshed on every edit.
            accountMemo.DateStamp = _dateTimeProvider.Now;
            accountMemo.IsActive = memo.IsActive != "N";

            // CreatedBy is overwritten only when the provider reports a user name; otherwise the
            // existing value stays.
            if (!string.IsNullOrWhiteSpace(_sageVersionProvider.ActiveUserName))
            {
                accountMemo.CreatedBy = _sageVersionProvider.ActiveUserName;
            }

            accountMemo.ItemID = stock.Item;

            if (accountMemo.IsNew)
            {
                _memosToAdd.Add(accountMemo);
            }

            return true;
        }
    }
}
