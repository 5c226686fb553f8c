using System;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    /// <summary>
    /// Validates Start Date and End Date for a price band, if any
    /// </summary>
    public class PriceBandDatesValidator : DTOWarningValidator<PriceBandsDTO>
    {
        public PriceBandDatesValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        /// <summary>
        /// A start date turns the band into a time-based Limited band. Without one the band is not
        /// time-based and no end date is allowed.
        /// </summary>
        protected override bool InternalValidate(PriceBandsDTO priceBandDTO)
        {
            var sagePriceBand = (Sage.Accounting.PriceBook.PriceBand)priceBandDTO.SageObject;

            if (priceBandDTO.HasAStartDate())
            {
                // An existing Universal band cannot take dates, because that would change its type
                // to Limited.
                if (!priceBandDTO.IsNew && sagePriceBand.PriceBandType == PriceBandTypeEnum.Universal)
                {
                    //If the price band type is changed from Universal to Limited, return validation error
                    this.AddMessage("PriceBandValidator.CannotChangePriceBandType", new[] { priceBandDTO.Name,
                        priceBandDTO.PriceBandType });
                    return false;
                }

                // The start date is compared with today's date, so a band may start today. A band
                // re-sent with its stored start date passes once that date has gone by.
                if (priceBandDTO.StartDate.Value < DateTime.Today && priceBandDTO.StartDate.Value != sagePriceBand.ActiveDateTimeFrom)
                {
                    this.AddMessage("PriceBandValidator.InvalidStartDate", new[] { priceBandDTO.Name,
                        priceBandDTO.StartDate.ToString() });
                    return false;
                }

                sagePriceBand.ActiveDateTimeFrom = priceBandDTO.StartDate.Value;

                // An end date in year 1 (DateTime.MinValue) stands for no end date, as below.
                if (priceBandDTO.EndDate != null && priceBandDTO.EndDate.Value.Year != 1)
                {
                    // An end date equal to the start date passes, since only a strictly earlier
                    // end is an error.
                    if (priceBandDTO.EndDate.Value < priceBandDTO.StartDate.Value)
                    {
                        this.AddMessage("PriceBandValidator.EndDateBeforeStartDate", priceBandDTO.Name);
                        return false;
                    }

                    sagePriceBand.ActiveDateTimeTo = priceBandDTO.EndDate.Value;
                }

                // The type is set on both the DTO and the entity so that the type validator and
                // later checks see Limited.
                priceBandDTO.PriceBandType = PriceBandTypeEnum.Limited.ToString();
                // Sets base Sage object price band type to Limited.
                sagePriceBand.PriceBandType = PriceBandTypeEnum.Limited;
                sagePriceBand.IsTimeBased = true;
            }
            else
            {
                // No start date, validate end date to make sure it's not set.
                if (priceBandDTO.EndDate != null)
                    if (priceBandDTO.EndDate.Value.Year != 1) 
                    // 1: DateTime.MinValue.Year, and apparently, the only way the PriceBandDTO has to represent null DateTime? values at the moment.
                    {
                        this.AddMessage("PriceBandValidator.StartDateMissing", priceBandDTO.Name);
                        return false;
                    }

                sagePriceBand.IsTimeBased = false;
            }

            return true;
        }
    }
}
