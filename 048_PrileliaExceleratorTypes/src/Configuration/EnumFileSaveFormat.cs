namespace Prilelia.Excelerator.Types.Configuration
{
    /// <summary>
    /// Excel is value 0, so it is the default of an unset field. Xlsx names Excel, and Text names
    /// PDF, the fixed-format export.
    /// </summary>
    public enum EnumFileSaveFormat
    {
        Excel,
        PDF,
        Xlsx = Excel,
        Text = PDF
    }
}
