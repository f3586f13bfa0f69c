using System.Drawing;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// An editor of its own for the structures whose metadata format is EditorFor. It is given
    /// the metadata, then the value (a dictionary of the field values, itself edited in place),
    /// and starts to raise changes once the first value is shown.
    /// </summary>
    public abstract class StructEditorBase : EditorBase
    {
        private bool mActive;

        /// <summary>The value being edited.</summary>
        protected object mValue;

        public string ElementName { get; set; }

        public abstract string EditorFor { get; }

        /// <summary>The size the editing controls take inside the editor; empty keeps the editor's own size.</summary>
        protected abstract Size EditControlInternalSize { get; }

        protected abstract bool ParseMetadata(Metadata metadata);

        protected abstract bool ActivateEditor();

        protected abstract bool ReadOnly { set; }

        /// <summary>Checks the value, adding what is wrong to ValidationErrors.</summary>
        protected abstract bool ValidateValue();

        /// <summary>Shows mValue in the editing controls.</summary>
        protected abstract bool SetValue();

        public Metadata Metadata
        {
            set { ParseMetadata(value); }
        }

        public object Value
        {
            get { return mValue; }
            set
            {
                mLoading = true;
                mValue = value;
                SetValue();
                if (!mActive)
                {
                    ActivateEditor();
                    mActive = true;
                }
                mLoading = false;
            }
        }

        public bool IsReadOnly
        {
            set { ReadOnly = value; }
        }

        /// <summary>The errors in the value, or empty text.</summary>
        public string CheckValue()
        {
            ValidationErrors = string.Empty;
            ValidateValue();
            return ValidationErrors;
        }

        protected override Size ResizeControls()
        {
            Size lInternal = EditControlInternalSize;
            return lInternal.IsEmpty ? Size : lInternal + Padding.Size + AdditionalSpaceRequired;
        }
    }
}
