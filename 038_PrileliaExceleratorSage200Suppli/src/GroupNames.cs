namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    /// <summary>
    /// Contains the names of the groups that will be used through out the solution
    /// These Group names are used inside the Initialisation of the Excelerator
    /// and will be used if any reset processes ar required.
    /// </summary>
    public static class GroupNames
    {
        /// <summary>
        /// Name of the Header group
        /// Used for the Row Descriptions and Generic Column values that may or may not re-calculate when data is changed.
        /// </summary>
        public const string Header = "Header";

        /// <summary>
        /// Name of the Detail group
        /// Used for the Row Descriptions and Column values that all relate to the total calculated values 
        /// and that are meant to recalculate as soon as a cell has changed.
        /// </summary>
        public const string Detail = "Detail";
    }
}
