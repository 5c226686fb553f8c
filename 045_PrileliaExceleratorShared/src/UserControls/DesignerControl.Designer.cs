using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Shared.UserControls
{
    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class DesignerControl : UserControl
    {

        // UserControl overrides dispose to clean up the component list.
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        // Required by the Windows Form Designer
        private IContainer components;
        private System.Windows.Forms.MenuStrip _MainMenu1;

        internal System.Windows.Forms.Integration.ElementHost ElementHost1;
        internal Prilelia.Excelerator.UI.UserControls.DesignerTreeViewControl DesignerTreeViewControl1;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            _MainMenu1 = new System.Windows.Forms.MenuStrip();
            ElementHost1 = new System.Windows.Forms.Integration.ElementHost();
            DesignerTreeViewControl1 = Wpf.CustomMessage.WpfControlServer.GetControl<Prilelia.Excelerator.UI.UserControls.DesignerTreeViewControl>();
            _MainMenu1.SuspendLayout();
            SuspendLayout();
            // 
            // ElementHost1
            // 
            ElementHost1.Dock = DockStyle.Fill;
            ElementHost1.Location = new System.Drawing.Point(0, 24);
            ElementHost1.Name = "ElementHost1";
            ElementHost1.Size = new System.Drawing.Size(336, 442);
            ElementHost1.TabIndex = 15;
            ElementHost1.Text = "ElementHost1";
            ElementHost1.Child = DesignerTreeViewControl1;
            // 
            // DesignerControl
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(ElementHost1);
            Controls.Add(_MainMenu1);
            Name = "DesignerControl";
            Size = new System.Drawing.Size(336, 466);
            _MainMenu1.ResumeLayout(false);
            _MainMenu1.PerformLayout();
            VisibleChanged += DesignerControl_VisibleChanged;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
