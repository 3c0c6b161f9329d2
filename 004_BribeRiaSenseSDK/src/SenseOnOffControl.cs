using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace BribeRia.SenseSDK
{
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseOnOffControl : System.Windows.Forms.Control
    {
        /// <summary>
        /// The delegate is nested in this class. It is a separate type from the other
        /// StatusEventHandler delegates even though the signature is the same.
        /// </summary>
        public delegate void StatusEventHandler(object item, ItemStatus status);

        /// <summary>
        /// Enabled shares its name with Control.Enabled. Code typed as Control reaches the base
        /// member.
        /// </summary>
        public bool Enabled { set { } }

        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public ItemStatus Status { set { } }

        [Browsable(false)]
        public virtual Color BackColor { set { } }
        [Browsable(false)]
        public virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public virtual Font Font { set { } }
        [Browsable(false)]
        public virtual Color ForeColor { set { } }
        /// <summary>
        /// Text is hidden from the grid along with the other inherited appearance properties.
        /// </summary>
        [Browsable(false)]
        public virtual string Text { set { } }

        public event StatusEventHandler OnStatusChanged;
        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        /// <summary>
        /// Touch input arrives as mouse down and mouse up.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }
    }
}
