using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// DesktopCompatible lets the Visual Studio designer host this control on the desktop. Keep
    /// designer attributes here usable there.
    /// </summary>
    [DesktopCompatible(true)]
    [ApplyDeviceDefaults(null, "Size", false)]
    public class SenseTextboxControl : Control
    {
        /// <summary>
        /// Browsable(false) only hides a member from the property grid. Code can still use it.
        /// </summary>
        [Browsable(false)]
        public bool CanUndo { get; }
        public bool Focused { get; }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public int TextLength { get; }

        /// <summary>
        /// All designer properties in this class carry RefreshProperties.All, so editing one in the
        /// property grid makes the grid re-read every other property.
        /// </summary>
        [RefreshProperties(RefreshProperties.All)]
        [DefaultValue(typeof(char), "")]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(typeof(char), "")]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Behavior")]
        public char PasswordChar { set { } }

        /// <summary>
        /// These three are hidden from the grid but marked for content serialization, so they still
        /// reach designer-generated code. Changing that attribute changes what the generated code
        /// contains.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(false)]
        public string SelectedText { set { } }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public int SelectionLength { set { } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(false)]
        public int SelectionStart { set { } }

        /// <summary>
        /// Text overrides Control.Text so these designer attributes apply to it. DefaultValue
        /// decides when the designer leaves it out of generated code.
        /// </summary>
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DefaultValue("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [AmbientValue("")]
        [Category("Appearance")]
        public override string Text { set { } }

        [DefaultValue(false)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(false)]
        public bool AcceptsReturn { set { } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(false)]
        [DefaultValue(false)]
        public bool AcceptsTab { set { } }

        [DefaultValue(true)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(true)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public bool HideSelection { set { } }

        /// <summary>
        /// MaxLength has no DefaultValue, so the designer cannot tell a default from a set value
        /// and writes it to generated code.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [Browsable(true)]
        public int MaxLength { set { } }

        [Browsable(true)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [AmbientValue(false)]
        [DefaultValue(false)]
        public bool Multiline { set { } }

        [Browsable(true)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(false)]
        [DefaultValue(false)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public bool ReadOnly { set { } }

        /// <summary>
        /// ScrollBars and TextAlign have no DefaultValue either, so the designer always serializes
        /// them.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public ScrollBars ScrollBars { set { } }

        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public HorizontalAlignment TextAlign { set { } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [AmbientValue(false)]
        [Browsable(true)]
        [DefaultValue(false)]
        public bool WordWrap { set { } }

        /// <summary>
        /// The inherited appearance and layout properties are hidden from the grid. They are
        /// virtual so subclasses can override them.
        /// </summary>
        [Browsable(false)]
        public virtual Color BackColor { set { } }
        [Browsable(false)]
        public virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public virtual Font Font { set { } }
        [Browsable(false)]
        public virtual Color ForeColor { set { } }
        /// <summary>
        /// Enabled and Tag share names with Control members. Code typed as SenseTextboxControl
        /// reaches these, while code typed as Control reaches the base ones.
        /// </summary>
        public bool Enabled { set { } }
        public object Tag { set { } }

        /// <summary>
        /// These events share names with Control's events. Subscribers get this class's events only
        /// when the reference is typed as SenseTextboxControl.
        /// </summary>
        public event EventHandler GotFocus;
        public event KeyEventHandler KeyDown;
        public event KeyPressEventHandler KeyPress;
        public event KeyEventHandler KeyUp;
        public event EventHandler LostFocus;
        public event EventHandler TextChanged;
        public event EventHandler Validated;
        /// <summary>
        /// Validating handlers can set CancelEventArgs.Cancel to veto the change.
        /// </summary>
        public event CancelEventHandler Validating;
        public void ScrollToCaret() { }
        public void Select(int start, int length) { }
        public void SelectAll() { }
        public void SetFocus() { }
        public void ToString() { }
        public void Undo() { }
        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        /// <summary>
        /// Protected, so subclasses can call or reuse them. Each takes the sender and argument
        /// types of the matching public event above.
        /// </summary>
        protected void _tb_KeyPress(object sender, KeyPressEventArgs e) { }
        protected void _tb_KeyDown(object sender, KeyEventArgs e) { }
        protected void _tb_KeyUp(object sender, KeyEventArgs e) { }
        protected void _tb_GotFocus(object sender, EventArgs e) { }
        protected void _tb_LostFocus(object sender, EventArgs e) { }
        protected void _tb_Validating(object sender, CancelEventArgs e) { }
        protected void _tb_Validated(object sender, EventArgs e) { }
        protected void _tb_TextChanged(object sender, EventArgs e) { }
    }
}
