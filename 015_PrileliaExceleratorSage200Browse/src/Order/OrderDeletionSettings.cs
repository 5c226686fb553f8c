/*
 * Settings type for the order-details browse, adding nothing to BrowseSettings.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class OrderDeletionSettings : BrowseSettings
    {
        
    }
}
