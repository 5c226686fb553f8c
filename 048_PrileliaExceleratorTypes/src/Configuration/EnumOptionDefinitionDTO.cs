/*
 * An option definition whose value is a member of an enum. The constructor fixes ValueType to
 * OptionValueType.Enum, gets the User scope from the base constructor, and keeps the enum Type
 * alongside.
 */
using System;

namespace Prilelia.Excelerator.Types.Configuration
{
    [Serializable]
    public class EnumOptionDefinitionDTO : OptionDefinitionDTO
    {
        public EnumOptionDefinitionDTO(string key, string description, string keyValue, string tooltip, Type enumType, string defaultValue = null) : base (key, description, OptionValueType.Enum, keyValue, tooltip, defaultValue)
        {
            EnumType = enumType;
        }

        public Type EnumType { get; set; }
    }
}
