namespace TELDEDOR.HostTools.ConfigApp
{
    partial class CreateStoreDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.labelStoreLocation = new System.Windows.Forms.Label();
            this.comboBoxStoreLocation = new System.Windows.Forms.ComboBox();
            this.labelStoreId = new System.Windows.Forms.Label();
            this.numberUpDownStoreId = new TELDEDOR.HostTools.Common.Controls.NumberUpDown();
            this.labelStoreSize = new System.Windows.Forms.Label();
            this.numericUpDownStoreSize = new System.Windows.Forms.NumericUpDown();
            this.checkBoxUseApplicationId = new System.Windows.Forms.CheckBox();
            this.numberUpDownApplicationId = new TELDEDOR.HostTools.Common.Controls.NumberUpDown();
            this.label0x1 = new System.Windows.Forms.Label();
            this.label0x2 = new System.Windows.Forms.Label();
            this.labelBytes = new System.Windows.Forms.Label();
            this.groupBoxStoreDetails = new System.Windows.Forms.GroupBox();
            ((System.ComponentModel.ISupportInitialize)(this.numberUpDownStoreId)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownStoreSize)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numberUpDownApplicationId)).BeginInit();
            this.groupBoxStoreDetails.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonOK
            // 
            this.buttonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(265, 196);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 0;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(346, 196);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 1;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            // 
            // labelStoreLocation
            // 
            this.labelStoreLocation.AutoSize = true;
            this.labelStoreLocation.Location = new System.Drawing.Point(33, 29);
            this.labelStoreLocation.Name = "labelStoreLocation";
            this.labelStoreLocation.Size = new System.Drawing.Size(175, 13);
            this.labelStoreLocation.TabIndex = 2;
            this.labelStoreLocation.Text = "Select a Location for the new store:";
            // 
            // comboBoxStoreLocation
            // 
            this.comboBoxStoreLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxStoreLocation.FormattingEnabled = true;
            this.comboBoxStoreLocation.Location = new System.Drawing.Point(282, 25);
            this.comboBoxStoreLocation.Name = "comboBoxStoreLocation";
            this.comboBoxStoreLocation.Size = new System.Drawing.Size(63, 21);
            this.comboBoxStoreLocation.TabIndex = 3;
            // 
            // labelStoreId
            // 
            this.labelStoreId.AutoSize = true;
            this.labelStoreId.Location = new System.Drawing.Point(33, 64);
            this.labelStoreId.Name = "labelStoreId";
            this.labelStoreId.Size = new System.Drawing.Size(210, 13);
            this.labelStoreId.TabIndex = 4;
            this.labelStoreId.Text = "Define the (Unique) Id to apply to the store:";
            // 
            // numberUpDownStoreId
            // 
            this.numberUpDownStoreId.BackColor = System.Drawing.SystemColors.Window;
            this.numberUpDownStoreId.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.numberUpDownStoreId.FieldWidth = 16;
            this.numberUpDownStoreId.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.numberUpDownStoreId.Increment = ((ulong)(1ul));
            this.numberUpDownStoreId.LeadingZeros = true;
            this.numberUpDownStoreId.Location = new System.Drawing.Point(282, 62);
            this.numberUpDownStoreId.Maximum = new decimal(new int[] {
            32767,
            0,
            0,
            0});
            this.numberUpDownStoreId.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numberUpDownStoreId.Name = "numberUpDownStoreId";
            this.numberUpDownStoreId.Radix = TELDEDOR.HostTools.Common.Controls.Radix.HEX;
            this.numberUpDownStoreId.Separator = '\0';
            this.numberUpDownStoreId.TabIndex = 5;
            this.numberUpDownStoreId.Text = "0001";
            this.numberUpDownStoreId.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // labelStoreSize
            // 
            this.labelStoreSize.AutoSize = true;
            this.labelStoreSize.Location = new System.Drawing.Point(33, 100);
            this.labelStoreSize.Name = "labelStoreSize";
            this.labelStoreSize.Size = new System.Drawing.Size(193, 13);
            this.labelStoreSize.TabIndex = 6;
            this.labelStoreSize.Text = "Reserve how much space for the store:";
            // 
            // numericUpDownStoreSize
            // 
            this.numericUpDownStoreSize.Increment = new decimal(new int[] {
            64,
            0,
            0,
            0});
            this.numericUpDownStoreSize.Location = new System.Drawing.Point(282, 96);
            this.numericUpDownStoreSize.Maximum = new decimal(new int[] {
            2147483647,
            0,
            0,
            0});
            this.numericUpDownStoreSize.Minimum = new decimal(new int[] {
            2147483647,
            0,
            0,
            -2147483648});
            this.numericUpDownStoreSize.Name = "numericUpDownStoreSize";
            this.numericUpDownStoreSize.Size = new System.Drawing.Size(63, 20);
            this.numericUpDownStoreSize.TabIndex = 7;
            this.numericUpDownStoreSize.Value = new decimal(new int[] {
            80,
            0,
            0,
            0});
            // 
            // checkBoxUseApplicationId
            // 
            this.checkBoxUseApplicationId.AutoSize = true;
            this.checkBoxUseApplicationId.Location = new System.Drawing.Point(33, 133);
            this.checkBoxUseApplicationId.Name = "checkBoxUseApplicationId";
            this.checkBoxUseApplicationId.Size = new System.Drawing.Size(166, 17);
            this.checkBoxUseApplicationId.TabIndex = 8;
            this.checkBoxUseApplicationId.Text = "Use a specific Application Id?";
            this.checkBoxUseApplicationId.UseVisualStyleBackColor = true;
            this.checkBoxUseApplicationId.Visible = false;
            this.checkBoxUseApplicationId.CheckedChanged += new System.EventHandler(this.checkBoxUseApplicationId_CheckedChanged);
            // 
            // numberUpDownApplicationId
            // 
            this.numberUpDownApplicationId.BackColor = System.Drawing.SystemColors.Window;
            this.numberUpDownApplicationId.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.numberUpDownApplicationId.FieldWidth = 16;
            this.numberUpDownApplicationId.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.numberUpDownApplicationId.Increment = ((ulong)(1ul));
            this.numberUpDownApplicationId.LeadingZeros = true;
            this.numberUpDownApplicationId.Location = new System.Drawing.Point(282, 133);
            this.numberUpDownApplicationId.Maximum = new decimal(new int[] {
            65535,
            0,
            0,
            0});
            this.numberUpDownApplicationId.Minimum = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.numberUpDownApplicationId.Name = "numberUpDownApplicationId";
            this.numberUpDownApplicationId.Radix = TELDEDOR.HostTools.Common.Controls.Radix.HEX;
            this.numberUpDownApplicationId.Separator = '\0';
            this.numberUpDownApplicationId.TabIndex = 9;
            this.numberUpDownApplicationId.Text = "0000";
            this.numberUpDownApplicationId.Value = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.numberUpDownApplicationId.Visible = false;
            // 
            // label0x1
            // 
            this.label0x1.AutoSize = true;
            this.label0x1.Location = new System.Drawing.Point(262, 64);
            this.label0x1.Name = "label0x1";
            this.label0x1.Size = new System.Drawing.Size(18, 13);
            this.label0x1.TabIndex = 10;
            this.label0x1.Text = "0x";
            // 
            // label0x2
            // 
            this.label0x2.AutoSize = true;
            this.label0x2.Location = new System.Drawing.Point(262, 135);
            this.label0x2.Name = "label0x2";
            this.label0x2.Size = new System.Drawing.Size(18, 13);
            this.label0x2.TabIndex = 11;
            this.label0x2.Text = "0x";
            this.label0x2.Visible = false;
            // 
            // labelBytes
            // 
            this.labelBytes.AutoSize = true;
            this.labelBytes.Location = new System.Drawing.Point(351, 100);
            this.labelBytes.Name = "labelBytes";
            this.labelBytes.Size = new System.Drawing.Size(32, 13);
            this.labelBytes.TabIndex = 12;
            this.labelBytes.Text = "bytes";
            // 
            // groupBoxStoreDetails
            // 
            this.groupBoxStoreDetails.Controls.Add(this.labelBytes);
            this.groupBoxStoreDetails.Controls.Add(this.label0x2);
            this.groupBoxStoreDetails.Controls.Add(this.label0x1);
            this.groupBoxStoreDetails.Controls.Add(this.numberUpDownApplicationId);
            this.groupBoxStoreDetails.Controls.Add(this.checkBoxUseApplicationId);
            this.groupBoxStoreDetails.Controls.Add(this.numericUpDownStoreSize);
            this.groupBoxStoreDetails.Controls.Add(this.labelStoreSize);
            this.groupBoxStoreDetails.Controls.Add(this.numberUpDownStoreId);
            this.groupBoxStoreDetails.Controls.Add(this.labelStoreId);
            this.groupBoxStoreDetails.Controls.Add(this.comboBoxStoreLocation);
            this.groupBoxStoreDetails.Controls.Add(this.labelStoreLocation);
            this.groupBoxStoreDetails.Location = new System.Drawing.Point(10, 10);
            this.groupBoxStoreDetails.Name = "groupBoxStoreDetails";
            this.groupBoxStoreDetails.Size = new System.Drawing.Size(410, 160);
            this.groupBoxStoreDetails.TabIndex = 13;
            this.groupBoxStoreDetails.TabStop = false;
            this.groupBoxStoreDetails.Text = "Store Details";
            // 
            // CreateStoreDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(433, 230);
            this.Controls.Add(this.groupBoxStoreDetails);
            this.Controls.Add(this.buttonCancel);
            this.Controls.Add(this.buttonOK);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CreateStoreDialog";
            this.Padding = new System.Windows.Forms.Padding(9);
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Create a configuration Key Store";
            this.Load += new System.EventHandler(this.CreateStoreDialog_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CreateStoreDialog_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.numberUpDownStoreId)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numericUpDownStoreSize)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numberUpDownApplicationId)).EndInit();
            this.groupBoxStoreDetails.ResumeLayout(false);
            this.groupBoxStoreDetails.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Label labelStoreLocation;
        private System.Windows.Forms.ComboBox comboBoxStoreLocation;
        private System.Windows.Forms.Label labelStoreId;
        private TELDEDOR.HostTools.Common.Controls.NumberUpDown numberUpDownStoreId;
        private System.Windows.Forms.Label labelStoreSize;
        private System.Windows.Forms.NumericUpDown numericUpDownStoreSize;
        private System.Windows.Forms.CheckBox checkBoxUseApplicationId;
        private TELDEDOR.HostTools.Common.Controls.NumberUpDown numberUpDownApplicationId;
        private System.Windows.Forms.Label label0x1;
        private System.Windows.Forms.Label label0x2;
        private System.Windows.Forms.Label labelBytes;
        private System.Windows.Forms.GroupBox groupBoxStoreDetails;
    }
}
