/*
 * Base class for Sage 200 business APIs that adds module access checks, connection checks and
 * event publishing to BusinessAPI. Save checks the licence, marks ignorable company children, runs
 * the derived InternalSave, maps messages, and always runs CleanUp. The Raise methods publish
 * argument objects through the injected event publisher; the start events return false when a
 * subscriber sets Cancel, letting handlers veto validation, saving or deletion.
 */
using System;
using System.Reflection;
using Autofac.Events;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types.Attributes;
using Prilelia.Sage200.Types.Interfaces;

using Prilelia.Sage200.Server.Types.Interfaces;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting;
using Prilelia.API.Types;
using Prilelia.DTO.Base.Core;
using App = Sage.Accounting.Application;
namespace Prilelia.Sage200.Server.Core
{
    public abstract class S200BusinessAPI : BusinessAPI, IS200BusinessAPI,IPluginMapper,IWarningValidator
    {
        protected readonly IModuleAccessCheck ModuleAccessCheck;
        protected readonly IEventPublisher EventPublisher;
        protected readonly ISageApplication SageApplication;

        protected abstract ModuleTypeEnum CurrentModule { get; }
        public string ModuleName { get; set; }
        public bool CanEnquire()
        {
            return ModuleAccessCheck.CanEnquire();
        }


        private const string DemoLicenceMessage = "{0} Error: Demo licences are limited to a maximum of {1} lines";
        /// <summary>
        /// Takes its services from one aggregate and throws ArgumentNullException naming the first
        /// missing one of module access check, event publisher or Sage application.
        /// </summary>
        protected S200BusinessAPI(IAPIServiceAggregate apiServiceAggregate) : base(apiServiceAggregate.LicenceCheck,apiServiceAggregate.MessageMapper)
        {
            ModuleAccessCheck = apiServiceAggregate.ModuleAccessCheck ?? throw new ArgumentNullException("ModuleAccessCheck");
            EventPublisher = apiServiceAggregate.EventPublisher ?? throw new ArgumentNullException("EventPublisher");
            SageApplication = apiServiceAggregate.SageApplication ?? throw new ArgumentNullException("SageApplication"); ;
            
        }

        protected override string HelpDefaultPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help";

        /// <summary>
        /// Returns the Sage connection state, throwing only when it is disconnected and the flag
        /// asks for an error.
        /// </summary>
        protected bool ValidateConnected(bool throwErrorOnNotConnected)
        {
            var connected = App.IsConnected;
            if(!connected & throwErrorOnNotConnected)
            {
                throw new Exception("Not connected.");
            }
            return connected;
        }

        [ClearCompanyCacheAttribute]
        public override MainBusinessDTO Save(MainBusinessDTO batchDTO)
        {
            // The licence check runs before anything is marked or saved.
            CheckValidLicence(batchDTO,5,5);
            RegisterInstancesAndReset();
            SetIgnoredItem(batchDTO);
            // CleanUp runs with whatever batchDTO holds: the saved result on success, or the input
            // batch if InternalSave throws.
            try
            {
                batchDTO = InternalSave(batchDTO);
                MapMessagesInBatch(batchDTO);
                return batchDTO;
            }
            finally
            {
                CleanUp(batchDTO, true);
            }
        }

        /// <summary>
        /// Sets the registration flag once; later calls return at once.
        /// </summary>
        protected void RegisterInstancesAndReset()
        {
            if (_isRegistered) return;
            _isRegistered = true;
        }

        protected override void OnBeforeValidate(MainBusinessDTO mainBusinessDTO)
        {
            RegisterInstancesAndReset();
        }

        /// <summary>
        /// Each child is cast to Types.CompanyBusinessDTO by the foreach, so a child of another
        /// type throws InvalidCastException.
        /// </summary>
        protected override void SetIgnoredItem(MainBusinessDTO baseDto)
        {
            if (baseDto != null && baseDto.Children != null && baseDto.Children.Count > 0)
            {
                Predicate<BusinessDTO> ignorable = CanBeIgnored;
                foreach (Types.CompanyBusinessDTO child in baseDto.Children)
                {
                    if (child.IsIgnored) continue;
                    // Children already ignored stay ignored; others become ignored only when their
                    // action is Ignore and CanBeIgnored agrees, which the base version never does.
                    child.IsIgnored = (child.ActionIfNoValidLines == NoValidLinesAction.Ignore) && ignorable(child);
                }
            }
        }

        /// <summary>
        /// Override to let children with NoValidLinesAction.Ignore be skipped.
        /// </summary>
        protected virtual bool CanBeIgnored(BusinessDTO dto)
        {
            return false;
        }
        bool _isRegistered;
        public abstract MainBusinessDTO InternalSave(MainBusinessDTO businessDto);
       
        private void CallGC()
        {
            GC.Collect();
            System.Threading.Thread.Sleep(2000);
        }

        public event IWarningValidator.WarningEventEventHandler WarningEvent;

        public bool RunIfNotDirty => false;

        protected void InvokeGC()
        {
            
            GC.Collect();
        }
        /// <summary>
        /// Returns true to continue; a subscriber that sets Cancel on the argument makes this
        /// return false.
        /// </summary>
        protected bool RaiseValidationStartEvent(ModuleTypeEnum moduleType,MainBusinessDTO batchDto)
        {
            var eventData = new ValidationStartArgument(moduleType)
                                {ValidationObject = batchDto};
            EventPublisher.Publish(eventData);
            return !eventData.Cancel;
        }

        public void RaiseValidationEndEvent(ModuleTypeEnum moduleType, MainBusinessDTO batchDto)
        {
            EventPublisher.Publish(new ValidationEndArgument(moduleType)
                                       {ValidationObject = batchDto});
        }

        protected bool RaiseSaveStartEvent(ModuleTypeEnum moduleType, MainBusinessDTO batchDto)
        {
            var eventData = new BeforeSavingArgument(moduleType)
                                    {batchDto = batchDto};
            EventPublisher.Publish(eventData);
            return !eventData.Cancel;
        }

        protected void RaiseSaveEndEvent(ModuleTypeEnum moduleType, MainBusinessDTO batchDto)
        {
            EventPublisher.Publish(new AfterSavedArgument(moduleType)
                                       {batchDto = batchDto});
        }

        public bool RaiseDeleteStartEvent(ModuleTypeEnum moduleType, object sageObject)
        {
            var eventData = new BeforeDeleteArgument(moduleType,sageObject);
            EventPublisher.Publish(eventData);
            return !eventData.Cancel;
        }

        /// <summary>
        /// With ModuleName "Sales" and active company "A", msg "saved" becomes "Module : Sales
        /// Company : A saved".
        /// </summary>
        protected string LogMessage(string msg)
        {
            return "Module : " + ModuleName + " Company : " + SageApplication.GetActiveCompanyName() + " " + msg;
        }
        public void RaiseDeleteEndEvent(ModuleTypeEnum moduleType, object sageObject)
        {
            EventPublisher.Publish(new AfterDeleteArgument(moduleType,sageObject));
        }

        public void RaiseDownloadEvent(ModuleTypeEnum moduleType, object sageObject, object dto)
        {
            EventPublisher.Publish(new DownloadArgument(moduleType,sageObject,dto));
        }

        public void RaiseCleanupObjectsEvent(ModuleTypeEnum moduleType,CleanupType cleanup, object dto)
        {
            EventPublisher.Publish(new DisposeArgument(moduleType,dto,cleanup));
        }
    }
}
