/*
 * Copies the DTO's spare dates, texts, flags and numbers onto the matching named fields of the
 * Sage object held by a MasterDTO. It marks the DTO dirty when at least one field was actually
 * written. InternalValidate skips DTOs it cannot work on, then hands the spare data and the Sage
 * object to PopulateSpares. Every return in this validator is true, so it never fails validation;
 * its only effects are the field writes and the dirty flag.
 */
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Common.Helper;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Validation
{
    public class SpareDataValidator<T> : DTOValidatorBase<T> where T : MasterDTO
    {
        /// <summary>
        /// A null DTO, or a SageObject that does not implement IMetaDataObject, is passed with true
        /// and left untouched.
        /// </summary>
        protected override bool InternalValidate(T objectToValidate)
        {
            if (objectToValidate == null)
            {
                return true;
            }

            var metaDataObject = objectToValidate.SageObject as IMetaDataObject;
            if (metaDataObject == null)
            {
                return true;
            }

            // IsDirty is only ever set to true here, and only when at least one field was written;
            // when nothing changed the flag keeps whatever value it already had.
            if (PopulateSpares(objectToValidate.SpareData, metaDataObject))
            {
                objectToValidate.IsDirty = true;
            }

            return true;
        }

        /// <summary>
        /// Returns true if any of the twelve spare fields (three each of date, text, bool and
        /// number) was written. A field is written only when the DTO supplies a value and that
        /// value differs from the one the Sage object holds.
        /// </summary>
        private bool PopulateSpares(SpareDataDTO spareData, IMetaDataObject sageObject)
        {
            bool changed = false;

            //Nullable field checks: only update if not null in the DTO. We don't want to nullify the field if it's specified in the dto as null.

            //dates
            if (spareData.SpareDate1.HasValue)
            {
                // Dates are compared through GetDateTime. An equal stored value causes no write
                // and leaves changed untouched.
                if (sageObject.Fields["SpareDate1"].GetDateTime() != spareData.SpareDate1.Value)
                {
                    sageObject.Fields["SpareDate1"].Value = spareData.SpareDate1;
                    changed = true;
                }
            }
            if (spareData.SpareDate2.HasValue)
            {
                if (sageObject.Fields["SpareDate2"].GetDateTime() != spareData.SpareDate2.Value)
                {
                    sageObject.Fields["SpareDate2"].Value = spareData.SpareDate2;
                    changed = true;
                }
            }
            if (spareData.SpareDate3.HasValue)
            {
                if (sageObject.Fields["SpareDate3"].GetDateTime() != spareData.SpareDate3.Value)
                {
                    sageObject.Fields["SpareDate3"].Value = spareData.SpareDate3;
                    changed = true;
                }
            }

            //strings
            if (spareData.SpareText1 != null)
            {
                // A null stored text is read as an empty string before comparing. For example,
                // stored null against DTO "ABC" compares "" with "ABC", so the field is written;
                // stored null against DTO "" compares equal, so nothing is written.
                if ((sageObject.Fields["SpareText1"].GetString() ?? "") != (spareData.SpareText1 ?? ""))
                {
                    sageObject.Fields["SpareText1"].Value = spareData.SpareText1;
                    changed = true;
                }
            }
            if (spareData.SpareText2 != null)
            {
                if ((sageObject.Fields["SpareText2"].GetString() ?? "") != (spareData.SpareText2 ?? ""))
                {
                    sageObject.Fields["SpareText2"].Value = spareData.SpareText2;
                    changed = true;
                }
            }
            if (spareData.SpareText3 != null)
            {
                if ((sageObject.Fields["SpareText3"].GetString() ?? "") != (spareData.SpareText3 ?? ""))
                {
                    sageObject.Fields["SpareText3"].Value = spareData.SpareText3;
                    changed = true;
                }
            }

            //bool
            if (spareData.SpareBit1.HasValue)
            {
                // A bool field is written only when its stored value differs from the supplied
                // flag; the unwrapped bool is what gets assigned.
                if (sageObject.Fields["SpareBit1"].GetBoolean() != spareData.SpareBit1.Value)
                {
                    sageObject.Fields["SpareBit1"].Value = spareData.SpareBit1.Value;
                    changed = true;
                }
            }
            if (spareData.SpareBit2.HasValue)
            {
                if (sageObject.Fields["SpareBit2"].GetBoolean() != spareData.SpareBit2.Value)
                {
                    sageObject.Fields["SpareBit2"].Value = spareData.SpareBit2.Value;
                    changed = true;
                }
            }
            if (spareData.SpareBit3.HasValue)
            {
                if (sageObject.Fields["SpareBit3"].GetBoolean() != spareData.SpareBit3.Value)
                {
                    sageObject.Fields["SpareBit3"].Value = spareData.SpareBit3.Value;
                    changed = true;
                }
            }

            //decimals
            if (spareData.SpareNumber1.HasValue)
            {
                // The DTO number is rounded to 5 decimal places for the comparison only, and the
                // unrounded value is what gets written. For example, stored 1.23457 against DTO
                // 1.234567 rounds to 1.23457, so the two count as equal and no write happens.
                if (sageObject.Fields["SpareNumber1"].GetDecimal() != NumberHelper.Round(spareData.SpareNumber1.Value, 5))
                {
                    sageObject.Fields["SpareNumber1"].Value = spareData.SpareNumber1.Value;
                    changed = true;
                }
            }
            if (spareData.SpareNumber2.HasValue)
            {
                if (sageObject.Fields["SpareNumber2"].GetDecimal() != NumberHelper.Round(spareData.SpareNumber2.Value, 5))
                {
                    sageObject.Fields["SpareNumber2"].Value = spareData.SpareNumber2.Value;
                    changed = true;
                }
            }
            if (spareData.SpareNumber3.HasValue)
            {
                if (sageObject.Fields["SpareNumber3"].GetDecimal() != NumberHelper.Round(spareData.SpareNumber3.Value, 5))
                {
                    sageObject.Fields["SpareNumber3"].Value = spareData.SpareNumber3.Value;
                    changed = true;
                }
            }

            // True if any of the blocks above wrote a field; false when every supplied value
            // already matched or nothing was supplied.
            return changed;
        }
    }
}
