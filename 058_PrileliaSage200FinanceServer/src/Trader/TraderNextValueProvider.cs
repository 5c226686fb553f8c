/*
 * Builds the next trader account reference from two system keys, a PREFIX-padchar format and a
 * last-used number. It raises the number until the subclass reports a reference as free, then
 * saves the new last number. Subclasses supply both key names and the in-use check;
 * KeyNotConfigured and InvalidReferenceFormat report a missing key or a malformed format.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.SystemKeys;
using Prilelia.Sage200.Finance.Server.Types;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Trader
{
    public abstract class TraderNextValueProvider : INextValueProvider
    {
        private ISystemKeyDAO _systemKeyDao;
        protected abstract string LastNumberKey { get; }
        protected abstract string ReferenceFormatKey { get; }

        /// <summary>
        /// Called once for each candidate; while it returns true, GetNextValue raises the counter
        /// again and builds the next reference.
        /// </summary>
        protected abstract bool IsNumberInUse(string newReference);

        protected TraderNextValueProvider(ISystemKeyDAO systemKeyDao)
        {
            _systemKeyDao = systemKeyDao ?? throw new ArgumentNullException(nameof(systemKeyDao));
        }
        public virtual void Reset()
        {
        }

        public string GetNextValue()
        {
            string generatedNumber;
            string numberFormat = _systemKeyDao.GetKeyValue(ReferenceFormatKey);
            if (numberFormat == null)
            {
                throw new KeyNotConfigured(ReferenceFormatKey);
            }

            if (!IsValidFromat(numberFormat))
            {
                throw new InvalidReferenceFormat(numberFormat);
            }
            
            var lastNumberKey = _systemKeyDao.GetKey(LastNumberKey);
            if (lastNumberKey == null)
            {
                throw new KeyNotConfigured(LastNumberKey);
            }

            // Example: with format COD-0 and last number 41, the counter becomes 42, the prefix
            // COD leaves 5 places, and 42 padded with '0' gives COD00042; if that is taken, the
            // next pass gives COD00043.
            do
            {
                // Conversions.ToInteger parses the stored text, so the key has to hold a number;
                // the raised value replaces it on the key object.
                lastNumberKey.KeyValue = (Conversions.ToInteger(lastNumberKey.KeyValue) + 1).ToString();
                string generatedValue = lastNumberKey.KeyValue;
                string[] splitNumberFormat = numberFormat.Split(new char[] { '-' });
                int prefixLength = splitNumberFormat[0].Length;
                // Only the first character after the dash is used for padding.
                char padChar = splitNumberFormat[1].First();
                string paddedValue = generatedValue.ToString().PadLeft(8 - prefixLength, padChar);
                generatedNumber = splitNumberFormat[0] + paddedValue;

                // Padding only fills up to 8 characters, so a longer result means the number
                // outgrew its space, e.g. prefix COD with 123456 gives COD123456.
                if(generatedNumber.Length > 8)
                    throw new AutoGenerateReferenceException(string.Format("Generated number {0} length is more than 8 characters.",generatedNumber));
            }
            while (IsNumberInUse(generatedNumber));

            // Update is called only here, after a free reference is found, so the saved last
            // number matches the reference returned.
            lastNumberKey.Update();
            return generatedNumber;
        }

        /// <summary>
        /// Needs exactly one dash, a prefix shorter than 8 characters (it may be empty) and a
        /// non-empty padding part: COD-0 passes, COD0 and COD- fail.
        /// </summary>
        private bool IsValidFromat(string referenceFormat)
        {
            string[] splitNumberFormat = referenceFormat.Split('-');

            if (splitNumberFormat.Length != 2)
            {
                return false;
            }
                
            if (splitNumberFormat[0].Length >= 8)
            {
                return false;
            }

            if (splitNumberFormat[1].Length == 0)
            {
                return false;
            }
            return true;
        }

    }

    public class InvalidReferenceFormat : Exception
    {
        public InvalidReferenceFormat(string format) : base(string.Format("'{0}' is not a valid format. Account reference auto generation format should be PREFIX-PaddingCharacher (Ex: COD-0).", format))
        {
        }
    }

    public class KeyNotConfigured : Exception
    {
        public KeyNotConfigured(string keyName) : base("Key '" + keyName + "' not configured")
        {
        }
    }

}
