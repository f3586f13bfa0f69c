/*
 * Edits an integer table index with a NumberUpDown whose range comes from the index metadata.
 * ParseMetadata reads the minimum and maximum, and records a validation message for each limit
 * outside 0..255. It then applies both limits to the control and subscribes to the control's
 * changes. After that, each change passes through NumericUpDown1_ValueChanged, which copies the
 * new number into mValue and raises OnValueChanged only when the number differs.
 */
using System;
using System.Globalization;
using TELDEDOR.Hyd.ConfigurationTools;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.HostTools.Common.Controls;

namespace TELDEDOR.HostTools.ConfigApp
{
    /// <summary>
    /// Numeric index checkbox and integer selector.
    /// </summary>
    internal sealed class IndexEditorInt : IndexEditorBase
    {
        #region Private fields with public property
        private int mMinimumValue;
        private int mMaximumValue;

        private System.ComponentModel.IContainer components;
        internal NumberUpDown numberUpDown1;

        public override System.Windows.Forms.Control EditControl
        {
            get { return this.numberUpDown1; }
        }

        public override string AdditionalInformation
        {
            get
            {
                // With limits 0 and 15 this reads "Valid range for index is 0 .. 15".
                return string.Format(CultureInfo.InvariantCulture, "Valid range for index is {0} .. {1}", this.mMinimumValue, this.mMaximumValue);
            }
        }
        #endregion         // Private fields with public property

        #region IndexEditorBase members
        protected internal override int DefaultValue
        {
            // The lowest allowed index, so it follows the metadata parsed last.
            get { return mMinimumValue; }
        }

        protected internal override int Value
        {
            // Stays Int32.MaxValue until the control reports a change after ParseMetadata has
            // subscribed the handler.
            get { return mValue; }
            set
            {
                MessageHandler.DebugEntry();

                try
                {
                    // Writes only to the control; mValue follows through the ValueChanged handler,
                    // and only once ParseMetadata has subscribed it.
                    this.numberUpDown1.Value = value;
                }
                catch (Exception ex)
                {
                    // Any exception is shown as the control's error icon instead of being thrown
                    // to the caller.
                    SetError(this.numberUpDown1, ex.Message);
                }

                MessageHandler.DebugExit();
            }
        }
        #endregion         // IndexEditorBase members

        #region Non-virtual IndexEditorBase-specific member functions
        protected internal override void ParseMetadata(TableIndex tableIndex)
        {
            MessageHandler.DebugEntry();

            long validMinimumValue = 0;
            mMinimumValue = (int)tableIndex.Min;
            // For a Min of -1 this appends "Minimum value (-1) < minimum permissible value for
            // index (0)." followed by a carriage return, the separator between messages.
            if(mMinimumValue < validMinimumValue)
            {
                string s = string.Format(CultureInfo.InvariantCulture, "Minimum value ({0}) < minimum permissible value for index ({1}).",
                    mMinimumValue, validMinimumValue);
                MessageHandler.DebugEnhancedFormat("Validation error: {0}", s);
                this.ValidationErrors += s + "\r";
            }

            long validMaximumValue = 255;
            mMaximumValue = (int)tableIndex.Max;
            if(mMaximumValue > validMaximumValue)
            {
                string s = string.Format(CultureInfo.InvariantCulture, "Maximum value ({0}) > maximum permissible value for index ({1}).",
                    mMaximumValue, validMaximumValue);
                MessageHandler.DebugEnhancedFormat("Validation error: {0}", s);
                this.ValidationErrors += s + "\r";
            }

            // Both limits are applied even when they fall outside 0..255; the messages only report
            // the problem.
            this.numberUpDown1.Minimum = this.mMinimumValue;
            this.numberUpDown1.Maximum = this.mMaximumValue;
            // Each ParseMetadata call adds another subscription. For the same change, the later
            // handler calls find mValue already equal and raise nothing more.
            this.numberUpDown1.ValueChanged += new EventHandler(this.NumericUpDown1_ValueChanged);

            MessageHandler.DebugExit();
        }
        #endregion

        #region Event handlers
        private void NumericUpDown1_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            var value = (int)this.numberUpDown1.Value;
            // Because mValue starts at Int32.MaxValue, a first change to a value such as 5 differs
            // and is reported; repeating the same value is not.
            if (this.mValue != value)
            {
                this.mValue = value;

                OnValueChanged();
            }

            MessageHandler.DebugExit();
        }
        #endregion         // Event handlers

        #region Constructors
        public IndexEditorInt()
        {
            MessageHandler.DebugEntry();

            this.InitializeComponent();
            this.numberUpDown1.FieldWidth = 8;

            MessageHandler.DebugExit();
        }
        #endregion         // Constructors

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.numberUpDown1 = new NumberUpDown();
            ((System.ComponentModel.ISupportInitialize)(this.numberUpDown1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // numberUpDown1
            // 
            this.numberUpDown1.BackColor = System.Drawing.SystemColors.Window;
            this.numberUpDown1.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.numberUpDown1.FieldWidth = 8;
            this.numberUpDown1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.numberUpDown1.ForeColor = System.Drawing.SystemColors.WindowText;
            this.numberUpDown1.Increment = 1UL;
            this.numberUpDown1.Location = new System.Drawing.Point(3, 1);
            this.numberUpDown1.Maximum = new decimal(new int[] { 255, 0, 0, 0 });
            this.numberUpDown1.Minimum = new decimal(new int[] { 0, 0, 0, 0 });
            this.numberUpDown1.Name = "numberUpDown1";
            this.numberUpDown1.Size = new System.Drawing.Size(47, 20);
            this.numberUpDown1.TabIndex = 2;
            this.numberUpDown1.Text = "255";
            this.numberUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.numberUpDown1.Value = new decimal(new int[] { 255, 0, 0, 0 });
            // 
            // IndexEditorInt
            // 
            this.Controls.Add(this.numberUpDown1);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Name = "IndexEditorInt";
            ((System.ComponentModel.ISupportInitialize)(this.numberUpDown1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
