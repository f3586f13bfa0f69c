using System.Windows.Forms;

namespace TELDEDOR.HostTools.Common.Dialogs
{
    public static class Utils
    {
        /// <summary>
        /// The path as it fits the control's width: whole when it fits, else its end after "...".
        /// </summary>
        public static string FitPathToControl(Control control, string path)
        {
            if (string.IsNullOrEmpty(path))
            {
                return path;
            }
            string lText = path;
            int lStart = 0;
            while (lStart < path.Length - 1 && TextRenderer.MeasureText(lText, control.Font).Width > control.ClientSize.Width)
            {
                lText = "..." + path.Substring(++lStart);
            }
            return lText;
        }
    }
}
