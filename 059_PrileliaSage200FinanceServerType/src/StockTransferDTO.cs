/*
 * Serializable header of a stock transfer: the item's code and name, source and destination
 * locations, date, two references, the stock unit and the detail lines. The constructor creates
 * both LocationDto objects up front. The detail list is created lazily on first read with this
 * header as its parent. Assigning a new list passes this header to that list's SetParent. Children
 * exposes the same list to the base type but cannot be assigned.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class StockTransferDTO : ExtendedMainBusinessDTO
    {
        public StockTransferDTO()
        {
            // Starting with both locations means a freshly built header can have location members
            // set without a null check. The setters still accept null.
            StockLocation = new LocationDto();
            TransferredTo = new LocationDto();
        }

        private string _StockCode;
        [DataMember]
        [DTOField("Stock Code")]
        public string StockCode
        {
            get => _StockCode;
            set => _StockCode = value;
        }

        private string _StockItemName;
        [DataMember]
        [DTOField("Stock Item Name")]
        public string StockItemName
        {
            get => _StockItemName;
            set => _StockItemName = value;
        }

        private LocationDto _StockLocation;
        [DataMember]
        [DTOField("Stock Location", SpecialProperties.OnlySearch | SpecialProperties.ReadOnly)]
        public LocationDto StockLocation
        {
            get => _StockLocation;
            set => _StockLocation = value;
        }

        private LocationDto _TransferredTo;
        [DataMember]
        [DTOField("Transferred To", SpecialProperties.OnlySearch | SpecialProperties.ReadOnly)]
        public LocationDto TransferredTo
        {
            get => _TransferredTo;
            set => _TransferredTo = value;
        }

        /// <summary>
        /// The date is nullable, so "no date" is kept apart from DateTime.MinValue.
        /// </summary>
        private DateTime? _TransferDate;
        [DataMember]
        [DTOField("Date")]
        public DateTime? TransferDate
        {
            get => _TransferDate;
            set => _TransferDate = value;
        }

        private string _Reference;
        [DataMember]
        [DTOField("Reference")]
        public string Reference
        {
            get => _Reference;
            set => _Reference = value;
        }

        private string _SecondReference;
        [DataMember]
        [DTOField("Second Reference")]
        public string SecondReference
        {
            get => _SecondReference;
            set => _SecondReference = value;
        }

        private string _StockUnit;
        [DataMember]
        [DTOField("Stock Unit")]
        public string StockUnit
        {
            get => _StockUnit;
            set => _StockUnit = value;
        }

        private StockTransferDetailList _stockTransferDetailList;
        [DataMember]
        [DTOField("Stock Transfer Detail Lines", SpecialProperties.Children)]
        public StockTransferDetailList StockTransferDetailList
        {
            get
            {
                // The first read, whether through this property or through Children, builds an
                // empty list bound to this header. Later reads return the same instance.
                if (_stockTransferDetailList == null)
                {
                    _stockTransferDetailList = new StockTransferDetailList(this);
                }
                return _stockTransferDetailList;
            }
            set
            {
                // The field is replaced before SetParent runs. A null value therefore clears the
                // field and then throws NullReferenceException, and the next read builds a fresh
                // empty list.
                _stockTransferDetailList = value;
                // This is the same SetParent call that the list's public constructor makes, so an
                // assigned list ends up tied to this header like a lazily created one.
                _stockTransferDetailList.SetParent(this);
            }
        }

        /// <summary>
        /// Reading Children goes through the detail-list getter, so it can create the list.
        /// Assigning throws NotSupportedException, so replacing the lines must go through
        /// StockTransferDetailList.
        /// </summary>
        public override  IChildrenList Children
        {
            get => this.StockTransferDetailList;
            set
            {
                throw new NotSupportedException();
            }
        }
    }
}
