/*
 * Shows a numeric range and lets a tap pick a value from the tap's horizontal position. Minimum,
 * Maximum and Value are held by a SenseNumericRange. Each setter passes its new number, together
 * with the other two current ones, to range.Set, and the range gets ReportValue as its callback
 * for announcing values through OnValueChanged. Mouse events go to a SenseTouch. When its Up call
 * returns true, range.Stepped turns the x coordinate and the width into a value, which is stored
 * through the Value setter. Painting is left entirely to the range.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseNumericControl : System.Windows.Forms.Control
    {
        readonly SenseTouch touch;
        readonly SenseNumericRange range;

        public SenseNumericControl()
        {
            touch = new SenseTouch(this);
            // ReportValue is the only link from the range back to OnValueChanged, and the range
            // decides when it is called.
            range = new SenseNumericRange(this, new Action<int>(ReportValue));
        }

        void ReportValue(int value)
        {
            if (OnValueChanged != null)
                OnValueChanged(this, value);
        }

        public delegate void ValueChangedEventHandler(object item, int value);

        public bool Enabled { set { base.Enabled = value; Invalidate(); } }

        /// <summary>
        /// Changing one bound keeps the other bound and the value as the range currently holds
        /// them.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Maximum { set { range.Set(range.Minimum, value, range.Value); } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Minimum { set { range.Set(value, range.Maximum, range.Value); } }

        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public int Value { set { range.Set(range.Minimum, range.Maximum, value); } }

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

        public event ValueChangedEventHandler OnValueChanged;
        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }
        /// <summary>
        /// The paint rectangle is one pixel smaller than the client size in each direction; for
        /// example, a 120 by 40 control gets a rectangle 119 wide and 39 high.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) { range.Paint(e.Graphics, new Rectangle(0, 0, Width - 1, Height - 1), base.Enabled, touch, false); }
        protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (touch.Up(e))
                Value = range.Stepped(e.X, Width);
            base.OnMouseUp(e);
        }
    }
}
