/*
 * Draws a checkbox with its text and flips an On/Off status when the user taps it. Touch handling
 * goes to a SenseTouch bound to the control: mouse-down and mouse-up are handed to it, and the
 * status toggles only when its Up call returns true. Painting asks the same touch object to lay
 * out the text and return the box rectangle, and the checkbox image is drawn into that rectangle.
 * Each appearance setter and a resize invalidate the control, so the next paint shows the change.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseCheckboxControl : System.Windows.Forms.Control
    {
        readonly SenseTouch touch;
        /// <summary>
        /// Starts at the default ItemStatus value and is read both by OnPaint and by the tap
        /// toggle.
        /// </summary>
        ItemStatus status;

        public SenseCheckboxControl()
        {
            touch = new SenseTouch(this);
        }

        public delegate void StatusEventHandler(object item, ItemStatus status);

        public bool Enabled { set { base.Enabled = value; Invalidate(); } }
        public string Text { set { base.Text = value; Invalidate(); } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Category("Appearance")]
        public ItemStatus Status
        {
            set
            {
                // Setting the current status again neither repaints nor raises OnStatusChanged.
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

        public event StatusEventHandler OnStatusChanged;
        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

        protected override void OnPaint(PaintEventArgs e)
        {
            // The rectangle returned by the touch helper decides where the box goes, and the text
            // comes from base.Text.
            Rectangle box = touch.PaintMarked(e.Graphics, base.Text);
            SenseAPIs.SenseImage.Control.Draw.CheckboxImage(e.Graphics, box, status == ItemStatus.On, base.Enabled);
        }

        protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }

        /// <summary>
        /// A tap toggles the status.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            // The toggle goes through the Status setter, so a tap also repaints and raises
            // OnStatusChanged.
            if (touch.Up(e))
                Status = status == ItemStatus.On ? ItemStatus.Off : ItemStatus.On;
            base.OnMouseUp(e);
        }
    }
}
