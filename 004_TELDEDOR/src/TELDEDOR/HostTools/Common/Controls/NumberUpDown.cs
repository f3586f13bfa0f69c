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
    /// signed field; the width sets the hex digits), shown in decimal or hex, with leading zeros up to the field's width when
    /// LeadingZeros is set; Separator, when not '\0', parts the hex digits into groups of four.
    /// </summary>
    public class NumberUpDown : NumericUpDown
    {
        private Radix mRadix = Radix.DEC;
        private char mSeparator;

        public NumberUpDown()
        {
            DecimalPlaces = 0;
        }

        public int FieldWidth { get; set; }

        public bool LeadingZeros { get; set; }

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
                UpdateEditText();
            }
        }

        public char Separator
        {
            get { return mSeparator; }
            set
            {
                mSeparator = value;
                UpdateEditText();
            }
        }

        protected override void UpdateEditText()
        {
            if (mRadix != Radix.HEX)
            {
                base.UpdateEditText();
                return;
            }
            int lDigits = LeadingZeros ? (Math.Abs(FieldWidth) + 3) / 4 : 1;
            string lText = ((ulong)(long)Value).ToString("X" + lDigits, CultureInfo.InvariantCulture);
            if (mSeparator != '\0')
            {
                for (int lIndex = lText.Length - 4; lIndex > 0; lIndex -= 4)
                {
                    lText = lText.Insert(lIndex, mSeparator.ToString());
                }
            }
            Text = lText;
        }

        /// <summary>Reads the typed text back in the radix shown, separators left out.</summary>
        protected override void ValidateEditText()
        {
            if (mRadix == Radix.HEX && UserEdit)
            {
                ulong lValue;
                string lText = mSeparator == '\0' ? Text : Text.Replace(mSeparator.ToString(), string.Empty);
                if (ulong.TryParse(lText, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out lValue))
                {
                    Value = Math.Max(Minimum, Math.Min(Maximum, lValue));
                }
                UserEdit = false;
                UpdateEditText();
                return;
            }
            base.ValidateEditText();
        }
    }
}
