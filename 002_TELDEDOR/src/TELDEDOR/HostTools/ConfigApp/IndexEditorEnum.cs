/*
 * Edits an index value by letting the user pick one of the named enum values from a drop-down
 * list. ParseMetadata must run first. It fills the list from the index metadata, takes the first
 * entry as the default, widens the box to fit the longest label, and only then hooks the selection
 * handler. Setting Value selects the matching entry. A user's selection writes back to mValue and
 * raises OnValueChanged only when the number differs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TELDEDOR.Hyd.ConfigurationTools;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;

namespace TELDEDOR.HostTools.ConfigApp
{
    sealed partial class IndexEditorEnum : IndexEditorBase
    {
        /// <summary>
        /// Set from the first enum entry that ParseMetadata adds; it stays 0 if the metadata has no
        /// enums.
        /// </summary>
        private int mDefaultValue;

        #region Public properties and methods

        public IndexEditorEnum()
        {
            MessageHandler.DebugEntry();
            InitializeComponent();
            MessageHandler.DebugExit();
        }

        public override Control EditControl
        {
            get
            {
                return this.comboBox1;
            }
        }

        public override string AdditionalInformation
        {
            get
            {
                return "Select index from list";
            }
        }

		// Protected: for newly added empty row, which we fill with DefaultIndex
		protected internal override int DefaultValue
		{
			get
			{
				return mDefaultValue;
			}
		}

		// Protected: normal get/set of value, without ahy extra behaviour 
		protected internal override int Value
		{
			get
			{
                return mValue;
			}
			set
			{
                MessageHandler.DebugEntry();
                mValue = value;
                // Scans for the first item whose number equals the new value; if none matches, the
                // selection is left as it was while mValue still takes the new value.
                int index = 0;
                foreach (NamedValue<UInt32> item in this.comboBox1.Items)
                {
                    if (item.Value == mValue)
                    {
                        // mValue already holds the new value, so the SelectedIndexChanged handler
                        // finds no difference and does not raise OnValueChanged.
                        this.comboBox1.SelectedIndex = index;
                        break;
                    }
                    index++;
                }
                MessageHandler.DebugExit();
			}
		}
			

		// Fills the drop-down list with the enum values from the index metadata
        protected internal override void ParseMetadata(TableIndex tableIndex)
		{

            MessageHandler.DebugEntry();
            this.comboBox1.Items.Clear();
			if (tableIndex.Enums != null)
			{
				string maxLenString = string.Empty; 

				foreach (KeyValuePair<string, uint> kvp in tableIndex.Enums)
				{
					NamedValue<UInt32> nvp = new NamedValue<uint>(kvp.Key, kvp.Value);
					if (this.comboBox1.Items.Count == 0)
					{
                        mDefaultValue = (int)kvp.Value;
					}
					this.comboBox1.Items.Add(nvp);
					string s = nvp.ToString();
					if (s.Length > maxLenString.Length)
					{
						maxLenString = s;
					}
				}

				// For example, if the longest label measures 70 pixels, the needed width is 90, so
				// the box grows from its designed 88 to 90.
				Size size = TextRenderer.MeasureText(maxLenString, this.Font);

				// Size of dropdown = maxLenString and 20 (for drop dowm button) plus some padding. 
				int width = size.Width + 20;
				if (this.comboBox1.Width < width)
				{
					this.comboBox1.Width = width;
				}
			}
			else
			{
				MessageHandler.DebugEnhancedFormat("Validation error: {0}", "Metadata contains no enum values" );
				// Errors accumulate in ValidationErrors, each ended by a carriage return.
				base.ValidationErrors += "Metadata contains no enum values" + "\r";
			}
			this.comboBox1.SelectedIndexChanged += new EventHandler(ComboBox1_SelectedIndexChanged);
            MessageHandler.DebugExit();
        }

        // Notes value change to set dirty flags.
        private void ComboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();
            NamedValue<UInt32> nvp = (NamedValue<UInt32>)this.comboBox1.SelectedItem;
            int val = (int)nvp.Value;
            // Reselecting the same value leaves mValue alone and does not mark the row dirty.
            if (this.mValue != val)
            {
                this.mValue = val;
                OnValueChanged();
            }
            MessageHandler.DebugExit();
        }

        #endregion // Public properties and methods
	}
}
