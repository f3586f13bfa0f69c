using System.Drawing;
using System.Windows.Forms;

namespace TELDEDOR.HostTools.Common.TestControl
{
    /// <summary>
    /// A label and a text box bound to a TestParameter: the user's text goes to the parameter as
    /// it is typed. Hidden while no parameter is bound.
    /// </summary>
    public class ArgumentEdit : UserControl
    {
        private readonly Label mLabel = new Label { AutoEllipsis = true };
        private readonly TextBox mEdit = new TextBox();
        private readonly ComboBox mChoice = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Visible = false };
        private TestParameter mParameter;

        public ArgumentEdit()
        {
            mLabel.SetBounds(0, 3, 112, 20);
            mEdit.SetBounds(112, 0, 96, 20);
            mChoice.Bounds = mEdit.Bounds;
            Controls.Add(mLabel);
            Controls.Add(mEdit);
            Controls.Add(mChoice);
            mChoice.SelectedIndexChanged += (s, e) => mEdit.Text = mChoice.Text;
            Size = new Size(208, 22);
            Visible = false;
            mEdit.TextChanged += (s, e) =>
            {
                if (mParameter != null)
                {
                    mParameter.Text = mEdit.Text;
                }
            };
        }

        public TestParameter TestParameter
        {
            get { return mParameter; }
            set
            {
                mParameter = null;
                mLabel.Text = value == null ? string.Empty : value.Name;
                mEdit.Text = value == null ? string.Empty : value.Text;
                mParameter = value;
                mChoice.Items.Clear();
                // Visible reads false while this edit is hidden, so the choice is kept here.
                bool lChoice = value != null && value.AllowedValues != null;
                mChoice.Visible = lChoice;
                mEdit.Visible = !lChoice;
                if (lChoice)
                {
                    foreach (long lAllowed in value.AllowedValues)
                    {
                        mChoice.Items.Add(lAllowed.ToString());
                    }
                    mChoice.SelectedItem = value.Text;
                }
                Visible = value != null;
            }
        }
    }
}
