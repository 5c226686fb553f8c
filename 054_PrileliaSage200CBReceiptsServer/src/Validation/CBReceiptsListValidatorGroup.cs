/*
 * Runs the whole validation pass over a batch of cash book receipts and reports progress for each
 * receipt and each line. Every receipt in the root DTO's Children goes through the header group
 * first. A failed header skips that receipt's lines, and the loop goes on to the next receipt
 * unless FastValidate stops it. For each receipt that is not ignored, every detail line is checked
 * by the detail-data group and then the detail group, and last the receipt's totals are checked by
 * the final group. The result is false if any stage failed for any receipt.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class CBReceiptsListValidatorGroup : S200DTOValidatorGroup, IReset
    {
        #region Private members
        private readonly HeaderValidatorGroup _cbReceiptValidatorGroup;
	    private readonly FinalValidatorGroup _cbReceiptFinalValidatorGroup;
        private readonly DetailValidatorGroup _cbReceiptDetailValidatorGroup;
	    private readonly DetailDataValidatorGroup _detailDataValidatorGroup;
	    #endregion

        #region Ctor and Factory method delegate
        public delegate CBReceiptsListValidatorGroup Factory(ValidationMode validationMode);
	    public CBReceiptsListValidatorGroup(HeaderValidatorGroup cbReceiptValidatorGroup,
		    FinalValidatorGroup cbReceiptFinalValidatorGroup,
            DetailValidatorGroup cbReceiptDetailValidatorGroup,
		    DetailDataValidatorGroup detailDataValidatorGroup
		    )
	    {
		    if(cbReceiptValidatorGroup == null)
			    throw new ArgumentNullException("cbReceiptValidatorGroup");

		    if(cbReceiptFinalValidatorGroup == null)
			    throw new ArgumentNullException("cbReceiptFinalValidatorGroup");

            if(cbReceiptDetailValidatorGroup == null)
                throw new ArgumentNullException("cbReceiptDetailValidatorGroup");

		    if(detailDataValidatorGroup == null)
			    throw new ArgumentNullException("detailDataValidatorGroup");



		    _cbReceiptValidatorGroup = cbReceiptValidatorGroup;
		    _cbReceiptFinalValidatorGroup = cbReceiptFinalValidatorGroup;
            _cbReceiptDetailValidatorGroup = cbReceiptDetailValidatorGroup;
		    _detailDataValidatorGroup = detailDataValidatorGroup;
	    }
        #endregion

        protected override bool InternalValidate(BusinessDTO objectToValdate)
		{
			bool isValid = true;

			// The root must be a CBCommonDTOBase, and the foreach casts each child to CBCommonDTO.
			var children = ((CBCommonDTOBase)objectToValdate).Children;

			// Both counters are 1-based, and cb is raised after the message is built. The third of
			// five receipts therefore shows "(3/5)".
			int cb = 1;
			int cc = children.Count;

			foreach (CBCommonDTO cBreceipt in children)
			{
				string baseMessage = String.Format("Validating cheque reference {0}, second reference {1} ({2}/{3})",
					cBreceipt.ChequeNo, cBreceipt.SecondReference, cb, cc);

				//Validate header 
				SetProgress(baseMessage);

				cb++;

				if (!_cbReceiptValidatorGroup.Validate(cBreceipt))
				{
					isValid = false;

					if (FastValidate)
						break;
					else
						continue;
				}

				if (!cBreceipt.IsIgnored)
				{
					int cbr = 1;
					int ccr = cBreceipt.Children.Count;
					foreach (CBReceiptDetailDTO line in cBreceipt.Children)
					{
                        // The format string only holds the line counters; the receipt values are
                        // already baked into baseMessage.
                        SetProgress(baseMessage + String.Format(". Validating line {0}/{1}",
                            cbr, ccr));

                        cbr++;

						// The || short-circuits, so the detail group never sees a line that failed
						// the data check.
						if (!_detailDataValidatorGroup.Validate(line) || !_cbReceiptDetailValidatorGroup.Validate(line))
						{
							isValid = false;

							// This break leaves only the line loop, so the final group still runs
							// for this receipt.
							if (FastValidate)
								break;
						}
					}

					//Validate the totals of all of detail lines taken together.
					if (!_cbReceiptFinalValidatorGroup.Validate(cBreceipt))
					{
						isValid = false;

						// This break leaves the receipt loop, so no further receipts are
						// validated.
						if (FastValidate)
							break;
					}
				}
			}
			return isValid;
		}

        public void Reset()
        {
            
        }

	    protected override List<IDTOValidator> Validators
	    {
	        get { return null; }
	    }
	}
}
