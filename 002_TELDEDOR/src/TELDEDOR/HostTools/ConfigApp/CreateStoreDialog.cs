/*
 * Collects the settings for a new configuration key store: location, id, size and an optional
 * linked application id. The caller may set the four properties before showing the dialog. The
 * Load handler copies them into the controls, and the FormClosing handler copies the controls back
 * into the properties. FormClosing runs whichever button closes the form, so the properties hold
 * the values on screen at closing.
 */
using System;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp
{
    internal partial class CreateStoreDialog : System.Windows.Forms.Form
    {
        public DeviceNvsTypes StoreLocation { get; set; }
        public int StoreId { get; set; }
        public int StoreSizeInBytes { get; set; }
        public int LinkedApplicationId { get; set; }

        public CreateStoreDialog()
        {
            // These defaults only reach the controls when Load runs. 4097 is 0x1001, which is
            // inside the 1 to 32767 range of the id control.
            StoreLocation = DeviceNvsTypes.NVS_STORE_TYPE_SMEM;
            StoreId = 4097;
            StoreSizeInBytes = 4096;
            LinkedApplicationId = 0; /* No linkage */

            InitializeComponent();
        }

        /// <summary>
        /// The indexes must match the order of the items added in Load: SMEM 0, MTP 1, OTP 2. A
        /// location not listed here selects index 0.
        /// </summary>
        private void ShowLocationAsComboSelection(DeviceNvsTypes location)
        {
            Int32 selectedIndex = 0;

            switch (location)
            {
                case DeviceNvsTypes.NVS_STORE_TYPE_OTP:
                    selectedIndex = 2;
                    break;
                case DeviceNvsTypes.NVS_STORE_TYPE_MTP:
                    selectedIndex = 1;
                    break;
                case DeviceNvsTypes.NVS_STORE_TYPE_SMEM:
                    selectedIndex = 0;
                    break;
            }

            this.comboBoxStoreLocation.SelectedIndex = selectedIndex;
        }

        /// <summary>
        /// This is the inverse of ShowLocationAsComboSelection. Any index other than 1 or 2,
        /// including -1 when nothing is selected, gives SMEM.
        /// </summary>
        private DeviceNvsTypes LocationFromCombo()
        {
            DeviceNvsTypes location = DeviceNvsTypes.NVS_STORE_TYPE_SMEM;

            switch (this.comboBoxStoreLocation.SelectedIndex)
            {
                case 2:
                    location = DeviceNvsTypes.NVS_STORE_TYPE_OTP;
                    break;
                case 1:
                    location = DeviceNvsTypes.NVS_STORE_TYPE_MTP;
                    break;
                default:
                    location = DeviceNvsTypes.NVS_STORE_TYPE_SMEM;
                    break;
            }

            return (location);
        }

        private void CreateStoreDialog_Load(object sender, EventArgs e)
        {
            this.comboBoxStoreLocation.Items.Clear();
            this.comboBoxStoreLocation.Items.Add("SMEM");
            this.comboBoxStoreLocation.Items.Add("MTP");
            this.comboBoxStoreLocation.Items.Add("OTP");

            // The items must be added before this call, or setting SelectedIndex would point past
            // an empty list.
            ShowLocationAsComboSelection(this.StoreLocation);
            this.numberUpDownStoreId.Value = this.StoreId;
            this.numericUpDownStoreSize.Value = this.StoreSizeInBytes;
            this.numberUpDownApplicationId.Value = this.LinkedApplicationId;

            /* Set the checkbox state and show application ID field as apt */
            this.checkBoxUseApplicationId.Checked = (this.LinkedApplicationId == 0) ? false : true;
            // Setting Checked to false on an already unchecked box raises no CheckedChanged event,
            // so the enabled state is set directly here.
            this.numberUpDownApplicationId.Enabled = this.checkBoxUseApplicationId.Checked;
        }

        private void CreateStoreDialog_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            this.StoreLocation = LocationFromCombo();
            this.StoreId = (int)this.numberUpDownStoreId.Value;
            this.StoreSizeInBytes = (int)this.numericUpDownStoreSize.Value;
            // An unchecked box stores 0, meaning no link, whatever the id field shows.
            if (this.checkBoxUseApplicationId.Checked)
            {
                this.LinkedApplicationId = (int)this.numberUpDownApplicationId.Value;
            }
            else
            {
                this.LinkedApplicationId = 0; // No link
            }
        }

        private void checkBoxUseApplicationId_CheckedChanged(object sender, EventArgs e)
        {
            if (this.checkBoxUseApplicationId.Checked)
            {
                this.numberUpDownApplicationId.Enabled = true;
            }
            else
            {
                this.numberUpDownApplicationId.Enabled = false;
            }
        }
    }
}
