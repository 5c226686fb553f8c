/*
 * Hosts one WinForms UserControl at a time inside an Add-in Express Excel task pane and exposes it
 * through IControlContainer. DisplayControl replaces whatever the pane held, docks the new control
 * with ControlDock, hooks hide and close events, shows the pane and sets _isDisplayed. When the
 * library raises the before-show event, Visible is taken from MakeVisible, so the pane stays
 * hidden unless a caller has set MakeVisible. Hiding the pane leads to CloseSelected, which runs
 * CloseSelectedHandler, removes the control and clears both flags; HideMe clears the flags but
 * leaves the control in place.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AddinExpress.XL;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// This object holds a custom control then passes it to the task pane
    /// </summary>
    public class EnhancedTaskPane : AddinExpress.XL.ADXExcelTaskPane, IControlContainer
    {
        /// <summary>
        /// Control last passed to DisplayControl. CloseSelected removes it only while it is still
        /// among Controls.
        /// </summary>
        private UserControl _currentControl;
        /// <summary>
        /// Set by DisplayControl and cleared by CloseSelected or HideMe. It guards both so that
        /// repeated calls do nothing.
        /// </summary>
        private bool _isDisplayed;
        public bool IsDisplayed => _isDisplayed;
        private DockStyle _controlDock;
        public delegate void AfterShowDelegate(object sender, AddinExpress.XL.ADXAfterTaskPaneShowEventArgs e);

        public AfterShowDelegate AfterShowHandler { get; set; }
        public bool MakeVisible { get; set; }

        public DockStyle ControlDock { get => _controlDock; set => _controlDock = value; }

        public void DisplayControl(UserControl control)
        {
            
            SuspendLayout();

            control.Name = "PassedControl";
            control.TabIndex = 0;

            // Clean up any previous controls
            Controls.Clear();

            // Add new control
            Controls.Add(control);
            // Docking is applied after the control is added, using whatever ControlDock holds at
            // that moment.
            control.Dock = ControlDock;
            _currentControl = control;


            // Hook into task pane hide and close events for cleanup 
            ADXAfterTaskPaneHide += AdxDesignerTaskPaneAdxAfterTaskPaneHide;
            ADXCloseButtonClick += EnhancedTaskPane_ADXCloseButtonClick;

            ResumeLayout();
            
            // Show the window
            Show();
            _isDisplayed = true;
        }

        void IControlContainer.Show(UserControl control) => DisplayControl(control);

        private void AdxDesignerTaskPaneAdxAfterTaskPaneHide(object sender, AddinExpress.XL.ADXAfterTaskPaneHideEventArgs e)
        {
            
            CloseSelected();
        }

        public void CloseSelected()
        {
            if (_isDisplayed)
            {
                // The callback runs before the control is removed, so it can still reach the
                // control.
                CloseSelectedHandler?.Invoke();
                if (Controls.Contains(_currentControl))
                {
                    Controls.Remove(_currentControl);
                }

                _isDisplayed = false;
                MakeVisible = false;
            }
        }

        private void EnhancedTaskPaneAdxAfterTaskPaneShow(object sender, ADXAfterTaskPaneShowEventArgs e)
        {
            AfterShowHandler?.Invoke(sender, e);
        }

        private void AdxDesignerTaskPaneAdxBeforeTaskPaneShow(object sender, AddinExpress.XL.ADXBeforeTaskPaneShowEventArgs e)
        {
            // Ties visibility on each show to MakeVisible. CloseSelected and HideMe set
            // MakeVisible to false, so later shows stay hidden until a caller sets it again.
            Visible = MakeVisible;
        }

        public Action CloseSelectedHandler { get; set; }

        /// <summary>
        /// Sets the taskpane to not visible
        /// </summary>
        public void HideMe()
        {
            if (_isDisplayed)
            {
                // Unlike CloseSelected, this does not call CloseSelectedHandler or remove the
                // control.
                MakeVisible = false;
                Hide();
                _isDisplayed = false;
            }
        }

        void IControlContainer.Hide() => HideMe();

        public new String Text
        {
            get => base.Text;

            set => base.Text = value;
        }

        public EnhancedTaskPane()
        {
            ADXAfterTaskPaneShow += EnhancedTaskPaneAdxAfterTaskPaneShow;
            ADXBeforeTaskPaneShow += AdxDesignerTaskPaneAdxBeforeTaskPaneShow;

            Load += EnhancedTaskPane_Load;
            Icon = My.Resources.Resources.PrileliaIcon;
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            ClientSize = new Size(292, 266);
            Location = new Point(0, 0);
            Name = "EnhancedTaskPane";
            Padding = new Padding(2);
            ResumeLayout(false);
        }

        private void EnhancedTaskPane_ADXCloseButtonClick(object sender, ADXCloseButtonClickEventArgs e)
        {
        }

        /// <summary>
        /// On load, calls ExceptionHandler.SetHandleExceptions.
        /// </summary>
        private void EnhancedTaskPane_Load(object sender, EventArgs e) => ExceptionHandler.SetHandleExceptions();
    }
}
