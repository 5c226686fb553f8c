/*
 * Serializable row of quantity break discount figures: a QtyMoreThan threshold, four nullable
 * discount values and a Modifier string. It inherits ExtendedMainBusinessDTO, but unlike the other
 * DTOs here it carries only DataMember attributes and no DTOField attributes.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using System.Runtime.Serialization;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.DTO.Base.Attributes;
    
    [DataContract]
    public class StockQuantityBreakDiscount : ExtendedMainBusinessDTO
    {
        
        /// <summary>
        /// All amounts are nullable, so an unset threshold or discount stays null instead of
        /// reading as 0. No property derives one discount figure from another, so keeping the
        /// percent and value fields consistent is left to the caller.
        /// </summary>
        private decimal? _QtyMoreThan;
        private decimal? _DiscountAmountValue;
        private decimal? _DiscountPercentValue;
        private decimal? _DiscountValuePercentage;
        private decimal? _DiscountValue;
        private string _Modifier;

        public StockQuantityBreakDiscount()
        { }
        
        [DataMember]
        public decimal? QtyMoreThan
        {
            get { return _QtyMoreThan; }
            set { _QtyMoreThan = value; }
        }
        
        [DataMember]
        public decimal? DiscountAmountValue
        {
            get { return _DiscountAmountValue; }
            set { _DiscountAmountValue = value; }
        }
        
        [DataMember]
        public decimal? DiscountPercentValue
        {
            get { return _DiscountPercentValue; }
            set { _DiscountPercentValue = value; }
        }
        
        [DataMember]
        public decimal? DiscountValuePercentage
        {
            get { return _DiscountValuePercentage; }
            set { _DiscountValuePercentage = value; }
        }
        
        [DataMember]
        public decimal? DiscountValue
        {
            get { return _DiscountValue; }
            set { _DiscountValue = value; }
        }
        
        [DataMember]
        public string Modifier
        {
            get { return _Modifier; }
            set { _Modifier = value; }
        }

    }
}
