/*
 * Describes stock held for an item at one warehouse: the warehouse name, a bin, re-order, minimum
 * and maximum levels, and an available stock balance. The BinDTO and StockBalanceDto getters
 * create an empty object on first read, so callers can write through them without null checks, and
 * both are flagged AlwaysRequired. BinDTO is virtual so a derived class can redeclare it.
 */
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class LocationDto : ExtendedMainBusinessDTO
    {
        private string _Warehouse;
        /// <summary>
        /// Backing fields for the lazily created properties; they stay null until the getter runs
        /// or a value is assigned.
        /// </summary>
        private BinDTO _binDTO;
        private StockBalanceDTO _stockBalanceDto;
        private double? _ReorderLevel;
        private double? _MinimumLevel;
        private double? _MaximumLevel;
        [DataMember, DTOField("Warehouse")]
        public string Warehouse
        {
            get
            {
                return _Warehouse;
            }
            set
            {

                _Warehouse = value;
            }
        }

        [DataMember, DTOField("Bin", SpecialProperties.AlwaysRequired)]
        public virtual BinDTO BinDTO
        {
            get
            {
                // Assigning null does not stick: the next read replaces it with a new, empty
                // BinDTO whose Balance is already created.
                if (_binDTO == null)
                {
                    _binDTO = new BinDTO();
                }

                return _binDTO;
            }
            set
            {
                _binDTO = value;
            }
        }

        [DataMember, DTOField("Re-order Level")]
        public double? ReorderLevel
        {
            get
            {
                return _ReorderLevel;
            }
            set
            {
                _ReorderLevel = value;
            }
        }

        [DataMember, DTOField("Minimum Level")]
        public double? MinimumLevel
        {
            get
            {
                return _MinimumLevel;
            }
            set
            {
                _MinimumLevel = value;
            }
        }

        [DataMember, DTOField("Maximum Level")]
        public double? MaximumLevel
        {
            get
            {
                return _MaximumLevel;
            }
            set
            {
                _MaximumLevel = value;
            }
        }

        [DataMember, DTOField("Available Stock Balance", SpecialProperties = SpecialProperties.AlwaysRequired)]
        public StockBalanceDTO StockBalanceDto
        {
            get
            {
                // Uses the same lazy pattern as BinDTO: a null value, whether set or deserialized,
                // becomes a fresh StockBalanceDTO on the next read.
                if (_stockBalanceDto == null)
                {
                    _stockBalanceDto = new StockBalanceDTO();
                }

                return _stockBalanceDto;
            }
            set
            {
                _stockBalanceDto = value;
            }
        }
    }
}
