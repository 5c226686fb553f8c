/*
 * Holds a role name and a nullable preferred-contact flag as a data-contract type, each property
 * backed by a private field and tagged with a DTOField label and number.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class RoleDTO : MainBusinessDTO
    {
        public RoleDTO()
        { 
        }

        string _Role;
        [DataMember]
		[DTOField("Role", 50)]
        public string Role
        {
            get { return _Role; }
            set { _Role = value; }
        }

        /// <summary>
        /// Nullable, so the flag can stay unset as well as true or false.
        /// </summary>
        bool? _PreferredContact;
        [DataMember]
		[DTOField("Preferred Contact for Role?(Y/N)", 1)]
        public bool? PreferredContact
        {
            get { return _PreferredContact; }
            set { _PreferredContact = value; }
        }

    }
}
