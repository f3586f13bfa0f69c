using System.Text;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;

namespace TELDEDOR.Hyd.ConfigurationTools
{
    /// <summary>
    /// The layers a key's value can be set in, from the default up to the firmware; a value in a
    /// higher layer overrides those below. Max (also Invalid) stands for no layer.
    /// </summary>
    public enum LayerIndex
    {
        Default = 0,
        Factory = 1,
        Layer2, Layer3, Layer4, Layer5, Layer6, Layer7, Layer8,
        Layer9, Layer10, Layer11, Layer12, Layer13, Layer14,
        Firmware = 15,
        Max = 0xffff,
        Invalid = Max,
    }

    /// <summary>A layer as the editor shows it: its index, name, and the device and store it is kept in.</summary>
    public class Layer
    {
        public LayerIndex Index { get; set; }
        public string Name { get; set; }
        public int DeviceId { get; set; }
        public int StoreId { get; set; }
    }

    public static class MetadataHelpers
    {
        /// <summary>The text of the framework's last error, as MessageHandler.SetErrorMsg left it.</summary>
        public static string LastFrameworkError
        {
            get { return MessageHandler.ErrorMsg ?? string.Empty; }
        }

        /// <summary>The label of a key, or its name when it has none.</summary>
        public static string DisplayName(Metadata metadata)
        {
            return string.IsNullOrEmpty(metadata.Label) ? metadata.Name : metadata.Label;
        }

        /// <summary>A key's metadata as text, one property a line.</summary>
        public static string Dump(Metadata metadata)
        {
            StringBuilder lText = new StringBuilder();
            lText.AppendLine("Name: " + metadata.Name);
            lText.AppendLine("PSID: " + metadata.Psid);
            lText.AppendLine("Type: " + (metadata.MetadataType == MetadataTypes.Simple ? metadata.SimpleType.ToString() : metadata.MetadataType.ToString()));
            if (!string.IsNullOrEmpty(metadata.Format))
            {
                lText.AppendLine("Format: " + metadata.Format);
            }
            lText.AppendLine(string.Format("Range: {0}..{1}", metadata.Min, metadata.Max));
            if (metadata.IsArray)
            {
                lText.AppendLine(string.Format("Array: {0}..{1} elements", metadata.ArrayMinLength, metadata.ArrayMaxLength));
            }
            foreach (TableIndex lIndex in metadata.TableIndexes)
            {
                lText.AppendLine(string.Format("Index: {0} ({1})", lIndex.Name, lIndex.Type));
            }
            lText.AppendLine("Access: " + metadata.AccessRight);
            return lText.ToString();
        }
    }
}
