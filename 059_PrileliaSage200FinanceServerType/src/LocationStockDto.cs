/*
 * Extends a warehouse location with a list of its bins and a list of bins queued for deletion. It
 * also holds the matching platform objects for the warehouse as untyped references. Assigning
 * BinItems links the list back to this object as its parent, and Children exposes the same list to
 * the base type's child handling.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Core;

// ReSharper disable once CheckNamespace
namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class LocationStockDto : LocationDto
    {
        /// <summary>
        /// Redeclares the property with DataMember only; reads and writes go to the base, so the
        /// lazy creation there still applies.
        /// </summary>
        [DataMember]
        public override BinDTO BinDTO
        {
            get
            {
                return base.BinDTO;
            }
            set
            {
                base.BinDTO = value;
            }
        }

        private BinList _bins;

        [DataMember, DTOField("Bins", SpecialProperties.Array | SpecialProperties.ChildList)]
        public BinList BinItems
        {
            get
            {
                return _bins;
            }
            set
            {
                _bins = value;
                // SetParent runs only for a non-null list; setting null leaves no list, and
                // Children then returns null.
                if (value != null)
                {
                    _bins.SetParent(this);
                }
            }
        }

        /// <summary>
        /// The setter discards its value, so children can be replaced only by assigning BinItems.
        /// </summary>
        public override IChildrenList Children { get => BinItems; set { } }

        private List<object> _binsToDelete;

        /// <summary>
        /// Excluded from the contract and created on first read, so it never returns null and
        /// starts empty on each new instance.
        /// </summary>
        [IgnoreDataMember]
        public List<object> BinsToDelete
        {
            get
            {
                if (_binsToDelete == null)
                {
                    _binsToDelete = new List<object>();
                }

                return _binsToDelete;
            }
        }

        private object _SageWarehouseItem;
        public object SageWarehouseItem
        {
            get { return _SageWarehouseItem; }
            set { _SageWarehouseItem = value; }
        }
        private object _SageWarehouse;
        public object SageWarehouse
        {
            get { return _SageWarehouse; }
            set { _SageWarehouse = value; }
        }

        public LocationStockDto() : base()
        {
            SageWarehouseItem = null;
            SageWarehouse = null;
        }
    }
}
