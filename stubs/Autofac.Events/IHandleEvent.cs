// Stand-in for Autofac.Events (not served): the handler side of Autofac eventing.
namespace Autofac.Events
{
    /// <summary>
    /// A component registered as this interface receives every published event of type T,
    /// including events whose type derives from T or implements it.
    /// </summary>
    public partial interface IHandleEvent<T>
    {
        void Handle(T @event);
    }
}
