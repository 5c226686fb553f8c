namespace Prilelia.Sage200.Manufacturing.Server.Support
{
    /// <summary>
    /// Tells the manufacturing validators whether the company runs the Manufacturing module.
    /// </summary>
    public interface IManufacturingModuleCheck
    {
        bool IsManufcturingEnabled();
    }
}
