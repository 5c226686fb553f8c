using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Services.CB
{
    /// <summary>
    /// Cash book excelerator service class
    /// </summary>
    public class CashBookExceleratorService<TDTO> : ExceleratorServicesBase where TDTO : ExtendedMainBusinessDTO
    {
        #region Constants
        /// <summary>
        /// This option key is read with a default of true, so zero gross lines are ignored unless
        /// the option is set to false.
        /// </summary>
        private const string IgnoreItemWithZeroGrossAmount = "IgnoreItemWithZeroGrossAmount";
        #endregion

        #region Private variables
        private bool _ignoreItem;
        #endregion

        #region constructor
        /// <summary>
        /// CashBookExceleratorService's constructor.
        /// </summary>
        /// <param name="servicesBaseParams"> Services base params implementation.</param>
        public CashBookExceleratorService(IExceleratorServicesBaseParams servicesBaseParams)
            : base(servicesBaseParams)
        {
        }
        #endregion constructor

        #region Methods

        /// <summary>
        /// Load Sheet to Back office.
        /// </summary>
        /// <returns>Main Business DTO.</returns>
        protected override DTO.Base.MainBusinessDTO InternalLoadSheet()
        {
            // The callback must be attached before LoadSheet so that it runs for each object as
            // the sheet is read.
            SpreadsheetIOAPI.ExtraDetailsInvoke = OnLoadObject;

            // The option is read again on every load, and the value is held in a field so the
            // callback can read it.
            _ignoreItem = OptionsConfigurationService.GetBooleanValue(IgnoreItemWithZeroGrossAmount, true);

            TDTO cbReceipt= SpreadsheetIOAPI.LoadSheet<TDTO>();
            return cbReceipt;
        }

        /// <summary>
        /// Extra load details here before loading to allow for columns not belonging to the DTO we are trying to save.
        /// </summary>
        /// <param name="dto">the object</param>
        /// <param name="index">row number</param>
        /// <param name="parentType">parent type</param>
        private void OnLoadObject(object dto, int index, string parentType)
        {
            // The exact type is compared, so subclasses of CBReceiptDTO and other DTO types such
            // as payments never get the flag set.
            if (dto.GetType() == typeof(CBReceiptDTO))
                ((CBReceiptDTO)dto).IgnoreZeroValue = _ignoreItem;    
        }
        #endregion
    }
}
