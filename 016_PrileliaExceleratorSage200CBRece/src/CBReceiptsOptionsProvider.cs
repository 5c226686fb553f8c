/*
 * Defines the saved options for the receipts and payments sheets: the receipts provider adds one
 * true/false option to the base set, and the payments provider reuses it under its own application
 * name and caption.
 */
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBReceiptOptionsProvider : TransactionsExOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200CBReceiptExcelerator";

        /// <summary>
        /// Both providers share this key, so only the caption shown to the user differs between
        /// receipts and payments.
        /// </summary>
        private const string IgnoreItemWithZeroGrossAmount = "IgnoreItemWithZeroGrossAmount";

        protected virtual string IgnoreItemCaption => "Ignore receipts having zero gross amount";

        protected override OptionDefinitionList OptionDefinitions()
        {
            var options = base.OptionDefinitions();
            // The option is stored as text, so its default is the string "False" rather than a
            // bool.
            options.Add(new OptionDefinitionDTO
            {
                Description = IgnoreItemCaption,
                Key = IgnoreItemWithZeroGrossAmount,
                ValueType = OptionValueType.BooleanTrueFalse,
                DefaultValue = "False"
            });
            return options;
        }
    }

    public class CBPaymentOptionsProvider : CBReceiptOptionsProvider
    {
        protected override string ApplicationName => "Sage200CBPaymentExcelerator";

        protected override string IgnoreItemCaption => "Ignore payments having zero gross amount";
    }

}
