namespace Prilelia.Excelerator.Types.Configuration
{
    /// <summary>
    /// Excel is value 0, so it is the default of an unset field.
    /// </summary>
    public enum EnumFileSaveFormat
    {
        Excel,
        PDF
    }
}
