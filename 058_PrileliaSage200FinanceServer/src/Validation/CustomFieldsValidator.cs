using System.Collections.Generic;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.ObjectStore;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Validation
{
	/// <summary>
	/// A validator that checks the validity of Sage custom fields.
	/// To validate Sage custom fields, set the <see cref="CustomFieldsSupport"/> property
	/// to an instance of a class implementing the <see cref="ICustomFieldsSupport"/> interface.
	/// Typically the <see cref="CustomFieldsSupport"/> property is resolved through IoC. 
	/// </summary>
	public class CustomFieldsValidator : DTOValidatorBase<BusinessDTO>
	{
		/// <summary>
		/// The custom fields support is used for validating the Sage custom fields.
		/// </summary>
		public ICustomFieldsSupport CustomFieldsSupport { get; set; }

		#region IDTOValidator<T> members

		/// <summary>
		/// Passes whenever there is nothing to check: no DTO, no custom fields support, no Sage
		/// object, or a DTO of neither extended type.
		/// </summary>
		protected override bool InternalValidate(BusinessDTO objectToValidate)
		{
			// Reset on every call so parameters from an earlier validation do not carry over.
			MessageParameters = new List<string>();
			if (objectToValidate == null || CustomFieldsSupport == null)
			{
				return true;
			}

			// ExtendedBusinessDTO is tried first; only when that cast fails is
			// ExtendedMainBusinessDTO tried.
			var extendedBusinessDto = objectToValidate as ExtendedBusinessDTO;
			if (extendedBusinessDto == null)
			{
				var extendedMainBusinessDTO = objectToValidate as ExtendedMainBusinessDTO;
				if (extendedMainBusinessDTO == null || extendedMainBusinessDTO.SageObject == null)
				{
					return true;
				}
				var sageObject = extendedMainBusinessDTO.SageObject;
				var errorMessage = string.Empty;
				if (CustomFieldsSupport.Validate(sageObject, extendedMainBusinessDTO, ref errorMessage) == false)
				{
					AddMessage(objectToValidate, errorMessage, (List<string>)null);
					return false;
				}
			}
			else
			{
				if (extendedBusinessDto.SageObject == null)
				{
					return true;
				}
				// If the Sage object is not an IMetaDataObject this passes null to Validate.
				var sageObject = extendedBusinessDto.SageObject as IMetaDataObject;
				var errorMessage = string.Empty;
				if (CustomFieldsSupport.Validate(sageObject, extendedBusinessDto, ref errorMessage) == false)
				{
					AddMessage(objectToValidate, errorMessage, (List<string>)null);
					return false;
				}
			}
			return true;
		}

		#endregion
	}
}
