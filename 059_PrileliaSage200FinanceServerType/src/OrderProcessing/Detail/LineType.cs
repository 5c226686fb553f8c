using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    /// <summary>
    /// Members carry DataMember rather than EnumMember.
    /// </summary>
    [DataContract]
    public enum LineType
    {
        [DataMember]
        Standard,
        [DataMember]
        AdditionalCharges,
        [DataMember]
        FreeText,
        [DataMember]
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
