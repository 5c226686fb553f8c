/*
 * Bundles the module access check, event publisher, licence check, message mapper and Sage
 * application that an API handler needs into one injectable object; only SageApplication is
 * read-only.
 */
using Autofac.Events;
using Prilelia.API.Types.Core;
using Prilelia.DTO.Base;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Sage200.Server.Core
{
    public interface IAPIServiceAggregate
    {
       IModuleAccessCheck ModuleAccessCheck {get;set;}
       IEventPublisher EventPublisher{get;set;}
       ILicenceCheck LicenceCheck {get; set;}

       IMessageMapper MessageMapper {get;set;}
       ISageApplication SageApplication {get; }
       
    }
}
