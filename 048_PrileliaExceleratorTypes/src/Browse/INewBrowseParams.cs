/*
 * Bundles the services a browse draws on: browse settings, an Autofac event publisher, product
 * state and a cache manager. Every member is settable, so a caller fills them in before handing
 * the set on.
 */
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Browse
{
    public interface INewBrowseParams 
    {
        IBrowseSettingsService BrowseSettingsService { get; set; }
        IEventPublisher EventPublisher { get; set; }
        IProductState ProductState { get; set; }
        ICacheManager CacheManager { get; set; }
    }

}
