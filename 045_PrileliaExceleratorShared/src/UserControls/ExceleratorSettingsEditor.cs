/*
 * Panel that hosts a property grid over whatever object the host assigns to SelectedObject. Its
 * Save and Close buttons start hidden. Only when the host shows them do clicks reach the
 * OKSelectedHandler or CloseEventHandler callbacks.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Shared.UserControls
{
    [DesignerGenerated()]
    public class ExceleratorSettingsEditor : UserControl
    {
        public delegate void OKSelectedDelegate();
        public delegate void CloseDelegate();

        private System.ComponentModel.IContainer components;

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

        /// <summary>
        /// The grid is anchored on all four sides, so it grows with the panel, while the buttons
        /// stay pinned to the bottom-right corner.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            btnClose = new Button();
            btnClose.Click += new EventHandler(cmbExit_Click);
            btnSave = new Button();
            btnSave.Click += new EventHandler(cmdSave_Click);
            PropGrid = new PropertyGrid();
            SuspendLayout();
            // btnClose
            // 
            btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnClose.Image = My.Resources.Resources.close;
            btnClose.ImageAlign = ContentAlignment.MiddleLeft;
            btnClose.Location = new Point(193, 190);
            btnClose.Name = "btnClose";
            btnClose.Size = new Size(61, 31);
            btnClose.TabIndex = 2;
            btnClose.Text = "Close";
            btnClose.TextImageRelation = TextImageRelation.ImageBeforeText;
            btnClose.UseVisualStyleBackColor = true;
            btnClose.Visible = false;
            // 
            // btnSave
            // 
            btnSave.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnSave.Image = My.Resources.Resources.answer_good16;
            btnSave.ImageAlign = ContentAlignment.MiddleLeft;
            btnSave.Location = new Point(129, 190);
            btnSave.Name = "btnSave";
            btnSave.Size = new Size(61, 31);
            btnSave.TabIndex = 1;
            btnSave.Text = "Save";
            btnSave.TextAlign = ContentAlignment.MiddleRight;
            btnSave.TextImageRelation = TextImageRelation.ImageBeforeText;
            btnSave.UseVisualStyleBackColor = true;
            btnSave.Visible = false;
            // 
            // PropGrid
            // 
            PropGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            PropGrid.Location = new Point(3, 3);
            PropGrid.Name = "PropGrid";
            PropGrid.Size = new Size(270, 218);
            PropGrid.TabIndex = 0;
            // 
            // ExceleratorSettingsEditor
            // 
            AutoScaleDimensions = new SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(btnClose);
            Controls.Add(btnSave);
            Controls.Add(PropGrid);
            Name = "ExceleratorSettingsEditor";
            Size = new Size(276, 224);
            Load += new EventHandler(ExceleratorSettingsEditor_Load);
            ResumeLayout(false);
        }

        public ExceleratorSettingsEditor.CloseDelegate CloseEventHandler { get; set; }

        public ExceleratorSettingsEditor.OKSelectedDelegate OKSelectedHandler { get; set; }

        public List<string> PropertiesToDisplay { get; set; }

        internal Button btnSave;
        internal Button btnClose;
        private PropertyGrid PropGrid;

        public ExceleratorSettingsEditor()
        {
            InitializeComponent();
        }

        private void cmdSave_Click(object sender, EventArgs e)
        {
            if (OKSelectedHandler != null)
                OKSelectedHandler.Invoke();
        }

        private void cmbExit_Click(object sender, EventArgs e)
        {
            if (CloseEventHandler != null)
                CloseEventHandler.Invoke();
        }
        /// <summary>
        /// Passes straight through to the grid, which edits the assigned object in place rather
        /// than a copy.
        /// </summary>
        public object SelectedObject
        {
            get
            {
                return PropGrid.SelectedObject;
            }

            set
            {
                PropGrid.SelectedObject = value;
            }
        }

        private void ExceleratorSettingsEditor_Load(object sender, EventArgs e)
        {
        }
    }
}
