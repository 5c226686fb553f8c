/*
 * A fixed-border Windows Forms dialog, centred on screen with a 500 by 400 client area. It hosts
 * the WPF StocksToDeleteControl through an ElementHost that fills the contents panel below a
 * 30-pixel heading panel.
 */
using Prilelia.Excelerator.UI.Views;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Forms.Integration;

namespace Prilelia.Excelerator.Sage200.UI.Stock
{
    public class DeteteStocksForm : ExceleratorBaseForm
    {
        internal global::System.Windows.Forms.Integration.ElementHost ElementHost1;
        internal StocksToDeleteControl SavedResultControl1;
        public DeteteStocksForm()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout is suspended while the panels and the host are configured and resumed at the end,
        /// so the sizes are applied together.
        /// </summary>
        protected override void InitializeComponent()
        {
            ElementHost1 = new global::System.Windows.Forms.Integration.ElementHost();
            SavedResultControl1 = new StocksToDeleteControl();
            pnlContents.SuspendLayout();
            pnlHeading.SuspendLayout();
            SuspendLayout();
            //
            //pnlContents
            //
            pnlContents.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left;
            pnlContents.Controls.Add(ElementHost1);
            pnlContents.Dock = DockStyle.Fill;
            pnlContents.Location = new global::System.Drawing.Point(0, 30);
            pnlContents.Size = new global::System.Drawing.Size(834, 360);
            //
            //pnlHeading
            //
            pnlHeading.Size = new global::System.Drawing.Size(834, 30);
            //
            //ElementHost1
            //
            ElementHost1.Dock = global::System.Windows.Forms.DockStyle.Fill;
            ElementHost1.Location = new global::System.Drawing.Point(0, 0);
            ElementHost1.Name = "ElementHost1";
            ElementHost1.Size = new global::System.Drawing.Size(429, 375);
            ElementHost1.TabIndex = 0;
            ElementHost1.Text = "ElementHost1";
            ElementHost1.Child = this.SavedResultControl1;
            //
            //SavedResultForm
            //
            AutoScaleDimensions = new global::System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new global::System.Drawing.Size(500, 400);
            FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedSingle;
            Name = "SavedResultForm";
            StartPosition = global::System.Windows.Forms.FormStartPosition.CenterScreen;
            pnlContents.ResumeLayout(false);
            pnlHeading.ResumeLayout(false);
            pnlHeading.PerformLayout();
            ResumeLayout(false);
        }
    }
}
