// This is used for any non naming conventions

using Autofac;


namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    /// <summary>
    /// Holds registrations that naming conventions do not cover; currently it adds none.
    /// </summary>
    public class ObjectConfiguration : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
        }
    }
}
