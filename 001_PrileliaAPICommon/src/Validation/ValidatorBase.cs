/*
 * Holds state shared by validators: a debug logger that prefixes each message with the runtime
 * type, overridable critical and run-when-not-dirty flags, the group message id and parameters a
 * containing group passes down, and a validation mode.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using log4net;
using Microsoft.VisualBasic;

namespace Prilelia.API.Common.Validation
{
    public abstract class ValidatorBase : IValidator, IIgnorableEventRaiser
    {
        protected static readonly ILog Logger = LogManager.GetLogger("Logger");
        protected void LogAndDebugMessage(string msg)
        {
            String message = this.GetType() + ":" + msg;
            Logger?.Debug(message);
        }

        public virtual bool IsCritical { get { return false; } }

        public virtual bool RunIfNotDirty { get { return false; } }

        public string[] GroupBaseParameters { get; set; }

        public string GroupMessageID { get; set; }

        public virtual string WhoAmI
        {
            get
            {
                // This is the runtime class name, which error messages record as their source
                // validator.
                return Information.TypeName(this);
            }
        }

        public virtual ValidationMode ValidationMode
        {
            get; set;
        }
    }
}
