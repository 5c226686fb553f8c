// Stand-in for Autofac.Events (not served): the publishing side of Autofac eventing.
namespace Autofac.Events
{
    public partial interface IEventPublisher
    {
        /// <summary>Hands the event to every handler of its type registered in the publisher's scope.</summary>
        void Publish(object @event);
    }
}
