using System.ComponentModel;
using System.Data;
using System.Runtime.Serialization;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Accounting;

namespace Prilelia.Sage200.Finance.Server.SOP.Customisation
{
	/// <summary>
	/// This is the persistent object representing 'PersistentSOPLineCustStkCode'
	/// </summary>
	[DataContract(IsReference = true, Namespace ="http://schemas.sage.com/sage200/2011/")]
	[ParentRelationship(ParentObject = "SOP.Customisation.SOP.SOPOrderReturnLine", ParentKey = "SOPOrderReturnLineID", ChildKey = "SOPOrderLineID", InsertOperation = InsertOperation.CreateChildren, DeleteOperation = DeleteOperation.DeleteChildren, ParentTable = "SOPOrderReturnLine", ChildTable="MMS329SOPLineCustStkCode")]
	[PersistentObject(TableName = "MMS329SOPLineCustStkCode", Name = "SOPLineCustStkCode")]
	public class PersistentSOPLineCustStkCode : PersistentObject
	{
		/// <summary>
		/// Defines the static field for the "SOPLineCustStkCode" field.
		/// </summary>
		public const string FIELD_SOPLINECUSTSTKCODE = "SOPLineCustStkCode";
		/// <summary>
		/// The physical backing for "SOPLineCustStkCode"
		/// </summary>
		protected Field _SOPLineCustStkCode;
		/// <summary>
		/// Defines the static field for the "SOPOrderLineDbKey" field.
		/// </summary>
		public const string FIELD_SOPORDERLINEDBKEY = "SOPOrderLineDbKey";
		/// <summary>
		/// The physical backing for "SOPOrderLineDbKey"
		/// </summary>
		protected Field _SOPOrderLine;
		/// <summary>
		/// Defines the static field for the "SOPOrderLine" field.
		/// </summary>
		public const string FIELD_SOPORDERLINEOBJECT = "SOPOrderLine";
		/// <summary>
		/// The physical backing for "SOPOrderLine"
		/// </summary>
		protected Field _SOPOrderLineObject;
		/// <summary>
		/// Defines the static field for the "CustStockCode" field.
		/// </summary>
		public const string FIELD_CUSTSTOCKCODE = "CustStockCode";
		/// <summary>
		/// The physical backing for "CustStockCode"
		/// </summary>
		protected Field _CustStockCode;
		#region Constructors
		/// <summary>
		/// Default constructor.
		/// </summary>
		public PersistentSOPLineCustStkCode()
		{
		}
		/// <summary>
		/// Constructor that accepts a ConnectionData object and usually System.Type object as parameters. Use this constructor for polymorphic behavior.
		/// </summary>
		public PersistentSOPLineCustStkCode(ConnectionData connectionData, System.Type metaDataType) : base( connectionData, metaDataType )
		{
		}
		#endregion Constructors
		#region Properties
		/// <summary>
		/// This is a primary key field.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[MetaDataField(ColumnName = "MMS329SOPLineCustStkCodeID", IsReadOnly = true, AllowOverwrite = AllowOverwriteType.Equals, IsPrimaryKey = true, IsIndexed = true, IsUnique = true, DbType = DbType.Int64, Precision = 11 )]
		public virtual DbKey SOPLineCustStkCode
		{
			get { return _SOPLineCustStkCode.GetDbKey(); }
		}

		/// <summary>
		/// Direct index access to the [SOPOrderLineDbKey] foreign key field.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[MetaDataField(FieldPropertyName = "_SOPOrderLine", ColumnName="SOPOrderLineID", DbType = DbType.Int64, LinkedFieldName = "SOPOrderLine")]
		public virtual DbKey SOPOrderLineDbKey
		{
			get
			{
				return _SOPOrderLine.GetDbKey();
			}
			set
			{
				// Changing the key drops the cached linked line so the next read of SOPOrderLine
				// reloads it for the new key; setting the same key keeps the cache.
				if (value != _SOPOrderLine.GetDbKey())
				{
					_SOPOrderLineObject.Value = null; // delete old foreign object
				}
				
				_SOPOrderLine.Value = value;
			}
		}
		/// <summary>
		/// Link to SOPOrderLine object
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[MetaDataField(FieldPropertyName = "_SOPOrderLineObject", DbType = DbType.Object, IsNullable = true, IsTransient = true, LinkedFieldName="SOPOrderLineDbKey")]
		public virtual Sage.Accounting.PersistentSOPOrderReturnLine SOPOrderLine
		{
			get
			{
				if (_SOPOrderLineObject.IsNull)
				{
					// The linked line is loaded lazily from the stored key on first read and then
					// cached in the transient field.
					_SOPOrderLineObject.ValueRaw = GetForeignObject( new Sage.Accounting.PersistentSOPOrderReturnLine(), _SOPOrderLine.GetDbKey() );
				}
				return (Sage.Accounting.PersistentSOPOrderReturnLine)_SOPOrderLineObject.Value;
			}
			set
			{
				// The object is stored first so that the read below returns it instead of
				// reloading by the old key.
				_SOPOrderLineObject.Value = value;
				
				if (value == null)
				{
					// Clearing the link also clears the foreign key column.
					_SOPOrderLine.Value = null;
					return;	
				}
				// Copies the new line's primary key into SOPOrderLineID, keeping key and object in
				// step.
				_SOPOrderLine.Value = this.SOPOrderLine.PrimaryKey.Value;
			}
		}
		/// <summary>
		/// Direct index access to the [CustStockCode] persistent field.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[MetaDataField(DbType=DbType.String, Precision = 30 )]
		public virtual string CustStockCode
		{
			get
			{
				// CustStockCode maps to a string column of precision 30.
				return _CustStockCode.GetString();
			}
			set
			{
				_CustStockCode.Value = value;
			}
		}
		#endregion Properties
	}
}
