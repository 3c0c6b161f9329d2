/*
 * Provides masked text entry. An inner TextBox does the editing, and this control filters each
 * typed character against a fixed mask of per-position placeholders, a regular expression for text
 * still being typed, or both; a second expression checks a complete entry. StdInputMask picks a
 * preset and Use installs the mask and patterns together. Fits checks partial input, IsValid
 * checks a finished entry, and RefuseUnfitting, run from the inner box's KeyPress before the
 * public KeyPress event, rejects characters and fills in mask literals. Most property setters
 * write straight through to the inner box, and its events are re-raised from this control.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;


using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;


namespace BribeRia.SenseSDK
{
	/// <summary>
	/// Presets for StdInputMask: Time, DateGb, DateUs and PhoneUk use a fixed mask, and the rest
	/// use patterns only.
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

	[ApplyDeviceDefaults(null, "Size", false)]
	[DesktopCompatible(true)]
	public class SenseMaskedEditControl : Control
	{
		/// <summary>
		/// The inner text box that carries the text; its events reach this control's events through
		/// the _tb_ handlers.
		/// </summary>
		private readonly TextBox _tb = new TextBox();

		public SenseMaskedEditControl()
		{
			SenseTouch.Host(this, _tb, _tb_KeyPress, _tb_KeyDown, _tb_KeyUp, _tb_GotFocus, _tb_LostFocus, _tb_Validating, _tb_Validated, _tb_TextChanged);
		}

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"False")]
		public Boolean AcceptsReturn { set { _tb.AcceptsReturn = value; } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"False")]
		public Boolean AcceptsTab { set { _tb.AcceptsTab = value; } }

		[Browsable(false)]
		public Boolean CanUndo { get { return _tb.CanUndo; } }

		new public Boolean Enabled { set { base.Enabled = value; Invalidate(); } }

		/// <summary>
		/// Reports the inner box's focus, since that box, not this control, takes the keyboard.
		/// </summary>
		new public Boolean Focused { get { return _tb.Focused; } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Behavior")]
		[DefaultValue(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"True")]
		public Boolean HideSelection { set { _tb.HideSelection = value; } }

		new public char InputChar { get; set; } = '_';

		/// <summary>
		/// Setting a custom mask drops any partial and full patterns a preset had installed.
		/// </summary>
		new public string InputMask { set { Use(value, null, null); } }

		new public bool IsValid
		{
			get
			{
				string text = _tb.Text;
				// With a mask, a valid entry must fill every position and fit each placeholder, so
				// 12:3 under 99:99 is invalid. The full pattern, when set, then decides: 25:00
				// fits the mask but fails the Time pattern. With neither mask nor full pattern,
				// any text is valid.
				if (mask != null && (text.Length != mask.Length || !Fits(text)))
					return false;
				return full == null || full.IsMatch(text);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Behavior")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		public int MaxLength { set { _tb.MaxLength = value; } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Behavior")]
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(Boolean),"False")]
		public Boolean ReadOnly { set { _tb.ReadOnly = value; } }

		[Browsable(false)]
		public ScrollBars ScrollBars { set { _tb.ScrollBars = value; } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public string SelectedText { set { _tb.SelectedText = value; } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public int SelectionLength { set { _tb.SelectionLength = value; } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public int SelectionStart { set { _tb.SelectionStart = value; } }

		public SenseInputMaskType StdInputMask
		{
			set
			{
				stdInputMask = value;
				switch (value)
				{
					// Each preset pairs a partial pattern that accepts prefixes of a valid entry,
					// such as - or 3. for Float, with a full pattern for the finished value.
					case SenseInputMaskType.Integer: Use(null, @"-?\d*", @"-?\d+"); break;
					case SenseInputMaskType.Float: Use(null, @"-?\d*(\.\d*)?", @"-?\d+(\.\d+)?"); break;
					case SenseInputMaskType.PositiveInteger: Use(null, @"\d*", @"\d+"); break;
					case SenseInputMaskType.PositiveFloat: Use(null, @"\d*(\.\d*)?", @"\d+(\.\d+)?"); break;
					// Time relies on the mask for shape, and checks hours 00–23 and minutes 00–59
					// only when the whole entry is tested.
					case SenseInputMaskType.Time: Use("99:99", null, @"([01]\d|2[0-3]):[0-5]\d"); break;
					case SenseInputMaskType.DateGb: Use("99/99/9999", null, @"(0[1-9]|[12]\d|3[01])/(0[1-9]|1[0-2])/\d{4}"); break;
					case SenseInputMaskType.DateUs: Use("99/99/9999", null, @"(0[1-9]|1[0-2])/(0[1-9]|[12]\d|3[01])/\d{4}"); break;
					// PhoneUk has no full pattern, so any text that fills the mask's digit places
					// is valid.
					case SenseInputMaskType.PhoneUk: Use("99999 999999", null, null); break;
					// Postcode has no mask: up to eight letters, digits or spaces while typing,
					// and on completion a shape such as AB1 2CD.
					case SenseInputMaskType.Postcode: Use(null, @"[A-Za-z0-9 ]{0,8}", @"[A-Za-z]{1,2}\d[A-Za-z\d]? ?\d[A-Za-z]{2}"); break;
				}
			}
		}

		SenseInputMaskType stdInputMask;
		// A fixed mask (9 a digit, A a letter, a a letter or digit, # a digit, sign or space,
		// anything else itself), or patterns for what may be typed so far and for a whole entry.
		string mask;
		/// <summary>
		/// Null when a preset does not use it.
		/// </summary>
		System.Text.RegularExpressions.Regex partial, full;

		void Use(string mask, string partial, string full)
		{
			this.mask = mask;
			// Wrapping in ^( )$ anchors the whole pattern, so an alternation such as 0[1-9]|[12]\d
			// cannot match only part of the text.
			this.partial = partial == null ? null : new System.Text.RegularExpressions.Regex("^(" + partial + ")$");
			this.full = full == null ? null : new System.Text.RegularExpressions.Regex("^(" + full + ")$");
		}

		static bool IsLiteral(char m)
		{
			// Characters other than the four placeholders must appear as they are, such as the
			// colon in 99:99.
			return m != '9' && m != 'A' && m != 'a' && m != '#';
		}

		static bool FitsPlace(char m, char c)
		{
			switch (m)
			{
				case '9': return char.IsDigit(c);
				case 'A': return char.IsLetter(c);
				case 'a': return char.IsLetterOrDigit(c);
				case '#': return char.IsDigit(c) || c == '+' || c == '-' || c == ' ';
				default: return c == m;
			}
		}

		/// <summary>
		/// Whether text can be, or begin, an entry that fits the mask.
		/// </summary>
		bool Fits(string text)
		{
			if (mask != null)
			{
				// Text longer than the mask never fits; shorter text is checked only as far as it
				// goes, so partial input passes.
				if (text.Length > mask.Length)
					return false;
				for (int i = 0; i < text.Length; i++)
					if (!FitsPlace(mask[i], text[i]))
						return false;
			}
			// When a mask and a partial pattern are both set, both must pass; with neither set,
			// any text fits.
			return partial == null || partial.IsMatch(text);
		}

		/// <summary>
		/// Refuses a typed character that would leave text that does not fit; where the mask
		/// wants its own characters (a colon, a slash) first, they are put in before it.
		/// </summary>
		void RefuseUnfitting(KeyPressEventArgs e)
		{
			// Control characters such as backspace pass unfiltered, so editing keys keep working.
			if (char.IsControl(e.KeyChar))
				return;
			int at = _tb.SelectionStart;
			// The selection is removed first, since the typed character replaces it.
			string rest = _tb.Text.Remove(at, _tb.SelectionLength);
			string literals = "";
			// Gathers the literals the mask expects at the caret, stopping at a placeholder, at
			// the mask's end, or when the user typed that literal. Under 99/99/9999 with 12 typed,
			// typing 3 collects / and gives 12/3.
			while (mask != null && at + literals.Length < mask.Length && IsLiteral(mask[at + literals.Length]) && mask[at + literals.Length] != e.KeyChar)
				literals += mask[at + literals.Length];
			string candidate = rest.Insert(at, literals + e.KeyChar);
			// When literals are added the key is always marked handled, because the text is then
			// set directly with the literals included; if that candidate does not fit, nothing
			// changes.
			e.Handled = literals.Length > 0 || !Fits(candidate);
			if (literals.Length > 0 && Fits(candidate))
			{
				_tb.Text = candidate;
				// The caret goes after the inserted literals and the typed character.
				_tb.SelectionStart = at + literals.Length + 1;
			}
		}

		new public object Tag { set { base.Tag = value; Invalidate(); } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(string),"")]
		public override string Text { set { _tb.Text = value; } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		public HorizontalAlignment TextAlign { set { _tb.TextAlign = value; } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public int TextLength { get { return _tb.TextLength; } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		[AmbientValue(typeof(string),"")]
		public string Value
		{
			set
			{
				// Null becomes empty. Literals the text lacks are inserted at their mask
				// positions, so 1230 under 99:99 becomes 12:30; the loop rereads the grown text at
				// each step, and placeholders are not checked here.
				string text = value ?? "";
				if (mask != null)
					for (int i = 0; i < text.Length && i < mask.Length; i++)
						if (IsLiteral(mask[i]) && text[i] != mask[i])
							text = text.Insert(i, mask[i].ToString());
				_tb.Text = text;
			}
		}

		[Browsable(false)]
		public virtual Color BackColor { set { _tb.BackColor = value; } }

		[Browsable(false)]
		public virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Font Font { set { _tb.Font = value; } }

		[Browsable(false)]
		public virtual Color ForeColor { set { _tb.ForeColor = value; } }

		/// <summary>
		/// These hide the base events so subscribers get this control as the sender, not the inner
		/// box.
		/// </summary>
		new public event EventHandler GotFocus;
		new public event KeyEventHandler KeyDown;
		new public event KeyPressEventHandler KeyPress;
		new public event KeyEventHandler KeyUp;
		new public event EventHandler LostFocus;
		new public event EventHandler TextChanged;
		new public event EventHandler Validated;
		new public event CancelEventHandler Validating;

		public void ScrollToCaret() { _tb.ScrollToCaret(); }

		public void Select(int start, int length) { _tb.Select(start, length); }

		public void SelectAll() { _tb.SelectAll(); }

		public void ToString() { }

		public void Undo() { _tb.Undo(); }

		protected override void OnResize(EventArgs e) { base.OnResize(e); }

		protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

		protected override void OnPaint(PaintEventArgs e) { base.OnPaint(e); }

		/// <summary>
		/// Filtering runs before the public KeyPress, so subscribers see e.Handled already set for
		/// a refused key.
		/// </summary>
		protected void _tb_KeyPress(Object sender, KeyPressEventArgs e) { RefuseUnfitting(e); if (KeyPress != null) KeyPress(this, e); }

		protected void _tb_KeyDown(Object sender, KeyEventArgs e) { if (KeyDown != null) KeyDown(this, e); }

		protected void _tb_KeyUp(Object sender, KeyEventArgs e) { if (KeyUp != null) KeyUp(this, e); }

		protected void _tb_GotFocus(Object sender, EventArgs e) { if (GotFocus != null) GotFocus(this, e); }

		protected void _tb_LostFocus(Object sender, EventArgs e) { if (LostFocus != null) LostFocus(this, e); }

		protected void _tb_Validating(Object sender, CancelEventArgs e) { if (Validating != null) Validating(this, e); }

		protected void _tb_Validated(Object sender, EventArgs e) { if (Validated != null) Validated(this, e); }

		protected void _tb_TextChanged(Object sender, EventArgs e) { if (TextChanged != null) TextChanged(this, e); }
	} //SenseMaskedEditControl
}
