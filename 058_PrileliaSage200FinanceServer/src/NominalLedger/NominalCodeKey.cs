/*
 * Packs an account reference, cost centre and department into one fixed-width string that serves
 * as a cache key, and parses such a string back into its parts. GetKey pads the cost centre to 3
 * characters, the department to 3 and the account to 8. ExtractFromKey reads the same slots and
 * trims their trailing spaces.
 */
#region Directives

using Prilelia.Sage200.Finance.Server.Types;
using System;

#endregion Directives

namespace Prilelia.Sage200.Finance.Server.NominalLedger
{
    public class NominalCodeKey : NominalCodeDTO
    {
        #region Properties

        public string Key { get; set; }

        #endregion Properties

        #region Contructors

        public NominalCodeKey(NominalCodeDTO nominalCode) : base(nominalCode.AccountReference, nominalCode.CostCentre, nominalCode.Department)
        {
            this.Key = this.GetKey();
        }

        public NominalCodeKey(string accountCode, string costCentre, string department) : base(accountCode, costCentre, department)
        {
            this.Key = this.GetKey();
        }

        /// <summary>
        /// Key is set to the given string as is; it is not rebuilt through GetKey.
        /// </summary>
        public NominalCodeKey(string thisKey)
        {
            ExtractFromKey(thisKey);
        }
        #endregion Contructors

        #region Methods

        /// <summary>
        /// Example: cost centre "AB", department "D1" and account "1000" give "AB D1 1000    ",
        /// which is 14 characters. Null parts format as empty. Parts longer than their width are
        /// not cut, so they push later parts out of their slots.
        /// </summary>
        public string GetKey()
        {
            return string.Format("{0,-3}{1,-3}{2,-8}", this.CostCentre, this.Department, this.AccountReference);
        }

        /// <summary>
        /// Needs at least 14 characters, or Substring throws. Only trailing spaces are trimmed, so
        /// leading spaces in a part are kept.
        /// </summary>
        public void ExtractFromKey(string thiskey)
        {
            this.Key = thiskey;
            this.CostCentre = this.Key.Substring(0, 3).TrimEnd();
            this.Department = this.Key.Substring(3, 3).TrimEnd();
            this.AccountReference = this.Key.Substring(6, 8).TrimEnd();
        }

        #endregion Methods
    }
}
