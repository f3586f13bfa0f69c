/*
 * Runs a dialog that collects one store's memory type, store type, id, size, cached flag and
 * content file, and exposes them through public properties for the caller to read after it closes.
 * The constructor fills the combo boxes with defaults, then derives the store id from the list of
 * stores already configured. Control handlers copy each edited value into its property and refresh
 * which controls are enabled. Closing the form copies every value again, so the properties match
 * the controls on any close path.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using TELDEDOR.HostTools.Common.EngineFrameworkClr;


namespace TELDEDOR.HostTools.MemConfigApp
{
    public partial class formStoreEditor : Form
    {
        // ----------------------------------------------------------------
        #region Create public properties

        public string mMemoryType   { get; set; }
        public string mStoreType    { get; set; }
        public int    mStoreId      { get; set; }
        public int    mStoreSize    { get; set; }
        public bool   mCached       { get; set; }
        public string mContentFile  { get; set; }

        #endregion

        // ----------------------------------------------------------------
        #region Class constructors

        public formStoreEditor(List<MemConfigAppUI.StoreDetails> aStoreList)
        {
            MessageHandler.DebugEntry();

            InitializeComponent();

            // This list must be assigned before UpdateStoreId, which loops over it, and which
            // the store type's change in SetDefaults already runs. A null list throws there.
            mStoreList = aStoreList;
            SetDefaults();

            // UpdateControl reads mMemoryType and mStoreType, which SetDefaults has just filled.
            UpdateControl();
            // Passing true gives the id box its final value here: 1 for the first APP store,
            // otherwise one above the highest existing id. This replaces the 100 that SetDefaults
            // wrote.
            UpdateStoreId(true);

            MessageHandler.DebugExit();
        }

        #endregion
        
        // ----------------------------------------------------------------
        #region Class methods

        private void SetDefaults()
        {
            MessageHandler.DebugEntry();

            String aMemoryTypeDefault = "";
            // Skips FLASH when the flash type is "No Flash" and skips MTP on the CSR_B31024 chip
            // type; the first type kept becomes the default selection.
            foreach (MemConfigAppUI.MemoryType item in Enum.GetValues (typeof(MemConfigAppUI.MemoryType)))
            {
                if (MemConfigAppUI.mFlashType == "No Flash" && item == MemConfigAppUI.MemoryType.FLASH)
                {
                    continue;
                }
                
                if (MemConfigAppUI.mChipType == MemConfigAppUI.ChipType.CHIP_TYPE_CSR_B31024 && item == MemConfigAppUI.MemoryType.MTP)
                {
                    continue;
                }

                cmbBoxMemory.Items.Add(item);

                if (aMemoryTypeDefault == "")
                {
                    aMemoryTypeDefault = item.ToString();
                }
            }
            // Setting SelectedIndex raises memoryComboBox_SelectedIndexChanged, which stores the
            // text and updates whether the cached box is enabled.
            cmbBoxMemory.SelectedIndex = cmbBoxMemory.FindStringExact (aMemoryTypeDefault);

            foreach (MemConfigAppUI.StoreType item in Enum.GetValues (typeof (MemConfigAppUI.StoreType)))
            {
                cmbBoxStoreType.Items.Add (item.ToString ());
            }
            // Selecting APP raises typeComboBox_SelectedIndexChanged, so mStoreType already holds
            // "APP" before the lines below run.
            cmbBoxStoreType.SelectedIndex = cmbBoxStoreType.FindStringExact (MemConfigAppUI.StoreType.APP.ToString ());
            
            chkBoxCached.Checked   = false ;
            // Setting Value raises storeIdNumericUpDown_ValueChanged, which copies the value into
            // mStoreId.
            numUpDownStoreId.Value = 100   ;
            numUpDownStoreSize.Value = 8192;
            
            mMemoryType  = cmbBoxMemory.Text               ;
            mStoreType   = cmbBoxStoreType.Text            ;
            // Convert.ToInt16 throws OverflowException above 32767; at this point the box holds
            // 100.
            mStoreId     = Convert.ToInt16 (numUpDownStoreId.Value);
            mStoreSize   = Convert.ToInt32 (numUpDownStoreSize.Value);
            mCached      = chkBoxCached.Checked            ;
            mContentFile = txtBoxContentFile.Text          ;

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Enables the cached box only for FLASH memory, and the content-file box and button only
        /// for USER stores, by comparing the stored text with the enum names.
        /// </summary>
        private void UpdateControl()
        {
            MessageHandler.DebugEntry();

            chkBoxCached.Enabled     = (mMemoryType == MemConfigAppUI.MemoryType.FLASH.ToString ());
            btnContentFile.Enabled   = (mStoreType == MemConfigAppUI.StoreType.USER.ToString ());
            txtBoxContentFile.Enabled = (mStoreType == MemConfigAppUI.StoreType.USER.ToString ());

            MessageHandler.DebugExit();
        }

        private void UpdateStoreId ()
        {
            MessageHandler.DebugEntry();

            UpdateStoreId(false);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Allocates an id for a new store from mStoreList. An APP store gets the fixed id 1, with
        /// the box locked, while the list holds no APP store. Otherwise the box is unlocked and,
        /// when aSetStoreIdToMax is true, set to one above the highest existing id, never below 2.
        /// Example: existing ids 1 and 5 give 6, and an empty list gives 2.
        /// </summary>
        private void UpdateStoreId (bool aSetStoreIdToMax)
        {
            MessageHandler.DebugEntry();

            // APPLICATION Type Store already added
            bool bAppStoreEnable = true;

            // Keeps track of how many application stores have been added
            short aAppStoreCount = 0;
            
            // Find the first available store ID to allocate dynamically
            short aMaxStoreId = 1;

            foreach (MemConfigAppUI.StoreDetails item in mStoreList)
            {
                if (item.mStoreType == MemConfigAppUI.StoreType.APP)
                {
                    aAppStoreCount++;
                }
                if (item.mStoreId >= aMaxStoreId)
                {
                    // Convert.ToInt16 throws OverflowException when an existing id is 32767 or
                    // higher.
                    aMaxStoreId = Convert.ToInt16 (item.mStoreId + 1);
                }
            }

            if (aAppStoreCount != 0)
            {
                bAppStoreEnable = false;
            }

            if ((mStoreType == MemConfigAppUI.StoreType.APP.ToString ()) && (bAppStoreEnable != false))
            {
                numUpDownStoreId.Enabled = false;
                numUpDownStoreId.Value   = 1;
            }
            else
            {
                numUpDownStoreId.Enabled = true;

                // The value stays 1 only when no existing id is 1 or more, as with an empty list;
                // id 1 is the one the APP branch assigns.
                if (aMaxStoreId == 1)
                {
                    aMaxStoreId = 2;
                }
               
                if (aSetStoreIdToMax)
                {
                    numUpDownStoreId.Value = aMaxStoreId;
                }
            }

            MessageHandler.DebugExit();
        }

        #endregion

        // ----------------------------------------------------------------
        #region Event handlers - Button

        private void cancelStoreButton_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            // DialogResult stays unset, so a modal caller sees Cancel; FormClosing still copies
            // the control values into the properties.
            Close();

            MessageHandler.DebugExit();
        }

        private void okStoreButton_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            // Set before Close so that the caller of ShowDialog receives OK.
            DialogResult = DialogResult.OK;
            Close();

            MessageHandler.DebugExit();
        }

        private void contentFileButton_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            OpenFileDialog contentFileDialog = new OpenFileDialog ();

            // A cancelled file dialog leaves the existing path unchanged; the TextChanged handler
            // copies a chosen path into mContentFile.
            if (contentFileDialog.ShowDialog () == DialogResult.OK)
            {
                txtBoxContentFile.Text = contentFileDialog.FileName;
            }

            MessageHandler.DebugExit ();
        }

        /// <summary>
        /// Runs on every close path, OK or Cancel, so callers check DialogResult before using the
        /// copied values.
        /// </summary>
        private void StoreEditor_FormClosing(object sender, FormClosingEventArgs e)
        {
            MessageHandler.DebugEntry();

            mMemoryType = cmbBoxMemory.Text;
            mStoreType = cmbBoxStoreType.Text;
            mStoreId = (int)numUpDownStoreId.Value;
            mStoreSize = (int)numUpDownStoreSize.Value;
            mCached = chkBoxCached.Checked;
            mContentFile = txtBoxContentFile.Text;

            MessageHandler.DebugExit();
        }

        #endregion

        // ----------------------------------------------------------------
        #region Event Handler - Comboboxes
        
        private void typeComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry ();
            
            // Stored first because UpdateControl and UpdateStoreId both read mStoreType, not the
            // combo box.
            mStoreType = cmbBoxStoreType.Text;
            UpdateControl();
            // This overload keeps the current id unless the APP case forces it to 1.
            UpdateStoreId();

            MessageHandler.DebugExit ();
        }

        private void memoryComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry ();

            mMemoryType = cmbBoxMemory.Text;
            UpdateControl();

            MessageHandler.DebugExit ();
        }

        private void storeIdNumericUpDown_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry ();

            mStoreId = (int) numUpDownStoreId.Value;

            MessageHandler.DebugExit ();
        }

        private void storeSizeBox_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry ();

            // Both bounds of this box fit in an int, so the cast cannot overflow.
            mStoreSize = (int) numUpDownStoreSize.Value;
            UpdateControl ();

            MessageHandler.DebugExit ();
        }

        private void cachedCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry ();

            mCached = chkBoxCached.Checked;
            UpdateControl ();

            MessageHandler.DebugExit ();
        }

        private void contentFileTextBox_TextChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry ();

            mContentFile = txtBoxContentFile.Text;
            UpdateControl ();

            MessageHandler.DebugExit ();
        }

        #endregion

        // ----------------------------------------------------------------
        #region Event Handler - Form

        private void StoreEditor_Load(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            // Set the tooltips
            mToolTip = new ToolTip ();

            // Delays are in milliseconds: the tip appears after 500 ms and hides after 1000 ms,
            // and ShowAlways shows it even while the form is inactive.
            mToolTip.AutoPopDelay = 1000;
            mToolTip.InitialDelay = 500;
            mToolTip.ReshowDelay = 500;
            mToolTip.ShowAlways = true;
            mToolTip.SetToolTip (btnContentFile, "Set Content File for User Type Store");
            mToolTip.SetToolTip (txtBoxContentFile, "Set Content File for User Type Store");
            mToolTip.SetToolTip (numUpDownStoreId, "Range: " + 1 + " - " + 32767);

            MessageHandler.DebugExit();
        }

        #endregion

        /// <summary>
        /// Created in the Load handler, so it is null until the form first loads.
        /// </summary>
        private ToolTip mToolTip;
        /// <summary>
        /// Set once by the constructor; in this class only UpdateStoreId reads it.
        /// </summary>
        private List<MemConfigAppUI.StoreDetails> mStoreList;
    }
}
