/*
 * Lays out an element editor as one row: the name label, then the edit control a derived class
 * supplies, then the units label. Setting ElementName or Units re-runs layout, and OnLayout hides
 * an empty label and gives the edit control whatever width is left over.
 */
using System.Windows.Forms;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>An editor of one element of a value: its name, its edit control and its units, in a row.</summary>
    public abstract class ElementEditorBase : EditorBase
    {
        private readonly Label mNameLabel = new Label { AutoSize = true };
        private readonly Label mUnitsLabel = new Label { AutoSize = true };

        protected ElementEditorBase()
        {
            Controls.Add(mNameLabel);
            Controls.Add(mUnitsLabel);
        }

        public string ElementName
        {
            get { return mNameLabel.Text; }
            set { mNameLabel.Text = value; PerformLayout(); }
        }

        public string Units
        {
            get { return mUnitsLabel.Text; }
            set { mUnitsLabel.Text = value; PerformLayout(); }
        }

        public abstract Metadata Metadata { set; }

        public abstract object Value { get; set; }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // Nothing is placed until a derived class supplies an edit control.
            if (EditControl == null)
            {
                return;
            }
            int lLeft = Padding.Left;
            mNameLabel.Visible = !string.IsNullOrEmpty(mNameLabel.Text);
            if (mNameLabel.Visible)
            {
                mNameLabel.Location = new System.Drawing.Point(lLeft, Padding.Top + 3);
                lLeft += mNameLabel.Width + 3;
            }
            mUnitsLabel.Visible = !string.IsNullOrEmpty(mUnitsLabel.Text);
            int lUnits = mUnitsLabel.Visible ? mUnitsLabel.Width + 3 : 0;
            // Worked example: client width 300, no padding, a name label 60 wide and a units label
            // 20 wide. lLeft becomes 63, the control gets 300 - 63 - 23 = 214, and it is never
            // narrower than 30.
            EditControl.SetBounds(lLeft, Padding.Top, System.Math.Max(30, ClientSize.Width - lLeft - lUnits - Padding.Right), EditControl.Height);
            mUnitsLabel.Location = new System.Drawing.Point(EditControl.Right + 3, Padding.Top + 3);
        }
    }
}
