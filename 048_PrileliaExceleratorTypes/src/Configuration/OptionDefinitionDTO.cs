using System;

namespace Prilelia.Excelerator.Types.Configuration
{
    /// <summary>
    /// This is the Configuration enum, and it includes Enum. The same-named enum in
    /// Prilelia.Excelerator.Types.Enums does not. The option services name the kinds in several
    /// ways; the aliases share the value of the kind they name.
    /// </summary>
    public enum OptionValueType
    {
        Boolean,
        String,
        Numeric,
        Enum,
        ExcelColourLookup,
        Bool = Boolean,
        BooleanType = Boolean,
        BooleanTrueFalse = Boolean,
        YESNO = Boolean,
        UserText = String,
        Int = Numeric,
        Integer = Numeric
    }

    [Serializable]
    public class OptionDefinitionDTO
    {
        /// <summary>
        /// This constructor always sets Scope to User, whatever the option is.
        /// </summary>
        public OptionDefinitionDTO(string key, string description, OptionValueType valueType, string keyValue, string tooltip, string defaultValue = null)
        {
            Key = key;
            Description = description;
            ValueType = valueType;
            Tooltip = tooltip;
            KeyValue = keyValue;
            this.Scope = OptionScopeEnum.User;
            DefaultValue = defaultValue;
        }

        /// <summary>
        /// This constructor leaves Tooltip, KeyValue and DefaultValue null.
        /// </summary>
        public OptionDefinitionDTO(string key, string description, OptionValueType valueType, OptionScopeEnum scope)
        {
            Key = key;
            Description = description;
            ValueType = valueType;
            this.Scope = scope;
        }

        public OptionDefinitionDTO()
        {
        }

        public string Key { get; set; }

        public string Description { get; set; }

        public OptionValueType ValueType { get; set; }
        public OptionScopeEnum Scope { get; set; }

        public string Tooltip { get; set; }
        public string KeyValue { get; set; }
        public string DefaultValue { get; set; }
    }
}
