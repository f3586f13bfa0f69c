/*
 * Edits a simple key as free text and turns that text back into a value on every user edit.
 * ShowValue formats mValue as text while mLoading is set, so a loaded value is not validated. Each
 * later change runs ValidateValue, which parses the text by the metadata's type and format and
 * stores the result in mValue only when it is valid. The reason for a failure goes into
 * ValidationErrors and the tooltip.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// The value of a simple key, typed as text: a number (hex with "0x", or decimal) within
    /// Min..Max, a unicode string, or bytes (a MAC address as "01:02:..", an octet string as
    /// "01 02 .."), whose length is within Min..Max. Numbers are ulong, or long when signed;
    /// a unicode string is a string and other strings are byte arrays, as in HtfText.
    /// </summary>
    public class ValueEditorSimple : ValueEditorBase
    {
        private readonly TextBox mText = new TextBox { Width = 260 };

        public ValueEditorSimple()
        {
            mFields.Controls.Add(mText);
            mText.TextChanged += delegate
            {
                // ShowValue writes the text under mLoading, so a loaded value is neither re-parsed
                // nor reported as a change.
                if (!mLoading)
                {
                    ValidateValue();
                    OnValueChanged();
                }
            };
        }

        public override Control EditControl
        {
            get { return mText; }
        }

        public override bool ReadOnly
        {
            set { mText.ReadOnly = value; }
        }

        private bool IsString
        {
            get { return mMetadata.SimpleType == SimpleElementTypes.Unicodestring8; }
        }

        private bool IsSigned
        {
            get { return mMetadata.SimpleType >= SimpleElementTypes.Signed8 && mMetadata.SimpleType <= SimpleElementTypes.Signed64; }
        }

        private string Format
        {
            get { return (mMetadata.Format ?? string.Empty).ToLowerInvariant(); }
        }

        private bool IsHex
        {
            // Signed numbers are shown in hex only when the format is "hex"; unsigned ones are
            // shown in hex unless the format names a decimal form.
            get { return IsSigned ? Format == "hex" : Format != "unsigned_decimal" && Format != "signed_decimal"; }
        }

        protected override void ParseMetadata()
        {
        }

        protected override void ShowValue()
        {
            string lText = string.Empty;
            if (mValue is string)
            {
                lText = (string)mValue;
            }
            else if (mValue is byte[])
            {
                // Each byte prints as two hex digits, joined by ":" for the mac_addr format and by
                // spaces otherwise, so {1, 2, 10} gives "01 02 0A".
                lText = string.Join(Format == "mac_addr" ? ":" : " ", ((byte[])mValue).Select(b => b.ToString("X2", CultureInfo.InvariantCulture)));
            }
            else if (mValue != null)
            {
                lText = IsHex
                    ? "0x" + Convert.ToUInt64(mValue, CultureInfo.InvariantCulture).ToString("X", CultureInfo.InvariantCulture)
                    : Convert.ToString(mValue, CultureInfo.InvariantCulture);
            }
            mText.Text = lText;
        }

        public override bool ValidateValue()
        {
            string lText = mText.Text.Trim();
            string lError = null;
            if (IsString)
            {
                int lLength;
                if (Format == "unicode_string")
                {
                    // Unicode text is kept untrimmed, and its length in chars is checked against
                    // Min..Max.
                    mValue = mText.Text;
                    lLength = mText.Text.Length;
                }
                else
                {
                    // Either separator is accepted whatever the format, so "01:02 0A" parses to
                    // the three bytes {1, 2, 10}. On the first bad byte the loop stops and mValue
                    // keeps its previous value.
                    string[] lBytes = lText.Split(new[] { ' ', ':' }, StringSplitOptions.RemoveEmptyEntries);
                    byte[] lValue = new byte[lBytes.Length];
                    for (int ii = 0; ii < lBytes.Length && lError == null; ii++)
                    {
                        if (!byte.TryParse(lBytes[ii], NumberStyles.HexNumber, CultureInfo.InvariantCulture, out lValue[ii]))
                        {
                            lError = string.Format(CultureInfo.InvariantCulture, "'{0}' is not a hex byte", lBytes[ii]);
                        }
                    }
                    mValue = lError == null ? lValue : mValue;
                    lLength = lBytes.Length;
                }
                if (lError == null && (lLength < mMetadata.Min || lLength > mMetadata.Max))
                {
                    lError = string.Format(CultureInfo.InvariantCulture, "Length {0} is outside {1} .. {2}", lLength, mMetadata.Min, mMetadata.Max);
                }
            }
            else
            {
                bool lHex = lText.StartsWith("0x", StringComparison.OrdinalIgnoreCase);
                ulong lBits;
                long lSigned;
                decimal lNumber;
                // Hex text is parsed as ulong bits and read as a long for a signed type, so
                // "0xFFFFFFFFFFFFFFFF" gives -1. Decimal text is tried as a long first and then as
                // a ulong, so only values above long.MaxValue reach the ulong branch.
                if (lHex && ulong.TryParse(lText.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out lBits))
                {
                    lNumber = IsSigned ? (long)lBits : lBits;
                }
                else if (!lHex && long.TryParse(lText, NumberStyles.Integer, CultureInfo.InvariantCulture, out lSigned))
                {
                    lNumber = lSigned;
                }
                else if (!lHex && ulong.TryParse(lText, NumberStyles.Integer, CultureInfo.InvariantCulture, out lBits))
                {
                    lNumber = lBits;
                }
                else
                {
                    // This number only fills the variable; the range check below is skipped
                    // because an error is already set.
                    lNumber = decimal.MinValue;
                    lError = string.Format(CultureInfo.InvariantCulture, "'{0}' is not a number", lText);
                }
                lError = lError ?? mMetadata.RangeError(lNumber, lText);
                if (lError == null)
                {
                    // mValue changes only when the text parsed and the number lies within the
                    // metadata's range.
                    mValue = IsSigned ? (object)(long)lNumber : (ulong)lNumber;
                }
            }
            // An empty error text leaves only the additional information in the tooltip.
            ValidationErrors = lError == null ? string.Empty : lError + "\r";
            SetToolTip();
            return lError == null;
        }
    }
}
