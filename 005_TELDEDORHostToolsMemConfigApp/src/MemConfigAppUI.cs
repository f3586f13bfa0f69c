/*
 * Runs a Windows Forms dialog that edits a project's memory stores and BLE heap settings, then
 * saves them as a stores file, a generated heap_config.h and heap_config.c, and edits to the
 * project's XIP file. On first show, SelectProject asks for the XIP file. ParseXipFile then finds
 * the stores file name inside it. ParseStoreFile loads the stores into both mStoreList and the
 * tblStore tree, and ParseHeapHeaderFile pushes saved heap values into the numeric controls, whose
 * change handlers copy them into the m-prefixed fields. Those fields and mStoreList are the shared
 * state that the Update methods draw as usage bars and the Populate and WriteTo methods serialize.
 * Apply writes all four files; OK writes them, then checks for a CONF store and the memory totals,
 * and offers a record-store key for the clipboard.
 */
using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.HostTools.Common.Util;
using TELDEDOR.HostTools.Common.Dialogs;

using DevComponents.AdvTree;

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using QHT = TELDEDOR.HostTools.Common.Util.Registry;

namespace TELDEDOR.HostTools.MemConfigApp
{
    /// <summary>
    /// The whole editor is this one form: fields hold the store list and heap settings, the
    /// controls mirror them, and most change handlers set mPageEdited and call UpdateStoreTab or
    /// UpdateMemoryTab to redraw usage.
    /// </summary>
    public class MemConfigAppUI : System.Windows.Forms.Form
    {
        /// <summary>
        /// Member names are written as text into the store table and the stores file and read back
        /// with Enum.Parse, so renaming one stops files already saved from loading.
        /// </summary>
        public enum MemoryType : int
        {
            /// <summary>
            /// Stores here are rounded up to 4096-byte erase sectors, or 8192 when the OTA box is
            /// ticked, and their total is checked against the selected flash capacity.
            /// </summary>
            FLASH,
            /// <summary>
            /// Rounded to 8 bytes and capped in total by MAX_MEMORY_BYTES_OTP; deleting a store of
            /// this kind asks for confirmation first.
            /// </summary>
            OTP,
            /// <summary>
            /// Rounded to 4 bytes and capped by MAX_MEMORY_BYTES_MTP; an MTP store of type CONF is
            /// what RecordStoreKeyMessage builds its key from.
            /// </summary>
            MTP
        }

        /// <summary>
        /// Also round-tripped by name through the table and Enum.Parse; ok_Click requires at least
        /// one CONF store, and ValidateStore reserves id 1 for APP.
        /// </summary>
        public enum StoreType : int
        {
            /// <summary>
            /// FLASH stores of this type are summed by ValidateStore to enforce the rule that a new
            /// one must start below 240 KB.
            /// </summary>
            APP,
            CONF,
            USER
        }

        /// <summary>
        /// Description strings fill cmbBoxChipType and are written after '# Chip Type:' in the
        /// stores file; GetEnumFromDescription maps them back, so each must stay unique and
        /// unchanged.
        /// </summary>
        public enum ChipType : int
        {
            [Description("CSR 1020")]
            CHIP_TYPE_CSR_1020,
            [Description("CSR 1021")]
            CHIP_TYPE_CSR_1021,
            [Description("CSR 1024")]
            CHIP_TYPE_CSR_1024,
            [Description("CSR 1025")]
            CHIP_TYPE_CSR_1025,
            /// <summary>
            /// The last chip type: UpdateStoreTab disables the MTP bar for it, and
            /// UpdateProgressBarMemoryDetails blanks MTP usage instead of checking it.
            /// </summary>
            [Description("CSR B31024 Auto")]
            CHIP_TYPE_CSR_B31024
        }

        /// <summary>
        /// Only the descriptions are used: they fill cmbBoxDataRam, are written into a comment in
        /// heap_config.h and matched when that file is read back.
        /// </summary>
        private enum DataRam : int
        {
            /// <summary>
            /// dataRamComboBox_SelectedIndexChanged compares against this exact text as a literal,
            /// so a change here must be made there too.
            /// </summary>
            [Description("Single Bank (16KB)")]
            DATA_RAM_SINGLE_BANK,
            [Description("Data Ram (small)")]
            DATA_RAM_SMALL
        }

        /// <summary>
        /// One row of the store table; being a struct, it reaches methods as a copy, so
        /// AddStoreToList's size rounding affects only the copy it stores in mStoreList.
        /// </summary>
        public struct StoreDetails
        {
            public MemoryType mMemType;
            public StoreType mStoreType;
            /// <summary>
            /// Checked against MIN_STORE_ID..MAX_STORE_ID and for uniqueness in ValidateStore;
            /// DeleteStoreFromList removes entries by this value.
            /// </summary>
            public int mStoreId;
            /// <summary>
            /// Bytes, rounded up to the erase unit of mMemType by AddStoreToList before the store
            /// is listed.
            /// </summary>
            public int mStoreSize;
            /// <summary>
            /// Shown as True or False in the table and written as Yes or No to the stores file.
            /// </summary>
            public bool mCached;
            /// <summary>
            /// Content file shown in the last column and as the row tooltip; may be empty.
            /// </summary>
            public string mFilePath;
        }

        /// <summary>
        /// size is the flash capacity in bytes and becomes mMaxMemoryBytesFlash; sector is
        /// multiplied by 1024 in RecordStoreKeyMessage, so it counts kilobytes.
        /// </summary>
        public struct SizeAndSectorPair
        {
            public int size;
            public int sector;
        };

        /// <summary>
        /// Win32 call used by ExtendSystemMenu to get the window's system menu; bRevert false
        /// returns the menu for modification rather than resetting it.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr GetSystemMenu(IntPtr hWnd, bool bRevert);

        /// <summary>
        /// Appends an item or separator to that menu; the item id comes back as WParam of
        /// WM_SYSCOMMAND when the item is chosen.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool AppendMenu(IntPtr hMenu, int uFlags,
            int uIDNewItem, string lpNewItem);

        /// <summary>
        /// Store id range enforced by ValidateStore, which further limits id 1 to APP stores.
        /// </summary>
        public const int MIN_STORE_ID = 1;
        public const int MAX_STORE_ID = 32767;
        /// <summary>
        /// Store size range in bytes, checked by ValidateStore on the unrounded value the store
        /// editor returns.
        /// </summary>
        public const int MIN_STORE_SIZE = 14;
        public const int MAX_STORE_SIZE = 67104768;
        /// <summary>
        /// These flash names are keys of flashDetail, items of cmbBoxFlashSize and cases in
        /// UpdateStoreTab's label switch; they are also written to the stores file, so changing one
        /// stops older files from matching.
        /// </summary>
        public const string NO_FLASH_TYPE = "No Flash";
        public const string W25Q20CL_FLASH_TYPE = "Winbond W25Q20CL";
        public const string W25Q16BV_FLASH_TYPE = "Winbond W25Q16BV";
        public const string AT25X021A_FLASH_TYPE = "Adesto AT25X021A";
        public const string SST25VF020B_FLASH_TYPE = "Microchip SST25VF020B";
        public const string MX25R2035F_FLASH_TYPE = "Macronix MX25R2035F";
        public const string EN25F20A_FLASH_TYPE = "Eon EN25F20A";
        public const string GD25Q20C_FLASH_TYPE = "Giga Device GD25Q20C";

        private const int BYTES_PER_MEGABIT = 131072; // 2^20 bits = (2^20)bits/8 = (2^17)bytes
        /// <summary>
        /// Default stores file name, used when the XIP file has no custom_store_config property.
        /// </summary>
        private const string CUSTOM_STORES_FILE = "custom.stores";
        /// <summary>
        /// The generated files are written next to the XIP file and registered in it by
        /// WriteToXipFile.
        /// </summary>
        private const string HEAP_CONFIG_HEADER_FILE = "heap_config.h";
        private const string HEAP_CONFIG_C_FILE = "heap_config.c";
        private const string STR_XipFileDialogFilter = "XIP files (*.xip)|*.xip";
        /// <summary>
        /// Settings value name holding the last chosen XIP path, used to pick the open dialog's
        /// starting folder.
        /// </summary>
        private const string STR_XipInputPath = "XipPath";
        private const int MAX_MEMORY_BYTES_CODE_RAM = 65536;
        /// <summary>
        /// Total byte limits per memory, checked by ValidateMemorySize and drawn by
        /// UpdateProgressBarMemoryDetails; flash uses mMaxMemoryBytesFlash instead.
        /// </summary>
        private const int MAX_MEMORY_BYTES_OTP = 65536;
        private const int MAX_MEMORY_BYTES_MTP = 256;
        /// <summary>
        /// Standard Win32 message and menu flag values for the system-menu About entry;
        /// SYSMENU_ABOUT_ID is the id WndProc listens for.
        /// </summary>
        private const int WM_SYSCOMMAND = 0x0112;
        private const int MF_STRING = 0x0000;
        private const int MF_SEPARATOR = 0x0800;
        private const int SYSMENU_ABOUT_ID = 0x1;

        /// <summary>
        /// Static, so shared by every instance of the form; set from the chip combo and written out
        /// as the '# Chip Type:' line.
        /// </summary>
        public static MemConfigAppUI.ChipType mChipType;
        /// <summary>
        /// Selected flash name, null until a flash is chosen; ParseStoreFile picks a default when
        /// it is still empty after loading.
        /// </summary>
        public static string mFlashType;
        /// <summary>
        /// Maps a flash name to its capacity and sector; its insertion order is the item order of
        /// cmbBoxFlashSize. Example: a 262144-byte part shows as 2 MBits in ConvertToDisplayFmt.
        /// </summary>
        public static Dictionary<string, SizeAndSectorPair> flashDetail = new Dictionary<string, SizeAndSectorPair>
        {
            {NO_FLASH_TYPE , new SizeAndSectorPair{size = 0, sector = 0}},
            {W25Q20CL_FLASH_TYPE,   new SizeAndSectorPair{size = 262144, sector = 4}},
            {W25Q16BV_FLASH_TYPE,   new SizeAndSectorPair{size = 2097152, sector = 4}},
            {AT25X021A_FLASH_TYPE,  new SizeAndSectorPair{size = 262144, sector = 4}},
            {SST25VF020B_FLASH_TYPE,new SizeAndSectorPair{size = 262144, sector = 4}},
            {MX25R2035F_FLASH_TYPE, new SizeAndSectorPair{size = 262144, sector = 4}},
            {EN25F20A_FLASH_TYPE,   new SizeAndSectorPair{size = 262144, sector = 4}},
            {GD25Q20C_FLASH_TYPE,   new SizeAndSectorPair{size = 262144, sector = 4}},
        };

        /// <summary>
        /// Line buffers cleared and rebuilt by PopulateHeapConfigHeader and PopulateHeapConfigC
        /// before each write.
        /// </summary>
        private List<string> mHeapConfigHeader;
        private List<string> mHeapConfigC;
        /// <summary>
        /// Store model used for totals and validation; tblStore holds the same rows, and it is the
        /// tree's order, not this list's, that WriteToStoreFile saves.
        /// </summary>
        private List<StoreDetails> mStoreList;
        /// <summary>
        /// Settings store that remembers the last XIP path between runs.
        /// </summary>
        private readonly Registry mRegistry = new Registry();
        /// <summary>
        /// Full path of the XIP file; every other file read or written lives in its folder.
        /// </summary>
        private string mProjectFile;
        /// <summary>
        /// Stores file name relative to the XIP folder, taken from its custom_store_config property
        /// or CUSTOM_STORES_FILE.
        /// </summary>
        private string mCustomStoresFile;
        /// <summary>
        /// Heap settings mirrored from the Memory tab controls and emitted as defines in
        /// heap_config.h; an mMaxCOC of 0 also cuts the generated pool arrays to one entry.
        /// </summary>
        private short mMaxMtu;
        private short mMaxWhiteListEnt;
        private short mMaxCOC;
        private short mHeapExtSize;
        private int mMpsSize;
        /// <summary>
        /// True only when single-bank Data RAM is selected; it enables HeapExtend in the C file,
        /// the data_ram XIP property and the 16384-byte RAM budget.
        /// </summary>
        private bool mDataRam;
        /// <summary>
        /// Capacity of the selected flash in bytes, replaced from flashDetail whenever the flash
        /// combo changes.
        /// </summary>
        private int mMaxMemoryBytesFlash = 262144;
        /// <summary>
        /// Set by edits and cleared by Apply; UpdateStoreTab uses it to enable or disable the Apply
        /// button.
        /// </summary>
        private bool mPageEdited;
        private ToolTip mToolTip;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TabControl tabMainForm;
        private System.Windows.Forms.TabPage tabStore;
        private System.Windows.Forms.TabPage tabMemory;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.ProgressBar barAppRamProgress;
        private System.Windows.Forms.Label lblMaxConnOriChannels;
        private System.Windows.Forms.Label lblMaxWhiteList;
        private System.Windows.Forms.Label lblMaxMtu;
        private System.Windows.Forms.Label lblAppRam;
        private System.Windows.Forms.Label lblCramSize;
        private System.Windows.Forms.GroupBox grpBoxMemory;
        private System.Windows.Forms.Label lblAppRamSize;
        private System.Windows.Forms.ToolStripMenuItem menuItemHelpAbout;
        private System.Windows.Forms.ComboBox cmbBoxDataRam;
        private System.Windows.Forms.Label lblDataRam;
        private System.Windows.Forms.NumericUpDown numUpDownMaxMtu;
        private System.Windows.Forms.NumericUpDown numUpDownHeapExtSize;
        private System.Windows.Forms.NumericUpDown numUpDownMaxConnChannels;
        private System.Windows.Forms.NumericUpDown numUpDownWhiteList;
        private System.Windows.Forms.GroupBox grpBoxStores;
        private System.Windows.Forms.Label lblChipType;
        private System.Windows.Forms.ComboBox cmbBoxChipType;
        private System.Windows.Forms.Label lblFlashSizeAndSector;
        private System.Windows.Forms.CheckBox chkBoxOtau;
        private System.Windows.Forms.GroupBox grpBoxMemDetails;
        private System.Windows.Forms.Label lblFlashSize;
        private System.Windows.Forms.Label lblMtpSize;
        private System.Windows.Forms.Label lblOtpSize;
        private System.Windows.Forms.Label lblMtp;
        private System.Windows.Forms.Label lblFlash;
        private System.Windows.Forms.Label lblOtp;
        private System.Windows.Forms.ProgressBar barFlashProgress;
        private System.Windows.Forms.ProgressBar barMtpProgress;
        private System.Windows.Forms.ProgressBar barOtpProgress;
        private AdvTree tblStore;
        private DevComponents.AdvTree.ColumnHeader columnTblStoreMemory;
        private DevComponents.AdvTree.ColumnHeader columnTblStoreType;
        private DevComponents.AdvTree.ColumnHeader columnTblStoreId;
        private DevComponents.AdvTree.ColumnHeader columnTblStoreSize;
        private DevComponents.AdvTree.ColumnHeader columnTblStoreCached;
        private DevComponents.AdvTree.ColumnHeader columnTblStoreContents;
        private NodeConnector tblStoreNodeConnector;
        private DevComponents.DotNetBar.ElementStyle tblStoreElementStyle;
        private System.Windows.Forms.Label lblFlashDetails;
        private System.Windows.Forms.ComboBox cmbBoxFlashSize;
        private System.Windows.Forms.Button btnAddrow;
        private System.Windows.Forms.Button btnDeleteRow;
        private System.Windows.Forms.Label lblMpsSize;
        private System.Windows.Forms.NumericUpDown numUpDownMpsSize;

