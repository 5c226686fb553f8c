/*
 * Defines the data-contract kinds of order line. There are four EnumMember base values, numbered 0
 * to 3, followed by many aliases that reuse those values, so every alias compares equal to its
 * base member.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    /// <summary>
    /// Members carry EnumMember.
    /// </summary>
    [DataContract]
    public enum LineType
    {
        [EnumMember]
        Standard,
        [EnumMember]
        AdditionalCharges,
        [EnumMember]
        FreeText,
        [EnumMember]
        Comment,

        // The same kinds of line under the names that the order code uses.
        StandardItem = Standard,
        Item = Standard,
        ItemLine = Standard,
        StockItem = Standard,
        Normal = Standard,
        AdditionalCharge = AdditionalCharges,
        Charge = AdditionalCharges,
        ChargeLine = AdditionalCharges,
        FreeTextLine = FreeText,
        FreeTextItem = FreeText,
        NonStockItem = FreeText,
        CommentLine = Comment,
        CommentText = Comment,
        Message = Comment,
        Text = Comment,
        Subtotal = Comment,
        NormalComment = Comment,
        FreeTextComment = Comment
    }
}
