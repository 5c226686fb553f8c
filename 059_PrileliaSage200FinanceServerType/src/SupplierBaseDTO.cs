/*
 * Groups suppliers under a SupplierBaseDTO root. The root owns a SupplierList whose parent is set
 * to the root, and it exposes that list as its children. The list is created on first read, so
 * reading it never yields null. Assigning a list re-parents it to the root, and the Children
 * setter always throws.
 */
using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

namespace Prilelia.Sage200.Finance.Server.Types {
    #region Business Object supports
    [DataContract]
    public class SupplierBaseDTO : TraderBaseDTO
    {
        public SupplierBaseDTO() { }

        private SupplierList _supplierList;
        [DataMember]
        [DTOField("Suppliers", SpecialProperties.IsArray)]
        public SupplierList SupplierList
        {
            get
            {
                if (_supplierList == null)
                    _supplierList = new SupplierList(this);
                return _supplierList;
            }
            set
            {
                _supplierList = value;
                _supplierList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get
            {
                return SupplierList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }
    }

    [CollectionDataContract]
    public class SupplierList : BusinessListBase<SupplierDTO>
    {
        /// <summary>
        /// Protected, so code outside the class hierarchy must build a list through the constructor
        /// that sets its parent.
        /// </summary>
        protected SupplierList() { }
        public SupplierList(SupplierBaseDTO parent)
        {
            SetParent(parent);
        }
    }
    #endregion
}
