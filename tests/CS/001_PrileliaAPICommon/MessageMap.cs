namespace Prilelia.Tests.APICommon
{
    // Names the messages in MessageMap.resx, as a module's message map class does.
    public class MessageMap
    {
    }
}
