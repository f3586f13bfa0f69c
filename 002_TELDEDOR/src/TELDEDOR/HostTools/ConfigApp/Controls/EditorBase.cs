using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// The base of the editors of a key, its indexes and its elements: the control that edits,
    /// its tooltip, the errors the last check found, and ValueChanged, which a value set by the
    /// program (while mLoading) does not raise.
    /// </summary>
    public abstract class EditorBase : UserControl, ISupportInitialize
    {
        private readonly ToolTip mToolTip = new ToolTip();

        /// <summary>Set while the program shows a value, so that only the user's edits count as changes.</summary>
        protected bool mLoading;

        public abstract Control EditControl { get; }

        public abstract string AdditionalInformation { get; }

        public string ValidationErrors { get; protected set; } = string.Empty;

        protected virtual Size AdditionalSpaceRequired { get; set; }

        public event EventHandler ValueChanged;

        protected void OnValueChanged()
        {
            if (!mLoading && ValueChanged != null)
            {
                ValueChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>Shows the additional information, and the errors if any, over the edit control.</summary>
        protected void SetToolTip()
        {
            if (EditControl != null)
            {
                mToolTip.SetToolTip(EditControl, (AdditionalInformation + "\r" + ValidationErrors).Trim());
            }
        }

        /// <summary>The size the editor needs: its edit control's, with the space added around it.</summary>
        protected virtual Size ResizeControls()
        {
            return EditControl == null ? Size.Empty : EditControl.Size + Padding.Size + AdditionalSpaceRequired;
        }

        /// <summary>
        /// Under Mono an ErrorProvider shows its icon in a control it puts beside the control it
        /// marks. The key editor finds its index editors by their position among their siblings,
        /// so that control is taken out again.
        /// </summary>
        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            if (Parent != null)
            {
                foreach (Control lSibling in Parent.Controls.Cast<Control>().Where(c => c.GetType().DeclaringType == typeof(ErrorProvider)).ToList())
                {
                    Parent.Controls.Remove(lSibling);
                }
            }
        }

        public void BeginInit()
        {
            SuspendLayout();
        }

        public void EndInit()
        {
            ResumeLayout();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                mToolTip.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
