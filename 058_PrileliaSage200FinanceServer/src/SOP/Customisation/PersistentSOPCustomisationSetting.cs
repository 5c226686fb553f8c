using System.ComponentModel;
using System.Data;
using System.Runtime.Serialization;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
	/// <summary>
	/// This is the persistent object representing 'PersistentSOPCustomisationSetting': the SOP
	/// customisation settings row that SOPStandardCustomisationDAO reads.
	/// </summary>
	[DataContract(IsReference = true, Namespace ="http://schemas.sage.com/sage200/2011/")]
	[PersistentObject(TableName = "MMS329SOPCustomisationSetting", Name = "SOPCustomisationSetting")]
	public class PersistentSOPCustomisationSetting : PersistentObject
	{
		/// <summary>
		/// Defines the static field for the "SOPCustomisationSetting" field.
		/// </summary>
		public const string FIELD_SOPCUSTOMISATIONSETTING = "SOPCustomisationSetting";
		/// <summary>
		/// The physical backing for "SOPCustomisationSetting"
		/// </summary>
		protected Field _SOPCustomisationSetting;
		/// <summary>
		/// Defines the static field for the "UseCustomerDescription" field.
		/// </summary>
		public const string FIELD_USECUSTOMERDESCRIPTION = "UseCustomerDescription";
		/// <summary>
		/// The physical backing for "UseCustomerDescription"
		/// </summary>
		protected Field _UseCustomerDescription;
		#region Constructors
		/// <summary>
		/// Default constructor.
		/// </summary>
		public PersistentSOPCustomisationSetting()
		{
		}
		/// <summary>
		/// Constructor that accepts a ConnectionData object and usually System.Type object as parameters. Use this constructor for polymorphic behavior.
		/// </summary>
		public PersistentSOPCustomisationSetting(ConnectionData connectionData, System.Type metaDataType) : base( connectionData, metaDataType )
		{
		}
		#endregion Constructors
		#region Properties
		/// <summary>
		/// This is a primary key field.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[MetaDataField(ColumnName = "MMS329SOPCustomisationSettingID", IsReadOnly = true, AllowOverwrite = AllowOverwriteType.Equals, IsPrimaryKey = true, IsIndexed = true, IsUnique = true, DbType = DbType.Int64, Precision = 11 )]
		public virtual DbKey SOPCustomisationSetting
		{
			get { return _SOPCustomisationSetting.GetDbKey(); }
		}
		/// <summary>
		/// Whether an order line without a description takes the customer's description of the item.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[MetaDataField(DbType=DbType.Boolean)]
		public virtual bool UseCustomerDescription
		{
			get
			{
				return _UseCustomerDescription.GetBoolean();
			}
			set
			{
				_UseCustomerDescription.Value = value;
			}
		}
		#endregion Properties
	}
}
