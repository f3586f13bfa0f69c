using System.Windows.Forms;

namespace TELDEDOR.HostTools.Common.Controls
{
    /// <summary>A vertical etched line down the middle of the control, between groups of fields.</summary>
    public class VSeparator : Control
    {
        public VSeparator()
        {
            SetStyle(ControlStyles.Selectable, false);
            SetStyle(ControlStyles.ResizeRedraw, true);
            TabStop = false;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            ControlPaint.DrawBorder3D(e.Graphics, Width / 2 - 1, 0, 2, Height, Border3DStyle.Etched, Border3DSide.Left);
        }
    }
}
