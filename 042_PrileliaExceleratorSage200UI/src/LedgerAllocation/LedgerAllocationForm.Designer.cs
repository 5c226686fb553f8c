using Prilelia.Excelerator.UI.Views;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    partial class LedgerAllocationForm: ExceleratorBaseForm
    {

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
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

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        protected override void InitializeComponent()
        {
            this.ElementHost = new System.Windows.Forms.Integration.ElementHost();
            this.AllocationControl = new Prilelia.Excelerator.Sage200.UI.LedgerAllocation.LedgerAllocationControl();
            this.pnlContents.SuspendLayout();
            this.pnlHeading.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlContents
            // 
            this.pnlContents.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left;
            this.pnlContents.Controls.Add(this.ElementHost);
            this.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlContents.Location = new System.Drawing.Point(0, 30);
            this.pnlContents.Size = new System.Drawing.Size(953, 370);
          // 
            // pnlHeading
            // 
            this.pnlHeading.Size = new System.Drawing.Size(953, 30);
            // 
            // ElementHost
            // 
            this.ElementHost.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ElementHost.Location = new System.Drawing.Point(0, 0);
            this.ElementHost.Name = "ElementHost1";
            this.ElementHost.Size = new System.Drawing.Size(953, 370);
            this.ElementHost.TabIndex = 0;
            this.ElementHost.Text = "ElementHost";
            this.ElementHost.Child = this.AllocationControl;
            // 
            // LedgerAllocationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(953, 400);
            this.Name = "LedgerAllocationForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;

            this.pnlContents.ResumeLayout(false);
            this.pnlHeading.ResumeLayout(false);
            this.pnlHeading.PerformLayout();
            this.ResumeLayout(false);

        }

        internal System.Windows.Forms.Integration.ElementHost ElementHost;
        internal LedgerAllocationControl AllocationControl;
    }
}
