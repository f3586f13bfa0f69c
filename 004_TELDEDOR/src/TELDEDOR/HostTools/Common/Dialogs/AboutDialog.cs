using System.Drawing;
using System.Windows.Forms;
using TELDEDOR.HostTools.Common.Util;

namespace TELDEDOR.HostTools.Common.Dialogs
{
    /// <summary>The program's title, version and copyright, shown modally with an OK button.</summary>
    public class AboutDialog : Form
    {
        public AboutDialog()
        {
            Label lText = new Label();
            lText.Name = "labelAbout";
            lText.Text = AssemblyInfo.Title() + "\nVersion " + AssemblyInfo.Version() + "\n" + AssemblyInfo.Copyright();
            lText.SetBounds(12, 12, 296, 64);
            Button lOk = new Button();
            lOk.Text = "OK";
            lOk.DialogResult = DialogResult.OK;
            lOk.SetBounds(233, 84, 75, 23);
            Controls.Add(lText);
            Controls.Add(lOk);
            AcceptButton = lOk;
            CancelButton = lOk;
            ClientSize = new Size(320, 119);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "About " + AssemblyInfo.Title();
        }
    }
}
