namespace Prilelia.Sage200.CBReceipts.Server
{
    /// <summary>
    /// The messages of the cash book receipts and payments validators, which the module's message
    /// source reads from messageMapUK.resx beside this file.
    /// </summary>
    internal class messageMapUK
    {
    }
}
