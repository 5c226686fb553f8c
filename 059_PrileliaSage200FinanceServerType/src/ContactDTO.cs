/*
 * Holds one contact's name, phone, fax, email, web and role data as a serializable data contract
 * built on ExtendedBusinessDTO. Each value sits in a private field behind a plain property that
 * carries a DTOField label. The exception is the five role properties, which create an empty
 * RoleDTO on demand so that reading a role never yields null.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;


namespace Prilelia.Sage200.Finance.Server.Types
{
	/// <summary> 
	/// Full DTO for Contact data 
	/// </summary> 
	[DataContract]
	public class ContactDTO : ExtendedBusinessDTO
	{

		#region constructors...

		/// <summary> 
		/// Constructor 
		/// </summary> 
		public ContactDTO()
		{
			// Roles 3 to 5 are created here, while roles 1 and 2 are left to their getters. Each
			// role getter also creates on null, so callers see the same result for all five.
			// DataContract deserialization skips constructors, so after a contact is deserialized
			// it is the getters, not these lines, that keep roles non-null.
			_role3 = new RoleDTO();
			_role4 = new RoleDTO();
			_role5 = new RoleDTO();
		}

		#endregion


		#region properties...

		/// <summary>
		/// Nullable, so a newly built contact has no key until one is assigned.
		/// </summary>
		private long? _PrimaryKey;
		[DataMember]
		[DTOField("Primary Key")]
		public long? PrimaryKey
		{
			get { return _PrimaryKey; }
			set { _PrimaryKey = value; }
		}

		private string _Salutation;
		[DataMember]
		[DTOField("Salutation", 50)]
		public string Salutation
		{
			get { return _Salutation; }
			set { _Salutation = value; }
		}

		private string _FirstName;
		[DataMember]
		[DTOField("First Name", 60)]
		public string FirstName
		{
			get { return _FirstName; }
			set { _FirstName = value; }
		}

		private string _MiddleName;
		[DataMember]
		[DTOField("Middle Name", 60)]
		public string MiddleName
		{
			get { return _MiddleName; }
			set { _MiddleName = value; }
		}

		private string _LastName;
		[DataMember]
		[DTOField("Last Name", 60)]
		public string LastName
		{
			get { return _LastName; }
			set { _LastName = value; }
		}

		private string _Attachment;
		[DataMember]
		[DTOField("Attachment")]
		public string Attachment
		{
			get { return _Attachment; }
			set { _Attachment = value; }
		}

		private string _Memo;
		[DataMember]
		[DTOField("Memo")]
		public string Memo
		{
			get { return _Memo; }
			set { _Memo = value; }
		}

		/// <summary>
		/// Telephone, mobile and fax are each split into separate country, area and number strings
		/// with matching DTOField arguments (5, 20, 200). Nothing in this class joins or checks the
		/// three parts.
		/// </summary>
		private string _TelephoneCountry;
		[DataMember]
		[DTOField("Telephone Country", 5)]
		public string TelephoneCountry
		{
			get { return _TelephoneCountry; }
			set { _TelephoneCountry = value; }
		}

		private string _TelephoneArea;
		[DataMember]
		[DTOField("Telephone Area", 20)]
		public string TelephoneArea
		{
			get { return _TelephoneArea; }
			set { _TelephoneArea = value; }
		}

		private string _TelephoneNumber;
		[DataMember]
		[DTOField("Telephone Number", 200)]
		public string TelephoneNumber
		{
			get { return _TelephoneNumber; }
			set { _TelephoneNumber = value; }
		}

		private string _MobileCountry;
		[DataMember]
		[DTOField("Mobile Country", 5)]
		public string MobileCountry
		{
			get { return _MobileCountry; }
			set { _MobileCountry = value; }
		}

		private string _MobileArea;
		[DataMember]
		[DTOField("Mobile Area", 20)]
		public string MobileArea
		{
			get { return _MobileArea; }
			set { _MobileArea = value; }
		}

		private string _MobileNumber;
		[DataMember]
		[DTOField("Mobile Number", 200)]
		public string MobileNumber
		{
			get { return _MobileNumber; }
			set { _MobileNumber = value; }
		}

		private string _FaxCountry;
		[DataMember]
		[DTOField("Fax Country", 5)]
		public string FaxCountry
		{
			get { return _FaxCountry; }
			set { _FaxCountry = value; }
		}

		private string _FaxArea;
		[DataMember]
		[DTOField("Fax Area", 20)]
		public string FaxArea
		{
			get { return _FaxArea; }
			set { _FaxArea = value; }
		}

		private string _FaxNumber;
		[DataMember]
		[DTOField("Fax Number", 200)]
		public string FaxNumber
		{
			get { return _FaxNumber; }
			set { _FaxNumber = value; }
		}

		private string _Email;
		[DataMember]
		[DTOField("Email", 227)]
		public string Email
		{
			get { return _Email; }
			set { _Email = value; }
		}

		private string _Website;
		[DataMember]
		[DTOField("Website", 200)]
		public string Website
		{
			get { return _Website; }
			set { _Website = value; }
		}

		/// <summary>
		/// Nullable, so "not stated" stays distinct from false. Nothing here compares contacts, so
		/// several may be flagged as default.
		/// </summary>
		private bool? _IsDefault;
		[DataMember]
		[DTOField("Is Default Contact(Y/N)?", 1)]
		public bool? IsDefault
		{
			get { return _IsDefault; }
			set { _IsDefault = value; }
		}

		/// <summary>
		/// Backing field for Role1; it stays null until the getter first runs or a value is set.
		/// </summary>
		private RoleDTO _role1;
		[DataMember]
		[DTOField("Contact Role 1", SpecialProperties = Prilelia.DTO.Base.Attributes.SpecialProperties.PrimaryKeyOnly)]
		public RoleDTO Role1
		{
			// Lazy creation: if _role1 is null, the first read stores a new RoleDTO and returns
			// it, and later reads return that same instance. Serialization reads through this
			// getter, so an unset role goes out as an empty RoleDTO rather than null.
			get
			{
				if (_role1 == null )
				{
				_role1 = new RoleDTO();
				}
				return _role1;
			}
			// Null is accepted here, but the next read replaces it with a fresh empty RoleDTO, so
			// null can never be read back.
			set { _role1 = value; }
		}

		private RoleDTO _role2;
		[DataMember]
		[DTOField("Contact Role 2", SpecialProperties = Prilelia.DTO.Base.Attributes.SpecialProperties.PrimaryKeyOnly)]
		public RoleDTO Role2
		{
			get
			{
				if (_role2 == null )
				{
				_role2 = new RoleDTO();
				}
				return _role2;
			}
			set { _role2 = value; }
		}

		private RoleDTO _role3;
		[DataMember]
		[DTOField("Contact Role 3", SpecialProperties = Prilelia.DTO.Base.Attributes.SpecialProperties.PrimaryKeyOnly)]
		public RoleDTO Role3
		{
			get
			{
				if (_role3 == null )
				{
				_role3 = new RoleDTO();
				}
				return _role3;
			}
			set { _role3 = value; }
		}

		private RoleDTO _role4;
		[DataMember]
		[DTOField("Contact Role 4", SpecialProperties = Prilelia.DTO.Base.Attributes.SpecialProperties.PrimaryKeyOnly)]
		public RoleDTO Role4
		{
			get
			{
				if (_role4 == null )
				{
				_role4 = new RoleDTO();
				}
				return _role4;
			}
			set { _role4 = value; }
		}

		/// <summary>
		/// Same pattern as the other roles. The constructor already fills this field, so the null
		/// check below only matters after deserialization or after null has been set.
		/// </summary>
		private RoleDTO _role5;
		[DataMember]
		[DTOField("Contact Role 5", SpecialProperties = Prilelia.DTO.Base.Attributes.SpecialProperties.PrimaryKeyOnly)]
		public RoleDTO Role5
		{
			get
			{
				if (_role5 == null )
				{
				_role5 = new RoleDTO();
				}
				return _role5;
			}
			// As with the other roles, setting null only clears the field until the next read
			// recreates it.
			set { _role5 = value; }
		}

		#endregion


	}

}
