/*
 * Serializable row for browsing stock items. It carries an id, a code and a name, plus From and To
 * pairs for allocated and free stock. The pairs are nullable decimals, so an unset value stays
 * distinct from 0.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class StockItemBrowseDTO
    {
        public StockItemBrowseDTO()
        {

        }

        private long _StockItemId;
        [DataMember]
        public long StockItemId
        {
            get => _StockItemId;  
            set => _StockItemId = value;
        }

        private string _StockCode;
        [DataMember]
        public string StockCode
        {
            get => _StockCode; 
            set => _StockCode = value;
        }
        
        private string _StockName;
        [DataMember]
        public string StockName
        {
            get => _StockName; 
            set => _StockName = value;
        }

        /// <summary>
        /// Each From/To pair is stored as given. Nothing here checks that From is at most To, and
        /// either side may be null on its own.
        /// </summary>
        private decimal? _FromAllocatedStock;
        [DataMember]
        public decimal? FromAllocatedStock
        {
            get => _FromAllocatedStock;
            set => _FromAllocatedStock = value;
        }

        private decimal? _ToAllocatedStock;
        [DataMember]
        public decimal? ToAllocatedStock
        {
            get => _ToAllocatedStock;
            set => _ToAllocatedStock = value;
        }

        private decimal? _FromFreeStock;
        [DataMember]
        public decimal? FromFreeStock
        {
            get => _FromFreeStock;
            set => _FromFreeStock = value;
        }

        private decimal? _ToFreeStock;
        [DataMember]
        public decimal? ToFreeStock
        {
            get => _ToFreeStock;
            set => _ToFreeStock = value;
        }
    }
}