        /// <summary>
        /// Order matters: controls must exist before the system menu reads this.Text and Handle,
        /// and SetDefaults must create the lists before the Update calls walk mStoreList. Loading a
        /// project waits for the Shown event.
        /// </summary>
        public MemConfigAppUI()
        {
            MessageHandler.DebugEntry();
            InitializeComponent();
            ExtendSystemMenu();
            SetDefaults();
            UpdateProgressBarMemoryDetails();
            UpdateMemoryTab();
            UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Adds a separator and an "About &lt;title&gt;..." entry with id SYSMENU_ABOUT_ID to the
        /// window's system menu; reading Handle creates the window handle if it does not exist yet.
        /// </summary>
        private void ExtendSystemMenu()
        {
            MessageHandler.DebugEntry();
            string systemMenuAbout = "&About " + this.Text + "...";
            IntPtr hSysMenu = GetSystemMenu(this.Handle, false);
            AppendMenu(hSysMenu, MF_SEPARATOR, 0, string.Empty);
            AppendMenu(hSysMenu, MF_STRING, SYSMENU_ABOUT_ID, systemMenuAbout);
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// The base form handles every message first; the About box opens only for a system command
        /// whose id matches the entry ExtendSystemMenu added.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            if (m.Msg == WM_SYSCOMMAND && (int)m.WParam == SYSMENU_ABOUT_ID)
            {
                ShowAboutBox();
            }
        }

        /// <summary>
        /// Shows the About dialog modally and disposes it when it closes.
        /// </summary>
        private void ShowAboutBox()
        {
            MessageHandler.DebugEntry();
            using (AboutDialog dlgAbout = new AboutDialog())
            {
                dlgAbout.ShowDialog();
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Rounds the size to the memory's erase unit, then adds the store to mStoreList and a
        /// matching row to tblStore. Cells follow the columns Memory, Type, Id, Size, Cached,
        /// Contents, and other methods read them back by index (0 and 1 for memory and type, 2 for
        /// id, 3 for size, 5 for contents), so this order must not change.
        /// </summary>
        private void AddStoreToList(StoreDetails aStore)
        {
            MessageHandler.DebugEntry();
            // The rounded size is what both the list and the row show; for example a 100-byte
            // FLASH store becomes 4096.
            aStore.mStoreSize = CalculateStoreAlignment(aStore.mStoreSize, aStore.mMemType);
            mStoreList.Add(aStore);
            Node newRow = new Node(aStore.mMemType.ToString());
            newRow.Cells.Add(new Cell(aStore.mStoreType.ToString()));
            newRow.Cells.Add(new Cell(Convert.ToString(aStore.mStoreId)));
            newRow.Cells.Add(new Cell(Convert.ToString(aStore.mStoreSize)));
            newRow.Cells.Add(new Cell(Convert.ToString(aStore.mCached)));
            newRow.Cells.Add(new Cell(Convert.ToString(aStore.mFilePath)));
            this.tblStore.GridRowLines = true;
            this.tblStore.Nodes.Add(newRow);
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Rounds up to a whole multiple of the erase unit: 4 for MTP, 8 for OTP or any other type,
        /// and for FLASH 4096, or 8192 when the OTA box is ticked. Sizes already aligned, including
        /// 0, are returned unchanged.
        /// </summary>
        private int CalculateStoreAlignment(int aStoreSize, MemoryType aMemType)
        {
            MessageHandler.DebugEntry();
            int alignedSize = aStoreSize;
            ushort bytesPerSector;

            // Erase sector alignment
            switch (aMemType)
            {
                case MemoryType.MTP:
                    bytesPerSector = 4;
                    break;
                case MemoryType.FLASH:
                    // The checkbox is read at the moment a store is added, so toggling it later
                    // does not re-round stores already listed.
                    if (this.chkBoxOtau.Checked)
                    {
                        bytesPerSector = 8192;
                    }
                    else
                    {
                        bytesPerSector = 4096;
                    }
                    break;
                case MemoryType.OTP:
                default:
                    bytesPerSector = 8;
                    break;
            }
            // Example: 14 bytes of MTP gives 14 % 4 = 2, so 14 + (4 - 2) = 16; 8192 bytes of FLASH
            // without OTA is already aligned and kept.
            if (aStoreSize % bytesPerSector != 0)
            {
                alignedSize = aStoreSize + (bytesPerSector - aStoreSize % bytesPerSector);
            }

            MessageHandler.DebugExit(alignedSize);
            return alignedSize;
        }

        /// <summary>
        /// Chooses the unit by the size in bits and truncates to whole units: 100 bytes is 800 bits
        /// and stays "100 Bytes"; 65536 bytes is 524288 bits, shown as "512 KBits"; 262144 bytes is
        /// 2097152 bits, shown as "2 MBits".
        /// </summary>
        private static string ConvertToDisplayFmt(int aByteCount)
        {
            int bitCount = aByteCount * 8;
            if (bitCount < 1024) //Binary Kilo (1024)
            {
                return aByteCount.ToString() + " Bytes";
            }
            else if (bitCount < 1048576) // Binary Mega (2^20)
            {
                int numKBits = bitCount / 1024;
                return numKBits.ToString() + " KBits";
            }
            else
            {
                int numMBits = (bitCount / 1048576);
                return numMBits.ToString() + " MBits";
            }
        }

        /// <summary>
        /// Removes every entry in mStoreList with the given id; stepping i back after RemoveAt
        /// keeps the element that shifts into slot i from being skipped. The caller removes the
        /// tree row itself.
        /// </summary>
        private void DeleteStoreFromList(short aStoreId)
        {
            MessageHandler.DebugEntry();
            for (int i = 0; i < mStoreList.Count; i++)
            {
                if (mStoreList[i].mStoreId == aStoreId)
                {
                    MessageHandler.DebugBasicFormat("Deleting Store with Id: {0}", aStoreId);
                    mStoreList.RemoveAt(i);
                    --i;
                }
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Reflects over T's fields for the one whose Description attribute equals the text and
        /// returns its constant; with no match it returns default(T), the zero-valued first member.
        /// The query runs twice, once to test for a match and once to read it, and SingleOrDefault
        /// throws if two fields share a description.
        /// </summary>
        public static T GetEnumFromDescription<T>(string aDescription)
        {
            MessageHandler.DebugEntry();
            Type type = typeof(T);
            // A non-enum T is only logged; the lookup below still runs.
            if (!type.IsEnum)
            {
                MessageHandler.DebugBasicFormat("Unhandled enum type");
            }
            T enumValue = (from field in type.GetFields()
                           from attribute in field.GetCustomAttributes(typeof(DescriptionAttribute), false)
                           select new { Field = field, Att = attribute })
                                 .Where(a => ((DescriptionAttribute)a.Att).Description == aDescription)
                                 .SingleOrDefault() == null ? default(T) : (T)(from field in type.GetFields()
                                                                               from attribute in field.GetCustomAttributes(typeof(DescriptionAttribute), false)
                                                                               select new { Field = field, Att = attribute })
                                .Where(a => ((DescriptionAttribute)a.Att).Description == aDescription)
                                .Single().Field.GetRawConstantValue();
            MessageHandler.DebugExit(enumValue);
            return enumValue;
        }

        /// <summary>
        /// Returns the member's Description text, or its name when it has none; used both to fill
        /// combos and to write descriptions into generated files.
        /// </summary>
        public static string GetDescriptionFromEnum(System.Enum aEnumValue)
        {
            MessageHandler.DebugEntry();
            string description = "";
            DescriptionAttribute[] attributes =
                              (DescriptionAttribute[])aEnumValue.GetType().GetField(
                              aEnumValue.ToString()).GetCustomAttributes(
                              typeof(DescriptionAttribute), false);
            if (attributes != null && attributes.Length > 0)
            {
                description = attributes[0].Description;
            }
            else
            {
                description = aEnumValue.ToString();
            }
            MessageHandler.DebugExit(description);
            return description;
        }

        /// <summary>
        /// Shows an error box titled with the assembly title; with aAbort it closes the form and
        /// ends the process with exit code 1, so code after an aborting call does not run.
        /// </summary>
        public void MemConfigAppError(string aErrorMsg, bool aAbort)
        {
            MessageBox.Show(aErrorMsg, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            if (aAbort)
            {
                Close();
                Environment.Exit(1);
            }
        }

        /// <summary>
        /// Sets the Memory tab controls to the current field values, then overrides them from
        /// heap_config.h in the XIP folder if that file exists. Setting a control's Value raises
        /// its ValueChanged handler, which copies the value back into the matching field and
        /// recomputes RAM usage.
        /// </summary>
        private void ParseHeapHeaderFile()
        {
            MessageHandler.DebugEntry();
            this.numUpDownMaxMtu.Value = mMaxMtu;
            this.numUpDownWhiteList.Value = mMaxWhiteListEnt;
            this.numUpDownMaxConnChannels.Value = mMaxCOC;
            this.numUpDownMpsSize.Value = mMpsSize;
            this.numUpDownHeapExtSize.Value = mHeapExtSize;
            // Small Data RAM is the default unless the header's comment says otherwise.
            this.cmbBoxDataRam.SelectedIndex = this.cmbBoxDataRam.FindStringExact(GetDescriptionFromEnum(DataRam.DATA_RAM_SMALL));

            string configFile = Path.GetDirectoryName(mProjectFile) + "\\" + HEAP_CONFIG_HEADER_FILE;
            if (!File.Exists(configFile))
            {
                MessageHandler.DebugBasicFormat("Heap header configuration file does not exist : {0}", configFile);
            }
            else
            {
                using (StreamReader lines = new StreamReader(configFile))
                {
                    string storeLine;
                    while ((storeLine = lines.ReadLine()) != null)
                    {
                        // The third group is the digits inside the parentheses, e.g. "#define
                        // APP_ATT_MTU_MAX (23)" yields "23"; keys are found with Contains on the
                        // raw line, so no key name may be part of another.
                        Match match = Regex.Match(storeLine.Trim(), @"#define (\S)+(\W)*\((\d*)\)");
                        if (storeLine.Contains("APP_ATT_MTU_MAX"))
                        {
                            this.numUpDownMaxMtu.Value = Convert.ToInt16(match.Groups[3].Value);
                        }

                        if (storeLine.Contains("APP_BONDED_DEVICES_MAX"))
                        {
                            this.numUpDownWhiteList.Value = Convert.ToInt16(match.Groups[3].Value);
                        }

                        if (storeLine.Contains("APP_L2CAP_CHANNELS"))
                        {
                            this.numUpDownMaxConnChannels.Value = Convert.ToInt16(match.Groups[3].Value);
                        }

                        if (storeLine.Contains("APP_L2CAP_MPS"))
                        {
                            this.numUpDownMpsSize.Value = Convert.ToInt32(match.Groups[3].Value);
                        }

                        if (storeLine.Contains("APP_HEAP_SIZE"))
                        {
                            this.numUpDownHeapExtSize.Value = Convert.ToInt16(match.Groups[3].Value);
                        }

                        if (storeLine.Contains("Data RAM : Data Ram (small)"))
                        {
                            this.cmbBoxDataRam.SelectedIndex = this.cmbBoxDataRam.FindStringExact(GetDescriptionFromEnum(DataRam.DATA_RAM_SMALL));
                        }

                        if (storeLine.Contains("Data RAM : " + GetDescriptionFromEnum(DataRam.DATA_RAM_SINGLE_BANK)))
                        {
                            this.cmbBoxDataRam.SelectedIndex = this.cmbBoxDataRam.FindStringExact(GetDescriptionFromEnum(DataRam.DATA_RAM_SINGLE_BANK));
                        }
                    }
                }
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Takes the stores file name from the XIP file, then reads that file line by line:
        /// non-comment lines become stores, and '#' lines with "Chip Type:" or "Flash Details:"
        /// select the chip and flash combos. A missing stores file is only logged.
        /// </summary>
        private void ParseStoreFile()
        {
            MessageHandler.DebugEntry();
            ParseXipFile();
            string configFile = Path.GetDirectoryName(mProjectFile) + "\\" + mCustomStoresFile;
            if (!File.Exists(configFile))
            {
                MessageHandler.DebugBasicFormat("Custom Store File does not exist : {0}", configFile);
            }
            else
            {
                using (StreamReader customStoreLines = new StreamReader(configFile))
                {
                    string storeLine;
                    while ((storeLine = customStoreLines.ReadLine()) != null)
                    {
                        // A data line is COMMENT, MEMORY, TYPE, ID, STORE_SIZE, CACHED, CONTENT
                        // plus a trailing comma, which is why a valid line splits into 8 parts and
                        // part 0 is ignored; e.g. "App Store, FLASH, APP, 2, 4096, No, , " gives 8
                        // parts.
                        if (!storeLine.StartsWith("#") && storeLine != "")
                        {
                            MessageHandler.DebugBasicFormat(storeLine);
                            string[] storeLineArray = storeLine.Trim().Split(',');
                            if (storeLineArray.Length == 8)
                            {
                                StoreDetails tmpStoreDetails;
                                // Enum.Parse is case-sensitive and throws on unknown names, and
                                // ToInt16 limits the id to 16-bit values.
                                tmpStoreDetails.mMemType = (MemoryType)Enum.Parse(typeof(MemoryType), storeLineArray[1].Trim());
                                tmpStoreDetails.mStoreType = (StoreType)Enum.Parse(typeof(StoreType), storeLineArray[2].Trim());
                                tmpStoreDetails.mStoreId = Convert.ToInt16(storeLineArray[3].Trim());
                                tmpStoreDetails.mStoreSize = Convert.ToInt32(storeLineArray[4].Trim());
                                // Accepts "yes" or "true" in any case; anything else, including
                                // "No", means not cached.
                                if (storeLineArray[5].Trim().ToLower() == "yes" || storeLineArray[5].Trim().ToLower() == "true")
                                {
                                    tmpStoreDetails.mCached = true;
                                }
                                else
                                {
                                    tmpStoreDetails.mCached = false;
                                }

                                tmpStoreDetails.mFilePath = storeLineArray[6].Trim();
                                // AddStoreToList rounds with the OTA checkbox's current state,
                                // which is not read from this file.
                                AddStoreToList(tmpStoreDetails);
                            }
                            else
                            {
                                MessageHandler.DebugBasicFormat("Store line in {0} is syntactically incorrect: {1}", mCustomStoresFile, storeLine);
                            }
                        }

                        if (storeLine.StartsWith("#") && storeLine != "")
                        {
                            // The value is whatever follows the last colon on the line, trimmed.
                            string[] colonSeperator = storeLine.Split(':');
                            if (storeLine.Contains("Chip Type:"))
                            {
                                // Selecting the item raises chipTypeComboBox_SelectedIndexChanged,
                                // which sets mChipType.
                                ChipType chipType = GetEnumFromDescription<ChipType>(colonSeperator.Last().Trim());
                                this.cmbBoxChipType.SelectedIndex = this.cmbBoxChipType.FindStringExact(GetDescriptionFromEnum(chipType));
                            }
                            if (storeLine.Contains("Flash Details:"))
                            {
                                // Takes the first flashDetail key containing the saved text;
                                // FirstOrDefault on pairs gives a pair with a null Key when
                                // nothing matches, and then the same default entry used after the
                                // loop is chosen. Selecting raises
                                // flashSizeComboBox_SelectedIndexChanged, which updates mFlashType
                                // and mMaxMemoryBytesFlash.
                                KeyValuePair<string, SizeAndSectorPair> flashValue = flashDetail.FirstOrDefault(x => x.Key.Contains(colonSeperator.Last().Trim()));
                                if (flashValue.Key != null)
                                {
                                    this.cmbBoxFlashSize.SelectedIndex = this.cmbBoxFlashSize.FindStringExact(flashValue.Key);
                                }
                                else
                                {
                                    this.cmbBoxFlashSize.SelectedIndex = this.cmbBoxFlashSize.FindStringExact(W25Q20CL_FLASH_TYPE);
                                }
                            }
                        }
                    }
                }
            }
            // If nothing set a flash type while loading, the default entry is selected and its
            // name stored.
            if (string.IsNullOrEmpty(mFlashType))
            {
                this.cmbBoxFlashSize.SelectedIndex = this.cmbBoxFlashSize.FindStringExact(W25Q20CL_FLASH_TYPE);
                mFlashType = this.cmbBoxFlashSize.Text;
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Reads the XIP file and takes the stores file name from its custom_store_config line,
        /// keeping CUSTOM_STORES_FILE when there is none. A missing XIP file is fatal and ends the
        /// process.
        /// </summary>
        private void ParseXipFile()
        {
            MessageHandler.DebugEntry();
            string message;
            // Does the XIP file exist?
            if (!File.Exists(mProjectFile))
            {
                message = "XIP File (" + mProjectFile + ") not found";
                MemConfigAppError(message, true);
            }

            // Read XIP file
            List<string> lines = File.ReadAllLines(mProjectFile).ToList<string>();

            // Get custom stores file path
            mCustomStoresFile = CUSTOM_STORES_FILE;
            string line = lines.FirstOrDefault(stringToCheck => stringToCheck.Contains("custom_store_config"));
            if (line != null)
            {
                // Every matching line is visited, so the last one wins; WriteToXipFile writes the
                // same name under both Debug and Release.
                for (int i = 0; i < lines.Count; i++)
                {
                    if (lines[i].Contains("custom_store_config"))
                    {
                        // Group 2 is the text between the opening and closing tags, e.g.
                        // '<property key="custom_store_config" >my.stores</property>' gives
                        // "my.stores".
                        Match match = Regex.Match(lines[i].Trim(), @"(<[\S ]*>)([\S]*)(<[\S]*>)");
                        mCustomStoresFile = match.Groups[2].Value;
                    }
                }
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Rebuilds the heap_config.c text. With mMaxCOC 0, both the rx and tx pool arrays hold one
        /// pool sized APP_MTU_SIZE; otherwise a second pool sized APP_L2CAP_MPS is added and the
        /// counts become 2. The HeapExtend call is emitted only when mDataRam is set.
        /// </summary>
        private void PopulateHeapConfigC()
        {
            MessageHandler.DebugEntry();
            mHeapConfigC.Clear();

            // aclConfigCount is used both as the array length and as n_rx_pools and n_tx_pools, so
            // the declarations and the counts always agree.
            int aclConfigCount = 2;

            if (mMaxCOC == 0)
            {
                aclConfigCount = 1;
            }

            mHeapConfigC.Add("/******************************************************************************");
            mHeapConfigC.Add("* Copyright (c) 2015 - 2017 Contoso Semiconductor Corp.");
            mHeapConfigC.Add("* All Rights Reserved.");
            mHeapConfigC.Add("* Contoso Semiconductor Corp. Confidential and Proprietary.");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("* FILE");
            mHeapConfigC.Add("*   heap_config.c");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("* DESCRIPTION");
            mHeapConfigC.Add("*   Note: This file is autogenerated using MemConfigApp");
            mHeapConfigC.Add("*   Configuration for the heap as used by applications");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("******************************************************************************/");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("/*============================================================================*");
            mHeapConfigC.Add("* SDK Header Files");
            mHeapConfigC.Add("*============================================================================*/");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("#include <ble.h>");
            mHeapConfigC.Add("#include <heap.h>");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("/*============================================================================*");
            mHeapConfigC.Add("* Local Header Files");
            mHeapConfigC.Add("*============================================================================*/");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("#include \"heap_config.h\"");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("/*============================================================================*");
            mHeapConfigC.Add("* Local Definitions");
            mHeapConfigC.Add("*============================================================================*/");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("/*============================================================================*");
            mHeapConfigC.Add("* Local Data");
            mHeapConfigC.Add("*============================================================================*/");
            mHeapConfigC.Add("ble_acl_pool_config_t rx_pool_configs["
                      + aclConfigCount + "] =");
            mHeapConfigC.Add("{");
            mHeapConfigC.Add("    {");
            mHeapConfigC.Add("        .buf_count = 2,");
            mHeapConfigC.Add("        .buf_size = APP_MTU_SIZE");
            // The first pool's closing brace gets a comma only when a second pool follows.
            if (mMaxCOC == 0)
            {
                mHeapConfigC.Add("    }");
            }
            else
            {
                mHeapConfigC.Add("    },");
                mHeapConfigC.Add("    {");
                mHeapConfigC.Add("        .buf_count = 2,");
                mHeapConfigC.Add("        .buf_size = APP_L2CAP_MPS");
                mHeapConfigC.Add("    }");
            }

            mHeapConfigC.Add("};");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("ble_acl_pool_config_t tx_pool_configs["
                      + aclConfigCount + "] =");
            mHeapConfigC.Add("{");
            mHeapConfigC.Add("    {");
            mHeapConfigC.Add("        .buf_count = 2,");
            mHeapConfigC.Add("        .buf_size = APP_MTU_SIZE");
            if (mMaxCOC == 0)
            {
                mHeapConfigC.Add("    }");
            }
            else
            {
                mHeapConfigC.Add("    },");
                mHeapConfigC.Add("    {");
                mHeapConfigC.Add("        .buf_count = 2,");
                mHeapConfigC.Add("        .buf_size = APP_L2CAP_MPS");
                mHeapConfigC.Add("    }");
            }

            mHeapConfigC.Add("};");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("static uint16 my_heap[APP_HEAP_SIZE];");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("/*============================================================================*");
            mHeapConfigC.Add("* Public Function Implementations");
            mHeapConfigC.Add("*============================================================================*/");
            mHeapConfigC.Add("/*----------------------------------------------------------------------------");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("* NAME");
            mHeapConfigC.Add("*   HeapConfig");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("* DESCRIPTION");
            mHeapConfigC.Add("*   This function initialises the Ble system memory and pools");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("* RETURNS");
            mHeapConfigC.Add("*   Nothing");
            mHeapConfigC.Add("*");
            mHeapConfigC.Add("*---------------------------------------------------------------------------*/");
            mHeapConfigC.Add("void HeapConfig(void)");
            mHeapConfigC.Add("{");
            mHeapConfigC.Add("    ble_config_t config;");
            mHeapConfigC.Add("");
            mHeapConfigC.Add("    config.acl_buffer_configuration.n_rx_pools = "
                      + aclConfigCount + ";");
            mHeapConfigC.Add("    config.acl_buffer_configuration"
                      + ".rx_pool_configurations = rx_pool_configs;");
            mHeapConfigC.Add("    config.acl_buffer_configuration.n_tx_pools = "
                      + aclConfigCount + ";");
            mHeapConfigC.Add("    config.acl_buffer_configuration"
                      + ".tx_pool_configurations = tx_pool_configs;");
            mHeapConfigC.Add("    config.max_whitelist_entries = "
                      + "APP_BONDED_DEVICES_MAX" + ";");
            mHeapConfigC.Add("    config.max_connection_oriented_channels = "
                      + "APP_L2CAP_CHANNELS" + ";");
            mHeapConfigC.Add("");
            // my_heap is always declared; only this call hands it to the heap.
            if (mDataRam)
            {
                mHeapConfigC.Add("    HeapExtend(my_heap, APP_HEAP_SIZE);");
            }
            mHeapConfigC.Add("");
            mHeapConfigC.Add("    BleStackInit(&config);");
            mHeapConfigC.Add("}");
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Rebuilds heap_config.h from the current fields as "#define NAME (value)" lines, the
        /// exact shape ParseHeapHeaderFile's pattern reads back, plus a comment naming the Data RAM
        /// choice. Example: mMaxMtu 23 gives "#define APP_ATT_MTU_MAX (23)".
        /// </summary>
        private void PopulateHeapConfigHeader()
        {
            MessageHandler.DebugEntry();
            mHeapConfigHeader.Clear();
            mHeapConfigHeader.Add("/*");
            mHeapConfigHeader.Add("* Copyright (c) 2014 - 2017 Contoso Semiconductor Corp.");
            mHeapConfigHeader.Add("* All Rights Reserved.");
            mHeapConfigHeader.Add("* Contoso Semiconductor Corp. Confidential and Proprietary.");
            mHeapConfigHeader.Add("*");
            mHeapConfigHeader.Add("* Note: This file is autogenerated using MemConfigApp");
            mHeapConfigHeader.Add("*/");
            mHeapConfigHeader.Add("#ifndef __HEAP_CONFIG_H__");
            mHeapConfigHeader.Add("#define __HEAP_CONFIG_H__");
            mHeapConfigHeader.Add("");
            mHeapConfigHeader.Add("#define APP_ATT_MTU_MAX"
                    + " (" + mMaxMtu + ")");
            mHeapConfigHeader.Add("#define APP_BONDED_DEVICES_MAX"
                    + " (" + mMaxWhiteListEnt + ")");
            mHeapConfigHeader.Add("#define APP_L2CAP_CHANNELS"
                    + " (" + mMaxCOC + ")");
            mHeapConfigHeader.Add("#define APP_L2CAP_MPS"
                + " (" + mMpsSize + ")");
            // This comment is the header's only record of the Data RAM choice; ParseHeapHeaderFile
            // restores the combo from it.
            if (mDataRam)
            {
                mHeapConfigHeader.Add("/* Data RAM : " + GetDescriptionFromEnum(DataRam.DATA_RAM_SINGLE_BANK) + "*/");
            }
            else
            {
                mHeapConfigHeader.Add("/* Data RAM : " + GetDescriptionFromEnum(DataRam.DATA_RAM_SMALL) + "*/");
            }
            mHeapConfigHeader.Add("#define APP_HEAP_SIZE"
                    + " (" + mHeapExtSize + ")");
            mHeapConfigHeader.Add("");
            mHeapConfigHeader.Add("/*----------------------------------------------------------------------------");
            mHeapConfigHeader.Add("*");
            mHeapConfigHeader.Add("* NAME");
            mHeapConfigHeader.Add("*   HeapConfig");
            mHeapConfigHeader.Add("*");
            mHeapConfigHeader.Add("* DESCRIPTION");
            mHeapConfigHeader.Add("*   This function initialises the Ble system memory and pools");
            mHeapConfigHeader.Add("*");
            mHeapConfigHeader.Add("* RETURNS");
            mHeapConfigHeader.Add("*   Nothing");
            mHeapConfigHeader.Add("*");
            mHeapConfigHeader.Add("*---------------------------------------------------------------------------*/");
            mHeapConfigHeader.Add("extern void HeapConfig(void);");
            mHeapConfigHeader.Add("");
            mHeapConfigHeader.Add("#endif /* __HEAP_CONFIG_H__ */");
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Builds the record_store_info key text from the MTP CONF store; if there are several, the
        /// last one in mStoreList wins. Returns an empty string when there is no such store or the
        /// flash type is "No Flash".
        /// </summary>
        private string RecordStoreKeyMessage()
        {
            MessageHandler.DebugEntry();

            string recordStoreConfig = "";
            int storeId = 0;
            int flashAddress = 0;
            int storeInfoVal = 0;

            foreach (StoreDetails store in mStoreList)
            {
                if (store.mMemType == MemoryType.MTP && store.mStoreType == StoreType.CONF)
                {
                    storeId = store.mStoreId;
                    // Example with a 262144-byte flash and sector 4: address = 4 * 1024 / 2 = 2048
                    // words (0x800), and killSize = 131072 - 2048 = 129024 words (0x1F800).
                    flashAddress = flashDetail[cmbBoxFlashSize.Text].sector * 1024 / 2;  // Flash addresses are in words (each address is 16 bits)
                    int killSize = flashDetail[cmbBoxFlashSize.Text].size / 2 - flashAddress; // Remaining flash size in words
                    // Swaps the two 16-bit halves so the low word comes first: 0x1F800 becomes
                    // 0xF8000001, and the key reads "record_store_info = 0xF8000001, 0x800".
                    storeInfoVal = (((killSize & 0xFFFF) << 16) | ((killSize >> 16) & 0xFFFF));
                }
            }

            if ((storeId != 0) && (mFlashType != NO_FLASH_TYPE))
            {
                recordStoreConfig = "subsystem=ble" + Environment.NewLine
                    + "device=mtp" + Environment.NewLine
                    + "store=" + storeId + Environment.NewLine
                    + "record_store_info = 0x" + storeInfoVal.ToString("X") + ", 0x" + flashAddress.ToString("X");
            }
            MessageHandler.DebugExit(recordStoreConfig);
            return (recordStoreConfig);
        }

        /// <summary>
        /// Asks for the XIP file, starting in the folder of the last one chosen, then loads the
        /// stores and heap header next to it. Any failure reading the saved path, including none
        /// having been stored yet, falls back to the executable's folder.
        /// </summary>
        private void SelectProject()
        {
            MessageHandler.DebugEntry();
            using (OpenFileDialog dlgOpen = new OpenFileDialog())
            {
                try
                {
                    dlgOpen.InitialDirectory = Path.GetDirectoryName((string)this.mRegistry.Strings[STR_XipInputPath]);
                }
                catch
                {
                    dlgOpen.InitialDirectory = Path.GetDirectoryName(Application.ExecutablePath);
                }

                dlgOpen.Filter = STR_XipFileDialogFilter;
                if (dlgOpen.ShowDialog() == DialogResult.OK)
                {
                    mProjectFile = dlgOpen.FileName;
                    // The full file name is saved; only its folder is used next time.
                    mRegistry.Strings[STR_XipInputPath] = dlgOpen.FileName;
                }
                else
                {
                    this.Close();
                }
            }
            // Stores are parsed before the heap header; both read files located through
            // mProjectFile.
            ParseStoreFile();
            ParseHeapHeaderFile();
            MessageHandler.DebugBasicFormat("Project : {0}", mProjectFile);
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Creates the lists, fills the three combos and sets starting heap values. The lists must
        /// exist before the chip selection below, because it raises
        /// chipTypeComboBox_SelectedIndexChanged, whose UpdateStoreTab walks mStoreList. No flash
        /// or Data RAM item is selected here; ParseStoreFile and ParseHeapHeaderFile do that.
        /// </summary>
        private void SetDefaults()
        {
            MessageHandler.DebugEntry();
            mHeapConfigHeader = new List<string>();
            mHeapConfigC = new List<string>();
            mStoreList = new List<StoreDetails>();
            foreach (ChipType item in Enum.GetValues(typeof(ChipType)))
            {
                this.cmbBoxChipType.Items.Add(GetDescriptionFromEnum(item));
            }

            this.cmbBoxChipType.SelectedIndex = this.cmbBoxChipType.FindStringExact(GetDescriptionFromEnum(ChipType.CHIP_TYPE_CSR_1020));


            foreach (KeyValuePair<string, SizeAndSectorPair> item in flashDetail)
            {
                this.cmbBoxFlashSize.Items.Add(item.Key);
            }

            foreach (DataRam item in Enum.GetValues(typeof(DataRam)))
            {
                this.cmbBoxDataRam.Items.Add(GetDescriptionFromEnum(item));
            }

            // The MTU and MPS defaults equal those controls' minimum of 23; ParseHeapHeaderFile
            // pushes all these values into the controls.
            this.mMaxMtu = 23;
            this.mMaxWhiteListEnt = 5;
            this.mMaxCOC = 0;
            this.mMpsSize = 23;
            this.mHeapExtSize = 1000;
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Opens the store editor filled from aStoreDetails, a copy of the caller's struct, and
        /// reopens it while the user confirms values that ValidateStore rejects. After a valid OK
        /// the store is added only if ValidateMemorySize accepts its unrounded size on top of the
        /// current totals; the page is marked edited and redrawn whatever the outcome.
        /// </summary>
        private DialogResult ShowAddStoreDialog(StoreDetails aStoreDetails)
        {
            MessageHandler.DebugEntry();
            DialogResult actionResult = DialogResult.Cancel;
            using (formStoreEditor storeEditorDlg = new formStoreEditor(mStoreList))
            {
                storeEditorDlg.StartPosition = FormStartPosition.CenterParent;
                storeEditorDlg.mMemoryType = aStoreDetails.mMemType.ToString();
                storeEditorDlg.mStoreType = aStoreDetails.mStoreType.ToString();
                storeEditorDlg.mStoreId = aStoreDetails.mStoreId;
                storeEditorDlg.mStoreSize = aStoreDetails.mStoreSize;
                storeEditorDlg.mCached = aStoreDetails.mCached;
                storeEditorDlg.mContentFile = aStoreDetails.mFilePath;

                do
                {
                    actionResult = storeEditorDlg.ShowDialog();
                    if (actionResult == DialogResult.OK)
                    {
                        aStoreDetails.mMemType = (MemoryType)Enum.Parse(typeof(MemoryType), storeEditorDlg.mMemoryType);
                        aStoreDetails.mStoreType = (StoreType)Enum.Parse(typeof(StoreType), storeEditorDlg.mStoreType);
                        aStoreDetails.mStoreId = storeEditorDlg.mStoreId;
                        aStoreDetails.mStoreSize = storeEditorDlg.mStoreSize;
                        aStoreDetails.mCached = storeEditorDlg.mCached;
                        aStoreDetails.mFilePath = storeEditorDlg.mContentFile;
                    }
                } while (actionResult == DialogResult.OK && ValidateStore(aStoreDetails.mMemType, aStoreDetails.mStoreType, aStoreDetails.mStoreId, aStoreDetails.mStoreSize));

                if (actionResult == DialogResult.OK && ValidateMemorySize(aStoreDetails.mStoreSize, aStoreDetails.mMemType))
                {
                    AddStoreToList(aStoreDetails);
                }
            }

            mPageEdited = true;
            UpdateStoreTab();
            MessageHandler.DebugExit(actionResult);
            return actionResult;
        }

        /// <summary>
        /// Refreshes the Stores tab: the flash combo is enabled only for the first two chip types,
        /// the MTP bar is disabled for the last one, Apply follows mPageEdited, the label describes
        /// the selected flash, and the usage bars are redrawn.
        /// </summary>
        private void UpdateStoreTab()
        {
            MessageHandler.DebugEntry();
            if (mChipType == ChipType.CHIP_TYPE_CSR_1020 || mChipType == ChipType.CHIP_TYPE_CSR_1021)
            {
                this.cmbBoxFlashSize.Enabled = true;
            }
            else
            {
                this.cmbBoxFlashSize.Enabled = false;
            }

            this.barMtpProgress.Enabled = mChipType != ChipType.CHIP_TYPE_CSR_B31024;
            this.btnApply.Enabled = mPageEdited;
            // An empty combo text, as before any flash is chosen, falls to the default label.
            switch (cmbBoxFlashSize.Text)
            {
                case NO_FLASH_TYPE:
                    this.lblFlashSizeAndSector.Text = "Flash not present";
                    break;
                case W25Q20CL_FLASH_TYPE:
                case AT25X021A_FLASH_TYPE:
                case SST25VF020B_FLASH_TYPE:
                case MX25R2035F_FLASH_TYPE:
                case EN25F20A_FLASH_TYPE:
                    lblFlashSizeAndSector.Text = "2 Mbit 4KB sector";
                    break;
                case W25Q16BV_FLASH_TYPE:
                    lblFlashSizeAndSector.Text = "16 Mbit Unknown sector";
                    break;
                case GD25Q20C_FLASH_TYPE:
                    lblFlashSizeAndSector.Text = "2 Mbit Unknown sector size";
                    break;
                default:
                    lblFlashSizeAndSector.Text = "Unknown size";
                    break;
            }

            UpdateProgressBarMemoryDetails();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Sums store sizes per memory type and shows each total as a percentage of its limit. Over
        /// a limit, an error box appears, the bar is filled grey and the label reads "ERROR (n%)"
        /// with the real percentage, e.g. 131072 OTP bytes shows "ERROR (200%)". As this runs on
        /// every tab refresh, an overflow brings the error box back each time.
        /// </summary>
        private void UpdateProgressBarMemoryDetails()
        {
            MessageHandler.DebugEntry();
            int otpSize = 0;
            int mtpSize = 0;
            int flashSize = 0;

            foreach (StoreDetails store in mStoreList)
            {
                switch (store.mMemType)
                {
                    case MemoryType.OTP:
                        {
                            otpSize += store.mStoreSize;
                            break;
                        }
                    case MemoryType.MTP:
                        {
                            mtpSize += store.mStoreSize;
                            break;
                        }
                    case MemoryType.FLASH:
                        {
                            flashSize += store.mStoreSize;
                            break;
                        }
                    default:
                        {
                            MessageHandler.DebugEnhanced("Unknown memory type");
                            break;
                        }
                }
            }

            string errorString;

            // OTP
            if (otpSize > MAX_MEMORY_BYTES_OTP)
            {
                errorString = "OTP size incompatible, exceeds maximum size of " + ConvertToDisplayFmt(MAX_MEMORY_BYTES_OTP);
                MemConfigAppError(errorString, false);
                this.barOtpProgress.Value = 100;
                this.barOtpProgress.BackColor = Color.LightGray;
                int percentage = (int)((otpSize / (double)(MAX_MEMORY_BYTES_OTP)) * 100);
                this.lblOtpSize.Text = "ERROR (" + percentage + "%)";
            }
            else
            {
                this.barOtpProgress.Style = ProgressBarStyle.Continuous;
                // Example: 4096 OTP bytes gives 4096 / 65536 * 100 = 6.25, truncated to 6.
                this.barOtpProgress.Value = (int)((otpSize / (double)(MAX_MEMORY_BYTES_OTP)) * 100);
                this.barOtpProgress.BackColor = Color.White;
                this.lblOtpSize.Text = ConvertToDisplayFmt(otpSize) + " / " + ConvertToDisplayFmt(MAX_MEMORY_BYTES_OTP);
            }

            // MTP
            this.barMtpProgress.Style = ProgressBarStyle.Continuous;
            // For the last chip type MTP usage is blanked rather than checked.
            if (mChipType == ChipType.CHIP_TYPE_CSR_B31024)
            {
                this.barMtpProgress.Value = 0;
                this.barMtpProgress.BackColor = Color.LightGray;
                this.lblMtpSize.Text = "";
            }
            else if (mtpSize > MAX_MEMORY_BYTES_MTP)
            {
                errorString = "MTP size incompatible, exceeds maximum size of " + ConvertToDisplayFmt(MAX_MEMORY_BYTES_MTP);
                MemConfigAppError(errorString, false);
                this.barMtpProgress.Value = 100;
                this.barMtpProgress.BackColor = Color.LightGray;
                int percentage = (int)((mtpSize / (double)(MAX_MEMORY_BYTES_MTP)) * 100);
                this.lblMtpSize.Text = "ERROR (" + percentage + "%)";
            }
            else
            {
                this.barMtpProgress.Value = (int)((mtpSize / (double)(MAX_MEMORY_BYTES_MTP)) * 100);
                this.barMtpProgress.BackColor = Color.White;
                this.lblMtpSize.Text = ConvertToDisplayFmt(mtpSize) + " / " + ConvertToDisplayFmt(MAX_MEMORY_BYTES_MTP);
            }



            // FLASH
            barFlashProgress.Style = ProgressBarStyle.Continuous;
            // "No Flash" has capacity 0, so its bar is blanked rather than computed.
            if (mFlashType == NO_FLASH_TYPE)
            {
                this.barFlashProgress.Value = 0;
                this.barFlashProgress.BackColor = Color.LightGray;
                this.lblFlashSize.Text = "";
            }
            else if (flashSize > mMaxMemoryBytesFlash)
            {
                errorString = "Flash size incompatible, exceeds maximum size of " + ConvertToDisplayFmt(mMaxMemoryBytesFlash);
                MemConfigAppError(errorString, false);
                this.barFlashProgress.Value = 100;
                this.barFlashProgress.BackColor = Color.LightGray;
                int percentage = (int)((double)flashSize / ((double)mMaxMemoryBytesFlash) * 100);
                this.lblFlashSize.Text = "ERROR (" + percentage + "%)";
            }
            else
            {
                this.barFlashProgress.Value = (int)((flashSize / (float)(mMaxMemoryBytesFlash)) * 100);
                this.barFlashProgress.BackColor = Color.White;
                this.lblFlashSize.Text = ConvertToDisplayFmt(flashSize) + " / " + ConvertToDisplayFmt(mMaxMemoryBytesFlash);
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Estimates application RAM from the MTU and MPS fields and draws it against a budget of
        /// 16384 bytes with single-bank Data RAM, or 6188 otherwise. With no connection-oriented
        /// channels two ATT connections are assumed, giving 2 * (2 * MTU); otherwise one, giving 2
        /// * MTU + MPS. Defaults give 2 * (2 * 23) = 92 bytes, 92 * 100 / 6188 = 1%, label "92
        /// Bytes / 6188 Bytes".
        /// </summary>
        private void UpdateMemoryTab()
        {
            MessageHandler.DebugEntry();
            int appRamUsed = 0;
            int ramMemoryAvailable = 16384;
            if (!mDataRam)
            {
                ramMemoryAvailable = 6188;
            }

            if (mMaxCOC == 0)
            {
                int maxAttConn = 2;
                appRamUsed = 2 * (maxAttConn * mMaxMtu);
            }
            else
            {
                int maxAttConn = 1;
                // Example with one channel and both values 23: 2 * 23 + 23 = 69 bytes.
                appRamUsed = 2 * (maxAttConn * mMaxMtu) + (maxAttConn * mMpsSize);
            }

            // Update progress bar
            if (appRamUsed <= ramMemoryAvailable)
            {
                this.barAppRamProgress.Value = (appRamUsed * 100 / ramMemoryAvailable);
                this.barAppRamProgress.Style = ProgressBarStyle.Continuous;
                this.barAppRamProgress.BackColor = Color.White;
                if (mDataRam)
                {
                    this.lblAppRamSize.Text = ConvertToDisplayFmt(appRamUsed) + " / 16 KB";
                }
                else
                {
                    this.lblAppRamSize.Text = ConvertToDisplayFmt(appRamUsed) + " / 6188 Bytes";
                }
            }
            else
            {
                // When over budget, the message suggests single-bank Data RAM only if it is not
                // already selected.
                string errorMessage = string.Format(CultureInfo.InvariantCulture, "Insufficient RAM");
                if (!mDataRam)
                {
                    errorMessage = string.Format(CultureInfo.InvariantCulture, "Insufficient RAM, consider enabling Data RAM: \"Single Bank\"");
                }
                MessageBox.Show(errorMessage, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                this.barAppRamProgress.Value = 100;
                this.barAppRamProgress.BackColor = Color.LightGray;
                int percentage = appRamUsed * 100 / ramMemoryAvailable;
                this.lblAppRamSize.Text = "ERROR (" + percentage + "%)";
            }

            // MPS matters only with channels configured, and the heap extension only with
            // single-bank Data RAM, matching what the generated files use.
            this.numUpDownMpsSize.Enabled = (mMaxCOC != 0);
            this.numUpDownHeapExtSize.Enabled = mDataRam;

            MessageHandler.DebugExit();
        }

        private bool ValidateFlashOffset(MemoryType aMemType, StoreType aStoreType, int aStoreId, int aStoreSizeInBytes)
        {
            MessageHandler.DebugEntry();
            bool isFlashSizeIncorrect = true;
            if ((aMemType == MemoryType.FLASH) && (aStoreType == StoreType.APP))
            {
                int storeOffset = 0;
                foreach (Node row in NodeRow(this.tblStore.Nodes))
                {
                    if ((row.Cells[0].Text == MemoryType.FLASH.ToString()) && (row.Cells[1].Text == StoreType.APP.ToString()))
                    {
                        storeOffset += Convert.ToInt32(row.Cells[3].Text);
                    }
                }
                if (storeOffset >= 240 * 1024)
                {
                    string errorMessage = string.Format(CultureInfo.InvariantCulture, "Flash APP store must start at flash offset < 240 KB", new object[0]);
                    MessageBox.Show(errorMessage, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    isFlashSizeIncorrect = true;
                }
            }
            MessageHandler.DebugExit(isFlashSizeIncorrect);
            return (isFlashSizeIncorrect);
        }

        /// <summary>
        /// Checks the current totals alone; with a size of 0 the new-store step in the overload is
        /// skipped.
        /// </summary>
        private bool ValidateMemorySize()
        {
            MessageHandler.DebugEntry();
            bool isMemorySizeCorrect = ValidateMemorySize(0, MemoryType.FLASH);
            MessageHandler.DebugExit(isMemorySizeCorrect);
            return isMemorySizeCorrect;
        }

        /// <summary>
        /// Sums stored sizes per memory, adds aNewStoreSize to its memory's total, and reports each
        /// exceeded limit in its own error box. Returns false if any limit is exceeded, true
        /// otherwise.
        /// </summary>
        private bool ValidateMemorySize(int aNewStoreSize, MemoryType aNewStoreMemType)
        {
            MessageHandler.DebugEntry();
            bool isMemorySizeCorrect = true;
            int otpSize = 0, mtpSize = 0, flashSize = 0;
            foreach (StoreDetails store in mStoreList)
            {
                switch (store.mMemType)
                {
                    case MemoryType.OTP:
                        {
                            otpSize += store.mStoreSize;
                            break;
                        }
                    case MemoryType.MTP:
                        {
                            mtpSize += store.mStoreSize;
                            break;
                        }
                    case MemoryType.FLASH:
                        {
                            flashSize += store.mStoreSize;
                            break;
                        }
                    default:
                        {
                            MessageHandler.DebugEnhanced("Unknown Type");
                            break;
                        }
                }
            }

            if (aNewStoreSize != 0)
            {
                switch (aNewStoreMemType)
                {
                    case MemoryType.OTP:
                        {
                            otpSize += aNewStoreSize;
                            break;
                        }
                    case MemoryType.MTP:
                        {
                            mtpSize += aNewStoreSize;
                            break;
                        }
                    case MemoryType.FLASH:
                        {
                            flashSize += aNewStoreSize;
                            break;
                        }
                    default:
                        {
                            break;
                        }
                }
            }

            string errorString;

            // Validate OTP store sizes
            if (otpSize > MAX_MEMORY_BYTES_OTP)
            {
                errorString = "OTP size incompatible, exceeds maximum allowed size of " + ConvertToDisplayFmt(MAX_MEMORY_BYTES_OTP);
                MemConfigAppError(errorString, false);
                isMemorySizeCorrect = false;
            }

            // Validate MTP store sizes
            if (mtpSize > MAX_MEMORY_BYTES_MTP)
            {
                errorString = "MTP size incompatible, exceeds maximum allowed size of " + ConvertToDisplayFmt(MAX_MEMORY_BYTES_MTP);
                MemConfigAppError(errorString, false);
                isMemorySizeCorrect = false;
            }

            // Validate FLASH store sizes
            if (flashSize > mMaxMemoryBytesFlash)
            {
                errorString = "Flash size incompatible, exceeds maximum allowed size of " + ConvertToDisplayFmt(mMaxMemoryBytesFlash);
                MemConfigAppError(errorString, false);
                isMemorySizeCorrect = false;
            }
            MessageHandler.DebugExit(isMemorySizeCorrect);
            return isMemorySizeCorrect;
        }

        /// <summary>
        /// Returns true when the store is invalid, as the editor loop in ShowAddStoreDialog
        /// expects, with one message per problem. It checks the id range, then the size range, then
        /// id uniqueness, the flash APP offset, and that id 1 is only used for APP; the later
        /// checks run and can set the result even when the range checks pass.
        /// </summary>
        private bool ValidateStore(MemoryType aMemType, StoreType aStoreType,
            int aStoreId, int aStoreSizeInBytes)
        {
            MessageHandler.DebugEntry();
            bool isStoreIdIncorrect = true;
            string errorString;
            if (aStoreId < MIN_STORE_ID || aStoreId > MAX_STORE_ID)
            {
                errorString = string.Format(CultureInfo.InvariantCulture, "Invalid store Id {0} [range {1}..{2}]",
                    aStoreId, MIN_STORE_ID, MAX_STORE_ID);
                MessageBox.Show(errorString, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
            else if (aStoreSizeInBytes < MIN_STORE_SIZE || aStoreSizeInBytes > MAX_STORE_SIZE)
            {
                errorString = string.Format(CultureInfo.InvariantCulture, "Invalid store size {0} bytes [range {1}..{2}]",
                    aStoreSizeInBytes, MIN_STORE_SIZE, MAX_STORE_SIZE);
                MessageBox.Show(errorString, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
            else
            {
                isStoreIdIncorrect = false;
            }

            // Any existing store with the same id clashes, whatever its memory or type.
            foreach (StoreDetails item in mStoreList)
            {
                if (item.mStoreId == aStoreId)
                {
                    errorString = string.Format(CultureInfo.InvariantCulture, "Store with Id {0} already exist, must be unique", aStoreId);
                    MessageBox.Show(errorString, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    // Return true to reenter Store Id
                    isStoreIdIncorrect = true;
                }
            }
            // A new FLASH APP store would start after all FLASH APP rows already in the table, so
            // their sizes are summed as its offset; rows totalling 245760 bytes (240 * 1024) or
            // more reject it.
            if ((aMemType == MemoryType.FLASH) && (aStoreType == StoreType.APP))
            {
                int storeOffset = 0;
                foreach (Node row in NodeRow(this.tblStore.Nodes))
                {
                    if ((row.Cells[0].Text == MemoryType.FLASH.ToString()) && (row.Cells[1].Text == StoreType.APP.ToString()))
                    {
                        storeOffset += Convert.ToInt32(row.Cells[3].Text);
                    }
                }
                if (storeOffset >= 240 * 1024)
                {
                    errorString = string.Format(CultureInfo.InvariantCulture, "Flash APP store must start at flash offset < 240 KB", new object[0]);
                    MessageBox.Show(errorString, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                    isStoreIdIncorrect = true;
                }
            }
            if (aStoreId == 1 && aStoreType != StoreType.APP)
            {
                errorString = string.Format(CultureInfo.InvariantCulture, "Store Id 1 can only be used with APP Store");
                MessageBox.Show(errorString, AssemblyInfo.Title(), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                isStoreIdIncorrect = true;
            }
            MessageHandler.DebugExit(isStoreIdIncorrect);
            return isStoreIdIncorrect;
        }

        /// <summary>
        /// Overwrites the stores file in the XIP folder: header comments including the "# Chip
        /// Type:" and "# Flash Details:" lines that ParseStoreFile reads back, then one line per
        /// tree row in tree order.
        /// </summary>
        private void WriteToStoreFile()
        {
            MessageHandler.DebugEntry();

            string storeFile = Path.GetDirectoryName(mProjectFile) + "\\" + mCustomStoresFile;

            using (StreamWriter storeFileWriter = File.CreateText(storeFile))
            {
                storeFileWriter.WriteLine("# Store Configuration File");
                storeFileWriter.WriteLine("#");
                storeFileWriter.WriteLine("# Configuration for stores in flash memory");
                storeFileWriter.WriteLine("# Note: This file is autogenerated using MemConfigApp");
                storeFileWriter.WriteLine("#");
                storeFileWriter.WriteLine("# Chip Type: " + MemConfigAppUI.GetDescriptionFromEnum(mChipType));
                storeFileWriter.WriteLine("# Flash Details: " + mFlashType);
                storeFileWriter.WriteLine("#");
                storeFileWriter.WriteLine("# COMMENT, MEMORY, TYPE, ID, STORE_SIZE, CACHED, CONTENT,");
                foreach (Node row in NodeRow(tblStore.Nodes))
                {
                    // The leading comment column is the type in title case, e.g. "CONF" becomes
                    // "Conf Store, "; every cell then follows with ", ", leaving the trailing
                    // comma that ParseStoreFile's 8-part check relies on.
                    string rowText = row.Cells[1].Text + " store, ";
                    string lineToWrite = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(rowText.ToLower());
                    for (int cell = 0; cell < row.Cells.Count; ++cell)
                    {
                        // The Cached column is written as Yes or No instead of the table's True or
                        // False.
                        if (cell == 4)
                        {
                            if (row.Cells[cell].Text == "True")
                            {
                                lineToWrite += "Yes, ";
                            }
                            else
                            {
                                lineToWrite += "No, ";
                            }
                        }
                        else
                        {
                            lineToWrite += (row.Cells[cell].Text + ", ");
                        }
                    }
                    storeFileWriter.WriteLine(lineToWrite);
                }
                MessageHandler.DebugBasicFormat("Store File : {0}", storeFile);
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Regenerates heap_config.h from the current fields and replaces the file.
        /// </summary>
        private void WriteToHeapHeaderFile()
        {
            MessageHandler.DebugEntry();
            string heapConfigFile = Path.GetDirectoryName(mProjectFile) + "\\"
                    + HEAP_CONFIG_HEADER_FILE;
            PopulateHeapConfigHeader();
            File.WriteAllLines(heapConfigFile, mHeapConfigHeader.ToArray());
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Regenerates heap_config.c and replaces the file line by line.
        /// </summary>
        private void WriteToHeapCFile()
        {
            MessageHandler.DebugEntry();
            string heapConfigFile = Path.GetDirectoryName(mProjectFile) + "\\"
                    + HEAP_CONFIG_C_FILE;
            PopulateHeapConfigC();
            using (StreamWriter storeFileWriter = File.CreateText(heapConfigFile))
            {
                foreach (string line in mHeapConfigC)
                {
                    storeFileWriter.WriteLine(line);
                }
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Edits the XIP file as plain text lines: it registers heap_config.h, heap_config.c and
        /// the stores file when they are missing, rewrites the custom_store_config and data_ram
        /// properties under the Debug and Release configurations, and sets store_config to 4. Lines
        /// are found by exact text, so the file's indentation must match these literals.
        /// </summary>
        private void WriteToXipFile()
        {
            MessageHandler.DebugEntry();
            string message;
            if (!File.Exists(mProjectFile))
            {
                message = "XIP File (" + mProjectFile + ") not found";
                MemConfigAppError(message, true);
            }

            List<string> lines = File.ReadAllLines(mProjectFile).ToList<string>();


            // Add heap config header file path
            string line = lines.FirstOrDefault(stringToCheck => stringToCheck.Contains(HEAP_CONFIG_HEADER_FILE));
            if (line == null)
            {
                // Inserted two lines below the folder line, and only when no line mentions the
                // file yet, so repeated applies do not duplicate it.
                int headerIndex = lines.IndexOf(" <folder name=\"Header Files\" >");
                lines.Insert(headerIndex + 2, "  <file path=\"" + HEAP_CONFIG_HEADER_FILE + "\" />");
            }

            // Add heap config c file path
            line = lines.FirstOrDefault(stringToCheck => stringToCheck.Contains(HEAP_CONFIG_C_FILE));
            if (line == null)
            {
                int cFileIndex = lines.IndexOf(" <folder name=\"C Files\" >");
                lines.Insert(cFileIndex + 2, "  <file path=\"" + HEAP_CONFIG_C_FILE + "\" />");
            }

            // Add custom stores file path
            line = lines.FirstOrDefault(stringToCheck => stringToCheck.Contains("<file path=\"" + mCustomStoresFile + "\" />"));
            if (line == null)
            {
                // The stores file entry goes just before the first line containing
                // "currentconfiguration".
                int cFileIndex = lines.FindIndex(x => x.Contains("currentconfiguration"));
                lines.Insert(cFileIndex, " <file path=\"" + mCustomStoresFile + "\" />");
            }

            // Every old custom_store_config line is removed before one is inserted under each
            // configuration line, so repeated applies do not pile up copies; data_ram is handled
            // the same way but reinserted only when mDataRam is set, so choosing small Data RAM
            // removes it.
            lines.RemoveAll(x => x.Contains("custom_store_config"));
            int configIndex = lines.IndexOf("  <configuration name=\"Debug\" >");
            lines.Insert(configIndex + 1, "   <property key=\"custom_store_config\" >" + mCustomStoresFile + "</property>");

            configIndex = lines.IndexOf("  <configuration name=\"Release\" >");
            lines.Insert(configIndex + 1, "   <property key=\"custom_store_config\" >" + mCustomStoresFile + "</property>");

            for (int i = 0; i < lines.Count; i++)
            {
                if (lines[i].Contains("<property key=\"store_config\" >"))
                {
                    lines[i] = "   <property key=\"store_config\" >4</property>";
                }
            }

            lines.RemoveAll(x => x.Contains("data_ram"));
            if (mDataRam)
            {
                configIndex = lines.IndexOf("  <configuration name=\"Debug\" >");
                lines.Insert(configIndex + 1, "   <property key=\"data_ram\" >1</property>");

                configIndex = lines.IndexOf("  <configuration name=\"Release\" >");
                lines.Insert(configIndex + 1, "   <property key=\"data_ram\" >1</property>");
            }

            // The whole file is rewritten from the edited lines.
            StreamWriter XipFile = new System.IO.StreamWriter(mProjectFile);
            lines.ForEach(XipFile.WriteLine);
            XipFile.Close();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// The chosen name feeds mFlashType and its capacity becomes the flash limit before the tab
        /// is redrawn.
        /// </summary>
        private void flashSizeComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            mFlashType = this.cmbBoxFlashSize.Text;
            mMaxMemoryBytesFlash = flashDetail[cmbBoxFlashSize.Text].size;
            UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Writes all files first through applyButton_Click, so they are saved even if the checks
        /// below keep the form open. It then requires a CONF store and valid totals before listing
        /// the changed files and, when RecordStoreKeyMessage produced one, the key text; OK copies
        /// that text to the clipboard, and the form closes after either button.
        /// </summary>
        private void ok_Click(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            this.applyButton_Click(sender, e);
            bool validStoreFound = false;
            foreach (StoreDetails store in mStoreList)
            {
                if (store.mStoreType == StoreType.CONF)
                {
                    validStoreFound = true;
                }
            }
            if (validStoreFound)
            {
                if (ValidateMemorySize())
                {
                    // Get the copy message
                    string clipboardCopy = RecordStoreKeyMessage();

                    // Create the message
                    string message = "";
                    if (!string.IsNullOrEmpty(clipboardCopy))
                    {
                        message +=
                            "Write record_store_info CS Key to the htf file, press OK to copy the Key:\n" +
                            clipboardCopy + "\n\n";
                    }
                    message +=
                        "List of files modified or created:\n" +
                        Path.GetFileName(mProjectFile) + "\n" +
                        mCustomStoresFile + "\n" +
                        HEAP_CONFIG_HEADER_FILE + "\n" +
                        HEAP_CONFIG_C_FILE + "\n\n";

                    message +=
                        "Note: " + "\n" +
                        "Ensure " + HEAP_CONFIG_HEADER_FILE + " is included in the " +
                        "application code and HeapConfig() is called from AppInit()." + "\n";

                    if (MessageBox.Show(message, "MemConfigApp",
                            MessageBoxButtons.OKCancel) == DialogResult.OK)
                    {
                        // The second argument keeps the data on the clipboard after the
                        // application exits.
                        Clipboard.SetDataObject(clipboardCopy, true);
                    }

                    Close();
                }
            }
            else
            {
                MemConfigAppError("There must be atleast 1 store of type \"CONF\"", false);
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Yields tree nodes depth-first, each node before its children, so callers see rows in
        /// their on-screen order.
        /// </summary>
        private static IEnumerable NodeRow(DevComponents.AdvTree.NodeCollection nodes)
        {
            MessageHandler.DebugEntry();
            for (int i = 0; i < nodes.Count; ++i)
            {
                Node node = nodes[i];
                yield return node;

                if (node.Nodes.Count > 0)
                {
                    foreach (Node item in NodeRow(node.Nodes))
                        yield return item;
                }
            }
            MessageHandler.DebugExit();
        }

        private void cancel_Click(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            Close();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Starts the editor with FLASH, APP, id 2 and 100 bytes; a 100-byte FLASH store is 4096
        /// bytes once added.
        /// </summary>
        private void addrow_Click(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            StoreDetails tAddDetails;
            tAddDetails.mMemType = MemoryType.FLASH;
            tAddDetails.mStoreType = StoreType.APP;
            tAddDetails.mStoreId = 2;
            tAddDetails.mStoreSize = 100;
            tAddDetails.mCached = false;
            tAddDetails.mFilePath = "";
            ShowAddStoreDialog(tAddDetails);
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Deletes the selected row, asking first when it is an OTP store. The removed node's id
        /// cell is read after Remove, and DeleteStoreFromList then drops every list entry with that
        /// id.
        /// </summary>
        private void deleteRow_Click(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            Node removeRow = this.tblStore.SelectedNode;
            if (removeRow == null)
            {
                MessageBox.Show("No store selected.", "Error");
            }
            else
            {
                bool deleteRow = false;
                if (removeRow.Cells[0].Text == "OTP")
                {
                    DialogResult result = MessageBox.Show("Are you sure you want to delete "
                        + "store from 'One Time Programmable' memory?", "Warning", MessageBoxButtons.YesNo);
                    if (result == DialogResult.Yes)
                    {
                        deleteRow = true;
                    }
                }
                else
                {
                    deleteRow = true;
                }

                if (deleteRow)
                {
                    removeRow.Remove();
                    mPageEdited = true;
                    this.DeleteStoreFromList(Convert.ToInt16(removeRow.Cells[2].Text));
                    this.UpdateStoreTab();
                }

            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Writes the stores file, heap header, heap C file and XIP edits in that order, then
        /// clears the edited flag. The stores file is written to mCustomStoresFile, the same name
        /// WriteToXipFile then records in the project.
        /// </summary>
        private void applyButton_Click(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            this.WriteToStoreFile();
            this.WriteToHeapHeaderFile();
            this.WriteToHeapCFile();
            this.WriteToXipFile();
            mPageEdited = false;
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Marks the page edited and redraws; the box itself only changes how
        /// CalculateStoreAlignment rounds stores added afterwards.
        /// </summary>
        private void otauCheckBox_CheckedChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void maxMtuNumericUpDown_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// The whitelist size only feeds the header define, though the RAM estimate is redrawn as
        /// well.
        /// </summary>
        private void whiteListNumericUpDown_ValueChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            mMaxWhiteListEnt = Convert.ToInt16(this.numUpDownWhiteList.Value);
            this.UpdateMemoryTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// The channel count switches the RAM formula and the number of generated pools, so the
        /// Memory tab is recomputed.
        /// </summary>
        private void maxConnChannelsNumericUpDown_ValueChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            mMaxCOC = Convert.ToInt16(this.numUpDownMaxConnChannels.Value);
            this.UpdateMemoryTab();
            MessageHandler.DebugExit();
        }

        private void storeConfigFileTextBox_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void storeConfigModelComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void storeIdTextBox_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void privateKeyFileTextBox_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void publicKeyFileTextBox_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void spiLockKeyFileTextBox_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        private void encKeyFileTextBox_TextChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            this.UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Builds the tooltips when the form loads; ranges are read from the controls, so they
        /// always show the limits set on those controls.
        /// </summary>
        private void MemConfigApp_Load(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            this.mToolTip = new ToolTip();
            this.mToolTip.AutoPopDelay = 1000;
            this.mToolTip.InitialDelay = 500;
            this.mToolTip.ReshowDelay = 500;
            this.mToolTip.ShowAlways = true;

            this.mToolTip.SetToolTip(this.chkBoxOtau,
                "If using OTA then Flash store size is aligned to 8KB boundary else 4KB");
            this.mToolTip.SetToolTip(this.numUpDownMaxMtu,
                "Range: "+ this.numUpDownMaxMtu.Minimum + " - " + this.numUpDownMaxMtu.Maximum);
            this.mToolTip.SetToolTip(this.numUpDownWhiteList,
                "Range: " + this.numUpDownWhiteList.Minimum + " - " + this.numUpDownWhiteList.Maximum);
            this.mToolTip.SetToolTip(this.numUpDownMaxConnChannels,
                "Range: " + this.numUpDownMaxConnChannels.Minimum + " - " + this.numUpDownMaxConnChannels.Maximum);
            this.mToolTip.SetToolTip(this.numUpDownMpsSize,
                "If CoC is 0 then MPS Size is not used, Range: " + this.numUpDownMpsSize.Minimum + " - " + this.numUpDownMpsSize.Maximum);
            this.mToolTip.SetToolTip(this.numUpDownHeapExtSize,
                "Heap Extension Size is only valid for Single Bank Data RAM, Range: " + this.numUpDownHeapExtSize.Minimum + " - " + this.numUpDownHeapExtSize.Maximum);
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Project selection runs here, after the form is visible, so the file dialog appears over
        /// it. With a project folder the title gains " - &lt;folder&gt;" and the Stores tab is
        /// redrawn; without one the condition is only logged.
        /// </summary>
        private void MemConfigApp_Shown(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            this.SelectProject();
            if (String.IsNullOrEmpty(Path.GetDirectoryName(mProjectFile)))
            {
                MessageHandler.DebugBasic("Project path missing, required to run MemConfigApp");
            }
            else
            {
                this.Text += " - " + Path.GetDirectoryName(mProjectFile);
                this.UpdateStoreTab();
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Maps the combo text back to ChipType; text with no matching description gives the first
        /// chip type.
        /// </summary>
        private void chipTypeComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mChipType = GetEnumFromDescription<ChipType>(this.cmbBoxChipType.Text);
            UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Copies the MTU into mMaxMtu and recomputes RAM usage; unlike most handlers it leaves
        /// mPageEdited unchanged.
        /// </summary>
        private void maxMtuNumericUpDown_ValueChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mMaxMtu = Convert.ToInt16(this.numUpDownMaxMtu.Value);
            this.UpdateMemoryTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Compares against the single-bank description as a literal; any other text, including an
        /// empty one, means small Data RAM.
        /// </summary>
        private void dataRamComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mDataRam = (this.cmbBoxDataRam.Text.ToString() == "Single Bank (16KB)");
            this.UpdateMemoryTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Only copies the value; it is used when heap_config.h is next written.
        /// </summary>
        private void heapExtSizeNumericUpDown_ValueChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mHeapExtSize = Convert.ToInt16(this.numUpDownHeapExtSize.Value);
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Shows the hovered row's Contents cell (index 5) as the table tooltip and clears it when
        /// no row is under the pointer.
        /// </summary>
        private void storeTable_NodeMouseHover(object sender, DevComponents.AdvTree.TreeNodeMouseEventArgs e)
        {
            MessageHandler.DebugEntry();
            Node nodeOn = this.tblStore.GetNodeAt(e.X, e.Y);
            if (nodeOn != null)
            {
                if (nodeOn.Cells[5] != null)
                {
                    if (nodeOn.Cells[5].ToString() != mToolTip.GetToolTip(this.tblStore))
                    {
                        this.mToolTip.SetToolTip(this.tblStore, nodeOn.Cells[5].Text.ToString());
                    }
                }
                else
                {
                    this.mToolTip.SetToolTip(this.tblStore, "");
                }
            }
            else
            {
                this.mToolTip.SetToolTip(this.tblStore, "");
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Refits the Contents column when the group box is resized.
        /// </summary>
        private void storesGroupBox_SizeChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            this.tblStore.Columns[5].AutoSize();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Cancels any drop whose InsertPosition is -1.
        /// </summary>
        private void storeTable_BeforeNodeDrop(object sender, DevComponents.AdvTree.TreeDragDropEventArgs e)
        {
            MessageHandler.DebugEntry();
            if (e.InsertPosition == -1)
            {
                e.Cancel = true;
            }
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// A drag reorders only tree rows, not mStoreList; since WriteToStoreFile walks the tree,
        /// the new order reaches the file on the next apply.
        /// </summary>
        private void storeTable_DragDrop(object sender, DragEventArgs e)
        {
            MessageHandler.DebugEntry();
            mPageEdited = true;
            UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// MPS affects both the RAM estimate and the heap files, so it marks the page edited and
        /// redraws both tabs.
        /// </summary>
        private void mpsSizeNumericUpDown_ValueChanged(object sender, System.EventArgs e)
        {
            MessageHandler.DebugEntry();
            mMpsSize = Convert.ToInt32(this.numUpDownMpsSize.Value);
            mPageEdited = true;
            UpdateMemoryTab();
            UpdateStoreTab();
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Disposes the components container when releasing managed resources, then lets the base
        /// form clean up.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MemConfigAppUI));
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.tabMainForm = new System.Windows.Forms.TabControl();
            this.tabStore = new System.Windows.Forms.TabPage();
            this.grpBoxStores = new System.Windows.Forms.GroupBox();
            this.lblChipType = new System.Windows.Forms.Label();
            this.cmbBoxChipType = new System.Windows.Forms.ComboBox();
            this.lblFlashSizeAndSector = new System.Windows.Forms.Label();
            this.chkBoxOtau = new System.Windows.Forms.CheckBox();
            this.grpBoxMemDetails = new System.Windows.Forms.GroupBox();
            this.lblFlashSize = new System.Windows.Forms.Label();
            this.lblMtpSize = new System.Windows.Forms.Label();
            this.lblOtpSize = new System.Windows.Forms.Label();
            this.lblMtp = new System.Windows.Forms.Label();
            this.lblFlash = new System.Windows.Forms.Label();
            this.lblOtp = new System.Windows.Forms.Label();
            this.barFlashProgress = new System.Windows.Forms.ProgressBar();
            this.barMtpProgress = new System.Windows.Forms.ProgressBar();
            this.barOtpProgress = new System.Windows.Forms.ProgressBar();
            this.tblStore = new DevComponents.AdvTree.AdvTree();
            this.columnTblStoreMemory = new DevComponents.AdvTree.ColumnHeader();
            this.columnTblStoreType = new DevComponents.AdvTree.ColumnHeader();
            this.columnTblStoreId = new DevComponents.AdvTree.ColumnHeader();
            this.columnTblStoreSize = new DevComponents.AdvTree.ColumnHeader();
            this.columnTblStoreCached = new DevComponents.AdvTree.ColumnHeader();
            this.columnTblStoreContents = new DevComponents.AdvTree.ColumnHeader();
            this.tblStoreNodeConnector = new DevComponents.AdvTree.NodeConnector();
            this.tblStoreElementStyle = new DevComponents.DotNetBar.ElementStyle();
            this.lblFlashDetails = new System.Windows.Forms.Label();
            this.cmbBoxFlashSize = new System.Windows.Forms.ComboBox();
            this.btnAddrow = new System.Windows.Forms.Button();
            this.btnDeleteRow = new System.Windows.Forms.Button();
            this.tabMemory = new System.Windows.Forms.TabPage();
            this.grpBoxMemory = new System.Windows.Forms.GroupBox();
            this.lblMpsSize = new System.Windows.Forms.Label();
            this.numUpDownMpsSize = new System.Windows.Forms.NumericUpDown();
            this.numUpDownHeapExtSize = new System.Windows.Forms.NumericUpDown();
            this.numUpDownMaxConnChannels = new System.Windows.Forms.NumericUpDown();
            this.numUpDownWhiteList = new System.Windows.Forms.NumericUpDown();
            this.numUpDownMaxMtu = new System.Windows.Forms.NumericUpDown();
            this.cmbBoxDataRam = new System.Windows.Forms.ComboBox();
            this.lblDataRam = new System.Windows.Forms.Label();
            this.lblAppRamSize = new System.Windows.Forms.Label();
            this.lblAppRam = new System.Windows.Forms.Label();
            this.lblCramSize = new System.Windows.Forms.Label();
            this.lblMaxConnOriChannels = new System.Windows.Forms.Label();
            this.lblMaxWhiteList = new System.Windows.Forms.Label();
            this.lblMaxMtu = new System.Windows.Forms.Label();
            this.barAppRamProgress = new System.Windows.Forms.ProgressBar();
            this.btnApply = new System.Windows.Forms.Button();
            this.menuItemHelpAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.tabMainForm.SuspendLayout();
            this.tabStore.SuspendLayout();
            this.grpBoxStores.SuspendLayout();
            this.grpBoxMemDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tblStore)).BeginInit();
            this.tabMemory.SuspendLayout();
            this.grpBoxMemory.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownMpsSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownHeapExtSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownMaxConnChannels)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownWhiteList)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownMaxMtu)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOk.Location = new System.Drawing.Point(432, 549);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = "OK";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.ok_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(537, 549);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.cancel_Click);
            // 
            // tabMainForm
            // 
            this.tabMainForm.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tabMainForm.Controls.Add(this.tabStore);
            this.tabMainForm.Controls.Add(this.tabMemory);
            this.tabMainForm.Location = new System.Drawing.Point(-1, 2);
            this.tabMainForm.Name = "tabMainForm";
            this.tabMainForm.SelectedIndex = 0;
            this.tabMainForm.Size = new System.Drawing.Size(733, 541);
            this.tabMainForm.TabIndex = 23;
            // 
            // tabStore
            // 
            this.tabStore.Controls.Add(this.grpBoxStores);
            this.tabStore.Location = new System.Drawing.Point(4, 22);
            this.tabStore.Name = "tabStore";
            this.tabStore.Padding = new System.Windows.Forms.Padding(3);
            this.tabStore.Size = new System.Drawing.Size(725, 515);
            this.tabStore.TabIndex = 0;
            this.tabStore.Text = "Stores";
            this.tabStore.UseVisualStyleBackColor = true;
            // 
            // grpBoxStores
            // 
            this.grpBoxStores.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpBoxStores.Controls.Add(this.lblChipType);
            this.grpBoxStores.Controls.Add(this.cmbBoxChipType);
            this.grpBoxStores.Controls.Add(this.lblFlashSizeAndSector);
            this.grpBoxStores.Controls.Add(this.chkBoxOtau);
            this.grpBoxStores.Controls.Add(this.grpBoxMemDetails);
            this.grpBoxStores.Controls.Add(this.tblStore);
            this.grpBoxStores.Controls.Add(this.lblFlashDetails);
            this.grpBoxStores.Controls.Add(this.cmbBoxFlashSize);
            this.grpBoxStores.Controls.Add(this.btnAddrow);
            this.grpBoxStores.Controls.Add(this.btnDeleteRow);
            this.grpBoxStores.Location = new System.Drawing.Point(9, 22);
            this.grpBoxStores.Name = "grpBoxStores";
            this.grpBoxStores.Size = new System.Drawing.Size(719, 493);
            this.grpBoxStores.TabIndex = 24;
            this.grpBoxStores.TabStop = false;
            this.grpBoxStores.Text = "Configure Stores";
            this.grpBoxStores.SizeChanged += new System.EventHandler(this.storesGroupBox_SizeChanged);
            // 
            // lblChipType
            // 
            this.lblChipType.AutoSize = true;
            this.lblChipType.Location = new System.Drawing.Point(54, 30);
            this.lblChipType.Name = "lblChipType";
            this.lblChipType.Size = new System.Drawing.Size(55, 13);
            this.lblChipType.TabIndex = 26;
            this.lblChipType.Text = "Chip Type";
            // 
            // cmbBoxChipType
            // 
            this.cmbBoxChipType.FormattingEnabled = true;
            this.cmbBoxChipType.Location = new System.Drawing.Point(197, 26);
            this.cmbBoxChipType.Name = "cmbBoxChipType";
            this.cmbBoxChipType.Size = new System.Drawing.Size(270, 21);
            this.cmbBoxChipType.TabIndex = 25;
            this.cmbBoxChipType.SelectedIndexChanged += new System.EventHandler(this.chipTypeComboBox_SelectedIndexChanged);
            // 
            // lblFlashSizeAndSector
            // 
            this.lblFlashSizeAndSector.AutoSize = true;
            this.lblFlashSizeAndSector.Location = new System.Drawing.Point(479, 110);
            this.lblFlashSizeAndSector.Name = "lblFlashSizeAndSector";
            this.lblFlashSizeAndSector.Size = new System.Drawing.Size(99, 13);
            this.lblFlashSizeAndSector.TabIndex = 24;
            this.lblFlashSizeAndSector.Text = "flashSizeAndSector";
            // 
            // chkBoxOtau
            // 
            this.chkBoxOtau.AutoSize = true;
            this.chkBoxOtau.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.chkBoxOtau.Location = new System.Drawing.Point(54, 68);
            this.chkBoxOtau.Name = "chkBoxOtau";
            this.chkBoxOtau.Size = new System.Drawing.Size(160, 17);
            this.chkBoxOtau.TabIndex = 23;
            this.chkBoxOtau.Text = "Enable Over The Air Update";
            this.chkBoxOtau.UseVisualStyleBackColor = true;
            this.chkBoxOtau.CheckedChanged += new System.EventHandler(this.otauCheckBox_CheckedChanged);
            // 
            // grpBoxMemDetails
            // 
            this.grpBoxMemDetails.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpBoxMemDetails.Controls.Add(this.lblFlashSize);
            this.grpBoxMemDetails.Controls.Add(this.lblMtpSize);
            this.grpBoxMemDetails.Controls.Add(this.lblOtpSize);
            this.grpBoxMemDetails.Controls.Add(this.lblMtp);
            this.grpBoxMemDetails.Controls.Add(this.lblFlash);
            this.grpBoxMemDetails.Controls.Add(this.lblOtp);
            this.grpBoxMemDetails.Controls.Add(this.barFlashProgress);
            this.grpBoxMemDetails.Controls.Add(this.barMtpProgress);
            this.grpBoxMemDetails.Controls.Add(this.barOtpProgress);
            this.grpBoxMemDetails.Location = new System.Drawing.Point(51, 348);
            this.grpBoxMemDetails.Name = "grpBoxMemDetails";
            this.grpBoxMemDetails.Size = new System.Drawing.Size(654, 139);
            this.grpBoxMemDetails.TabIndex = 22;
            this.grpBoxMemDetails.TabStop = false;
            this.grpBoxMemDetails.Text = "Memory Details";
            // 
            // lblFlashSize
            // 
            this.lblFlashSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFlashSize.AutoSize = true;
            this.lblFlashSize.Location = new System.Drawing.Point(533, 102);
            this.lblFlashSize.Name = "lblFlashSize";
            this.lblFlashSize.Size = new System.Drawing.Size(49, 13);
            this.lblFlashSize.TabIndex = 24;
            this.lblFlashSize.Text = "flashSize";
            // 
            // lblMtpSize
            // 
            this.lblMtpSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblMtpSize.AutoSize = true;
            this.lblMtpSize.Location = new System.Drawing.Point(533, 66);
            this.lblMtpSize.Name = "lblMtpSize";
            this.lblMtpSize.Size = new System.Drawing.Size(44, 13);
            this.lblMtpSize.TabIndex = 23;
            this.lblMtpSize.Text = "mtpSize";
            // 
            // lblOtpSize
            // 
            this.lblOtpSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblOtpSize.AutoSize = true;
            this.lblOtpSize.Location = new System.Drawing.Point(533, 30);
            this.lblOtpSize.Name = "lblOtpSize";
            this.lblOtpSize.Size = new System.Drawing.Size(42, 13);
            this.lblOtpSize.TabIndex = 22;
            this.lblOtpSize.Text = "otpSize";
            // 
            // lblMtp
            // 
            this.lblMtp.AutoSize = true;
            this.lblMtp.Location = new System.Drawing.Point(10, 66);
            this.lblMtp.Name = "lblMtp";
            this.lblMtp.Size = new System.Drawing.Size(30, 13);
            this.lblMtp.TabIndex = 20;
            this.lblMtp.Text = "MTP";
            // 
            // lblFlash
            // 
            this.lblFlash.AutoSize = true;
            this.lblFlash.Location = new System.Drawing.Point(10, 102);
            this.lblFlash.Name = "lblFlash";
            this.lblFlash.Size = new System.Drawing.Size(32, 13);
            this.lblFlash.TabIndex = 21;
            this.lblFlash.Text = "Flash";
            // 
            // lblOtp
            // 
            this.lblOtp.AutoSize = true;
            this.lblOtp.Location = new System.Drawing.Point(11, 30);
            this.lblOtp.Name = "lblOtp";
            this.lblOtp.Size = new System.Drawing.Size(29, 13);
            this.lblOtp.TabIndex = 19;
            this.lblOtp.Text = "OTP";
            // 
            // barFlashProgress
            // 
            this.barFlashProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.barFlashProgress.Location = new System.Drawing.Point(46, 93);
            this.barFlashProgress.Name = "barFlashProgress";
            this.barFlashProgress.Size = new System.Drawing.Size(481, 30);
            this.barFlashProgress.TabIndex = 18;
            // 
            // barMtpProgress
            // 
            this.barMtpProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.barMtpProgress.Location = new System.Drawing.Point(46, 57);
            this.barMtpProgress.Name = "barMtpProgress";
            this.barMtpProgress.Size = new System.Drawing.Size(481, 30);
            this.barMtpProgress.TabIndex = 17;
            // 
            // barOtpProgress
            // 
            this.barOtpProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.barOtpProgress.Location = new System.Drawing.Point(46, 21);
            this.barOtpProgress.Name = "barOtpProgress";
            this.barOtpProgress.Size = new System.Drawing.Size(481, 30);
            this.barOtpProgress.TabIndex = 16;
            // 
            // tblStore
            // 
            this.tblStore.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline;
            this.tblStore.AllowDrop = true;
            this.tblStore.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tblStore.BackColor = System.Drawing.SystemColors.Window;
            // 
            // 
            // 
            this.tblStore.BackgroundStyle.Class = "TreeBorderKey";
            this.tblStore.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblStore.Columns.Add(this.columnTblStoreMemory);
            this.tblStore.Columns.Add(this.columnTblStoreType);
            this.tblStore.Columns.Add(this.columnTblStoreId);
            this.tblStore.Columns.Add(this.columnTblStoreSize);
            this.tblStore.Columns.Add(this.columnTblStoreCached);
            this.tblStore.Columns.Add(this.columnTblStoreContents);
            this.tblStore.LicenseKey = "<DOTNETBAR-LICENSE-KEY>";
            this.tblStore.Location = new System.Drawing.Point(51, 142);
            this.tblStore.Name = "tblStore";
            this.tblStore.NodesConnector = this.tblStoreNodeConnector;
            this.tblStore.NodeStyle = this.tblStoreElementStyle;
            this.tblStore.PathSeparator = ";";
            this.tblStore.Size = new System.Drawing.Size(654, 164);
            this.tblStore.Styles.Add(this.tblStoreElementStyle);
            this.tblStore.TabIndex = 12;
            this.tblStore.Text = "storeTable";
            this.tblStore.NodeMouseHover += new DevComponents.AdvTree.TreeNodeMouseEventHandler(this.storeTable_NodeMouseHover);
            this.tblStore.BeforeNodeDrop += new DevComponents.AdvTree.TreeDragDropEventHandler(this.storeTable_BeforeNodeDrop);
            this.tblStore.DragDrop += new System.Windows.Forms.DragEventHandler(this.storeTable_DragDrop);
            // 
            // columnTblStoreMemory
            // 
            this.columnTblStoreMemory.Name = "columnTblStoreMemory";
            this.columnTblStoreMemory.SortingEnabled = false;
            this.columnTblStoreMemory.Text = "Memory";
            this.columnTblStoreMemory.Width.Absolute = 75;
            // 
            // columnTblStoreType
            // 
            this.columnTblStoreType.Name = "columnTblStoreType";
            this.columnTblStoreType.SortingEnabled = false;
            this.columnTblStoreType.Text = "Type";
            this.columnTblStoreType.Width.Absolute = 60;
            // 
            // columnTblStoreId
            // 
            this.columnTblStoreId.Name = "columnTblStoreId";
            this.columnTblStoreId.SortingEnabled = false;
            this.columnTblStoreId.Text = "Id";
            this.columnTblStoreId.Width.Absolute = 60;
            // 
            // columnTblStoreSize
            // 
            this.columnTblStoreSize.Name = "columnTblStoreSize";
            this.columnTblStoreSize.SortingEnabled = false;
            this.columnTblStoreSize.Text = "Size";
            this.columnTblStoreSize.Width.Absolute = 60;
            // 
            // columnTblStoreCached
            // 
            this.columnTblStoreCached.Name = "columnTblStoreCached";
            this.columnTblStoreCached.SortingEnabled = false;
            this.columnTblStoreCached.Text = "Cached";
            this.columnTblStoreCached.Width.Absolute = 60;
            // 
            // columnTblStoreContents
            // 
            this.columnTblStoreContents.Name = "columnTblStoreContents";
            this.columnTblStoreContents.SortingEnabled = false;
            this.columnTblStoreContents.StretchToFill = true;
            this.columnTblStoreContents.Text = "Contents";
            // 
            // tblStoreNodeConnector
            // 
            this.tblStoreNodeConnector.LineColor = System.Drawing.SystemColors.ControlText;
            // 
            // tblStoreElementStyle
            // 
            this.tblStoreElementStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tblStoreElementStyle.Name = "tblStoreElementStyle";
            this.tblStoreElementStyle.TextColor = System.Drawing.SystemColors.ControlText;
            // 
            // lblFlashDetails
            // 
            this.lblFlashDetails.AutoSize = true;
            this.lblFlashDetails.Location = new System.Drawing.Point(54, 110);
            this.lblFlashDetails.Name = "lblFlashDetails";
            this.lblFlashDetails.Size = new System.Drawing.Size(67, 13);
            this.lblFlashDetails.TabIndex = 4;
            this.lblFlashDetails.Text = "Flash Details";
            // 
            // cmbBoxFlashSize
            // 
            this.cmbBoxFlashSize.AccessibleName = "Flash Size";
            this.cmbBoxFlashSize.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.cmbBoxFlashSize.FormattingEnabled = true;
            this.cmbBoxFlashSize.Location = new System.Drawing.Point(197, 106);
            this.cmbBoxFlashSize.Name = "cmbBoxFlashSize";
            this.cmbBoxFlashSize.Size = new System.Drawing.Size(270, 21);
            this.cmbBoxFlashSize.TabIndex = 3;
            this.cmbBoxFlashSize.SelectedIndexChanged += new System.EventHandler(this.flashSizeComboBox_SelectedIndexChanged);
            // 
            // btnAddrow
            // 
            this.btnAddrow.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAddrow.Location = new System.Drawing.Point(514, 312);
            this.btnAddrow.Name = "btnAddrow";
            this.btnAddrow.Size = new System.Drawing.Size(86, 23);
            this.btnAddrow.TabIndex = 13;
            this.btnAddrow.Text = "Add Store";
            this.btnAddrow.UseVisualStyleBackColor = true;
            this.btnAddrow.Click += new System.EventHandler(this.addrow_Click);
            // 
            // btnDeleteRow
            // 
            this.btnDeleteRow.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDeleteRow.Location = new System.Drawing.Point(619, 312);
            this.btnDeleteRow.Name = "btnDeleteRow";
            this.btnDeleteRow.Size = new System.Drawing.Size(86, 23);
            this.btnDeleteRow.TabIndex = 15;
            this.btnDeleteRow.Text = "Delete Store";
            this.btnDeleteRow.UseVisualStyleBackColor = true;
            this.btnDeleteRow.Click += new System.EventHandler(this.deleteRow_Click);
            // 
            // tabMemory
            // 
            this.tabMemory.Controls.Add(this.grpBoxMemory);
            this.tabMemory.Location = new System.Drawing.Point(4, 22);
            this.tabMemory.Name = "tabMemory";
            this.tabMemory.Padding = new System.Windows.Forms.Padding(3);
            this.tabMemory.Size = new System.Drawing.Size(725, 515);
            this.tabMemory.TabIndex = 1;
            this.tabMemory.Text = "Memory";
            this.tabMemory.UseVisualStyleBackColor = true;
            // 
            // grpBoxMemory
            // 
            this.grpBoxMemory.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grpBoxMemory.Controls.Add(this.lblMpsSize);
            this.grpBoxMemory.Controls.Add(this.numUpDownMpsSize);
            this.grpBoxMemory.Controls.Add(this.numUpDownHeapExtSize);
            this.grpBoxMemory.Controls.Add(this.numUpDownMaxConnChannels);
            this.grpBoxMemory.Controls.Add(this.numUpDownWhiteList);
            this.grpBoxMemory.Controls.Add(this.numUpDownMaxMtu);
            this.grpBoxMemory.Controls.Add(this.cmbBoxDataRam);
            this.grpBoxMemory.Controls.Add(this.lblDataRam);
            this.grpBoxMemory.Controls.Add(this.lblAppRamSize);
            this.grpBoxMemory.Controls.Add(this.lblAppRam);
            this.grpBoxMemory.Controls.Add(this.lblCramSize);
            this.grpBoxMemory.Controls.Add(this.lblMaxConnOriChannels);
            this.grpBoxMemory.Controls.Add(this.lblMaxWhiteList);
            this.grpBoxMemory.Controls.Add(this.lblMaxMtu);
            this.grpBoxMemory.Controls.Add(this.barAppRamProgress);
            this.grpBoxMemory.Location = new System.Drawing.Point(9, 22);
            this.grpBoxMemory.Name = "grpBoxMemory";
            this.grpBoxMemory.Size = new System.Drawing.Size(710, 380);
            this.grpBoxMemory.TabIndex = 27;
            this.grpBoxMemory.TabStop = false;
            this.grpBoxMemory.Text = "Configure On-chip Memory";
            // 
            // lblMpsSize
            // 
            this.lblMpsSize.AutoSize = true;
            this.lblMpsSize.Location = new System.Drawing.Point(54, 174);
            this.lblMpsSize.Name = "lblMpsSize";
            this.lblMpsSize.Size = new System.Drawing.Size(53, 13);
            this.lblMpsSize.TabIndex = 35;
            this.lblMpsSize.Text = "MPS Size";
            // 
            // numUpDownMpsSize
            // 
            this.numUpDownMpsSize.Location = new System.Drawing.Point(241, 169);
            this.numUpDownMpsSize.Maximum = new decimal(new int[] {
            65535,
            0,
            0,
            0});
            this.numUpDownMpsSize.Minimum = new decimal(new int[] {
            23,
            0,
            0,
            0});
            this.numUpDownMpsSize.Name = "numUpDownMpsSize";
            this.numUpDownMpsSize.Size = new System.Drawing.Size(130, 20);
            this.numUpDownMpsSize.TabIndex = 34;
            this.numUpDownMpsSize.Value = new decimal(new int[] {
            23,
            0,
            0,
            0});
            this.numUpDownMpsSize.ValueChanged += new System.EventHandler(this.mpsSizeNumericUpDown_ValueChanged);
            // 
            // numUpDownHeapExtSize
            // 
            this.numUpDownHeapExtSize.Location = new System.Drawing.Point(241, 267);
            this.numUpDownHeapExtSize.Maximum = new decimal(new int[] {
            16384,
            0,
            0,
            0});
            this.numUpDownHeapExtSize.Name = "numUpDownHeapExtSize";
            this.numUpDownHeapExtSize.Size = new System.Drawing.Size(130, 20);
            this.numUpDownHeapExtSize.TabIndex = 33;
            this.numUpDownHeapExtSize.ValueChanged += new System.EventHandler(this.heapExtSizeNumericUpDown_ValueChanged);
            // 
            // numUpDownMaxConnChannels
            // 
            this.numUpDownMaxConnChannels.Location = new System.Drawing.Point(241, 122);
            this.numUpDownMaxConnChannels.Maximum = new decimal(new int[] {
            4,
            0,
            0,
            0});
            this.numUpDownMaxConnChannels.Name = "numUpDownMaxConnChannels";
            this.numUpDownMaxConnChannels.Size = new System.Drawing.Size(130, 20);
            this.numUpDownMaxConnChannels.TabIndex = 32;
            this.numUpDownMaxConnChannels.ValueChanged += new System.EventHandler(this.maxConnChannelsNumericUpDown_ValueChanged);
            // 
            // numUpDownWhiteList
            // 
            this.numUpDownWhiteList.Location = new System.Drawing.Point(241, 74);
            this.numUpDownWhiteList.Maximum = new decimal(new int[] {
            20,
            0,
            0,
            0});
            this.numUpDownWhiteList.Name = "numUpDownWhiteList";
            this.numUpDownWhiteList.Size = new System.Drawing.Size(130, 20);
            this.numUpDownWhiteList.TabIndex = 31;
            this.numUpDownWhiteList.ValueChanged += new System.EventHandler(this.whiteListNumericUpDown_ValueChanged);
            // 
            // numUpDownMaxMtu
            // 
            this.numUpDownMaxMtu.Location = new System.Drawing.Point(241, 26);
            this.numUpDownMaxMtu.Minimum = new decimal(new int[] {
            23,
            0,
            0,
            0});
            this.numUpDownMaxMtu.Name = "numUpDownMaxMtu";
            this.numUpDownMaxMtu.Size = new System.Drawing.Size(130, 20);
            this.numUpDownMaxMtu.TabIndex = 30;
            this.numUpDownMaxMtu.Value = new decimal(new int[] {
            23,
            0,
            0,
            0});
            this.numUpDownMaxMtu.ValueChanged += new System.EventHandler(this.maxMtuNumericUpDown_ValueChanged);
            // 
            // cmbBoxDataRam
            // 
            this.cmbBoxDataRam.FormattingEnabled = true;
            this.cmbBoxDataRam.Location = new System.Drawing.Point(241, 219);
            this.cmbBoxDataRam.Name = "cmbBoxDataRam";
            this.cmbBoxDataRam.Size = new System.Drawing.Size(130, 21);
            this.cmbBoxDataRam.TabIndex = 29;
            this.cmbBoxDataRam.SelectedIndexChanged += new System.EventHandler(this.dataRamComboBox_SelectedIndexChanged);
            // 
            // lblDataRam
            // 
            this.lblDataRam.AutoSize = true;
            this.lblDataRam.Location = new System.Drawing.Point(54, 222);
            this.lblDataRam.Name = "lblDataRam";
            this.lblDataRam.Size = new System.Drawing.Size(57, 13);
            this.lblDataRam.TabIndex = 28;
            this.lblDataRam.Text = "Data RAM";
            // 
            // lblAppRamSize
            // 
            this.lblAppRamSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblAppRamSize.AutoSize = true;
            this.lblAppRamSize.Location = new System.Drawing.Point(591, 319);
            this.lblAppRamSize.Name = "lblAppRamSize";
            this.lblAppRamSize.Size = new System.Drawing.Size(67, 13);
            this.lblAppRamSize.TabIndex = 27;
            this.lblAppRamSize.Text = "appRamSize";
            // 
            // lblAppRam
            // 
            this.lblAppRam.AutoSize = true;
            this.lblAppRam.Location = new System.Drawing.Point(54, 318);
            this.lblAppRam.Name = "lblAppRam";
            this.lblAppRam.Size = new System.Drawing.Size(120, 13);
            this.lblAppRam.TabIndex = 25;
            this.lblAppRam.Text = "Application RAM Usage";
            // 
            // lblCramSize
            // 
            this.lblCramSize.AutoSize = true;
            this.lblCramSize.Location = new System.Drawing.Point(54, 270);
            this.lblCramSize.Name = "lblCramSize";
            this.lblCramSize.Size = new System.Drawing.Size(105, 13);
            this.lblCramSize.TabIndex = 24;
            this.lblCramSize.Text = "Heap Extension Size";
            // 
            // lblMaxConnOriChannels
            // 
            this.lblMaxConnOriChannels.AutoSize = true;
            this.lblMaxConnOriChannels.Location = new System.Drawing.Point(54, 126);
            this.lblMaxConnOriChannels.Name = "lblMaxConnOriChannels";
            this.lblMaxConnOriChannels.Size = new System.Drawing.Size(174, 13);
            this.lblMaxConnOriChannels.TabIndex = 23;
            this.lblMaxConnOriChannels.Text = "Max Connection Oriented Channels";
            // 
            // lblMaxWhiteList
            // 
            this.lblMaxWhiteList.AutoSize = true;
            this.lblMaxWhiteList.Location = new System.Drawing.Point(54, 78);
            this.lblMaxWhiteList.Name = "lblMaxWhiteList";
            this.lblMaxWhiteList.Size = new System.Drawing.Size(105, 13);
            this.lblMaxWhiteList.TabIndex = 22;
            this.lblMaxWhiteList.Text = "Max Whitelist Entries";
            // 
            // lblMaxMtu
            // 
            this.lblMaxMtu.AutoSize = true;
            this.lblMaxMtu.Location = new System.Drawing.Point(54, 30);
            this.lblMaxMtu.Name = "lblMaxMtu";
            this.lblMaxMtu.Size = new System.Drawing.Size(78, 13);
            this.lblMaxMtu.TabIndex = 21;
            this.lblMaxMtu.Text = "Maximum MTU";
            // 
            // barAppRamProgress
            // 
            this.barAppRamProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.barAppRamProgress.Location = new System.Drawing.Point(241, 310);
            this.barAppRamProgress.Name = "barAppRamProgress";
            this.barAppRamProgress.Size = new System.Drawing.Size(344, 30);
            this.barAppRamProgress.TabIndex = 20;
            // 
            // btnApply
            // 
            this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApply.Location = new System.Drawing.Point(642, 549);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 24;
            this.btnApply.Text = "Apply";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.applyButton_Click);
            // 
            // menuItemHelpAbout
            // 
            this.menuItemHelpAbout.Name = "menuItemHelpAbout";
            this.menuItemHelpAbout.Size = new System.Drawing.Size(32, 19);
            // 
            // MemConfigAppUI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(744, 584);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.tabMainForm);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "MemConfigAppUI";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Memory Configuration Application";
            this.Load += new System.EventHandler(this.MemConfigApp_Load);
            this.Shown += new System.EventHandler(this.MemConfigApp_Shown);
            this.tabMainForm.ResumeLayout(false);
            this.tabStore.ResumeLayout(false);
            this.grpBoxStores.ResumeLayout(false);
            this.grpBoxStores.PerformLayout();
            this.grpBoxMemDetails.ResumeLayout(false);
            this.grpBoxMemDetails.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tblStore)).EndInit();
            this.tabMemory.ResumeLayout(false);
            this.grpBoxMemory.ResumeLayout(false);
            this.grpBoxMemory.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownMpsSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownHeapExtSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownMaxConnChannels)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownWhiteList)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownMaxMtu)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
