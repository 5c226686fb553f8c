/*
 * A WinForms dialog that edits a ColumnColoursDTO assigned to ColumnColours before the form loads.
 * On Load, SetControls copies the DTO into the check boxes and colour boxes, and it throws if
 * ColumnColours is still null. The check boxes drive SetEnabled, and each "..." button puts a
 * picked colour into its box's BackColor. Save writes the boxes back as HTML colour strings, while
 * Exit closes the form and leaves the DTO untouched.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.UI.Forms
{
    /// <summary>
    /// Range colours of the designer: whether ranges are coloured, the heading and column colours,
    /// and an alternate column colour. Save writes them to ColumnColours and closes with OK.
    /// </summary>
    public class frmColourPallet : Form
    {
        /// <summary>
        /// The text boxes are read-only because they only display a colour through BackColor. Their
        /// text is never used.
        /// </summary>
        private readonly CheckBox _chkRngColor = new CheckBox { Text = "Colour ranges", AutoSize = true };
        private readonly CheckBox _chkAltRngColor = new CheckBox { Text = "Alternate column colour", AutoSize = true };
        private readonly TextBox _txtHeadColour = new TextBox { ReadOnly = true, Width = 60 };
        private readonly TextBox _txtClmColour = new TextBox { ReadOnly = true, Width = 60 };
        private readonly TextBox _txtAltColour = new TextBox { ReadOnly = true, Width = 60 };

        public frmColourPallet()
        {
            Text = "Range Colours";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
            // The three columns hold label, colour box and pick button. TableLayoutPanel fills
            // cells in the order controls are added, so the order of the Add calls below is the
            // visual layout.
            var layout = new TableLayoutPanel { ColumnCount = 3, AutoSize = true, Padding = new Padding(10) };
            layout.Controls.Add(_chkRngColor);
            // Each check box spans all three columns so that it gets a row of its own.
            layout.SetColumnSpan(_chkRngColor, 3);
            AddColourRow(layout, "Heading colour", _txtHeadColour);
            AddColourRow(layout, "Column colour", _txtClmColour);
            layout.Controls.Add(_chkAltRngColor);
            layout.SetColumnSpan(_chkAltRngColor, 3);
            AddColourRow(layout, "Alternate colour", _txtAltColour);
            var cmdSave = new Button { Text = "Save" };
            // Exit closes the form with Cancel and no save. Setting CancelButton also maps the
            // Escape key to it.
            var cmdExit = new Button { Text = "Exit", DialogResult = DialogResult.Cancel };
            cmdSave.Click += (_, __) => Save();
            layout.Controls.Add(cmdSave);
            layout.Controls.Add(cmdExit);
            Controls.Add(layout);
            CancelButton = cmdExit;
            _chkRngColor.CheckedChanged += (_, __) => SetEnabled();
            _chkAltRngColor.CheckedChanged += (_, __) => SetEnabled();
            // The controls are filled on Load rather than in the constructor because ColumnColours
            // is only assigned after construction.
            Load += (_, __) => SetControls();
        }

        public ColumnColoursDTO ColumnColours { get; set; }

        private void AddColourRow(TableLayoutPanel layout, string caption, TextBox colourBox)
        {
            var pick = new Button { Text = "...", Width = 30 };
            pick.Click += (_, __) =>
            {
                // The picker opens at the box's current colour. Cancelling it leaves the colour as
                // it was.
                using (var dialog = new ColorDialog { Color = colourBox.BackColor })
                {
                    if (dialog.ShowDialog(this) == DialogResult.OK)
                    {
                        colourBox.BackColor = dialog.Color;
                    }
                }
            };
            layout.Controls.Add(new Label { Text = caption, AutoSize = true });
            layout.Controls.Add(colourBox);
            layout.Controls.Add(pick);
        }

        private void SetControls()
        {
            _chkRngColor.Checked = ColumnColours.EnableRangeColour;
            _chkAltRngColor.Checked = ColumnColours.EnableAlternateRangeColour;
            // When range colouring is off, the boxes show white whatever colours are stored.
            _txtHeadColour.BackColor = ColumnColours.EnableRangeColour ? ToColour(ColumnColours.HeadingColour) : Color.White;
            _txtClmColour.BackColor = ColumnColours.EnableRangeColour ? ToColour(ColumnColours.ColumnColour) : Color.White;
            _txtAltColour.BackColor = ColumnColours.EnableRangeColour && ColumnColours.EnableAlternateRangeColour ? ToColour(ColumnColours.AlternateColumnColour) : Color.White;
            SetEnabled();
        }

        private void SetEnabled()
        {
            if (!_chkRngColor.Checked)
            {
                // Clearing the alternate box raises its CheckedChanged event, which runs
                // SetEnabled again.
                _chkAltRngColor.Checked = false;
            }
            _txtHeadColour.Enabled = _txtClmColour.Enabled = _chkAltRngColor.Enabled = _chkRngColor.Checked;
            _txtAltColour.Enabled = _chkAltRngColor.Checked;
        }

        private static Color ToColour(string htmlColour)
        {
            // A blank value gives white. Otherwise FromHtml reads forms such as "#RRGGBB" or a
            // colour name, and it throws on text it cannot read.
            return string.IsNullOrWhiteSpace(htmlColour) ? Color.White : ColorTranslator.FromHtml(htmlColour);
        }

        private void Save()
        {
            ColumnColours.EnableRangeColour = _chkRngColor.Checked;
            ColumnColours.EnableAlternateRangeColour = _chkAltRngColor.Checked;
            // When colouring is off, the stored colour strings are left unchanged, so switching it
            // back on later restores them.
            if (ColumnColours.EnableRangeColour)
            {
                ColumnColours.HeadingColour = ColorTranslator.ToHtml(_txtHeadColour.BackColor);
                ColumnColours.ColumnColour = ColorTranslator.ToHtml(_txtClmColour.BackColor);
                if (ColumnColours.EnableAlternateRangeColour)
                {
                    // The alternate colour is written only when both colouring options are on.
                    ColumnColours.AlternateColumnColour = ColorTranslator.ToHtml(_txtAltColour.BackColor);
                }
            }
            // Setting DialogResult lets the caller that opened the form with ShowDialog see OK.
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
