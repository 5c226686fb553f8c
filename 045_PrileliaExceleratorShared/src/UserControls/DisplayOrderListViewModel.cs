/*
 * Holds a bindable list of module order entries, loaded once from the order provider when the
 * object is built. SaveOrder numbers the entries by their position in the list and writes them
 * back. IsVisible reports the toggler's CanToggle flag.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Input;
using System;
using Prilelia.Wpf;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.Shared.UserControls
{
    public class DisplayOrderListViewModel : BaseViewModel
    {
        private readonly IModuleOrderProvider _moduleListProvider;
        private readonly ModuleVisibilityToggler _moduleVisibilityToggler;
        private ICommand _visibilityCommand;
        private ObservableCollection<ModuleOrderDTO> _products = new ObservableCollection<ModuleOrderDTO>();

        public DisplayOrderListViewModel(
            IModuleOrderProvider moduleListProvider,
            ModuleVisibilityToggler moduleVisibilityToggler)
        {
            // Only the provider is null-checked here, and IsVisible reads the toggler as it was
            // given.
            if (moduleListProvider == null)
                throw new ArgumentNullException("moduleListProvider");

            _moduleListProvider = moduleListProvider;
            _moduleVisibilityToggler = moduleVisibilityToggler;
            foreach (var m in moduleListProvider.GetModulesOrder())
            {
                this._products.Add(m);
            }
        }

        public bool IsVisible
        {
            get { return _moduleVisibilityToggler.CanToggle; }
            set {}
        }

        public ObservableCollection<ModuleOrderDTO> Products
        {
            get { return _products; }
            set {}
        }

        public ICommand VisibilityCommand
        {
            get
            {
                // The command is created on first read, and that same instance is returned on
                // every later read.
                if (_visibilityCommand == null)
                {
                    _visibilityCommand = new RelayCommand(o => { });
                }

                return _visibilityCommand;
            }
        }

        public void SaveOrder()
        {
            List<ModuleOrderDTO> moduleOrders = new List<ModuleOrderDTO>();

            // Order values are 1-based positions in the current collection. For example, three
            // items get 1, 2 and 3 in list order, so reordering the collection before saving
            // changes what is saved.
            for (int i = 0; i <= Products.Count - 1; i++)
            {
                Products[i].Order = i + 1;
                moduleOrders.Add(Products[i]);
            }

            _moduleListProvider.Save(moduleOrders);
        }
    }
}
