/*
 * Base for Sage 200 warning validators: it takes its services from one aggregate, converts Sage
 * accounting and precondition exceptions into a Generic message and a false result, and forwards
 * each raised warning. A warning first goes through the base handler, is mapped to a Sage error
 * message only in Save mode, and is then published as a ValidationWarningEvent carrying the
 * current mode.
 */
using System;
using Autofac.Events;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Events;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting.Exceptions;
using Sage.Common.ProgrammingByContract;

namespace Prilelia.Sage200.Server.Validation
{
    public abstract class DTOWarningValidator<T> : API.Common.Validation.DTOWarningValidator<T>, IDTOValidatorReset where T : BusinessDTO
    {
        protected readonly ISageVersionProvider SageVersionProvider;
        protected readonly IDateTimeProvider DateTimeProvider;
        protected readonly IModuleAccessCheck ModuleAccessCheck;
        protected readonly IEventPublisher EventPublisher;
        protected readonly ICacheManager CacheManager;
        protected readonly IMessageMapper MessageMapper;

        /// <summary>
        /// Each service must be non-null; the ArgumentNullException names the field whose service
        /// was missing.
        /// </summary>
        protected DTOWarningValidator(IValidatorServiceAggregate validatorServiceAggregate)
        {
            ModuleAccessCheck = validatorServiceAggregate.ModuleAccessCheck ??
                                throw new ArgumentNullException(nameof(ModuleAccessCheck));
            EventPublisher = validatorServiceAggregate.EventPublisher ??
                             throw new ArgumentNullException(nameof(EventPublisher));
            DateTimeProvider = validatorServiceAggregate.DateTimeProvider ??
                               throw new ArgumentNullException(nameof(DateTimeProvider));
            SageVersionProvider = validatorServiceAggregate.SageVersionProvider ??
                                  throw new ArgumentNullException(nameof(SageVersionProvider));
            CacheManager = validatorServiceAggregate.CacheManager ??
                           throw new ArgumentNullException(nameof(CacheManager));
            MessageMapper = validatorServiceAggregate.MessageMapper ??
                            throw new ArgumentNullException(nameof(MessageMapper));
        }

        public virtual void Reset()
        {

        }

        public override bool Validate(BusinessDTO objectToValidate)
        {
            try
            {
                // IsValid is set to false only for an ordinary failed validation, not when one of
                // the caught exceptions is thrown.
                if (!base.Validate(objectToValidate))
                {
                    objectToValidate.IsValid = false;

                    return false;
                }

                return true;
            }
            catch (SageAccountingException ex)
            {
                AddMessage("Generic", ex.Message);
            }
            catch (PreconditionException ex)
            {
                AddMessage("Generic", ex.Message);
            }

            return false;
        }

        protected override void OnRaiseEvent(WarningEventArgs warningEventArgs)
        {
            base.OnRaiseEvent(warningEventArgs);

            //When Validation Mode is Save, then only send to Sage.
            if (ValidationMode == ValidationMode.Save) MessageMapper.MapErrorMessage((ErrorMessageDTO)warningEventArgs.WarningData);

            // Published in every mode, after any mapping to Sage.
            EventPublisher.Publish(new ValidationWarningEvent(warningEventArgs, ValidationMode));
        }
    }
}
