using System.Collections.Generic;
using System.Globalization;

namespace TELDEDOR.Hyd.ConfigurationTools
{
    /// <summary>What a key's value is made of.</summary>
    public enum MetadataTypes
    {
        Simple,
        Enum,
        Structure,
        Struct = Structure,
    }

    /// <summary>The element type of a simple key, by the names HtfText and KeyEditor give them.</summary>
    public enum SimpleElementTypes
    {
        Unsigned8,
        Unsigned16,
        Unsigned32,
        Unsigned64,
        Signed8,
        Signed16,
        Signed32,
        Signed64,
        Unicodestring8,
        UInt8 = Unsigned8,
        UInt16 = Unsigned16,
        UInt32 = Unsigned32,
        UInt64 = Unsigned64,
        Int8 = Signed8,
        Int16 = Signed16,
        Int32 = Signed32,
        Int64 = Signed64,
        ByteStream = Unicodestring8,
    }

    public enum AccessRights
    {
        ReadWrite,
        ReadOnly,
    }

    /// <summary>The kinds of non-volatile store on a device.</summary>
    public enum DeviceNvsTypes
    {
        NVS_STORE_TYPE_SMEM,
        NVS_STORE_TYPE_OTP,
        NVS_STORE_TYPE_MTP,
    }

    /// <summary>An index of a table key: an enum, whose values have names, or a plain int.</summary>
    public class TableIndex
    {
        public enum IndexTypeEnum
        {
            Int,
            Enum,
        }

        public string Name { get; set; }
        public IndexTypeEnum Type { get; set; }
        public long Min { get; set; }
        public long Max { get; set; }
        public Dictionary<string, uint> Enums { get; } = new Dictionary<string, uint>();
    }

    /// <summary>A value with the name it is shown by.</summary>
    public class NamedValue<T>
    {
        public NamedValue(string name, T value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; private set; }
        public T Value { get; private set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>A field of a structure key: its own metadata and, for a bit field, its width.</summary>
    public class StructField
    {
        public Metadata MetaData { get; set; }
        public int ElemBitWidth { get; set; }
    }

    /// <summary>The enumerators of an enum key and the fields of a structure key, in order.</summary>
    public class MetadataDetails
    {
        public MetadataDetails()
        {
        }

        /// <summary>Details made for a type of its own, such as an editor's enumerators.</summary>
        public MetadataDetails(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
        public Dictionary<string, int> Enums { get; set; } = new Dictionary<string, int>();
        public List<StructField> StructFields { get; } = new List<StructField>();
    }

    /// <summary>
    /// What a configuration key is: its id (PSID), names, type and range (the length range for a
    /// string or octet string), whether it is an array and of how many elements, and its table
    /// indexes.
    /// </summary>
    public class Metadata
    {
        public int Psid { get; set; }
        public string Name { get; set; }
        public string Label { get; set; }
        public string Description { get; set; }

        /// <summary>The key's object identifier, where it has one.</summary>
        public string Oid { get; set; }
        public MetadataTypes MetadataType { get; set; }
        public SimpleElementTypes SimpleType { get; set; }

        /// <summary>How a value is shown: "hex" or "decimal" for numbers, "unicode_string", "mac_addr" or "octet_string" for strings.</summary>
        public string Format { get; set; }
        public long Min { get; set; }
        public long Max { get; set; }
        public bool IsArray { get; set; }
        public int ArrayMinLength { get; set; }
        public int ArrayMaxLength { get; set; }
        public AccessRights AccessRight { get; set; }
        public MetadataDetails Details { get; } = new MetadataDetails();
        public List<TableIndex> TableIndexes { get; } = new List<TableIndex>();

        public int NumIndexes
        {
            get { return TableIndexes.Count; }
        }

        /// <summary>
        /// The one range rule for numbers, of the typed editor and of the framework: why the
        /// number, shown as shown, is not within Min..Max, or null where it is.
        /// </summary>
        public string RangeError(decimal number, object shown)
        {
            return number < Min || number > Max
                ? string.Format(CultureInfo.InvariantCulture, "{0} is outside {1} .. {2}", shown, Min, Max)
                : null;
        }
    }

    /// <summary>A part of the chip whose keys the configuration holds.</summary>
    public class Subsystem
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public List<Metadata> Keys { get; } = new List<Metadata>();

        public override string ToString()
        {
            return Name;
        }
    }
}
