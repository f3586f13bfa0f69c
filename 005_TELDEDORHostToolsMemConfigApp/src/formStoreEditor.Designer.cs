namespace TELDEDOR.HostTools.MemConfigApp
{
    partial class formStoreEditor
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(formStoreEditor));
            this.lblMemory = new System.Windows.Forms.Label();
            this.lblStoreType = new System.Windows.Forms.Label();
            this.lblStoreId = new System.Windows.Forms.Label();
            this.lblStoreSize = new System.Windows.Forms.Label();
            this.lblContentsFile = new System.Windows.Forms.Label();
            this.cmbBoxMemory = new System.Windows.Forms.ComboBox();
            this.cmbBoxStoreType = new System.Windows.Forms.ComboBox();
            this.btnOkAddStore = new System.Windows.Forms.Button();
            this.btnCancelAddStore = new System.Windows.Forms.Button();
            this.txtBoxContentFile = new System.Windows.Forms.TextBox();
            this.numUpDownStoreId = new System.Windows.Forms.NumericUpDown();
            this.numUpDownStoreSize = new System.Windows.Forms.NumericUpDown();
            this.chkBoxCached = new System.Windows.Forms.CheckBox();
            this.btnContentFile = new System.Windows.Forms.Button();

            ((System.ComponentModel.ISupportInitialize)(this.numUpDownStoreId)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownStoreSize)).BeginInit();
            this.SuspendLayout();
            // 
            // lblMemory
            // 
            this.lblMemory.AutoSize = true;
            this.lblMemory.Location = new System.Drawing.Point(27, 35);
            this.lblMemory.Name = "lblMemory";
            this.lblMemory.Size = new System.Drawing.Size(44, 13);
            this.lblMemory.TabIndex = 6;
            this.lblMemory.Text = "Memory";
            // 
            // lblStoreType
            // 
            this.lblStoreType.AutoSize = true;
            this.lblStoreType.Location = new System.Drawing.Point(27, 71);
            this.lblStoreType.Name = "lblStoreType";
            this.lblStoreType.Size = new System.Drawing.Size(59, 13);
            this.lblStoreType.TabIndex = 7;
            this.lblStoreType.Text = "Store Type";
            // 
            // lblStoreId
            // 
            this.lblStoreId.AutoSize = true;
            this.lblStoreId.Location = new System.Drawing.Point(27, 107);
            this.lblStoreId.Name = "lblStoreId";
            this.lblStoreId.Size = new System.Drawing.Size(44, 13);
            this.lblStoreId.TabIndex = 8;
            this.lblStoreId.Text = "Store Id";
            // 
            // lblStoreSize
            // 
            this.lblStoreSize.AutoSize = true;
            this.lblStoreSize.Location = new System.Drawing.Point(27, 143);
            this.lblStoreSize.Name = "lblStoreSize";
            this.lblStoreSize.Size = new System.Drawing.Size(90, 13);
            this.lblStoreSize.TabIndex = 9;
            this.lblStoreSize.Text = "Store Size (Bytes)";
            // 
            // lblContentsFile
            // 
            this.lblContentsFile.AutoSize = true;
            this.lblContentsFile.Location = new System.Drawing.Point(27, 219);
            this.lblContentsFile.Name = "lblContentsFile";
            this.lblContentsFile.Size = new System.Drawing.Size(69, 13);
            this.lblContentsFile.TabIndex = 11;
            this.lblContentsFile.Text = "Content (File)";
            // 
            // cmbBoxMemory
            // 
            this.cmbBoxMemory.FormattingEnabled = true;
            this.cmbBoxMemory.Location = new System.Drawing.Point(127, 31);
            this.cmbBoxMemory.Name = "cmbBoxMemory";
            this.cmbBoxMemory.Size = new System.Drawing.Size(150, 21);
            this.cmbBoxMemory.TabIndex = 12;
            this.cmbBoxMemory.SelectedIndexChanged += new System.EventHandler(this.memoryComboBox_SelectedIndexChanged);
            // 
            // cmbBoxStoreType
            // 
            this.cmbBoxStoreType.FormattingEnabled = true;
            this.cmbBoxStoreType.Location = new System.Drawing.Point(127, 67);
            this.cmbBoxStoreType.Name = "cmbBoxStoreType";
            this.cmbBoxStoreType.Size = new System.Drawing.Size(150, 21);
            this.cmbBoxStoreType.TabIndex = 13;
            this.cmbBoxStoreType.SelectedIndexChanged += new System.EventHandler(this.typeComboBox_SelectedIndexChanged);
            // 
            // btnOkAddStore
            // 
            this.btnOkAddStore.Location = new System.Drawing.Point(62, 265);
            this.btnOkAddStore.Name = "btnOkAddStore";
            this.btnOkAddStore.Size = new System.Drawing.Size(75, 23);
            this.btnOkAddStore.TabIndex = 16;
            this.btnOkAddStore.Text = "OK";
            this.btnOkAddStore.UseVisualStyleBackColor = true;
            this.btnOkAddStore.Click += new System.EventHandler(this.okStoreButton_Click);
            // 
            // btnCancelAddStore
            // 
            this.btnCancelAddStore.Location = new System.Drawing.Point(177, 265);
            this.btnCancelAddStore.Name = "btnCancelAddStore";
            this.btnCancelAddStore.Size = new System.Drawing.Size(75, 23);
            this.btnCancelAddStore.TabIndex = 17;
            this.btnCancelAddStore.Text = "Cancel";
            this.btnCancelAddStore.UseVisualStyleBackColor = true;
            this.btnCancelAddStore.Click += new System.EventHandler(this.cancelStoreButton_Click);
            // 
            // txtBoxContentFile
            // 
            this.txtBoxContentFile.Location = new System.Drawing.Point(130, 215);
            this.txtBoxContentFile.Name = "txtBoxContentFile";
            this.txtBoxContentFile.Size = new System.Drawing.Size(117, 20);
            this.txtBoxContentFile.TabIndex = 18;
            this.txtBoxContentFile.TextChanged += new System.EventHandler(this.contentFileTextBox_TextChanged);
            // 
            // numUpDownStoreId
            // 
            this.numUpDownStoreId.Location = new System.Drawing.Point(127, 103);
            this.numUpDownStoreId.Maximum = new decimal(new int[] {
            2147483647,
            0,
            0,
            0});
            this.numUpDownStoreId.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numUpDownStoreId.Name = "numUpDownStoreId";
            this.numUpDownStoreId.Size = new System.Drawing.Size(150, 20);
            this.numUpDownStoreId.TabIndex = 20;
            this.numUpDownStoreId.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numUpDownStoreId.ValueChanged += new System.EventHandler(this.storeIdNumericUpDown_ValueChanged);
            // 
            // numUpDownStoreSize
            // 
            this.numUpDownStoreSize.Location = new System.Drawing.Point(127, 139);
            this.numUpDownStoreSize.Maximum = new decimal(new int[] {
            2147483647,
            0,
            0,
            0});
            this.numUpDownStoreSize.Minimum = new decimal(new int[] {
            2147483647,
            0,
            0,
            -2147483648});
            this.numUpDownStoreSize.Name = "numUpDownStoreSize";
            this.numUpDownStoreSize.Size = new System.Drawing.Size(150, 20);
            this.numUpDownStoreSize.TabIndex = 23;
            this.numUpDownStoreSize.ValueChanged += new System.EventHandler(this.storeSizeBox_ValueChanged);
            // 
            // chkBoxCached
            // 
            this.chkBoxCached.AutoSize = true;
            this.chkBoxCached.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.chkBoxCached.Location = new System.Drawing.Point(27, 179);
            this.chkBoxCached.Name = "chkBoxCached";
            this.chkBoxCached.Size = new System.Drawing.Size(69, 17);
            this.chkBoxCached.TabIndex = 22;
            this.chkBoxCached.Text = "Cached  ";
            this.chkBoxCached.UseVisualStyleBackColor = true;
            this.chkBoxCached.CheckedChanged += new System.EventHandler(this.cachedCheckBox_CheckedChanged);
            // 
            // btnContentFile
            // 
            this.btnContentFile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnContentFile.Location = new System.Drawing.Point(247, 215);
            this.btnContentFile.Name = "btnContentFile";
            this.btnContentFile.Size = new System.Drawing.Size(30, 20);
            this.btnContentFile.TabIndex = 24;
            this.btnContentFile.Text = "...";
            this.btnContentFile.Click += new System.EventHandler(this.contentFileButton_Click);
            // 
            // formStoreEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(314, 302);
            this.Controls.Add(this.chkBoxCached);
            this.Controls.Add(this.numUpDownStoreSize);
            this.Controls.Add(this.numUpDownStoreId);
            this.Controls.Add(this.btnContentFile);
            this.Controls.Add(this.txtBoxContentFile);
            this.Controls.Add(this.btnCancelAddStore);
            this.Controls.Add(this.btnOkAddStore);
            this.Controls.Add(this.cmbBoxStoreType);
            this.Controls.Add(this.cmbBoxMemory);
            this.Controls.Add(this.lblContentsFile);
            this.Controls.Add(this.lblStoreSize);
            this.Controls.Add(this.lblStoreId);
            this.Controls.Add(this.lblStoreType);
            this.Controls.Add(this.lblMemory);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "formStoreEditor";
            this.Text = "Add Store";
            this.Load += new System.EventHandler(this.StoreEditor_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.StoreEditor_FormClosing);

            ((System.ComponentModel.ISupportInitialize)(this.numUpDownStoreId)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numUpDownStoreSize)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label lblMemory;
        private System.Windows.Forms.Label lblStoreType;
        private System.Windows.Forms.Label lblStoreId;
        private System.Windows.Forms.Label lblStoreSize;
        private System.Windows.Forms.Label lblContentsFile;
        private System.Windows.Forms.ComboBox cmbBoxMemory;
        private System.Windows.Forms.ComboBox cmbBoxStoreType;
        private System.Windows.Forms.Button btnOkAddStore;
        private System.Windows.Forms.Button btnCancelAddStore;
        private System.Windows.Forms.TextBox txtBoxContentFile;
        private System.Windows.Forms.NumericUpDown numUpDownStoreId;
        private System.Windows.Forms.NumericUpDown numUpDownStoreSize;
        private System.Windows.Forms.CheckBox chkBoxCached;
        private System.Windows.Forms.Button btnContentFile;
    }
}
