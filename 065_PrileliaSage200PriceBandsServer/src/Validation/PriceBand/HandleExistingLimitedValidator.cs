/*
 * For an existing band whose type is Limited, raises a warning that offers two ways to handle the
 * stored price list. New bands and non-Limited bands pass at once. While the warning is not
 * ignored the band fails. OnWarningIgnored turns the chosen option's Id into the DTO's SaveOption.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    public class HandleExistingLimitedValidator : DTOWarningValidator<PriceBandsDTO>
    {
        public HandleExistingLimitedValidator(IValidatorServiceAggregate validatorServiceAggregate)
             : base(validatorServiceAggregate)
        {
            
        }
        
        protected override bool InternalValidate(PriceBandsDTO priceBandsDTO)
        {
            if (!priceBandsDTO.IsNew)
            {
                // A null type becomes "" and so never matches "Limited". The group runs
                // PriceBandTypeValidator before this one, and that validator fills a blank type
                // for an existing band.
                if ((priceBandsDTO.PriceBandType ?? "") == (PriceBandTypeEnum.Limited.ToString() ?? ""))
                {
                    var options = new[]
                    {
                        new WarningOption("ReplaceAll", "Replace the Entire List.  Only prices held on the sheet will remain"),
                        new WarningOption("Update", "Update only those entered on the sheet")
                    }.ToList();
                    // The warning carries the band name and both options.
                    if (!IgnoreWarning(priceBandsDTO, "PriceListValidatorException.PriceListExist", new[] {priceBandsDTO.Name}, options))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning, PriceBandsDTO objectToValidate)
        {
            // A missing choice throws rather than leaving SaveOption unchanged.
            if (optionChosen == null)
            {
                throw new Exception("Null option chosen for handling existing price list");
            }

            // A null Id becomes "" and falls to the default case, which throws. Only "ReplaceAll"
            // and "Update" set a save option.
            switch (optionChosen.Id ?? "")
            {
                case "ReplaceAll":
                    objectToValidate.SaveOption = PriceListSaveOption.ReplaceAll;
                    break;
                case "Update":
                    objectToValidate.SaveOption = PriceListSaveOption.Update;
                    break;
                default:
                    throw new Exception("Invalid option chosen for handling existing price list");
            }
        }
    }
}
