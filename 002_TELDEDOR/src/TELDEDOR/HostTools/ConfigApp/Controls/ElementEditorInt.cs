using System;
using System.Globalization;
using System.Windows.Forms;
using TELDEDOR.HostTools.Common.Controls;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// A number element, kept within its metadata's range, in hex where the metadata's format is
    /// hex. Its value is a ulong, or a long for a signed type.
    /// </summary>
    public class ElementEditorInt : ElementEditorBase
    {
        private readonly NumberUpDown mNumber = new NumberUpDown { LeadingZeros = true };
        private bool mSigned;

        public ElementEditorInt()
        {
            Controls.Add(mNumber);
            mNumber.ValueChanged += delegate { OnValueChanged(); };
        }

        public int FieldWidth
        {
            get { return mNumber.FieldWidth; }
            set { mNumber.FieldWidth = value; }
        }

        public override Control EditControl
        {
            get { return mNumber; }
        }

        public override string AdditionalInformation
        {
            get { return string.Format(CultureInfo.InvariantCulture, "Valid range is {0} .. {1}", mNumber.Minimum, mNumber.Maximum); }
        }

        public override Metadata Metadata
        {
            set
            {
                mSigned = value.SimpleType >= SimpleElementTypes.Signed8 && value.SimpleType <= SimpleElementTypes.Signed64;
                mNumber.Minimum = value.Min;
                mNumber.Maximum = value.Max;
                mNumber.Radix = string.Equals(value.Format, "hex", StringComparison.OrdinalIgnoreCase) ? Radix.HEX : Radix.DEC;
                SetToolTip();
            }
        }

        /// <summary>No value shows the minimum; a value outside the range shows the nearest limit.</summary>
        public override object Value
        {
            get { return mSigned ? (object)(long)mNumber.Value : (ulong)mNumber.Value; }
            set
            {
                mLoading = true;
                decimal lValue = value == null ? mNumber.Minimum : Convert.ToDecimal(value, CultureInfo.InvariantCulture);
                mNumber.Value = Math.Max(mNumber.Minimum, Math.Min(mNumber.Maximum, lValue));
                mLoading = false;
            }
        }
    }
}
