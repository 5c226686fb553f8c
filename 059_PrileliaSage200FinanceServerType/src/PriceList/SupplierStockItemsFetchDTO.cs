/*
 * Serializable carrier that pairs a supplier AccountReference and a SourceId with a list of
 * StockItemFetchDTO entries and a list of ErrorMessageDTO. Each entry holds a stock code and its
 * own SourceId. Both list getters create an empty list when the field is null, so callers can add
 * to them directly. An object deserialized without either member still yields an empty list.
 */
namespace Prilelia.Sage200.Finance.Server.Types.PriceList
{
    using Prilelia.DTO.Base;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    [DataContract]
    public class SupplierStockItemsFetchDTO
    {

        private List<ErrorMessageDTO> _errorList;

        public SupplierStockItemsFetchDTO()
        { }

        [DataMember]
        public List<ErrorMessageDTO> ErrorList
        {
            get
            {
                if (_errorList == null) { _errorList = new List<ErrorMessageDTO>(); }
                return _errorList;
            }
            set { _errorList = value; }
        }

        private string _AccountReference;
        [DataMember]
        public string AccountReference { get => _AccountReference; set => _AccountReference = value; }

        private int _SourceId;
        [DataMember]
        public int SourceId { get => _SourceId; set => _SourceId = value; }

        private List<StockItemFetchDTO> _stockOrSupplierStockCodes;
        [DataMember]
        public List<StockItemFetchDTO> StockOrSupplierStockCodes
        {
            get
            {
                if (_stockOrSupplierStockCodes == null) { _stockOrSupplierStockCodes = new List<StockItemFetchDTO>(); }
                return _stockOrSupplierStockCodes;
            }
            set { _stockOrSupplierStockCodes = value; }
        }
    }

    [DataContract]
    public class StockItemFetchDTO
    {
        private string _StockCode;
        [DataMember]
        public string StockCode { get => _StockCode; set => _StockCode = value; }

        /// <summary>
        /// This SourceId is separate from the one on the enclosing SupplierStockItemsFetchDTO. As
        /// an int, it reads 0 when never set.
        /// </summary>
        private int _SourceId;
        [DataMember]
        public int SourceId { get => _SourceId; set => _SourceId = value; }
    }

}
