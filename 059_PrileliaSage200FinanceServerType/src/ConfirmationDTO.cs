/*
 * Carries a yes/no result pair and a text message as a serializable data contract. Both flags are
 * nullable, so an unset flag stays null rather than reading as false.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;


namespace Prilelia.Sage200.Finance.Server.Types
{
	/// <summary> 
	/// Full DTO for ConfirmationDTO data 
	/// </summary> 
	[DataContract]
	public class ConfirmationDTO
	{

		#region constructors...

		/// <summary> 
		/// Constructor 
		/// </summary> 
		public ConfirmationDTO()
		{
		}

		#endregion


		#region properties...

		private bool? _ValueExist;
		[DataMember]
		public bool? ValueExist
		{
			get { return _ValueExist; }
			set { _ValueExist = value; }
		}

		/// <summary>
		/// Independent of ValueExist: nothing here sets one from the other, so callers must fill
		/// each flag they need.
		/// </summary>
		private bool? _OverrideValueExist;
		[DataMember]
		public bool? OverrideValueExist
		{
			get { return _OverrideValueExist; }
			set { _OverrideValueExist = value; }
		}

		private string _Message;
		[DataMember]
		public string Message
		{
			get { return _Message; }
			set { _Message = value; }
		}

		#endregion


	}

}
