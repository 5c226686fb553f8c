/*
 * Adds order options to the transactions option list, with the plural document noun from each
 * derived class written into every description. A singular form is made from that noun for the
 * line option. A separate helper adds returns options to a list the caller passes in. It is not
 * called from OptionDefinitions itself.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using System;
    using Prilelia.Excelerator.Types.Configuration;

    public abstract class OrdersOptionsServiceBase
        : TransactionsExOptionsServiceBase
    {
        /// <summary>
        /// Plural noun for the order type, used as given in the description text.
        /// </summary>
        protected abstract string OrderReplacementString { get; }
        
        /// <summary>
        /// Default for the zero-quantity line option; derived classes can override it to make the
        /// option start as ticked.
        /// </summary>
        protected virtual bool IgnoreZeroValueLineOptionDefault
        {
            get
            {
                return false;
            }
        }

        protected override OptionDefinitionList OptionDefinitions()
        {
            var options = base.OptionDefinitions();

            // A trailing "s" is cut off, so "Orders" becomes "Order" and "Returns" becomes
            // "Return". A noun without a trailing "s" is used as is. The EndsWith check is
            // case-sensitive, so a capital "S" at the end is kept. A null noun would throw here.
            var orderString =
                this.OrderReplacementString.EndsWith("s")
                    ? this.OrderReplacementString.Substring(0, this.OrderReplacementString.Length - 1)
                    : this.OrderReplacementString;
            
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Delete existing lines when amending " + this.OrderReplacementString + "?",
                        Key = "DeleteExistingLines",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString()
                    });
            // Unlike the other three options here, this one defaults to "True", so completed
            // documents are skipped unless the user unticks it.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Ignore completed " + this.OrderReplacementString + "?",
                        Key = "DownloadIgnoreCompleteOrders",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = true.ToString()
                    });
            // Uses the singular form, so "Orders" gives "Ignore Order lines with zero quantity?";
            // its default comes from the overridable property, not a constant.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Ignore " + orderString + " lines with zero quantity?",
                        Key = "IgnoreZeroValueLine",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = IgnoreZeroValueLineOptionDefault.ToString()
                    });
            // Differs from the line option above: it covers documents where every line has zero
            // quantity.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Ignore " + this.OrderReplacementString + " having zero quantity in all lines?",
                        Key = "IgnoreWithoutDetails",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString()
                    });
            return options;
        }

        /// <summary>
        /// tranType is written into the text, so "sales" gives "Ignore uncompleted sales orders?".
        /// The three keys stay the same whatever tranType is, and all three default to "True".
        /// </summary>
        protected void AddReturnsOptions(OptionDefinitionList options, string tranType)
        {
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Ignore uncompleted " + tranType + " orders?",
                        Key = "DownloadIgnoreCompletePOsInReturnsOrders",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = true.ToString()
                    });
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Copy the order despatched quantity to return quantity?",
                        Key = "CopyDispatchedQtyToReturnQty",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = true.ToString()
                    });
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Remove all free text and comment lines when downloading a " + tranType + " order?",
                        Key = "RemoveCommentsWhenDownloadingSalesOrders",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = true.ToString()
                    });
        }
    }
}
