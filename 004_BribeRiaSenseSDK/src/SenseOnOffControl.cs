/*
 * Draws a label with an on/off switch beside it and flips an On/Off status on each tap. A
 * SenseTouch receives the mouse events. Its Pressed flag is passed to the switch image so a held
 * state can be shown, and a true result from its Up call toggles the status through the Status
 * setter. Paint splits the client area into a text part on the left and a switch on the right. It
 * then draws the switch image and its on/off text into the same rectangle.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseOnOffControl : System.Windows.Forms.Control
    {
        readonly SenseTouch touch;
        ItemStatus status;

        public SenseOnOffControl()
        {
            touch = new SenseTouch(this);
        }

        public delegate void StatusEventHandler(object item, ItemStatus status);

        public bool Enabled { set { base.Enabled = value; Invalidate(); } }

        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public ItemStatus Status
        {
            set
            {
                // An unchanged status is ignored, so there is no repaint and no OnStatusChanged.
                if (status == value)
                    return;
                status = value;
                Invalidate();
                if (OnStatusChanged != null)
                    OnStatusChanged(this, value);
            }
        }

        [Browsable(false)]
        public virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }
        [Browsable(false)]
        public virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }
        [Browsable(false)]
        public virtual Font Font { set { base.Font = value; Invalidate(); } }
        [Browsable(false)]
        public virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }
        [Browsable(false)]
        public virtual string Text { set { base.Text = value; Invalidate(); } }

        public event StatusEventHandler OnStatusChanged;
        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

        /// <summary>
        /// The text at the left and the switch, twice as wide as high, at the right.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // The switch is twice as wide as it is high unless the control is narrower. With Width
            // 200 and Height 41, width is min(199, 80) = 80 and the switch spans x 119 to 199.
            // With Width 61, it is min(60, 80) = 60 and starts at x 0, which leaves no room for
            // the label.
            int width = Math.Min(Width - 1, (Height - 1) * 2);
            Rectangle button = new Rectangle(Width - 1 - width, 0, width, Height - 1);
            // The label ends where the switch begins and uses the full Height, not Height - 1.
            SenseAPIs.SenseFont.Control.Draw.LabelText(e.Graphics, base.Text, Rectangle.FromLTRB(0, 0, button.Left, Height), HorizontalAlignment.Left, base.Enabled);
            // The image is drawn before the on/off text, so the text lands on top of the switch.
            SenseAPIs.SenseImage.Control.Draw.OnOffImage(e.Graphics, button, status == ItemStatus.On, touch.Pressed, base.Enabled);
            SenseAPIs.SenseFont.Control.Draw.OnOffText(e.Graphics, button, status == ItemStatus.On, base.Enabled);
        }
        protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }

        /// <summary>
        /// A tap toggles the status.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (touch.Up(e))
                Status = status == ItemStatus.On ? ItemStatus.Off : ItemStatus.On;
            base.OnMouseUp(e);
        }
    }
}
