/*
 * Implements a hand-drawn combo box: a rounded frame showing the selected entry's text and an
 * arrow, over a BindingList of text/value items. Selection is held as one index; SelectedItem,
 * SelectedText, SelectedValue and Text all resolve through the SelectedIndex setter, which
 * repaints and raises both change events only when the index changes. A tap, judged by SenseTouch,
 * opens a ListBox on the owning form just below the control, and picking a row removes and
 * disposes that list and selects the row.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
	[DesktopCompatible(true)]
	[ApplyDeviceDefaults(null, "Size", false)]
	public class SenseComboControl : Control
	{
		readonly SenseTouch touch;
		/// <summary>
		/// −1 means nothing is selected; SelectedItem, SelectedText and SelectedValue then read
		/// null.
		/// </summary>
		int selectedIndex = -1;
		/// <summary>
		/// Non-null only while the list is open, which ShowDropdown checks to refuse a second one.
		/// </summary>
		ListBox dropdown;
		SelectedIndexChangedEventHandler selectedIndexChanged;
		SelectedValueChangedEventHandler selectedValueChanged;

		public SenseComboControl()
		{
			touch = new SenseTouch(this);
		}

		new public Boolean Enabled { set { base.Enabled = value; Invalidate(); } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BindingList<Item> Items { get; } = new BindingList<Item>();

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		public int MaxDropdowns { get; set; } = 5;

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		new public Int32 SelectedIndex
		{
			set
			{
				// Setting the current index does nothing, so no repaint and no events. The value
				// is not range-checked, so callers must keep it within −1 to Items.Count − 1,
				// because SelectedItem indexes Items directly.
				if (value == selectedIndex)
					return;
				selectedIndex = value;
				Invalidate();
				if (selectedIndexChanged != null)
					selectedIndexChanged(this, value);
				if (selectedValueChanged != null)
					selectedValueChanged(this, SelectedValue);
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[DefaultValue(typeof(Object), "null")]
		public Item SelectedItem { get { return selectedIndex < 0 ? null : Items[selectedIndex]; } set { SelectedIndex = Items.IndexOf(value); } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		new public String SelectedText { get { return SelectedItem == null ? null : SelectedItem.Text; } set { SelectedIndex = IndexOf(Items.Count, delegate(int i) { return Items[i].Text == value; }); } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public Object SelectedValue { get { return SelectedItem == null ? null : SelectedItem.Value; } set { SelectedIndex = IndexOf(Items.Count, delegate(int i) { return Equals(Items[i].Value, value); }); } }

		/// <summary>
		/// The first of count entries that matches; -1 when none does.
		/// </summary>
		internal static int IndexOf(int count, Predicate<int> matches)
		{
			// A count of zero or less returns −1 without calling matches.
			for (int i = 0; i < count; i++)
				if (matches(i))
					return i;
			return -1;
		}

		[Browsable(false)]
		new public virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Font Font { set { base.Font = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }


        
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(false)]
		new public virtual String Text { set { SelectedText = value; } }

        public event SelectedIndexChangedEventHandler OnSelectedIndexChanged
        {
            add { selectedIndexChanged += value; }
            remove { selectedIndexChanged -= value; }
        }

        public event SelectedValueChangedEventHandler OnSelectedValueChanged
        {
            add { selectedValueChanged += value; }
            remove { selectedValueChanged -= value; }
        }

        public delegate void SelectedIndexChangedEventHandler(Object sender, Int32 index);

        public delegate void SelectedValueChangedEventHandler(Object sender, Object value);

		protected override void OnResize(EventArgs e) { base.OnResize(e); }

		protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

		/// <summary>
		/// The selected entry's text in a rounded box, with the drop-down arrow at its right.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rect = new Rectangle(0, 0, Width - 1, Height - 1);
			// The arrow area is a square at the right edge, as wide as the control is tall, and
			// the text stops at its left edge.
			Rectangle arrow = new Rectangle(rect.Right - rect.Height, rect.Top, rect.Height, rect.Height);
			e.Graphics.DrawRoundedRectangle(Focused ? SenseColors.Selection_Dark : Color.DimGray, base.Enabled ? Color.White : Color.Gainsboro, rect, new Size(rect.Height / 4, rect.Height / 4));
			SenseAPIs.SenseFont.Control.Draw.ComboText(e.Graphics, SelectedText, Rectangle.FromLTRB(rect.Left + Resolution.LRMargin, rect.Top, arrow.Left, rect.Bottom), touch.Pressed, base.Enabled);
			SenseAPIs.SenseImage.Control.Draw.ComboDropdownImage(e.Graphics, arrow);
		}

		protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// Only a release that SenseTouch counts as a tap opens the list.
			if (touch.Up(e))
				ShowDropdown();
			base.OnMouseUp(e);
		}

		protected override void OnGotFocus(EventArgs e) { Invalidate(); base.OnGotFocus(e); }

		protected override void OnLostFocus(EventArgs e) { Invalidate(); base.OnLostFocus(e); }

		/// <summary>
		/// Offers the entries in a list under the control, at most MaxDropdowns rows high; picking
		/// one selects it and closes the list.
		/// </summary>
		void ShowDropdown()
		{
			Form form = FindForm();
			// Nothing opens without a form to host the list, with no entries, or while a list is
			// already open.
			if (form == null || Items.Count == 0 || dropdown != null)
				return;
			dropdown = new ListBox { IntegralHeight = false };
			foreach (Item item in Items)
				dropdown.Items.Add(item.Text);
			// Row count is Items.Count capped at MaxDropdowns, with a floor of 1: 8 entries and
			// MaxDropdowns 5 give 5 rows, and a MaxDropdowns of 0 still gives one.
			int rows = Math.Max(1, Math.Min(Items.Count, MaxDropdowns));
			// Converts the control's bottom-left through screen coordinates into the form's client
			// coordinates, so the list lands right under the control even when it sits inside
			// nested containers.
			dropdown.Bounds = new Rectangle(form.PointToClient(PointToScreen(new Point(0, Height))), new Size(Width, rows * dropdown.ItemHeight + 4));
			// Preselected before the handler is attached, so copying the current selection does
			// not count as a pick.
			dropdown.SelectedIndex = selectedIndex;
			dropdown.SelectedIndexChanged += new EventHandler(OnDropdownPicked);
			form.Controls.Add(dropdown);
			dropdown.BringToFront();
			dropdown.Focus();
		}

		/// <summary>
		/// The entry picked in the drop-down list is selected, and the list closes.
		/// </summary>
		void OnDropdownPicked(object sender, EventArgs e)
		{
			// The index is read before the list is disposed; clearing dropdown afterwards lets
			// ShowDropdown open a new list later.
			int picked = dropdown.SelectedIndex;
			dropdown.Parent.Controls.Remove(dropdown);
			dropdown.Dispose();
			dropdown = null;
			SelectedIndex = picked;
		}

        /// <summary>
        /// Text/value pair with an extra Tag; the combo draws Text and reports Value.
        /// </summary>
        public class Item
        {

            public Item() { }

            public Item(String text, Object value)
            {
                Text = text;
                Value = value;
            }

            public Object Tag { get; set; }

            public String Text { get; set; }

            public Object Value { get; set; }

        } //Item
	} //SenseComboControl
}
