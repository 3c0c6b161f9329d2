using System;
using System.Drawing;
using System.Windows.Forms;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// The title bar at the top of a Sense window, showing its Text.
    /// </summary>
    public class SenseHeaderControl : Control
    {
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            SenseAPIs.SenseImage.Control.Draw.HeaderImage(e.Graphics, Width, Height);
            SenseAPIs.SenseFont.Control.Draw.HeaderText(e.Graphics, Text, ClientRectangle);
            base.OnPaint(e);
        }

        // OnPaint covers the whole control.
        protected override void OnPaintBackground(PaintEventArgs e) { }
    }
}
