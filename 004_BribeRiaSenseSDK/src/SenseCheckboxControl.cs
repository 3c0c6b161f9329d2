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
        /// <summary>
        /// Same signature as the on/off control's StatusEventHandler, but a distinct type. A
        /// delegate instance of one cannot be assigned to the other.
        /// </summary>
        public delegate void StatusEventHandler(object item, ItemStatus status);

        public bool Enabled { set { } }
        /// <summary>
        /// Unlike the on/off control, Text is not hidden here, so the designer shows it.
        /// </summary>
        public string Text { set { } }

        /// <summary>
        /// Status is the designer-visible state that OnStatusChanged reports with.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Category("Appearance")]
        public ItemStatus Status { set { } }

        [Browsable(false)]
        public virtual Color BackColor { set { } }
        [Browsable(false)]
        public virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public virtual Font Font { set { } }
        [Browsable(false)]
        public virtual Color ForeColor { set { } }

        public event StatusEventHandler OnStatusChanged;
        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }
    }
}
