/*
 * Shows an enum key's value through one ElementEditorEnum. On each user choice it copies the
 * element's Int32 code into mValue before raising its own ValueChanged.
 */
using System.Windows.Forms;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>The value of an enum key, chosen by name.</summary>
    public class ValueEditorEnum : ValueEditorBase
    {
        private readonly ElementEditorEnum mEnum = new ElementEditorEnum { Size = new System.Drawing.Size(240, 28) };

        public ValueEditorEnum()
        {
            mFields.Controls.Add(mEnum);
            mEnum.ValueChanged += delegate
            {
                mValue = mEnum.Value;
                OnValueChanged();
            };
        }

        public override Control EditControl
        {
            get { return mEnum.EditControl; }
        }

        public override bool ReadOnly
        {
            set { mEnum.Enabled = !value; }
        }

        protected override void ParseMetadata()
        {
            mEnum.Metadata = mMetadata;
        }

        protected override void ShowValue()
        {
            mEnum.Value = mValue;
        }

        public override bool ValidateValue()
        {
            // Null means no enumerator is chosen, either because the user has not chosen one or
            // because a loaded code is not in the list.
            ValidationErrors = mValue == null ? "No value is chosen\r" : string.Empty;
            return mValue != null;
        }
    }
}
