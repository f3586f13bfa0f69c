using System;
using System.Globalization;

namespace TELDEDOR.HostTools.Common.TestControl
{
    /// <summary>
    /// A named value that a test takes, kept as the text the user edits and read back as a
    /// number of its data type (hex types are read as hexadecimal).
    /// </summary>
    public class TestParameter
    {
        public enum eDataType
        {
            TYPE_NONE = 0,
            TYPE_UBYTE = 1,
            TYPE_USHORT = 2,
            TYPE_HEX = 3,
            TYPE_UINT = 4,
            TYPE_SHORT = 5,
            TYPE_INT = 6,
            TYPE_LONG = 7,
            TYPE_ULONG = 8,
            dtUInt32 = 9,
            dtUInt8_HEX = 10,
            dtUInt16_HEX = 11,
            dtUInt32_HEX = 12,
            dtFloat = 13,
            dt_hex64 = 14,
            dt_uint16 = TYPE_USHORT,
            dt_uint32 = dtUInt32,
            dt_double = dtFloat,
            dt_hex = dtUInt32_HEX,
        }

        /// <summary>A parameter whose value is one of allowedValues, chosen from a list.</summary>
        public TestParameter(string name, object value, eDataType type, long[] allowedValues) : this(name, value, type)
        {
            AllowedValues = allowedValues;
        }

        public TestParameter(string name, object value, eDataType type)
        {
            Name = name;
            Type = type;
            Text = IsHex ? string.Format("{0:X}", value) : Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        public string Name { get; }
        public long[] AllowedValues { get; }
        public eDataType Type { get; }

        /// <summary>The value as text, as shown and edited.</summary>
        public string Text { get; set; }

        private bool IsHex
        {
            get
            {
                return Type == eDataType.TYPE_HEX || Type == eDataType.dtUInt8_HEX
                    || Type == eDataType.dtUInt16_HEX || Type == eDataType.dtUInt32_HEX || Type == eDataType.dt_hex64;
            }
        }

        /// <summary>
        /// The value as a whole number; text that does not parse throws FormatException, a number
        /// past 64 bits OverflowException.
        /// </summary>
        public long Value
        {
            get
            {
                string lText = Text.Trim();
                if (IsHex)
                {
                    if (lText.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
                    {
                        lText = lText.Substring(2);
                    }
                    return (long)ulong.Parse(lText, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture);
                }
                if (Type == eDataType.dtFloat)
                {
                    return Convert.ToInt64(ValueDouble);
                }
                return long.Parse(lText, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture);
            }
        }

        /// <summary>The value as 64 bits, for 64-bit hex parameters.</summary>
        public ulong Value64
        {
            get { return unchecked((ulong)Value); }
        }

        public double ValueDouble
        {
            get { return Type == eDataType.dtFloat ? double.Parse(Text.Trim(), CultureInfo.InvariantCulture) : Value; }
        }
    }
}
