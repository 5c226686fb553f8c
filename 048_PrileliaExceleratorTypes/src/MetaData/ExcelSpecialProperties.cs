namespace Prilelia.Excelerator.Types.MetaData
{
    /// <summary>
    /// Numbered as flag-style values, though the enum carries no Flags attribute, so HasFlag
    /// tests of one marker never match another. DownloadOnly, DownloadOnlyRange and ReadOnly name
    /// IsDownloadOnly (a read-only property is a download-only range); DropDownList names
    /// DataValidationList.
    /// </summary>
    public enum ExcelSpecialProperties
    {
        None = 0,
        IsDownloadOnly = 1,
        IsControlRange = 2,
        Numeric = 4,
        Browse = 8,
        BlankIfKeyNothing = 16,
        PersistentUpload = 32,
        Money = 64,
        AutoComplete = 128,
        DataValidationList = 256,
        HasDrillDown = 512,
        PrimaryForHeadBlue = 1024,
        PromptForKey = 2048,
        System = 4096,
        UKPostCode = 8192,
        WriteOnce = 16384,
        RangeBasedOnBatchNo = 32768,
        DownloadOnly = IsDownloadOnly,
        DownloadOnlyRange = IsDownloadOnly,
        ReadOnly = IsDownloadOnly,
        DropDownList = DataValidationList
    }
}
