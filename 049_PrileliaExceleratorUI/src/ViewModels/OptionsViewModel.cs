/*
 * Shows the application's configurable options as a list of OptionsVM rows and saves the edited
 * values through the options configuration service when OK runs. SetOptionsList fills the list
 * from the service's definitions and picks an OptionsVM constructor according to whether a
 * definition is an enum option. It also wires each row's ErrorsChanged so that IsValid and the OK
 * command follow the rows' errors. OKExecute turns each row back into a definition DTO, reading
 * the value from the checkbox, the list selection or the text box according to its value type.
 */
using System;
using System.ComponentModel;
using System.Linq;
using Prilelia.Wpf;
using System.Windows.Input;
using System.Collections.ObjectModel;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Wpf.Core;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class OptionsViewModel : ValidationViewModel
    {
        readonly IOptionsConfigurationService OptionsConfigurationService;
        public OptionsViewModel(IOptionsConfigurationService optionsConfigurationService)
        {
            OptionsConfigurationService = optionsConfigurationService;
            OptionsVMList = new ObservableCollection<OptionsVM>();

            ActionOnOk = OKExecute;

            // Raise the property change event for the list when a new element is added.
            OptionsVMList.CollectionChanged +=
               (_, __) =>
               {
                   // While the flag is set, per-item notifications are dropped, so a bulk load
                   // raises one OptionsVMList change at its end instead of one per row.
                   if (!suspendRaiseCollectionChanged)
                       base.RaisePropertyChanged(Wpf.Core.PropertyChangedEventArgsCache.Instance.Get(nameof(OptionsVMList)));
               };
        }

        bool suspendRaiseCollectionChanged = false;
        public void SetOptionsList()
        {
            OptionDefinitionList optionsDefList = OptionsConfigurationService.GetAllOptions();
            suspendRaiseCollectionChanged = true;

            if (optionsDefList == null)
            {
                throw new ArgumentNullException(nameof(optionsDefList));
            }

            foreach (var option in optionsDefList.ToList())
            {
                // Enum options get the enum's member names as their choice list; other options
                // pass their value type instead.
                if (option is EnumOptionDefinitionDTO enumtype)
                {
                    var types = Enum.GetNames(enumtype.EnumType).ToList();
                    OptionsVMList.Add(new OptionsVM(option.Key, option.Description, option.Tooltip, option.KeyValue, types));
                }
                else
                {
                    OptionsVMList.Add(new OptionsVM(option.Key, option.Description, option.Tooltip, option.ValueType, option.KeyValue));
                }
            }

            // The list starts out valid, and the ErrorsChanged handlers below recompute the flag
            // from then on.
            IsValid = true;
            suspendRaiseCollectionChanged = false;

            foreach (var vm in OptionsVMList)
            {
                vm.ErrorsChanged += (_, __) =>
                {
                    // Recomputes over every row, not just the sender. With three rows, one in
                    // error gives false, and the flag returns to true only when all three have no
                    // errors.
                    IsValid = !OptionsVMList.ToList().Any(optionVm =>
                    {
                        return optionVm.HasErrors;
                    });
                    OKCommand.RaiseCanExecuteChanged();
                };
            }

            RaisePropertyChanged(Wpf.Core.PropertyChangedEventArgsCache.Instance.Get(nameof(OptionsVMList)));
            OKCommand.RaiseCanExecuteChanged();
        }

        public ObservableCollection<OptionsVM> OptionsVMList { get; set; }

        public bool ShowTemplatePath
        {
            get
            {
                // A null, empty or whitespace-only path gives false.
                return !string.IsNullOrWhiteSpace(TemplatePath);
            }
        }

        private string _templatePath;
        public string TemplatePath
        {
            get { return _templatePath; }
            set { SetPropertyValue(value, ref _templatePath, nameof(TemplatePath)); }
        }

        private void OKExecute(object obj)
        {
            var optionsVMList = OptionsVMList;
            // A null list saves nothing.
            if (optionsVMList != null)
            {
                var optionDefinition = new OptionDefinitionList
                {
                    ApplicationName = Caption
                };
                foreach (OptionsVM vm in optionsVMList)
                {
                    string keyvalue;
                    switch (vm.ValueType)
                    {
                        case OptionValueType.Boolean:
                            keyvalue = vm.KeyValueCheckbox.ToString();
                            break;
                        case OptionValueType.ExcelColourLookup:
                            // Colour lookups store the text of the selected entry in ValuesList
                            // rather than its index.
                            keyvalue = vm.ValuesList[vm.ListSelectedIndex];
                            break;
                        default:
                            keyvalue = vm.KeyValueTextBox;
                            break;
                    }
                    optionDefinition.Add(new OptionDefinitionDTO(vm.Key, vm.Description, vm.ValueType, keyvalue, vm.Tooltip, null));
                }
                OptionsConfigurationService.SaveOptions(optionDefinition);
            }

        }

    }

}
