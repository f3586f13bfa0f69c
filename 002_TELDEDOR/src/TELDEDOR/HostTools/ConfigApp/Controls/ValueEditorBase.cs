using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// The editor of one value of a key (one element of an array key): under its name, the
    /// controls of the kind of value, laid out from top to bottom in mFields. Value is the key's
    /// name with the value as HtfText holds it, or null where none has been given.
    /// </summary>
    public abstract class ValueEditorBase : EditorBase
    {
        private readonly Label mValueName = new Label { AutoSize = true, Visible = false };

        protected readonly FlowLayoutPanel mFields = new FlowLayoutPanel
        {
            FlowDirection = FlowDirection.TopDown,
            WrapContents = false,
            AutoSize = true,
            Location = new Point(2, 2),
        };

        protected Metadata mMetadata;
        protected object mValue;

        protected ValueEditorBase()
        {
            mFields.Controls.Add(mValueName);
            Controls.Add(mFields);
            BorderStyle = BorderStyle.FixedSingle;
        }

        /// <summary>Makes the controls for mMetadata.</summary>
        protected abstract void ParseMetadata();

        /// <summary>Shows mValue in the controls.</summary>
        protected abstract void ShowValue();

        public abstract bool ReadOnly { set; }

        /// <summary>Reads the controls into the value; what is wrong goes to ValidationErrors.</summary>
        public abstract bool ValidateValue();

        /// <summary>False where the value has a part no control can edit, so the text editor is used.</summary>
        public virtual bool IsEditTypeKnown
        {
            get { return true; }
        }

        public override string AdditionalInformation
        {
            get { return MetadataHelpers.Dump(mMetadata); }
        }

        public Metadata Metadata
        {
            set
            {
                mMetadata = value;
                ParseMetadata();
                SetToolTip();
            }
        }

        public string ValueName
        {
            set
            {
                mValueName.Text = value;
                mValueName.Visible = true;
            }
        }

        public Size RequiredSize
        {
            get { return mFields.GetPreferredSize(Size.Empty) + new Size(8, 8); }
        }

        public KeyValuePair<string, object> Value
        {
            get { return new KeyValuePair<string, object>(mMetadata.Name, mValue); }
            set
            {
                mValue = value.Value;
                mLoading = true;
                ShowValue();
                mLoading = false;
                ValidationErrors = string.Empty;
            }
        }
    }
}
