using System.Collections.Generic;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.UI.ViewModels
{
    /// <summary>
    /// One option in the options dialog. A boolean option is edited by a check box, a colour lookup
    /// by its index in ValuesList, any other by text (an enum option's text is one of the names in
    /// ValuesList); a numeric option must hold a number.
    /// </summary>
    public class OptionsVM : ValidationViewModel
    {
        private bool _keyValueCheckbox;
        private string _keyValueTextBox;
        private int _listSelectedIndex = -1;

        public OptionsVM(string key, string description, string tooltip, OptionValueType valueType, string keyValue)
        {
            Key = key;
            Description = description;
            Tooltip = tooltip;
            ValueType = valueType;
            ValuesList = new List<string>();
            if (valueType == OptionValueType.Boolean)
            {
                bool.TryParse(keyValue, out _keyValueCheckbox);
            }
            KeyValueTextBox = keyValue;
        }

        /// <summary>
        /// An enum option, chosen from the names of its enum.
        /// </summary>
        public OptionsVM(string key, string description, string tooltip, string keyValue, List<string> valuesList)
            : this(key, description, tooltip, OptionValueType.Enum, keyValue)
        {
            ValuesList = valuesList ?? new List<string>();
            ListSelectedIndex = ValuesList.IndexOf(keyValue);
        }

        public string Key { get; }
        public string Description { get; }
        public string Tooltip { get; }
        public OptionValueType ValueType { get; }
        public List<string> ValuesList { get; }

        public bool KeyValueCheckbox
        {
            get => _keyValueCheckbox;
            set => SetPropertyValue(value, ref _keyValueCheckbox);
        }

        public string KeyValueTextBox
        {
            get => _keyValueTextBox;
            set
            {
                SetPropertyValue(value, ref _keyValueTextBox);
                if (ValueType == OptionValueType.Numeric)
                {
                    var results = new List<System.Windows.Controls.ValidationResult>();
                    if (!double.TryParse(value, out _))
                    {
                        results.Add(new System.Windows.Controls.ValidationResult(false, $"{Description} must be a number"));
                    }
                    AdjustStatusList(nameof(KeyValueTextBox), results);
                }
            }
        }

        public int ListSelectedIndex
        {
            get => _listSelectedIndex;
            set => SetPropertyValue(value, ref _listSelectedIndex);
        }
    }
}
