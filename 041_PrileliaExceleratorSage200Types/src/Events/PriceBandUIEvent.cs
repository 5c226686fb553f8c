/*
 * Empty base class that the price band selection and save UI events derive from.
 */
using Prilelia.Excelerator.Types.Events;

namespace Prilelia.Excelerator.Sage200.Types.Events
{
    public class PriceBandUIEvent : ClientUIEventBase
    {
    }
}
