/*
 * Models a customer's delivery addresses as a header DTO that holds account details and a child
 * list of address rows, with DataMember properties and DTOField labels on both. Parent links run
 * through the lists. The header builds its item list on first read with itself as the list's
 * parent, and each row finds its header by casting its ParentList's parent. The header also keeps
 * two lazily created side collections, ItemsToDelete and DescriptionSageMapping, which sit outside
 * the data contract. A separate list type groups headers under a CustomerDeliveryAddressBaseDTO
 * parent.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress
{
    /// <summary>
    /// One delivery address row; each property is a plain wrapper over a private field with no
    /// checks, so any value, including null, is stored as given.
    /// </summary>
    public class CustomerDeliveryAddressItemDTO : ExtendedMainBusinessDTO
    {
        /// <summary>
        /// Nullable so that a row with no index stays distinct from index zero.
        /// </summary>
        private int? _Index;
        private string _Description;
        private string _PostalName;
        private string _AddressLine1;
        private string _AddressLine2;
        private string _AddressLine3;
        private string _AddressLine4;
        private string _City;
        private string _County;
        private string _Country;
        private string _Contact;
        private string _DeliveryPostcode;
        private string _Telephone;
        private string _Fax;
        private string _Email;
        private string _IsDefault;
        private string _TaxNumber;
        private string _TaxCode;
        private string _CountryCode;

        public CustomerDeliveryAddressItemDTO() : base()
        {
        }
               
        [DataMember]
        [DTOField("Index")]
        public int? Index
        {
            get { return _Index; }
            set { _Index = value; }
        }

        [DataMember]
        [DTOField("Description")]
        public string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }

        [DataMember]
        [DTOField("Postal Name", 60)]
        public string PostalName
        {
            get { return _PostalName; }
            set { _PostalName = value; }
        }

        [DataMember]
        [DTOField("Address Line1", 60)]
        public string AddressLine1
        {
            get { return _AddressLine1; }
            set { _AddressLine1 = value; }
        }

        [DataMember]
        [DTOField("Address Line2", 60)]
        public string AddressLine2
        {
            get { return _AddressLine2; }
            set { _AddressLine2 = value; }
        }

        [DataMember]
        [DTOField("Address Line3", 60)]
        public string AddressLine3
        {
            get { return _AddressLine3; }
            set { _AddressLine3 = value; }
        }

        [DataMember]
        [DTOField("Address Line4", 60)]
        public string AddressLine4
        {
            get { return _AddressLine4; }
            set { _AddressLine4 = value; }
        }

        [DataMember]
        [DTOField("City")]
        public string City
        {
            get { return _City; }
            set { _City = value; }
        }

        [DataMember]
        [DTOField("County")]
        public string County
        {
            get { return _County; }
            set { _County = value; }
        }

        [DataMember]
        [DTOField("Country Code", 2)]
        public string Country
        {
            get { return _Country; }
            set { _Country = value; }
        }

        [DataMember]
        [DTOField("Contact")]
        public string Contact
        {
            get { return _Contact; }
            set { _Contact = value; }
        }

        [DataMember]
        [DTOField("Delivery Postcode", 10)]
        public string DeliveryPostcode
        {
            get { return _DeliveryPostcode; }
            set { _DeliveryPostcode = value; }
        }

        [DataMember]
        [DTOField("Telephone", 30)]
        public string Telephone
        {
            get { return _Telephone; }
            set { _Telephone = value; }
        }


        [DataMember]
        [DTOField("Fax", 30)]
        public string Fax
        {
            get { return _Fax; }
            set { _Fax = value; }
        }

        [DataMember]
        [DTOField("Email")]
        public string Email
        {
            get { return _Email; }
            set { _Email = value; }
        }

        [DataMember]
        [DTOField("Set as Default")]
        public string IsDefault
        {
            get { return _IsDefault; }
            set { _IsDefault = value; }
        }

        [DataMember]
        [DTOField("VAT Number", 30)]
        public string TaxNumber
        {
            get { return _TaxNumber; }
            set { _TaxNumber = value; }
        }

        [DataMember]
        [DTOField("VAT Code (Description)", 60)]
        public string TaxCode
        {
            get { return _TaxCode; }
            set { _TaxCode = value; }
        }

        [DataMember]
        [DTOField("VAT Country Code", 2)]
        public string CountryCode
        {
            get { return _CountryCode; }
            set { _CountryCode = value; }
        }
    

    /// <summary>
    /// Reads the header through the row's list: the list's parent is cast to
    /// CustomerDeliveryAddressDTO, so a list parented by another type throws InvalidCastException,
    /// and a null ParentList makes either accessor throw NullReferenceException. The setter calls
    /// SetParent on the shared list, so it repoints the parent for every row in that list, not just
    /// this one.
    /// </summary>
    public CustomerDeliveryAddressDTO DeliveryAddressDTO
    {
        get { return (CustomerDeliveryAddressDTO)ParentList.Parent; }
        set { ParentList.SetParent(value); }
    }
}

/// <summary>
/// Typed list of address rows; the public constructor records the header as the list's parent,
/// which DeliveryAddressDTO on each row reads back.
/// </summary>
[CollectionDataContract]
public class CustomerDeliveryAddresItemList : BusinessListBase<CustomerDeliveryAddressItemDTO>
{
    protected CustomerDeliveryAddresItemList() { }

    public CustomerDeliveryAddresItemList(CustomerDeliveryAddressDTO parent)
    {
        this.SetParent(parent);
    }
}

[DataContract]
public class CustomerDeliveryAddressDTO : ExtendedMainBusinessDTO
{
    private string _AccountReference;
    private string _AccountName;
    private string _ShortName;
    private string _Postcode;
    private bool? _DeleteNonExistingLine;

    private CustomerDeliveryAddresItemList _customerDeliveryAddresItemList = null;
    private List<object> _itemsToDelete = null;
    private Dictionary<int, object> _descriptionSageMapping = null;

    public CustomerDeliveryAddressDTO() : base()
    {
    }

    [DataMember]
    [DTOField("Account Reference")]
    public string AccountReference
    {
        get { return _AccountReference; }
        set { _AccountReference = value; }
    }

    [DataMember]
    [DTOField("Account Name")]
    public string AccountName
    {
        get { return _AccountName; }
        set { _AccountName = value; }
    }

    [DataMember]
    [DTOField("Short Code")]
    public string ShortName
    {
        get { return _ShortName; }
        set { _ShortName = value; }
    }

    [DataMember]
    [DTOField("Post Code")]
    public string Postcode
    {
        get { return _Postcode; }
        set { _Postcode = value; }
    }

    /// <summary>
    /// A DataMember without a DTOField, so it travels in the data contract but carries no label;
    /// null stays distinct from an explicit false.
    /// </summary>
    [DataMember]
    public Boolean? DeleteNonExistingLine
    {
        get { return _DeleteNonExistingLine; }
        set { _DeleteNonExistingLine = value; }
    }

    /// <summary>
    /// The getter creates the list on first read with this header as parent, so it never returns
    /// null. The setter stores the given list and calls SetParent(this), so an assigned list is
    /// re-parented to this header, and assigning null throws NullReferenceException.
    /// </summary>
    [DataMember]
    [DTOField("Stock Transfer Detail Lines", SpecialProperties.TableData)]
    public CustomerDeliveryAddresItemList CustomerDeliveryAddressItemList
    {
        get
        {
            if (_customerDeliveryAddresItemList == null)
            {
                _customerDeliveryAddresItemList = new CustomerDeliveryAddresItemList(this);
            }
            return _customerDeliveryAddresItemList;
        }
        set
        {
            _customerDeliveryAddresItemList = value;
            _customerDeliveryAddresItemList.SetParent(this);
        }
    }

    /// <summary>
    /// Exposes the row list through the base class's Children override; replacing it this way
    /// throws NotImplementedException.
    /// </summary>
    public override IChildrenList Children
    {
        get { return this.CustomerDeliveryAddressItemList; }
        set { throw new NotImplementedException(); }
    }

    /// <summary>
    /// Not a DataMember, so it is not part of the data contract. It is created empty on first read,
    /// and after null is assigned the next read builds a fresh empty list.
    /// </summary>
    public List<object> ItemsToDelete
    {
        get
        {
            if (this._itemsToDelete == null)
                this._itemsToDelete = new List<object>();

            return _itemsToDelete;
        }
        set { _itemsToDelete = value; }
    }

    /// <summary>
    /// Uses the same lazy pattern as ItemsToDelete: an empty int-keyed dictionary is built on first
    /// read or after null is assigned, and it also sits outside the data contract.
    /// </summary>
    public Dictionary<int, object> DescriptionSageMapping
    {
        get
        {
            if (this._descriptionSageMapping == null)
                this._descriptionSageMapping = new Dictionary<int, object>();

            return _descriptionSageMapping;
        }
        set { _descriptionSageMapping = value; }
    }
}

/// <summary>
/// List of headers; the public constructor sets a CustomerDeliveryAddressBaseDTO as its parent,
/// while the protected parameterless one leaves the parent unset.
/// </summary>
[CollectionDataContract]
public class CustomerDeliveryAddresList : BusinessListBase<CustomerDeliveryAddressDTO>
{
    protected CustomerDeliveryAddresList() { }

    public CustomerDeliveryAddresList(CustomerDeliveryAddressBaseDTO parent)
    {
        this.SetParent(parent);
    }
}
}
