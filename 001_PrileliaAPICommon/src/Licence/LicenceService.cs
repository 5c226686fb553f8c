/*
 * Base for licence services. Subclasses supply the standard and enterprise product codes, and the
 * summary is read from LicenceCheck using the code that matches its licence type.
 */
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Licence;

namespace Prilelia.API.Common.Licence
{
    public abstract class LicenceService : ILicenceService
    {
        public ILicenceCheck LicenceCheck { get; set; }

        public abstract string ProductCode { get; }
        public abstract string EnterpriseProductCode { get; }

        public LicenceService()
        {
            
        }

        public LicenceDataDTO GetLicenceDTO()
        {
            switch (LicenceCheck.LicenceType)
            {
                case LicenceType.Standard:
                    return LicenceCheck.GetLicenceSummary(ProductCode);
                case LicenceType.Enterprise:
                    return LicenceCheck.GetLicenceSummary(EnterpriseProductCode);
            }
            // Any other licence type gives null. LicenceCheck must be set before this is called.
            return null;
        }
    }
}
