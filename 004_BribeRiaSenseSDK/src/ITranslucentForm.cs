using System;
using System.Drawing;
using System.Windows.Forms;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// A dark full-screen surface that its owner draws on through OnRender; a tap on it is
    /// reported through OnSenseClick.
    /// </summary>
    public class ITranslucentForm : Form
    {
        public delegate void OnRenderEventHandler(Graphics g);
        public delegate void OnMouseClickEventHandler(object sender);

        public event OnRenderEventHandler OnRender;
        public event OnMouseClickEventHandler OnSenseClick;

        public ITranslucentForm()
        {
            BackColor = Color.Black;
            DoubleBuffered = true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (OnRender != null)
                OnRender(e.Graphics);
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            if (OnSenseClick != null)
                OnSenseClick(this);
        }
    }
}
