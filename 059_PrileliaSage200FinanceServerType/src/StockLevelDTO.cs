/*
 * Carries a stock item's code, URN, overall balance and per-location stock as one data-contract
 * object.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class StockLevelDTO
    {
        private string _Code;
        private StockBalanceDTO _OverallStockDetails;
        private List<LocationStockDto> _Locations;
        private long? _URN;

        /// <summary>
        /// Both objects are created here, so a new instance never starts with null details or
        /// locations. The setters still accept null, and DataContractSerializer does not run this
        /// constructor when deserializing, so members missing from a payload stay null.
        /// </summary>
        public StockLevelDTO()
        {
            OverallStockDetails = new StockBalanceDTO();
            Locations = new List<LocationStockDto>();
        }

        [DataMember]
        public string Code
        {
            get { return _Code; }
            set { _Code = value; }
        }

        [DataMember]
        public StockBalanceDTO OverallStockDetails
        {
            get { return _OverallStockDetails; }
            set { _OverallStockDetails = value; }
        }

        [DataMember]
        public List<LocationStockDto> Locations
        {
            get { return _Locations; }
            set { _Locations = value; }
        }

        [DataMember]
        public long? URN
        {
            get { return _URN; }
            set { _URN = value; }
        }
    }
}
