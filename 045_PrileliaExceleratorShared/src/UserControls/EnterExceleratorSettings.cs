/*
 * Settings panel with two combo boxes, a load-on-demand check box, a checked list box and
 * Save/Exit buttons. It saves nothing itself. Clicking Save invokes OKSelectedHandler and clicking
 * Exit invokes CloseEventHandler, callbacks the host assigns. The host reads the chosen values
 * through DisplayDesigner, DisplayValidation and LoadOnDemand.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Shared.UserControls
{
    [DesignerGenerated()]
    public class EnterExceleratorSettings : UserControl
    {
        public delegate void OKSelectedDelegate();
        public delegate void CloseDelegate();

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Called when Save is clicked. If it is left null, the click does nothing.
        /// </summary>
        public EnterExceleratorSettings.OKSelectedDelegate OKSelectedHandler { get; set; }

        public EnterExceleratorSettings.CloseDelegate CloseEventHandler { get; set; }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            cmbDisplayDesigner = new ComboBox();
            lblDisplayDesigner = new Label();
            cmbExit = new Button();
            cmbExit.Click += new EventHandler(cmbExit_Click);
            _cmdSave = new Button();
            _cmdSave.Click += new EventHandler(cmdSave_Click);
            cmbDisplayValidation = new ComboBox();
            lblDisplayValidation = new Label();
            chkLoadOnDemand = new CheckBox();
            CheckedListBox1 = new CheckedListBox();
            SuspendLayout();
            // cmbDisplayDesigner
            // 
            cmbDisplayDesigner.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
            cmbDisplayDesigner.FormattingEnabled = true;
            cmbDisplayDesigner.Location = new Point(150, 15);
            cmbDisplayDesigner.Name = "cmbDisplayDesigner";
            cmbDisplayDesigner.Size = new Size(143, 24);
            cmbDisplayDesigner.TabIndex = 6;
            // 
            // lblDisplayDesigner
            // 
            lblDisplayDesigner.Anchor = AnchorStyles.None;
            lblDisplayDesigner.AutoSize = true;
            lblDisplayDesigner.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
            lblDisplayDesigner.Location = new Point(11, 16);
            lblDisplayDesigner.Name = "lblDisplayDesigner";
            lblDisplayDesigner.Padding = new Padding(0, 4, 0, 0);
            lblDisplayDesigner.Size = new Size(122, 20);
            lblDisplayDesigner.TabIndex = 7;
            lblDisplayDesigner.Text = "Display Designer In:";
            // 
            // cmbExit
            // 
            cmbExit.BackColor = SystemColors.Control;
            cmbExit.Cursor = Cursors.Default;
            cmbExit.Font = new Font("Microsoft Sans Serif", 8.0f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
            cmbExit.ForeColor = SystemColors.ControlText;
            cmbExit.Image = My.Resources.Resources.exit_1;
            cmbExit.Location = new Point(311, 71);
            cmbExit.Name = "cmbExit";
            cmbExit.RightToLeft = RightToLeft.No;
            cmbExit.Size = new Size(69, 50);
            cmbExit.TabIndex = 58;
            cmbExit.Text = "Exit";
            cmbExit.TextImageRelation = TextImageRelation.ImageAboveText;
            cmbExit.UseVisualStyleBackColor = false;
            // 
            // cmdSave
            // 
            _cmdSave.BackColor = SystemColors.Control;
            _cmdSave.Cursor = Cursors.Default;
            _cmdSave.Font = new Font("Microsoft Sans Serif", 8.0f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
            _cmdSave.ForeColor = SystemColors.ControlText;
            _cmdSave.Image = My.Resources.Resources.save;
            _cmdSave.Location = new Point(311, 15);
            _cmdSave.Name = "_cmdSave";
            _cmdSave.RightToLeft = RightToLeft.No;
            _cmdSave.Size = new Size(69, 50);
            _cmdSave.TabIndex = 57;
            _cmdSave.Text = "Save";
            _cmdSave.TextImageRelation = TextImageRelation.ImageAboveText;
            _cmdSave.UseVisualStyleBackColor = false;
            // 
            // cmbDisplayValidation
            // 
            cmbDisplayValidation.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
            cmbDisplayValidation.FormattingEnabled = true;
            cmbDisplayValidation.Location = new Point(150, 54);
            cmbDisplayValidation.Name = "cmbDisplayValidation";
            cmbDisplayValidation.Size = new Size(143, 24);
            cmbDisplayValidation.TabIndex = 59;
            // 
            // lblDisplayValidation
            // 
            lblDisplayValidation.Anchor = AnchorStyles.None;
            lblDisplayValidation.AutoSize = true;
            lblDisplayValidation.Font = new Font("Tahoma", 9.75f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
            lblDisplayValidation.Location = new Point(11, 51);
            lblDisplayValidation.Name = "lblDisplayValidation";
            lblDisplayValidation.Padding = new Padding(0, 4, 0, 0);
            lblDisplayValidation.Size = new Size(112, 36);
            lblDisplayValidation.TabIndex = 60;
            lblDisplayValidation.Text = "Display Validation \r\nResults In:";
            // 
            // chkLoadOnDemand
            // 
            chkLoadOnDemand.AutoSize = true;
            chkLoadOnDemand.CheckAlign = ContentAlignment.MiddleRight;
            chkLoadOnDemand.Font = new Font("Tahoma", 9.75f);
            chkLoadOnDemand.Location = new Point(10, 144);
            chkLoadOnDemand.Name = "chkLoadOnDemand";
            chkLoadOnDemand.Size = new Size(176, 20);
            chkLoadOnDemand.TabIndex = 63;
            chkLoadOnDemand.Text = "Load Modules On Demand";
            chkLoadOnDemand.UseVisualStyleBackColor = true;
            // 
            // CheckedListBox1
            // 
            CheckedListBox1.FormattingEnabled = true;
            CheckedListBox1.Location = new Point(56, 200);
            CheckedListBox1.Name = "CheckedListBox1";
            CheckedListBox1.Size = new Size(120, 94);
            CheckedListBox1.TabIndex = 64;
            // 
            // EnterExceleratorSettings
            // 
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(CheckedListBox1);
            Controls.Add(chkLoadOnDemand);
            Controls.Add(cmbDisplayValidation);
            Controls.Add(lblDisplayValidation);
            Controls.Add(cmbExit);
            Controls.Add(_cmdSave);
            Controls.Add(cmbDisplayDesigner);
            Controls.Add(lblDisplayDesigner);
            Margin = new Padding(0);
            Name = "EnterExceleratorSettings";
            Size = new Size(383, 455);
            ResumeLayout(false);
            PerformLayout();
        }

        internal ComboBox cmbDisplayDesigner;

        public ComboBox DisplayDesigner
        {
            get
            {
                return cmbDisplayDesigner;
            }
        }

        internal Label lblDisplayDesigner;
        internal Button cmbExit;
        private Button _cmdSave;

        public virtual Button cmdSave
        {
            // Synchronized accessors lock on this instance, so the get and the handler swap in the
            // set do not interleave across threads.
            [MethodImpl(MethodImplOptions.Synchronized)]
            get
            {
                return _cmdSave;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // Moves the Click subscription from the old button to the new one, so only the
                // current button raises Save.
                if (_cmdSave != null)
                {
                    _cmdSave.Click -= cmdSave_Click;
                }

                _cmdSave = value;
                if (_cmdSave != null)
                {
                    _cmdSave.Click += cmdSave_Click;
                }
            }
        }

        internal ComboBox cmbDisplayValidation;

        public ComboBox DisplayValidation
        {
            get
            {
                return cmbDisplayValidation;
            }
        }

        internal Label lblDisplayValidation;
        internal CheckBox chkLoadOnDemand;

        public CheckBox LoadOnDemand
        {
            get
            {
                return chkLoadOnDemand;
            }
        }

        internal CheckedListBox CheckedListBox1;

        public EnterExceleratorSettings()
        {
            InitializeComponent();
            // Passing the same button through the setter first removes the Click handler added in
            // InitializeComponent and then adds it once. Save therefore fires exactly once per
            // click.
            cmdSave = _cmdSave;
            // Replaces the control name _cmdSave given in InitializeComponent with cmdSave.
            _cmdSave.Name = "cmdSave";
        }

        private void cmdSave_Click(object sender, EventArgs e)
        {
            // A missing callback is ignored rather than raising an error.
            if (OKSelectedHandler != null)
                OKSelectedHandler.Invoke();
        }

        private void cmbExit_Click(object sender, EventArgs e)
        {
            if (CloseEventHandler != null)
                CloseEventHandler.Invoke();
        }
    }
}
