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
        /// <summary>
        /// Handlers receive the value as an int.
        /// </summary>
        public delegate void ValueChangedEventHandler(object item, int value);

        public bool Enabled { set { } }

        /// <summary>
        /// Maximum, Minimum and Value have no DefaultValue, so the designer always writes all three
        /// to generated code.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Maximum { set { } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Minimum { set { } }

        /// <summary>
        /// Value is an int like Maximum and Minimum.
        /// </summary>
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public int Value { set { } }

        [Browsable(false)]
        public virtual Color BackColor { set { } }
        [Browsable(false)]
        public virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public virtual Font Font { set { } }
        [Browsable(false)]
        public virtual Color ForeColor { set { } }
        [Browsable(false)]
        public virtual string Text { set { } }

        /// <summary>
        /// The event passes the item and the value as an int.
        /// </summary>
        public event ValueChangedEventHandler OnValueChanged;
        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        /// <summary>
        /// Touch input on the picker arrives as mouse down and mouse up.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }
    }
}
