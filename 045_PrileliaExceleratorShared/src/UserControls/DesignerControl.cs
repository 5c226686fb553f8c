/*
 * A Windows Forms control that hosts a WPF tree view inside an ElementHost, which fills the space
 * below a menu strip. The constructor builds the child controls, then Initialise must be called to
 * bind a DesignerViewModel as the tree view's DataContext.
 */
using Prilelia.Excelerator.UI.ViewModels;
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Shared.UserControls
{
    public partial class DesignerControl : UserControl
    {

        private Prilelia.Excelerator.UI.ViewModels.DesignerViewModel _viewModel;
        public virtual System.Windows.Forms.MenuStrip MainMenu1
        {
            // Synchronized locks on the instance for each accessor, so reads and writes of the
            // menu field run one at a time.
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _MainMenu1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                _MainMenu1 = value;
            }
        }

        public DesignerControl()
        {

            // This call is required by the Windows Form Designer.
            InitializeComponent();

            // Add any initialization after the InitializeComponent() call
            MainMenu1 = _MainMenu1;
        }

        /// <summary>
        /// Calling this again replaces the tree view's DataContext with the new view model.
        /// </summary>
        public void Initialise(DesignerViewModel viewModel)
        {
            this._viewModel = viewModel;

            this.DesignerTreeViewControl1.DataContext = this._viewModel;
        }

        private void DesignerControl_VisibleChanged(object sender, EventArgs e)
        {
            try
            {
                var visible = Visible;
            }
            catch (Exception)
            {

            }

        }
    }



}
