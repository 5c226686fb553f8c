using System;
using System.Linq.Expressions;
using Prilelia.API.Common;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using System.Collections.Generic;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.API.Common.Validation
{
    /// <summary>
    /// Abstract generic class from which validators inherit
    /// </summary>
    /// <typeparam name="T">A Validator inheriting from DTOValidator must have a generic type parameter for the object it validates where that object is derived from BusinessDTO.</typeparam>
    public abstract class DTOValidatorBase<T> : ValidatorBase, IDTOValidator where T : BusinessDTO
    {
        /// <summary>
        /// The object currently being validated.
        /// </summary>
        protected BusinessDTO ObjBeingValidated;

        /// <summary>
        /// The parameters added to every message raised by this validator.
        /// </summary>
        protected List<string> MessageParameters;

        /// <summary>
        /// Validates the specified object.
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <returns></returns>
        public virtual bool Validate(BusinessDTO objectToValidate)
        {
            // Set before anything else because the AddMessage overloads without an object argument
            // read this field. The state lives in fields, so overlapping calls on one instance
            // would mix their targets.
            ObjBeingValidated = objectToValidate;
            // Runs before InternalValidate so MessageParameters is ready when messages are added.
            // The cast throws if the object is not a T.
            SetMessageParameters((T)objectToValidate);
            LogAndDebugMessage("Running");
            return InternalValidate((T)objectToValidate);
        }

        /// <summary>
        /// Validates the specified object. This method must be overridden by inheriting classes.
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <returns></returns>
        protected abstract bool InternalValidate(T objectToValidate);

        /// <summary>
        /// Sets the message parameters.
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        protected virtual void SetMessageParameters(T objectToValidate) { }

        protected virtual void AddMessage(string messageId, string additionalParameter)
        {
            AddMessage((T)ObjBeingValidated, messageId, additionalParameter);
        }

        protected virtual void AddMessage(string messageId, string additionalParameter, Expression<Func<T, Object>> source)
        {
            AddMessage((T)ObjBeingValidated, messageId, additionalParameter, source);
        }

        protected virtual void AddMessage(string messageId, string[] additionalParameters)
        {
            AddMessage(messageId, additionalParameters, null);
           
        }

        /// <summary>
        /// The validator's MessageParameters come first, then the extra ones. For example,
        /// ["Shift"] plus ["12:00"] gives ["Shift", "12:00"].
        /// </summary>
        protected virtual void AddMessage(string messageId, string[] additionalParameters, Expression<Func<T, Object>> source)
        {
            var updatedParameters = new List<string>();
            if (MessageParameters != null)
            {
                updatedParameters.AddRange(MessageParameters);
            }

            // additionalParameters must not be null, because AddRange throws on null.
            updatedParameters.AddRange(additionalParameters);

            AddMessage((T)ObjBeingValidated, messageId, updatedParameters, source);
        }

        protected virtual void AddMessage(T objectToValidate, string messageId, string additionalParameter, Expression<Func<T, Object>> source = null)
        {
            var updatedParameters = new List<string>();
            if (MessageParameters != null)
            {
                updatedParameters.AddRange(MessageParameters);
            }
            updatedParameters.Add(additionalParameter);
            AddMessage(objectToValidate, messageId, updatedParameters, source);
        }

        protected virtual void AddMessage(T objectToValidate, string messageId, List<string> messageParameters)
        {
            AddMessage(objectToValidate, messageId, messageParameters, null);
        }

        /// <summary>
        /// Every overload ends here or at the prebuilt-message overload.
        /// </summary>
        protected virtual void AddMessage(T objectToValidate, string messageId, List<string> messageParameters, Expression<Func<T, Object>> source)
        {
            string debuginfo = "Adding message " + messageId;
            debuginfo += messageParameters == null ? " no parameters" : " with parameters " + string.Join(":", messageParameters);
            LogAndDebugMessage(debuginfo);
            var messageDTO = CreateErrorMessageDTO(objectToValidate, messageId, messageParameters, source);

            // The same message instance is added to every main DTO, so all owners share it. With
            // no main DTO this throws rather than dropping the message.
            var mainDTOs = objectToValidate.GetMainDTOs();
            if (mainDTOs.Count == 0)
            {
                throw new Exception("No Main DTO found");
            }
            foreach (var main in mainDTOs)
            {
                main.ErrorList.Add(messageDTO);

            }
        }

        
        /// <summary>
        /// Creates the error message object
        /// </summary>
        /// <param name="objectToValidate">The object being validated.</param>
        /// <param name="messageId">The message identifier.</param>
        /// <param name="messageParameters">The message parameters.</param>
        /// <returns></returns>
        protected virtual ErrorMessageDTO CreateErrorMessageDTO(T objectToValidate, string messageId, List<string> messageParameters)
        {
            return CreateErrorMessageDTO(objectToValidate, messageId, messageParameters, null);
        }

        /// <summary>
        /// Creates the error message object
        /// </summary>
        /// <param name="objectToValidate">The object being validated.</param>
        /// <param name="messageId">The message identifier.</param>
        /// <param name="messageParameters">The message parameters.</param>
        /// <returns></returns>
        protected virtual ErrorMessageDTO CreateErrorMessageDTO(T objectToValidate, string messageId, List<string> messageParameters, Expression<Func<T, Object>> source)
        {
            // Parameters is copied to an array, and a null list stays null. ErrorneousProperty is
            // set only when a source expression is given.
            return new ErrorMessageDTO
            {
                Parameters = messageParameters == null ? null : messageParameters.ToArray(),
                GroupBaseParameters = GroupBaseParameters,
                GroupMessageID = GroupMessageID,
                MessageId = messageId,
                SourceId = objectToValidate.SourceId,
                SourceId2 = objectToValidate.SourceId2,
                SourceValidator = WhoAmI,
                ErrorneousProperty = source == null ? null :DTOUtils.GetFullPropertyName(source)
            };
        }

        /// <summary>
        /// Adds a message to the ErrorList collection of every main DTO of the object.
        /// </summary>
        /// <param name="objectToValidate">The object to add a message for.</param>
        /// <param name="errorMessageDTO">The error message to add validation error.</param>
        protected virtual void AddMessage(T objectToValidate, ErrorMessageDTO errorMessageDTO)
        {
            // The prebuilt message is attached as-is. No message parameters or group IDs are
            // applied here.
            var mainDTOs = objectToValidate.GetMainDTOs();
            if (mainDTOs.Count == 0)
            {
                throw new Exception("No Main DTO found");
            }
            foreach (var main in mainDTOs)
            {
                main.ErrorList.Add(errorMessageDTO);

            }
        }


        /// <summary>
        /// A helper function to add a message without a parameter list
        /// calls <see cref="AddMessage(T, string, List{string},  Expression{Func{T, object}})"/>
        /// </summary>
        /// <param name="objectToValidate">The object being validated.</param>
        /// <param name="messageId">The message identifier.</param>
        /// <param name="source">an optional expression on the item being validated
        /// that represents the source of the error
        /// if left null the message will attach to the validated item.
        /// If not null the message is attached to a referring item.
        /// i.e. if you want the error items to appear on the option then use x => x,
        /// but if the way to fix the problem is to change the failing date range or
        /// rule then you should use x => x.DateRange or x => x.Rule</param>
        /// <returns></returns>
        protected virtual void AddMessage(T objectToValidate, string messageId, Expression<Func<T, object>> source = null)
        {
            // The cast selects the List<string> overload, since a bare null would be ambiguous.
            AddMessage(objectToValidate, messageId, (List<string>)null, source);
        }

        /// <summary>
        /// A helper function to add a message without an object to validate.  uses the ObjBeingValidated as filled when
        /// Validate is called.
        /// calls <see cref="AddMessage(T, string, List{string},  Expression{Func{T, object}})"/>.
        /// </summary>
        /// <param name="messageID">The message identifier.</param>
        /// <param name="source">The source.</param>
        protected void AddMessage(string messageID, Expression<Func<T, object>> source = null)
        {
            // Passes MessageParameters unchanged. When it is null, the message has no parameters.
            AddMessage((T)ObjBeingValidated, messageID, MessageParameters, source);
        }
    }

}
