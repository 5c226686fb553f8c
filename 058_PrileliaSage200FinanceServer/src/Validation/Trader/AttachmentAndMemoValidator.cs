/*
 * Writes the ten memo texts of a trader DTO onto the Sage trader's memo collection, matching memo
 * slot N to the Nth existing note by position. InternalValidate reads each slot in turn and hands
 * it to SetMemos, which leaves, edits, removes or creates a note. Removals and new notes are only
 * queued in two instance lists during the loop and are applied to the collection once all slots
 * are read. A null memo text leaves its slot untouched, while an empty one deletes the note at
 * that position.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Sage.Accounting.Common;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;

using Sage.Common;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    /// <summary>
    /// Provides validation functions for <see cref="TraderDTO.Memo1"/> to <see cref="TraderDTO.Memo10"/> properties when
    /// setting <see cref="TraderDTO"/> entities.
    /// </summary>
    public abstract class AttachmentAndMemoValidator : DTOValidatorBase<TraderDTO>
    {
        private IDateTimeProvider _dateTimeprovider;
        private ISageVersionProvider _sageVersionProvider;
        /// <summary>
        /// Notes queued for removal and for addition during one InternalValidate run; they stay out
        /// of the collection until the loop ends so positional lookups stay stable.
        /// </summary>
        private List<Sage.Accounting.Common.SYSMemoNote> _memosToBeRemove = new List<Sage.Accounting.Common.SYSMemoNote>();
        private List<Sage.Accounting.Common.SYSMemoNote> _memosToAdd = new List<Sage.Accounting.Common.SYSMemoNote>();

        /// <summary>
        /// Initializes a new instance of the <see cref="AttachmentAndMemoValidator"/> class.
        /// </summary>
        /// <param name="dateTimeprovider">Provides date time services.</param>
        /// <param name="sageVersionProvider">Provides the active user name.</param>
        /// <exception cref="ArgumentNullException">Thrown if either of the function arguments are null.</exception>
        protected AttachmentAndMemoValidator(IDateTimeProvider dateTimeprovider, ISageVersionProvider sageVersionProvider)
        {
            this._dateTimeprovider = dateTimeprovider ?? throw new ArgumentNullException(nameof(dateTimeprovider));
            this._sageVersionProvider = sageVersionProvider ?? throw new ArgumentNullException(nameof(sageVersionProvider));
        }

        /// <summary>
        /// Applies validation against the Trader.
        /// </summary>
        /// <param name="objectToValidate">The <see cref="TraderDTO"/> detailing which properties to validate.</param>
        /// <returns>A boolean indicating success.</returns>
        protected override bool InternalValidate(TraderDTO objectToValidate)
        {
            bool result = true;
            this.MessageParameters = new List<string>();

            // Clearing here stops notes queued by an earlier call from being removed or added a
            // second time.
            this._memosToBeRemove.Clear();
            this._memosToAdd.Clear();

            Sage.Accounting.TradeLedger.Trader tempTrader = (Sage.Accounting.TradeLedger.Trader)objectToValidate.SageObject;

            // Slots are visited from 1 to 10, so slot N is always compared with trader.Memos[N -
            // 1] of the collection as it stood before this run.
            for (int index = 1; index <= 10; index++)
            {
                string memo = null;
                switch (index)
                {
                    case 1:
                        memo = objectToValidate.Memo1.Text;
                        break;
                    case 2:
                        memo = objectToValidate.Memo2.Text;
                        break;
                    case 3:
                        memo = objectToValidate.Memo3.Text;
                        break;
                    case 4:
                        memo = objectToValidate.Memo4.Text;
                        break;
                    case 5:
                        memo = objectToValidate.Memo5.Text;
                        break;
                    case 6:
                        memo = objectToValidate.Memo6.Text;
                        break;
                    case 7:
                        memo = objectToValidate.Memo7.Text;
                        break;
                    case 8:
                        memo = objectToValidate.Memo8.Text;
                        break;
                    case 9:
                        memo = objectToValidate.Memo9.Text;
                        break;
                    case 10:
                        memo = objectToValidate.Memo10.Text;
                        break;
                }
                if (!this.SetMemos(tempTrader, memo, index))
                {
                    result = false;
                }
            }

            // Removals wait until all ten slots are read: removing inside the loop would shift
            // positions, so slot 3 could be matched against what had been note 4.
            foreach (Sage.Accounting.Common.SYSMemoNote note in this._memosToBeRemove)
            {
                tempTrader.Memos.Remove(note);
            }

            // New notes are appended last, after removals, so they cannot raise Memos.Count while
            // slots are still being matched.
            foreach (Sage.Accounting.Common.SYSMemoNote addNote in this._memosToAdd)
            {
                tempTrader.Memos.Add(addNote);
            }

            return result;
        }

        private bool SetMemos(Sage.Accounting.TradeLedger.Trader trader, string memo, int index)
        {
            if (memo == null)
                return true;

            Sage.Accounting.Common.SYSMemoNote note = null;

            // An existing note sits at this position. Example: with 2 notes, slot 2 reads
            // Memos[1], while slot 3 falls through to create a new note.
            if (trader.Memos.Count >= index)
            {
                note = trader.Memos[index - 1];

                // Empty text deletes the note; only the queue changes now, and IsDirty marks the
                // trader as modified.
                if (string.IsNullOrEmpty(memo))
                {
                    this._memosToBeRemove.Add(note);
                    trader.IsDirty = true;
                    return true;
                }
                else if ((note.Note ?? "") == (memo ?? ""))
                {
                    // Identical text, with null note text counted as empty, needs no write, so the
                    // note keeps its date stamp and author.
                    return true;
                }
            }
            else if (string.IsNullOrEmpty(memo))
            {
                // No note at this position and empty text: there is nothing to delete or create.
                return true;
            }

            // Here the text is non-empty and differs, so an existing note is edited in place;
            // otherwise the collection's factory supplies a new one.
            if (note == null)
            {
                note = trader.Memos.MemoNoteFactory.CreateNew();
            }

            note.MemoType = Sage.Accounting.EnumAccountMemoType.amt_None;
            note.Note = memo;
            note.DateStamp = this._dateTimeprovider.Now;
            note.IsActive = true;

            // CreatedBy is only set when the provider returns a non-blank user name; otherwise the
            // note keeps its current value.
            if (string.IsNullOrWhiteSpace(this._sageVersionProvider.ActiveUserName) == false)
            {
                note.CreatedBy = this._sageVersionProvider.ActiveUserName;
            }

            trader.IsDirty = true;

            // Only factory-created notes are queued for adding, because edited notes already
            // belong to the collection.
            if (note.IsNew)
            {
                this._memosToAdd.Add(note);
            }

            return true;
        }
    }
}
