/*
 * Adapts the shared validator and validator-group bases to Sage 200. The validator marks a failing
 * DTO invalid and turns Sage accounting and precondition exceptions into a Generic message and a
 * false result. The group adds a constructor that sets the validation mode, and both can write a
 * description into the progress data.
 */
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Sage.Accounting.Exceptions;
using Sage.Common.ProgrammingByContract;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Server.Validation
{
    public abstract class DTOValidatorBase<T> : Prilelia.API.Common.Validation.DTOValidatorBase<T>, IReset where T : BusinessDTO
    {
        public virtual void Reset()
        {
        }

        /// <summary>
        /// Throws InvalidCastException if ProgressData.Data is not a PersistentSYSProgressData.
        /// </summary>
        protected void SetProgress(string progressValue)
        {
            ((PersistentSYSProgressData)ProgressData.Data).Description = progressValue;
        }

        public override bool Validate(BusinessDTO objectToValidate)
        {
            try
            {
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
    }

    public abstract class S200DTOValidatorGroup : DTOValidatorGroup
    {
        protected S200DTOValidatorGroup()
        {
        }

        protected S200DTOValidatorGroup(ValidationMode validationMode)
        {
            ValidationMode = validationMode;
        }

        protected void SetProgress(string progressValue)
        {
            ((PersistentSYSProgressData)ProgressData.Data).Description = progressValue;
        }
    }
}
