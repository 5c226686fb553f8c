// Stand-in for ComponentOne's C1.Win.C1Input.C1NumericEdit (not to be had): a framework TextBox
// that takes only a number. Value is the number in the box (DBNull when it is empty or not a
// number); setting Value writes it into the box.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public partial class C1NumericEdit : TextBox, ISupportInitialize
    {
        public C1NumericEdit()
        {
            Text = "0";
            TextAlign = HorizontalAlignment.Right;
        }

        public object Value
        {
            get
            {
                decimal number;
                return decimal.TryParse(Text, NumberStyles.Number, CultureInfo.CurrentCulture, out number) ? (object)number : DBNull.Value;
            }
            set { Text = value == null || value is DBNull ? string.Empty : Convert.ToString(value, CultureInfo.CurrentCulture); }
        }

        public Padding ImagePadding { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>Lets through digits, the sign, the decimal and group separators and editing keys.</summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            var format = CultureInfo.CurrentCulture.NumberFormat;
            var key = e.KeyChar.ToString();
            if (!char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar) && key != format.NegativeSign &&
                key != format.NumberDecimalSeparator && key != format.NumberGroupSeparator)
                e.Handled = true;
            base.OnKeyPress(e);
        }
    }
}
