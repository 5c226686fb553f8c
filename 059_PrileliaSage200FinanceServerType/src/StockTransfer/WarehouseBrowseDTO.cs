/*
 * Serializable row of one warehouse's stock figures: its name and description plus quantities and
 * stock levels. Unlike StockItemBrowseDTO, every figure is a non-nullable decimal, so a field
 * never set serializes as 0 rather than being left out.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.StockTransfer
{
    [DataContract]
    public class WarehouseBrowseDTO
    {
        public WarehouseBrowseDTO()
        {

        }

        private string _Name;
        [DataMember]
        public string Name
        {
            get => _Name;
            set => _Name = value;
        }

        private string _Description;
        [DataMember]
        public string Description
        {
            get => _Description;
            set => _Description = value;
        }

        private decimal _OnOrder;
        [DataMember]
        public decimal OnOrder
        {
            get => _OnOrder;
            set => _OnOrder = value;
        }

        private decimal _Allocated;
        [DataMember]
        public decimal Allocated
        {
            get => _Allocated;
            set => _Allocated = value;
        }

        /// <summary>
        /// FreeStock, Allocated, OnOrder and TotalInStock are stored independently. Nothing here
        /// derives one from the others, so the values stay exactly as the producer set them.
        /// </summary>
        private decimal _FreeStock;
        [DataMember]
        public decimal FreeStock
        {
            get => _FreeStock;
            set => _FreeStock = value;
        }

        private decimal _TotalInStock;

        [DataMember]
        public decimal TotalInStock
        {
            get => _TotalInStock;
            set => _TotalInStock = value;
        }

        /// <summary>
        /// No ordering between MinimumLevel, ReorderLevel and MaximumLevel is enforced. A row may
        /// carry, for example, a minimum of 10 and a maximum of 5 unchanged.
        /// </summary>
        private decimal _ReorderLevel;
        [DataMember]
        public decimal ReorderLevel
        {
            get => _ReorderLevel;
            set => _ReorderLevel = value;
        }

        private decimal _MinimumLevel;
        [DataMember]
        public decimal MinimumLevel
        {
            get => _MinimumLevel;
            set => _MinimumLevel = value;
        }

        private decimal _MaximumLevel;
        [DataMember]
        public decimal MaximumLevel
        {
            get => _MaximumLevel;
            set => _MaximumLevel = value;
        }
    }
}
