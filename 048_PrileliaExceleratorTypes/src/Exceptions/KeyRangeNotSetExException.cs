/*
 * Exception types for spreadsheet range and data failures. Each constructor builds a fixed or
 * formatted message and passes it to one of two base exception types, sometimes along with a range
 * name, row index or inner exception. The System-based types cover range access and key setup; the
 * others cover data that fails checks on the spreadsheet, or a failed configuration save.
 */
using System;

namespace Prilelia.Excelerator.Types.Exceptions
{
    public class KeyRangeNotSetExException : SystemExceleratorException
    {
        public KeyRangeNotSetExException()
            : base("KeyRange property is not set")
        { }
    }

    public class AccessBeyondEndOfRangeException : SystemExceleratorException
    {
        /// <summary>
        /// The three arguments are used only in the message; for example, range Lines, index 12 and
        /// size 10 all appear in the formatted text.
        /// </summary>
        public AccessBeyondEndOfRangeException(string rangeName, int idx, int rngSize)
            : base(
                String.Format(
                    "Attempt to access row beyond the end of range:{0} at index {1} for range size {2}",
                    rangeName,
                    idx,
                    rngSize))
        { }
    }

    public class ExceleratorDataExceedsRangeSizeException : ExceleratorException
    {
        public ExceleratorDataExceedsRangeSizeException(int linesOfData, int sizeofRanges)
            : base(
                String.Format("Number of lines of data {0} exceeds the size of the detail ranges {1}",
                              linesOfData, sizeofRanges))
        { }
    }

    public class ErrorGettingValueExException : SystemExceleratorException
    {
        /// <summary>
        /// Besides naming the range in the message, passes both the range name and the caught
        /// exception on to the base constructor.
        /// </summary>
        public ErrorGettingValueExException(string rangeName, Exception ex)
            : base("Error getting value for range " + rangeName, ex, rangeName)
        { }
    }

    public class ExceleratorMandatoryDataMissing : ExceleratorException
    {
        /// <summary>
        /// Shared by all three constructors, so only the range and index passed differ between
        /// them.
        /// </summary>
        private const string _messageText = "Mandatory value is missing";

        public ExceleratorMandatoryDataMissing()
            : base(_messageText)
        { }

        public ExceleratorMandatoryDataMissing(string range)
            : base(_messageText, range)
        { }

        public ExceleratorMandatoryDataMissing(string range, int index)
            : base(_messageText, range, index)
        { }
    }

    public class ExceleratorMandatoryRangeMissing : ExceleratorException
    {
        private const string _messageText = "Range {0} ({1}) does not exist on the spreadsheet";

        /// <summary>
        /// excelMeta must not be null, since its RangeName and Description fill the two
        /// placeholders in the message.
        /// </summary>
        public ExceleratorMandatoryRangeMissing(Excelerator.Types.MetaData.ExcelMetaDataField excelMeta)
            : base(string.Format(_messageText, excelMeta.RangeName, excelMeta.Description))
        { }
    }

    public class ExceleratorStringOverrunException : ExceleratorException
    {
        /// <summary>
        /// text must not be null, as its Length is read. Text over 20 characters is cut to its
        /// first 17 plus "...", so a 25-character value shows as 20 characters, while exactly 20
        /// characters appear whole.
        /// </summary>
        public ExceleratorStringOverrunException(string range, int index, string text, int maxLength)
            : base(
                string.Format("Text {0} found that is too big for the property for range {1} at index {2}",
                              text.Length > 20 ? text.Substring(0, 17) + "..." : text, range, index), range)
        {
            // The full text and the limit are kept only in Exception.Data, since the message holds
            // a possibly shortened text and no limit.
            Data.Add("Text found:", text);
            Data.Add("Maximum length", maxLength);
        }
    }

    public class ExceleratorInvalidCharsException : ExceleratorException
    {
        public ExceleratorInvalidCharsException(string rangeDesc, int index)
            : base(
                string.Format(
                    "Invalid characters found in range {0} at row {1}",
                    rangeDesc, index))
        { }
    }

    public class ExceleratorSublistRangeTooSmallException : ExceleratorException
    {
        public ExceleratorSublistRangeTooSmallException(string rangeName, int numberOnData, int rangeSize)
            : base(
                string.Format("{0} has {1} items stored but the range on the spreadsheet is only {2} rows", rangeName,
                              numberOnData, rangeSize))
        { }
    }

    public class ExceleratorConfigSaveException : ExceleratorException
    {
        /// <summary>
        /// saveEx must not be null: its Message is appended to the text, and it is also passed on
        /// as the inner exception.
        /// </summary>
        public ExceleratorConfigSaveException(Exception saveEx)
            : base(
                "Error saving the configuration file:" + saveEx.Message, saveEx)
        { }
    }
}
