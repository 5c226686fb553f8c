/*
 * Runs the shared final validation, then sets the purchase instrument's authorisation state from
 * the DTO's RequireAuthorisation flag.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting.PurchaseLedger;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLInvoiceFinalValidator : TradingInstrumentFinalValidator<PLInvoiceDTO, PLInvoiceDetailDTO>
    {
        public PLInvoiceFinalValidator(ISageVersionProvider sageVersionProvider)
            : base(sageVersionProvider)
        {
        }

        protected override bool InternalValidate(PLInvoiceDTO objectToValidate)
        {
            // The cast runs before base validation, so a SageObject that is not a
            // PurchaseNotificationInstrument throws before any check runs.
            var purchaseInstrument = (PurchaseNotificationInstrument)objectToValidate.SageObject;
            var returnValue = base.InternalValidate(objectToValidate);

            // Authorisation is set whatever the base result, and a null flag leaves it untouched.
            // True and under the limit gives UserAuthorised, true and over the limit gives
            // NeedsAuthorising, and false gives AutoAuthorised.
            if (objectToValidate.RequireAuthorisation.HasValue)
            {
                if (objectToValidate.RequireAuthorisation.Value)
                {
                    if (purchaseInstrument.UnderLimit)
                    {
                        purchaseInstrument.Authorised = Sage.Accounting.AuthorisationTypeEnum.
                                                        UserAuthorised;
                    }
                    else
                    {
                        purchaseInstrument.Authorised = Sage.Accounting.AuthorisationTypeEnum.
                                                        NeedsAuthorising;
                    }
                }
                else
                {
                    purchaseInstrument.Authorised = Sage.Accounting.AuthorisationTypeEnum.
                                                    AutoAuthorised;
                }
            }

            return returnValue;
        }
    }
}
