/*
 * Contract for loading custom field values into a given row, either from a DTO object with a
 * parent type or from a CustomFields value.
 */
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Types.Interfaces
{
    public interface ICustomFieldsLoader
    {
        CustomFields CustomFields { get; set; }
        void Load(object dtoObject, int rowIndex, string parentType);
        void PopulateCustomFields(CustomFields customFieldsValue, int rowIndex);
    }
}
