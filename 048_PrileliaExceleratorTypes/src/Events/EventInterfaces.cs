namespace Prilelia.Excelerator.Types.Events
{
    /// <summary>
    /// Marks an event that client code raises inside a module's scope.
    /// </summary>
    public interface IClientEvent
    {
    }

    /// <summary>
    /// Marks an event that asks the user interface to show something (a message, form or
    /// confirmation) and may carry the user's answer back.
    /// </summary>
    public interface IClientUIEvent
    {
    }

    /// <summary>
    /// Marks an event that a browse raises while it fetches and populates data.
    /// </summary>
    public interface IBrowseEvent
    {
    }

    /// <summary>
    /// Marks an event published on the add-in's global publisher that the GlobalEventHandler
    /// relays to every module's own publisher.
    /// </summary>
    public interface IGlobalEvent
    {
    }

    /// <summary>
    /// Marks an event raised by the spreadsheet host (state, selection, edit mode); it reaches
    /// every loaded module.
    /// </summary>
    public interface ISpreadsheetEvent : IGlobalEvent
    {
    }
}
