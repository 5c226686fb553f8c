/*
 * Lists three validity levels, from Valid through Warning to Invalid.
 */
namespace WpfStatusListTest
{
    public enum StatusEnum
    {
        Valid, Warning, Invalid
    }
}
