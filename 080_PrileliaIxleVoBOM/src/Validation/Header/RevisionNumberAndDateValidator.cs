/*
 * Sets the next circuit number from the detail count, then checks and fills the header's revision
 * number and date under the BMASSREV setting. With BMASSREV on, a supplied revision number or date
 * needs the AutomaticRevisionAllowed warning ignored, and the number and date are generated. With
 * it off, a supplied number must be 0 to 9999 and a supplied date is kept. The code reads IsNew
 * and CurrentRevisionNumber, so AssemblyExistsValidator must run first.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Common.Data;
using Prilelia.IxleVo.Common.Validation;
using Prilelia.IxleVo.Finance.Types.BOM;
using System;

namespace Prilelia.IxleVo.BOM.Validation.Header
{
    public class RevisionNumberAndDateValidator : SEDTOWarningValidatorBase<BOMHeaderDTO>
    {
        public ITodaysDate TodaysDate { get; set; }

        protected override bool InternalValidate(BOMHeaderDTO objectToValidate)
        {
            // Three details give 3, one past the highest 0-based circuit number that
            // SequenceGenerator assigns.
            objectToValidate.NextCircuitNumber = objectToValidate.BOMDetailList.Count;
            return ValidateRevisionNumberAndDate(objectToValidate);
        }

        private bool ValidateRevisionNumberAndDate(BOMHeaderDTO headerDTO)
        {
            bool isAutomaticRevision = headerDTO.RevisionDate.HasValue && SageConfig.GetBool("BMASSREV");
            if (!string.IsNullOrEmpty(headerDTO.RevisionNumber))
            {
                if (SageConfig.GetBool("BMASSREV"))
                {
                    isAutomaticRevision = true;
                }
                else
                {
                    int revNo;
                    // This parse check is what lets the unconditional Convert.ToInt32 further down
                    // run without throwing on a user-supplied number.
                    if (!Int32.TryParse(headerDTO.RevisionNumber, out revNo) || revNo < 0 || revNo > 9999)
                    {
                        AddMessage("InvalidRevisionNumber", headerDTO.RevisionNumber);
                        return false;
                    }
                }
            }

            if (isAutomaticRevision && !IgnoreWarning(headerDTO, "AutomaticRevisionAllowed"))
            {
                return false;
            }


            if (SageConfig.GetBool("BMASSREV") || string.IsNullOrEmpty(headerDTO.RevisionNumber))
            {
                if (headerDTO.IsNew)
                {
                    headerDTO.RevisionNumber = "0000";
                }
                else
                {
                    // An existing assembly goes one above its current revision, e.g. current
                    // "0007" gives "0008". Supplied numbers are re-padded below, so "12" becomes
                    // "0012".
                    headerDTO.RevisionNumber = (Convert.ToInt32(headerDTO.CurrentRevisionNumber) + 1).ToString().PadLeft(4, '0');
                }
            }
            else
            {
                headerDTO.RevisionNumber = Convert.ToInt32(headerDTO.RevisionNumber).ToString().PadLeft(4, '0');
            }

            if (SageConfig.GetBool("BMASSREV") || !headerDTO.RevisionDate.HasValue)
            {
                headerDTO.RevisionDate = TodaysDate.FullDate();
            }

            return true;
        }
    }
}
