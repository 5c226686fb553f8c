using System.Linq;

namespace Prilelia.Excelerator.Sage200.Services
{
    /// <summary>
    /// Separate class to allow grouping constants from our old namespace into one place
    /// </summary>
    public static class SpareFieldsNames
    {
        /// <summary>
        /// Group name for spare fields; the four kinds below each get their own name so dates,
        /// text, numbers and bits can be found apart.
        /// </summary>
        public const string SpareFields = "SpareFields";
        public const string SpareDates = "SpareDates";
        public const string SpareTexts = "SpareTexts";
        public const string SpareNumbers = "SpareNumbers";
        public const string SpareBits = "SpareBits";
    }
}
