/*
 * Loads price band data from the worksheet into a PriceBandsBaseDTO, choosing the loading path
 * from the UsePriceBandSideBySide option. The list path goes through the generic
 * SpreadsheetIOAPI.LoadSheet. The side-by-side path validates ranges, prepares the spreadsheet
 * reader and then hands off to the injected PriceBandsLoader. Either way, the result is tagged
 * with the layout it was read from.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.PriceBands;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.Services.PriceBands
{
    public class PriceBandsExceleratorService : ExceleratorServicesBase
    {
        private readonly PriceBandsLoader _priceBandsLoader;

        public PriceBandsExceleratorService(
            IExceleratorServicesBaseParams servicesBaseParams,
            PriceBandsLoader priceBandsLoader)
            : base(servicesBaseParams)
        {
            // The loader is required, so a null argument fails at construction rather than at the
            // first load.
            _priceBandsLoader = priceBandsLoader ?? throw new ArgumentNullException(nameof(priceBandsLoader));
        }

        public Boolean IsValidationMode { get; set; }

        /// <summary>
        /// Loads the details of the PriceBandsDTO from the Excel Worksheet.
        /// </summary>
        /// <returns></returns>
        public PriceBandsBaseDTO LoadDtoFromSheet(bool populateDetails)
        {
            // Range validation and reader initialisation both run before the loader reads
            // anything.
            RangeStatusValidator.ValidateRanges();
            SpreadsheetIOAPI.InitializeBeforeLoad();

            // Forced to false before each load, whatever value an earlier caller left on the
            // shared loader.
            _priceBandsLoader.IgnoreNoPriceOrStdIndicator = false;

            return _priceBandsLoader.Load(populateDetails);
        }

        protected override MainBusinessDTO InternalLoadSheet()
        {
            PriceBandsBaseDTO priceBandsDTO;

            var useSideBySide = OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide");

            if (!useSideBySide)
            {
                priceBandsDTO = SpreadsheetIOAPI.LoadSheet<PriceBandsBaseDTO>();
                // The type records which layout produced the DTO: List here, and SideBySide in the
                // other branch.
                priceBandsDTO.PriceBandType = PriceBandType.List;
            }
            else
            {
                priceBandsDTO = LoadDtoFromSheet(populateDetails: true);
                priceBandsDTO.PriceBandType = PriceBandType.SideBySide;
            }

            return priceBandsDTO;
        }
    }
}
