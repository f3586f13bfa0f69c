using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp
{
    /// <summary>
    /// The configuration framework as ConfigApp uses it: the keys' metadata, read from the
    /// metadata file, and each layer's values and the defaults, kept in a key store file that
    /// lasts between runs, with the key stores made on the device and the store each value is
    /// kept in. Values go in and out as HtfText: GetValue and GetDefault give
    /// "NAME = value", SetValue takes the value alone and deletes on empty text. A value that does
    /// not parse, or holds a number outside its range, is refused, with its reason left as the
    /// framework's last error.
    /// </summary>
    public class FrameworkFacade
    {
        /// <summary>The metadata file shipped beside the program.</summary>
        public const string MetadataFileName = "ConfigKeys.xml";

        private readonly string mStoreFile;
        private const string StoreLine = "store";

        private readonly Dictionary<string, string> mValues = new Dictionary<string, string>();
        private readonly Dictionary<string, int> mValueStores = new Dictionary<string, int>();

        /// <summary>The facade over the shipped metadata and the user's key store.</summary>
        public FrameworkFacade()
            : this(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, MetadataFileName),
                   Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TELDEDOR", "ConfigApp", "keys.store"))
        {
        }

        public FrameworkFacade(string metadataFile, string storeFile)
        {
            mStoreFile = storeFile;
            XmlDocument lDocument = new XmlDocument();
            lDocument.Load(metadataFile);
            foreach (XmlElement lElement in lDocument.DocumentElement.SelectNodes("subsystem"))
            {
                Subsystem lSubsystem = new Subsystem { Id = Number(lElement, "id"), Name = lElement.GetAttribute("name") };
                foreach (XmlElement lKey in lElement.SelectNodes("key"))
                {
                    Metadata lMetadata = ReadKey(lKey);
                    lSubsystem.Keys.Add(lMetadata);
                    if (lKey.HasAttribute("default"))
                    {
                        mValues[Key(lSubsystem, lMetadata.Psid, LayerIndex.Default, null)] = lKey.GetAttribute("default");
                    }
                }
                Subsystems.Add(lSubsystem);
            }
            if (File.Exists(storeFile))
            {
                foreach (string lLine in File.ReadAllLines(storeFile))
                {
                    string[] lParts = lLine.Split('\t');
                    if (lParts[0] == StoreLine && lParts.Length == 5)
                    {
                        Stores.Add(new KeyStore
                        {
                            Id = int.Parse(lParts[1], CultureInfo.InvariantCulture),
                            Location = (DeviceNvsTypes)Enum.Parse(typeof(DeviceNvsTypes), lParts[2]),
                            SizeInBytes = int.Parse(lParts[3], CultureInfo.InvariantCulture),
                            LinkedApplicationId = int.Parse(lParts[4], CultureInfo.InvariantCulture),
                        });
                    }
                    else if (lParts.Length == 3)
                    {
                        mValues[lParts[0]] = Uri.UnescapeDataString(lParts[1]);
                        mValueStores[lParts[0]] = int.Parse(lParts[2], CultureInfo.InvariantCulture);
                    }
                }
            }
        }

        public List<Subsystem> Subsystems { get; } = new List<Subsystem>();

        /// <summary>The key stores made on the device, in the order they were made.</summary>
        public List<KeyStore> Stores { get; } = new List<KeyStore>();

        private static int Number(XmlElement element, string name)
        {
            return element.HasAttribute(name) ? (int)Int64(element, name) : 0;
        }

        private static long Int64(XmlElement element, string name)
        {
            string lText = element.GetAttribute(name);
            return lText.StartsWith("0x", StringComparison.OrdinalIgnoreCase)
                ? (long)ulong.Parse(lText.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
                : long.Parse(lText, CultureInfo.InvariantCulture);
        }

        private static void ReadEnums(XmlElement element, Action<string, int> add)
        {
            foreach (XmlElement lEnum in element.SelectNodes("enum"))
            {
                add(lEnum.GetAttribute("name"), Number(lEnum, "value"));
            }
        }

        /// <summary>A key element: its attributes, then its enumerators, fields and indexes.</summary>
        private static Metadata ReadKey(XmlElement key)
        {
            Metadata lMetadata = new Metadata
            {
                Psid = Number(key, "psid"),
                Name = key.GetAttribute("name"),
                Label = key.GetAttribute("label"),
                Description = key.GetAttribute("description"),
                MetadataType = (MetadataTypes)Enum.Parse(typeof(MetadataTypes), key.GetAttribute("type")),
                Format = key.GetAttribute("format"),
                AccessRight = key.GetAttribute("access") == "ReadOnly" ? AccessRights.ReadOnly : AccessRights.ReadWrite,
            };
            if (key.HasAttribute("simple"))
            {
                lMetadata.SimpleType = (SimpleElementTypes)Enum.Parse(typeof(SimpleElementTypes), key.GetAttribute("simple"));
            }
            lMetadata.Min = key.HasAttribute("min") ? Int64(key, "min") : 0;
            lMetadata.Max = key.HasAttribute("max") ? Int64(key, "max") : 0;
            if (key.HasAttribute("array"))
            {
                string[] lRange = key.GetAttribute("array").Split(new[] { ".." }, StringSplitOptions.None);
                lMetadata.IsArray = true;
                lMetadata.ArrayMinLength = int.Parse(lRange[0], CultureInfo.InvariantCulture);
                lMetadata.ArrayMaxLength = int.Parse(lRange[1], CultureInfo.InvariantCulture);
            }
            ReadEnums(key, lMetadata.Details.Enums.Add);
            foreach (XmlElement lField in key.SelectNodes("field"))
            {
                lMetadata.Details.StructFields.Add(new StructField { MetaData = ReadKey(lField), ElemBitWidth = Number(lField, "bitwidth") });
            }
            foreach (XmlElement lIndexElement in key.SelectNodes("index"))
            {
                TableIndex lIndex = new TableIndex
                {
                    Name = lIndexElement.GetAttribute("name"),
                    Type = lIndexElement.GetAttribute("type") == "Enum" ? TableIndex.IndexTypeEnum.Enum : TableIndex.IndexTypeEnum.Int,
                    Min = lIndexElement.HasAttribute("min") ? Int64(lIndexElement, "min") : 0,
                    Max = lIndexElement.HasAttribute("max") ? Int64(lIndexElement, "max") : 0,
                };
                ReadEnums(lIndexElement, (name, value) => lIndex.Enums.Add(name, (uint)value));
                lMetadata.TableIndexes.Add(lIndex);
            }
            return lMetadata;
        }

        private Metadata Find(Subsystem subsystem, int psid)
        {
            return subsystem.Keys.First(k => k.Psid == psid);
        }

        private static string Key(Subsystem subsystem, int psid, LayerIndex layer, int[] indexes)
        {
            return string.Format(CultureInfo.InvariantCulture, "{0}/{1}/{2}/{3}", subsystem.Id, psid, (int)layer,
                indexes == null ? string.Empty : string.Join(",", indexes));
        }

        private bool Has(Subsystem subsystem, int psid, LayerIndex layer)
        {
            string lPrefix = Key(subsystem, psid, layer, null);
            return mValues.Keys.Any(k => k.StartsWith(lPrefix, StringComparison.Ordinal));
        }

        public bool HasValue(Subsystem subsystem, int psid, int layer)
        {
            return Has(subsystem, psid, (LayerIndex)layer);
        }

        public bool HasDefault(Subsystem subsystem, int psid)
        {
            return Has(subsystem, psid, LayerIndex.Default);
        }

        /// <summary>"NAME = value" for the indexes, or empty text where the layer has none.</summary>
        public string GetValue(Subsystem subsystem, int psid, int[] indexes, int layer)
        {
            string lValue;
            if (!mValues.TryGetValue(Key(subsystem, psid, (LayerIndex)layer, indexes), out lValue)
                && !mValues.TryGetValue(Key(subsystem, psid, (LayerIndex)layer, null), out lValue))
            {
                return string.Empty;
            }
            return Find(subsystem, psid).Name + " = " + lValue;
        }

        public string GetDefault(Subsystem subsystem, int psid, int[] indexes)
        {
            return GetValue(subsystem, psid, indexes, (int)LayerIndex.Default);
        }

        /// <summary>
        /// Sets the value of the key at the indexes in a layer, kept in the device's store, and
        /// writes the key store; empty text deletes the value.
        /// </summary>
        public bool SetValue(Subsystem subsystem, int psid, int[] indexes, int device, int store, int layer, string htfText)
        {
            Metadata lMetadata = Find(subsystem, psid);
            string lKey = Key(subsystem, psid, (LayerIndex)layer, indexes);
            if (string.IsNullOrEmpty(htfText))
            {
                mValues.Remove(lKey);
                mValueStores.Remove(lKey);
            }
            else
            {
                KeyValuePair<string, object> lParsed;
                string lError = null;
                if (!new HtfText(lMetadata).Deserialize(lMetadata.Name + " = " + htfText, out lParsed))
                {
                    Exception lReason = lParsed.Value as Exception;
                    lError = lReason != null ? lReason.Message : "\"" + htfText + "\" is not a valid value";
                }
                lError = lError ?? RangeError(lMetadata, lParsed.Value);
                if (lError != null)
                {
                    MessageHandler.SetErrorMsg(0, lMetadata.Name + ": " + lError);
                    return false;
                }
                mValues[lKey] = htfText;
                mValueStores[lKey] = store;
            }
            Save();
            return true;
        }

        /// <summary>
        /// Why a parsed value breaks its key's range: an array's length outside its
        /// ArrayMinLength..ArrayMaxLength, or a number, or an array element's or a structure
        /// field's number, outside its Min..Max; null where none is.
        /// </summary>
        private static string RangeError(Metadata metadata, object value)
        {
            object[] lElements = value as object[];
            Dictionary<string, object> lFields = value as Dictionary<string, object>;
            if (lElements != null)
            {
                if (lElements.Length < metadata.ArrayMinLength || lElements.Length > metadata.ArrayMaxLength)
                {
                    return string.Format(CultureInfo.InvariantCulture, "Length {0} is outside {1} .. {2}", lElements.Length, metadata.ArrayMinLength, metadata.ArrayMaxLength);
                }
                return lElements.Select(e => RangeError(metadata, ((KeyValuePair<string, object>)e).Value)).FirstOrDefault(e => e != null);
            }
            if (lFields != null)
            {
                return metadata.Details.StructFields.Select(f => RangeError(f.MetaData, lFields[f.MetaData.Name])).FirstOrDefault(e => e != null);
            }
            return metadata.MetadataType == MetadataTypes.Simple && (value is ulong || value is long)
                ? metadata.RangeError(Convert.ToDecimal(value, CultureInfo.InvariantCulture), value)
                : null;
        }

        /// <summary>Makes a key store at the location on the device, and writes the key store file.</summary>
        public void CreateStore(DeviceNvsTypes location, int storeId, int sizeInBytes, int linkedApplicationId)
        {
            Stores.Add(new KeyStore { Location = location, Id = storeId, SizeInBytes = sizeInBytes, LinkedApplicationId = linkedApplicationId });
            Save();
        }

        /// <summary>The stores, then each value with the store it is kept in.</summary>
        private void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(mStoreFile));
            File.WriteAllLines(mStoreFile,
                Stores.Select(s => string.Join("\t", StoreLine, s.Id, s.Location, s.SizeInBytes, s.LinkedApplicationId))
                .Concat(mValues.Select(v => v.Key + "\t" + Uri.EscapeDataString(v.Value) + "\t" + (mValueStores.ContainsKey(v.Key) ? mValueStores[v.Key] : 0))));
        }
    }

    /// <summary>A store on the device that keeps configuration values: where it is, its id and size, and the application it serves (0 for none).</summary>
    public class KeyStore
    {
        public DeviceNvsTypes Location { get; set; }
        public int Id { get; set; }
        public int SizeInBytes { get; set; }
        public int LinkedApplicationId { get; set; }
    }
}
