using System;
using System.Globalization;
using System.Windows.Forms;

namespace TELDEDOR.HostTools.Common.Controls
{
    /// <summary>The base a NumberUpDown shows its number in.</summary>
    public enum Radix
    {
        DEC,
        HEX,
    }

    /// <summary>
    /// An up-down box for a whole number of a field of FieldWidth bits (a negative width is a
    /// signed field), shown in decimal or hex; in hex with LeadingZeros, as many digits as the
    /// field's width takes.
    /// </summary>
    public class NumberUpDown : NumericUpDown
    {
        private Radix mRadix = Radix.DEC;

        public int FieldWidth { get; set; }

        public bool LeadingZeros { get; set; }

        /// <summary>The character between groups of digits; '\0' for none.</summary>
        public char Separator { get; set; }

        public new ulong Increment
        {
            get { return (ulong)base.Increment; }
            set { base.Increment = value; }
        }

        public Radix Radix
        {
            get { return mRadix; }
            set
            {
                mRadix = value;
                Hexadecimal = (value == Radix.HEX);
            }
        }

        protected override void UpdateEditText()
        {
            if (mRadix == Radix.HEX && LeadingZeros && !UserEdit)
            {
                Text = ((ulong)(long)Value).ToString("X" + (Math.Abs(FieldWidth) + 3) / 4, CultureInfo.InvariantCulture);
            }
            else
            {
                base.UpdateEditText();
            }
        }
    }
}
