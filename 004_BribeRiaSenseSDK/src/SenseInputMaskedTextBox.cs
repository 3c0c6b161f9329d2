using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;


namespace BribeRia.SenseSDK
{
	/// <summary>
	/// Named input formats; each member selects a fixed mask so a caller need not write an
	/// InputMask pattern by hand.
	/// </summary>
	public enum SenseInputMaskType
	{
		Integer,
		Float,
		PositiveInteger,
		PositiveFloat,
		Time,
		DateGb,
		DateUs,
		PhoneUk,
		Postcode
	};

	/// <summary>
	/// ApplyDeviceDefaults with "Size" and false stops the designer from replacing the control's
	/// size with a device default when it is dropped on a form.
	/// </summary>
	[ApplyDeviceDefaults(null, "Size", false)]
	[DesktopCompatible(true)]
	public class SenseMaskedEditControl : Control
	{
		/// <summary>
		/// The ambient value "False" matches the default, so the designer treats an unset property
		/// as false and writes no code for it.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"False")]
		public Boolean AcceptsReturn { set { } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"False")]
		public Boolean AcceptsTab { set { } }

		/// <summary>
		/// Hidden from the property grid because it reports run-time state that has no meaning at
		/// design time.
		/// </summary>
		[Browsable(false)]
		public Boolean CanUndo { get; }

		/// <summary>
		/// Declared with new, so it hides Control.Enabled; a call made through a Control reference
		/// reaches the base member, not this one.
		/// </summary>
		new public Boolean Enabled { set { } }

		new public Boolean Focused { get; }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Behavior")]
		[DefaultValue(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"True")]
		public Boolean HideSelection { set { } }

		new public char InputChar { set { } }

		/// <summary>
		/// A custom mask set here sits alongside StdInputMask, which picks one of the named formats
		/// instead.
		/// </summary>
		new public string InputMask { set { } }

		new public bool IsValid { get; }

		/// <summary>
		/// No DefaultValue is given, so the designer always serializes whatever value is set.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Behavior")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		public int MaxLength { set { } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Behavior")]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"False")]
		public Boolean ReadOnly { set { } }

		[Browsable(false)]
		public ScrollBars ScrollBars { set { } }

		/// <summary>
		/// Selection members are hidden from the grid; they describe the live caret and selection,
		/// which exist only at run time.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public string SelectedText { set { } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public int SelectionLength { set { } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public int SelectionStart { set { } }

		public SenseInputMaskType StdInputMask { set { } }

		new public object Tag { set { } }

		/// <summary>
		/// An empty default lets the designer skip serializing an unchanged text.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(string),"")]
		public override string Text { set { } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		public HorizontalAlignment TextAlign { set { } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public int TextLength { get; }

		/// <summary>
		/// Value is a designer-visible property in its own right, kept apart from Text, with an
		/// empty string as its default.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(string),"")]
		public string Value { set { } }

		/// <summary>
		/// Colours, dock and font are hidden from the grid so a form cannot override the control's
		/// own look.
		/// </summary>
		[Browsable(false)]
		public virtual Color BackColor { set { } }

		[Browsable(false)]
		public virtual DockStyle Dock { set { } }

		[Browsable(false)]
		new public virtual Font Font { set { } }

		[Browsable(false)]
		public virtual Color ForeColor { set { } }

		/// <summary>
		/// These events hide the Control events of the same name; a handler attached through a
		/// Control reference goes to the base event, not to these.
		/// </summary>
		new public event EventHandler GotFocus;
		new public event KeyEventHandler KeyDown;
		new public event KeyPressEventHandler KeyPress;
		new public event KeyEventHandler KeyUp;
		new public event EventHandler LostFocus;
		new public event EventHandler TextChanged;
		new public event EventHandler Validated;
		new public event CancelEventHandler Validating;

		public void ScrollToCaret() { }

		public void Select(int start, int length) { }

		public void SelectAll() { }

		/// <summary>
		/// This declares ToString with a void return, so it hides object.ToString rather than
		/// overriding it, and a call made through an object reference still reaches the base
		/// method.
		/// </summary>
		public void ToString() { }

		public void Undo() { }

		protected override void OnResize(EventArgs e) { }

		protected override void OnPaintBackground(PaintEventArgs e) { }

		protected override void OnPaint(PaintEventArgs e) { }

		/// <summary>
		/// The _tb_ handlers receive events from an inner box and pass them on through the events
		/// declared above.
		/// </summary>
		protected void _tb_KeyPress(Object sender, KeyPressEventArgs e) { }

		protected void _tb_KeyDown(Object sender, KeyEventArgs e) { }

		protected void _tb_KeyUp(Object sender, KeyEventArgs e) { }

		protected void _tb_GotFocus(Object sender, EventArgs e) { }

		protected void _tb_LostFocus(Object sender, EventArgs e) { }

		protected void _tb_Validating(Object sender, CancelEventArgs e) { }

		protected void _tb_Validated(Object sender, EventArgs e) { }

		protected void _tb_TextChanged(Object sender, EventArgs e) { }
	} //SenseMaskedEditControl
}
