namespace Prilelia.API.Common.Validation
{
    using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Interfaces;

    /// <summary>
    /// Description of IWarningValidator.
    /// </summary>
    public interface IWarningValidator : IIgnorableEventRaiser
    {
        /// <summary>
        /// WarningEventEventHandler declaration.
        /// </summary>
        /// <param name="args"></param>
        public delegate void WarningEventEventHandler(WarningEventArgs args);

        /// <summary>
        /// Occurs when a warning is raised.
        /// </summary>
        event WarningEventEventHandler WarningEvent;

        
    }
}
