/*
 * Three choices of header, detail or both; HeaderOnly is the zero default.
 */
namespace Prilelia.Excelerator.UI.ViewModels
{
    public enum EnumHeadDetailInd
    {
        HeaderOnly,
        DetailOnly,
        HeaderDetail
    }
}
