/*
 * Provides the shared base for business services that validate a MainBusinessDTO batch under a
 * licence check. ValidateServer runs these steps in order: the licence and demo-limit check, the
 * pre-validation hook, the subclass's InternalValidate, the ignore-flag hook and message mapping.
 * It then cleans up unless the batch opts out. The licence service is built lazily by the subclass
 * factory and cached. CheckLicence sets the shared _licenceDataDTO that IsDemoLicence and
 * IsUnrestrictedDemo read, so those properties depend on a prior licence check.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using Prilelia.API.Types;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using log4net;
using Prilelia.API.Common.Exceptions;
using Prilelia.API.Common.Licence;

namespace Prilelia.API.Common
{
    [CompanyPermissionRequired]
    public abstract class BusinessAPI : IBusinessAPI, ILicencingAPI
    {
        #region object locking support

        protected static readonly ILog Logger = LogManager.GetLogger( "Logger" );
        private static readonly ILog logger = LogManager.GetLogger( "Logger" );
        /// <summary>
        /// Cache for InternalLicenceServiceFactory; once set, the same instance is returned even if
        /// IsExcelerator changes later.
        /// </summary>
        private LicenceService _apiLicence;

        #endregion

        /// <summary>
        /// Contains methods to check if an object (client) has a valid licence for the service.
        /// </summary>
        private readonly ILicenceCheck LicenceCheck;

        /// <summary>
        /// Maps ID's to Messages.
        /// </summary>
        protected readonly IMessageMapper MessageMapper;

        /// <summary>
        /// Cache behind the LicenceService property, filled on first access from
        /// LicenceServiceFactory.
        /// </summary>
        private LicenceService _licenceService;

        /// <summary>
        /// {0} is the product code and {1} the limit that was exceeded, so a limit of 5 reads
        /// "maximum of 5 lines".
        /// </summary>
        private const string DemoLicenceMessage = "{0} Error: Demo licences are limited to a maximum of {1} lines";

        protected abstract LicenceService LicenceServiceFactory();

        [OperationContract]
        public abstract MainBusinessDTO Save(MainBusinessDTO batchDTO);

        protected abstract MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode);

        public event ILicencingAPI.LicenceCheckedEventHandler LicenceChecked;


        /// <summary>
        /// Null until CheckLicence runs, so IsDemoLicence and IsUnrestrictedDemo throw
        /// NullReferenceException if read before a licence check.
        /// </summary>
        protected LicenceDataDTO _licenceDataDTO;

        protected LicenceService InternalLicenceServiceFactory<ExLicence, NonExLicence>()
            where ExLicence : LicenceService, new()
            where NonExLicence : LicenceService, new()
        {
            // The edition is fixed on the first call: IsExcelerator true builds ExLicence, false
            // builds NonExLicence.
            if (this._apiLicence != null)
            {
                return this._apiLicence;
            }

            if (IsExcelerator)
            {
                this._apiLicence = new ExLicence();
            }
            else
            {
                this._apiLicence = new NonExLicence();
            }

            return this._apiLicence;
        }

        /// <summary>
        /// Set this flag to determine which type of Excelerator you are calling
        /// </summary>
        public bool IsExcelerator { get; set; }

        protected BusinessAPI(ILicenceCheck licenceCheck, IMessageMapper messageMapper)
        {
            this.LicenceCheck = licenceCheck ?? throw new ArgumentNullException("licenceCheck");
            this.MessageMapper = messageMapper ?? throw new ArgumentNullException("messageMapper");
        }

        /// <summary>
        /// Implementation of the ILicencingAPI interface.
        /// Ensures that the ILicenceService is only instantiated once.
        /// </summary>
        public ILicenceService LicenceService
        {
            get
            {
                // If the factory returns null, nothing is cached, so every later access calls the
                // factory again and throws again.
                if ((this._licenceService == null))
                {
                    this._licenceService = this.LicenceServiceFactory();
                    if (this._licenceService == null)
                    {
                        throw new ServiceException("LicenceServiceFactory not configured.");
                    }

                    // The check logic comes from the constructor argument, not from the factory.
                    this._licenceService.LicenceCheck = this.LicenceCheck;
                }

                return this._licenceService;
            }
        }

        public bool CheckLicence()
        {
            // LicenceChecked handlers receive a DTO with AllowedUsersCount 5 and IsLicenced true.
            // That object is then replaced by the service's result, which alone decides the return
            // value.
            this._licenceDataDTO = new LicenceDataDTO { AllowedUsersCount = 5, IsLicenced = true };
            logger?.Debug("Checking licence for module " + this.LicenceService.ProductCode);
            LicenceChecked?.Invoke(this, this._licenceDataDTO);
            
            this._licenceDataDTO = this.LicenceService.GetLicenceDTO();
            return this._licenceDataDTO.IsLicenced;
        }
        
        public System.Action DemoLicenceExceeded { get; set; }

        public bool IsDemoLicence { get { return this._licenceDataDTO.IsDemoLicence; } }

        protected void RaiseDemoLicenceExceededEvent()
        {
            DemoLicenceExceeded?.Invoke();
        }

        /// <summary>
        /// Convert the MainBusinessDTO passed in the DTO that the client has sent
        /// </summary>
        /// <param name="batchDTO">MainBusinessDTO that calling client has encapsulated in its request</param>
        /// <returns>Validation errors as a List<ErrorMessageDTO>, returns an empty List if success</returns>
        public virtual IList<ErrorMessageDTO> Validate(MainBusinessDTO batchDTO) 
        { 
            // Licence and demo-limit failures throw here rather than appearing in the returned
            // list.
            MainBusinessDTO mainBusinessDto = ValidateServer(batchDTO); 
            return mainBusinessDto.ErrorList;
        }

        public virtual MainBusinessDTO ValidateServer(MainBusinessDTO batchDTO)
        {
            // This runs outside the try block, so a licence failure throws without calling
            // CleanUp. Demo licences allow 5 top-level children and 5 children under each child.
            CheckValidLicence(batchDTO, 5, 5);
            OnBeforeValidate(batchDTO);
            try
            {
                MainBusinessDTO retVal = InternalValidate(batchDTO, ValidationMode.Full);

                // The ignore hook gets the incoming batch, not retVal, and only retVal's own
                // ErrorList is mapped, not its children's.
                SetIgnoredItem(batchDTO);

                MapMessagesInList(retVal.ErrorList);
                return retVal;
            }
            finally
            {
                // Runs whether validation returns or throws.
                if (!batchDTO.DoNotCleanUp) //only cleanup if not explicitly told otherwise
                {
                    CleanUp(batchDTO, false);
                }
            }
        }

        /// <summary>
        /// Do something just before validation
        /// If implemented, you share a lot of code in Validate and Save with this means you don't need to duplicate the code in both 
        /// </summary>
        /// <param name="mainBusinessDTO"></param>
        protected virtual void OnBeforeValidate(MainBusinessDTO mainBusinessDTO)
        {
        }

        protected void CleanUp(MainBusinessDTO mainBusinessDTO, bool disposeLocks)
        {
            if (!mainBusinessDTO.DoNotCleanUp)
            {
                InternalCleanUp(mainBusinessDTO, disposeLocks);
            }
        }

        protected virtual void InternalCleanUp(MainBusinessDTO mainBusinessDTO, bool disposeLocks)
        {
            //Here for backwards compatibility
        }


        protected void MapMessagesInList(List<ErrorMessageDTO> errList)
        {
            // Each error's text is filled in place by the mapper; a null list throws.
            foreach (ErrorMessageDTO errResult in errList)
            {
                this.MessageMapper.MapErrorMessage(errResult);
            }
        }

        protected void MapMessagesInBatch(MainBusinessDTO batchDTO)
        {
            MapMessagesInList(batchDTO.ErrorList);
            // Recurses depth-first; a child that is not a MainBusinessDTO is skipped together with
            // everything under it.
            if (batchDTO.Children == null)
            {
                return;
            }

            foreach (object child in batchDTO.Children)
            {
                if (child is MainBusinessDTO mchild)
                {
                    MapMessagesInBatch(mchild);
                }
            }
        }

        #region Ignored items ('Overidden')

        /// <summary>
        /// Sets ignore flags for override codes (i.e. changes specified <see cref="ErrorMessageDTO"/> instances
        /// to IsIgnored = true if the appropriate error code.
        /// </summary>
        protected virtual void SetIgnoredItem(MainBusinessDTO baseDto)
        {
        }

        #endregion

        #region Help

        protected virtual string HelpDefaultPage { get { return "https://help.example"; } }
        #endregion

        #region Licence

        protected void CheckValidLicence(IMainBusinessObject batchDTO, int allowedParentLinesForDemo,
            int allowedDetailsLineForDemo)
        {
            // Excelerator callers are reported under ProductCode, others under
            // EnterpriseProductCode; the code here only labels error messages.
            string prodCode = this.IsExcelerator ? this.LicenceService.ProductCode : this.LicenceService.EnterpriseProductCode;
            if (!CheckLicence())
            {
                throw new LicenceException($"{prodCode} Error: Product not licenced",
                    HelpDefaultPage + "/licence-excelerator");
            }

            // With limits 5 and 5, a batch with 6 children fails the first test. A batch with 3
            // children, one of which has 6 children, fails the second. In both cases the callback
            // runs before the exception. A batch whose Children is null passes.
            if (IsDemoLicence)
            {
                if (batchDTO != null && batchDTO.Children != null)
                {
                    if (GetCount(batchDTO) > allowedParentLinesForDemo)
                    {
                        RaiseDemoLicenceExceededEvent();
                        throw new Exception(string.Format(DemoLicenceMessage, prodCode,
                            allowedParentLinesForDemo));
                    }

                    // Every child must be an IEditableBusinessObject, otherwise the cast throws
                    // InvalidCastException.
                    if (batchDTO.Children.Cast<IEditableBusinessObject>().Any(item => GetCount(item) > allowedDetailsLineForDemo))
                    {
                        RaiseDemoLicenceExceededEvent();
                        throw new Exception(string.Format(DemoLicenceMessage, prodCode,
                            allowedDetailsLineForDemo));
                    }
                }
            }
            else
            {
                // An UnrestrictedDemo licence only raises the callback and never throws.
                if ( IsUnrestrictedDemo )
                {
                    RaiseUnrestrictedDemoLicenceEvent();
                }
            }
        }

        /// <summary>
        /// Returns true if any list at any depth holds more than allowedNumberOflines items; null
        /// or empty lists stop the descent.
        /// </summary>
        private bool ExceededNumberOfLines(IChildrenList childern, int allowedNumberOflines)
        {
            if (childern == null || childern.Count == 0)
            {
                return false;
            }

            if (childern.Count > allowedNumberOflines)
            {
                return true;
            }

            foreach (IEditableBusinessObject item in childern)
            {
                if (ExceededNumberOfLines(item.Children, allowedNumberOflines))
                {
                    return true;
                }
            }
            
            return false;
        }
        
        /// <summary>
        /// Counts only direct children and returns 0 for a null object or null Children.
        /// </summary>
        protected int GetCount(IEditableBusinessObject dto)
        {
            if (dto == null || dto.Children == null)
            {
                return 0;
            }

            ICollection col = dto.Children;
            int cnt = 0;

            if (col is null)
            {
                cnt += dto.Children.Cast<object>().Count();
            }
            else
            {
                cnt = col.Count;
            }

            return cnt;
        }
        #endregion

        #region Message Logging

        protected void DebugLog(string message, Exception ex)
        {
            logger?.Debug(message, ex);
        }

        protected void DebugLog(string message)
        {
            DebugLog(message, null);
        }

        #endregion
        protected bool IsUnrestrictedDemo { get { return _licenceDataDTO.LicenceType == LicenceType.UnrestrictedDemo; } }

        protected void RaiseUnrestrictedDemoLicenceEvent()
        {
            UnrestrictedDemoLicence?.Invoke();
        }

        public System.Action UnrestrictedDemoLicence { get; set; }
    }
}
