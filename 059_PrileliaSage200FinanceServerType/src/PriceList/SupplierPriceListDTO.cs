/*
 * One supplier's price list, keyed by AccountReference. It holds the supplier's names, a
 * StockItemSupplierList of that supplier's stock items and a ConfirmationDTO. Both child objects
 * are built on first read, so the getters do not return null even when the serialized data lacked
 * them. Children exposes the stock item list for generic traversal. A list assigned through the
 * setter is passed to SetParent, tying its items to this price list.
 */
namespace Prilelia.Sage200.Finance.Server.Types.PriceList
{
    using Prilelia.DTO.Base.Attributes;
    using Prilelia.DTO.Base.Core;
    using Prilelia.Sage200.Server.Types;
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    [DataContract]
    public class SupplierPriceListDTO : ExtendedMainBusinessDTO
    {
        private string _AccountReference;
        private string _ShortName;
        private string _Name;
        private StockItemSupplierList _stockItemSupplierList;

        /// <summary>
        /// The field carries DataMember and the Confirmation property does not, so the field is
        /// what gets serialized. If Confirmation was never read or set, the field may still be null
        /// when written.
        /// </summary>
        [DataMember]
        private ConfirmationDTO _confirmation;

        public SupplierPriceListDTO()
        { }

        [DataMember]
        [DTOField("Account Reference", SpecialProperties.Key)]
        public string AccountReference
        {
            get { return _AccountReference; }
            set { _AccountReference = value; }
        }

        [DataMember]
        [DTOField("Short Name")]
        public string ShortName
        {
            get { return _ShortName; }
            set { _ShortName = value; }
        }

        [DataMember]
        [DTOField("Name")]
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }

        [DataMember]
        [DTOField("Stock Item List", SpecialProperties.Children)]
        public StockItemSupplierList StockItemSupplierList
        {
            get
            {
                if (_stockItemSupplierList == null) { _stockItemSupplierList = new StockItemSupplierList(this); }
                return _stockItemSupplierList;
            }
            set
            {
                _stockItemSupplierList = value;
                _stockItemSupplierList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return StockItemSupplierList; }
            set { throw new NotImplementedException(); }
        }

        public ConfirmationDTO Confirmation
        {
            get
            {
                if (_confirmation == null) { _confirmation = new ConfirmationDTO(); }

                return _confirmation;
            }
            set { _confirmation = value; }
        }
    }
}
