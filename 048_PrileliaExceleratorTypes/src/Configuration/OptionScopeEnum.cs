using System;

namespace Prilelia.Excelerator.Types.Configuration
{
    /// <summary>
    /// User is value 0, so it is the default of an unset field. OptionDefinitionDTO's first
    /// constructor also sets User.
    /// </summary>
    [Serializable]
    public enum OptionScopeEnum
    {
        /// <summary>
        /// The option value is set at a user level only.
        /// </summary>
        User,
        /// <summary>
        /// The option value is set at role level only.
        /// </summary>
        Role,
        /// <summary>
        /// The option value is set at a company level only.
        /// </summary>
        Company,
        /// <summary>
        /// The option value is set at a systems level only.
        /// </summary>
        System,
        Application,
        Session,
        Sheet
    }
}
