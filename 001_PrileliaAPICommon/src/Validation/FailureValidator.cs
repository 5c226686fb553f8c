using System;
using Prilelia.API.Common;
using Prilelia.DTO.Base;
using System.Collections.Generic;
using Prilelia.DTO.Base.Core;

namespace Prilelia.API.Common.Validation
{
    /// <summary>
    /// Records failures found elsewhere as messages. InternalValidate throws, so Validate must not
    /// be called on this type.
    /// </summary>
    public class FailureValidator<T> : DTOValidatorBase<T> where T : BusinessDTO
    {
        public FailureValidator() { }

        /// <summary>
        /// These group values are copied onto every message this validator raises.
        /// </summary>
        public FailureValidator(string groupID, string[] groupParameters)
        {
            ///used to correctly display group base parameters on error messages, otherwise parameter 0 and 1 get placed back to front
            ///which causes erroneous error messages to be displayed on the GUI.  Only 2 want to be available so make the max the default
            this.GroupMessageID = groupID;
            this.GroupBaseParameters = groupParameters;
        }

        public void AddValidationFailure(BusinessDTO objectToValidate, string messageID, string[] erroneousProperties)
        {
            // Set because the overloads without an object read this field. MessageParameters is
            // never set here, so the message parameters are exactly erroneousProperties, which
            // must not be null.
            ObjBeingValidated = objectToValidate;
            ///AddMessage(messageID); changed this from AddMessage(messageID) to AddMessage(messageID, erroneousProperties) 
            ///so we can get parameters on our messages, otherwise we can't get any parameters at all.  Required for auto-employee fixes
            AddMessage(messageID, erroneousProperties);
        }

        protected override ErrorMessageDTO CreateErrorMessageDTO(T objectToValidate, string messageId, List<string> messageParameters)
        {
           return base.CreateErrorMessageDTO(objectToValidate, messageId, messageParameters);
        }

      

        protected override bool InternalValidate(T objectToValidate)
        {
            throw new NotSupportedException();
        }
    }

}
