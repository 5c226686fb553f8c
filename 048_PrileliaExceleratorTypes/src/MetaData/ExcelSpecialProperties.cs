namespace Prilelia.Excelerator.Types.MetaData
{
    /// <summary>
    /// Numbered as flag-style values, though the enum carries no Flags attribute.
    /// </summary>
    public enum ExcelSpecialProperties
    {
        None = 0,
        IsDownloadOnly = 1,
        IsControlRange = 2
    }
}
