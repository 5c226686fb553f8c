/// <summary>
/// Declares, outside any namespace, a handler type for EventArgument values and an interface
/// exposing an untyped business API object that users must cast.
/// </summary>
public delegate void BusinessEventHandler(EventArgument args);

public interface ICustomBusinessAPI
{
    object BusinessAPI { get; set; }
}
