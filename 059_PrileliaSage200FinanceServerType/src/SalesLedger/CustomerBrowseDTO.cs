/*
 * Customer browse row that adds the value of current orders and contact details to the browse
 * fields. It also defines a serializable Contact type holding one person's name and ways to reach
 * them. Every member is a plain backed property with no logic.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger
{
    [DataContract] 
    public class CustomerBrowseDTO : TraderForBrowseDTO  
    {
		public CustomerBrowseDTO()
		{}

        [DataMember]
        public decimal? ValueOfCurrentOrdersInSOP { get { return _ValueOfCurrentOrdersInSOP; } set { _ValueOfCurrentOrdersInSOP = value; } }
        private decimal? _ValueOfCurrentOrdersInSOP;

        /// <summary>
        /// Unlike the linked lists elsewhere, Contacts is not created on demand and stays null
        /// until assigned.
        /// </summary>
        [DataMember]
        public List<Contact> Contacts { get { return _Contacts; } set { _Contacts = value; } }
        private List<Contact> _Contacts;

        /// <summary>
        /// Nothing here ties DefaultContact to the IsDefault flags in Contacts, so callers must
        /// keep the two consistent themselves.
        /// </summary>
        [DataMember]
        public Contact DefaultContact { get { return _DefaultContact; } set { _DefaultContact = value; } }
        private Contact _DefaultContact;
    }

    [DataContract]
    public class Contact
    {
        public Contact() { }

        /// <summary>
        /// Serialized under the property name ContactName, not the backing field's name.
        /// </summary>
        [DataMember]
        public string ContactName { get { return _Contact; } set { _Contact = value; } }
        private string _Contact;

        [DataMember]
        public string Telephone { get { return _Telephone; } set { _Telephone = value; } }
        private string _Telephone;

        [DataMember]
        public string Email { get { return _Email; } set { _Email = value; } }
        private string _Email;

        [DataMember]
        public string Fax { get { return _Fax; } set { _Fax = value; } }
        private string _Fax;

        [DataMember]
        public string Mobile { get { return _Mobile; } set { _Mobile = value; } }
        private string _Mobile;

        [DataMember]
        public string Website { get { return _Website; } set { _Website = value; } }
        private string _Website;

        [DataMember]
        public bool IsDefault { get { return _IsDefault; } set { _IsDefault = value; } }
        private bool _IsDefault;

    }
}
