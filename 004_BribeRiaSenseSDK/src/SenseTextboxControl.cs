/*
 * Wraps a standard TextBox inside a custom control, so callers work with the outer control while
 * the inner box holds the text. Most property setters and the editing methods simply forward to
 * the inner box. Dock, Enabled and Tag instead set the outer control and repaint it. The inner
 * box's key, focus, validation and text events are handed on by the _tb_ handlers, which re-raise
 * them under this control's own event names with the outer control as sender. The constructor
 * passes the control, the inner box and all eight handlers to SenseTouch.Host.
 */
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
    [DesktopCompatible(true)]
    [ApplyDeviceDefaults(null, "Size", false)]
    public class SenseTextboxControl : Control
    {
        /// <summary>
        /// The inner text box that carries the text; its events reach this control's events through
        /// the _tb_ handlers.
        /// </summary>
        private readonly TextBox _tb = new TextBox();

        public SenseTextboxControl()
        {
            // No other line in this class passes the handlers along, and the events below are
            // raised only from those handlers, so this call is the only route by which any of them
            // can fire.
            SenseTouch.Host(this, _tb, _tb_KeyPress, _tb_KeyDown, _tb_KeyUp, _tb_GotFocus, _tb_LostFocus, _tb_Validating, _tb_Validated, _tb_TextChanged);
        }

        /// <summary>
        /// These are read from the inner box, so they describe its undo state, focus and text
        /// length rather than the outer control's.
        /// </summary>
        [Browsable(false)]
        public bool CanUndo { get { return _tb.CanUndo; } }
        public bool Focused { get { return _tb.Focused; } }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public int TextLength { get { return _tb.TextLength; } }

        [RefreshProperties(RefreshProperties.All)]
        [DefaultValue(typeof(char), "")]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(typeof(char), "")]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Behavior")]
        public char PasswordChar { set { _tb.PasswordChar = value; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(false)]
        public string SelectedText { set { _tb.SelectedText = value; } }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public int SelectionLength { set { _tb.SelectionLength = value; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(false)]
        public int SelectionStart { set { _tb.SelectionStart = value; } }

        /// <summary>
        /// Writes the text into the inner box only; this setter does not change base.Text.
        /// </summary>
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [DefaultValue("")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [RefreshProperties(RefreshProperties.All)]
        [AmbientValue("")]
        [Category("Appearance")]
        public override string Text { set { _tb.Text = value; } }

        [DefaultValue(false)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(false)]
        public bool AcceptsReturn { set { _tb.AcceptsReturn = value; } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(false)]
        [DefaultValue(false)]
        public bool AcceptsTab { set { _tb.AcceptsTab = value; } }

        [DefaultValue(true)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(true)]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public bool HideSelection { set { _tb.HideSelection = value; } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [Browsable(true)]
        public int MaxLength { set { _tb.MaxLength = value; } }

        [Browsable(true)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [AmbientValue(false)]
        [DefaultValue(false)]
        public bool Multiline { set { _tb.Multiline = value; } }

        [Browsable(true)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue(false)]
        [DefaultValue(false)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public bool ReadOnly { set { _tb.ReadOnly = value; } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public ScrollBars ScrollBars { set { _tb.ScrollBars = value; } }

        [Category("Appearance")]
        [Browsable(true)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public HorizontalAlignment TextAlign { set { _tb.TextAlign = value; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Category("Behavior")]
        [RefreshProperties(RefreshProperties.All)]
        [AmbientValue(false)]
        [Browsable(true)]
        [DefaultValue(false)]
        public bool WordWrap { set { _tb.WordWrap = value; } }

        /// <summary>
        /// Colors and font are applied to the inner box alone and cause no repaint of the outer
        /// control.
        /// </summary>
        [Browsable(false)]
        public virtual Color BackColor { set { _tb.BackColor = value; } }
        /// <summary>
        /// Dock, Enabled and Tag set the outer control and then invalidate it.
        /// </summary>
        [Browsable(false)]
        public virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }
        [Browsable(false)]
        public virtual Font Font { set { _tb.Font = value; } }
        [Browsable(false)]
        public virtual Color ForeColor { set { _tb.ForeColor = value; } }
        public bool Enabled { set { base.Enabled = value; Invalidate(); } }
        public object Tag { set { base.Tag = value; Invalidate(); } }

        /// <summary>
        /// These events hide the Control events of the same names, and only the _tb_ handlers raise
        /// them.
        /// </summary>
        public event EventHandler GotFocus;
        public event KeyEventHandler KeyDown;
        public event KeyPressEventHandler KeyPress;
        public event KeyEventHandler KeyUp;
        public event EventHandler LostFocus;
        public event EventHandler TextChanged;
        public event EventHandler Validated;
        public event CancelEventHandler Validating;
        public void ScrollToCaret() { _tb.ScrollToCaret(); }
        /// <summary>
        /// Start and length are handed to the inner box as given, so range handling is the
        /// TextBox's own.
        /// </summary>
        public void Select(int start, int length) { _tb.Select(start, length); }
        public void SelectAll() { _tb.SelectAll(); }
        /// <summary>
        /// Focus goes to the inner box, which is also where Focused reads from.
        /// </summary>
        public void SetFocus() { _tb.Focus(); }
        public void ToString() { }
        public void Undo() { _tb.Undo(); }
        /// <summary>
        /// Resize, background paint and paint only call the base class; nothing here resizes or
        /// moves the inner box.
        /// </summary>
        protected override void OnResize(EventArgs e) { base.OnResize(e); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }
        protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); }
        /// <summary>
        /// Each handler passes the inner box's own args object on unchanged, with this control as
        /// sender. A subscriber that sets e.Handled therefore changes the same args the inner box
        /// raised.
        /// </summary>
        protected void _tb_KeyPress(object sender, KeyPressEventArgs e) { if (KeyPress != null) KeyPress(this, e); }
        protected void _tb_KeyDown(object sender, KeyEventArgs e) { if (KeyDown != null) KeyDown(this, e); }
        protected void _tb_KeyUp(object sender, KeyEventArgs e) { if (KeyUp != null) KeyUp(this, e); }
        protected void _tb_GotFocus(object sender, EventArgs e) { if (GotFocus != null) GotFocus(this, e); }
        protected void _tb_LostFocus(object sender, EventArgs e) { if (LostFocus != null) LostFocus(this, e); }
        /// <summary>
        /// A subscriber that sets e.Cancel sets it on the inner box's CancelEventArgs, since the
        /// same object is passed through.
        /// </summary>
        protected void _tb_Validating(object sender, CancelEventArgs e) { if (Validating != null) Validating(this, e); }
        protected void _tb_Validated(object sender, EventArgs e) { if (Validated != null) Validated(this, e); }
        protected void _tb_TextChanged(object sender, EventArgs e) { if (TextChanged != null) TextChanged(this, e); }
    }
}
