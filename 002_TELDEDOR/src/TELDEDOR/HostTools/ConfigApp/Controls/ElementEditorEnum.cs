/*
 * Edits an enum element with a drop-down list that accepts only listed names. The Metadata setter
 * fills the list from the metadata's enumerators, and Value maps between the selected entry and
 * its Int32 code.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>An element chosen by name from its metadata's enumerators; its value is the Int32 code.</summary>
    public class ElementEditorEnum : ElementEditorBase
    {
        private readonly ComboBox mCombo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };

        public ElementEditorEnum()
        {
            Controls.Add(mCombo);
            // mLoading suppresses selection changes made while Value is being set, so only the
            // user's choices are reported.
            mCombo.SelectedIndexChanged += delegate { OnValueChanged(); };
        }

        public override Control EditControl
        {
            get { return mCombo; }
        }

        public override string AdditionalInformation
        {
            get { return "Select a value from the list"; }
        }

        public override Metadata Metadata
        {
            set
            {
                mCombo.Items.Clear();
                // Entries keep the order of the metadata's enumerator collection, and a selection
                // made before the list was rebuilt is gone.
                foreach (KeyValuePair<string, int> lEnum in value.Details.Enums)
                {
                    mCombo.Items.Add(new NamedValue<int>(lEnum.Key, lEnum.Value));
                }
                SetToolTip();
            }
        }

        /// <summary>Null, or a code no enumerator has, shows no choice and reads back as null.</summary>
        public override object Value
        {
            get
            {
                NamedValue<int> lItem = mCombo.SelectedItem as NamedValue<int>;
                return lItem == null ? null : (object)lItem.Value;
            }
            set
            {
                mLoading = true;
                // Clearing first means null, or a code no entry has, leaves nothing selected.
                // Codes are compared after Convert.ToInt32, so a ulong 3 matches an enumerator of
                // 3, and if several entries match, the last one wins.
                mCombo.SelectedIndex = -1;
                foreach (NamedValue<int> lItem in mCombo.Items)
                {
                    if (value != null && lItem.Value == Convert.ToInt32(value, CultureInfo.InvariantCulture))
                    {
                        mCombo.SelectedItem = lItem;
                    }
                }
                mLoading = false;
            }
        }
    }
}
