/*
 * Contains a hand-drawn label and a combo item for the panel list. The label draws its Text with
 * the chosen alignment through the shared control text routine, and repaints whenever an
 * appearance setter runs or it is resized. SensePanelComboItem keeps a BindingList of entries and
 * a selected index. A tap, or Focus(true), replaces its children with one DropdownEntry per entry
 * and asks to show them; tapping an entry sets the combo's index and returns to the parent level.
 * Every selection path goes through SelectedIndex, which raises the index event and then the value
 * event.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
	[ApplyDeviceDefaults(null, "Size", false)]
	[DesktopCompatible(true)]
	public class SenseLabelControl : Control
	{
		new public Boolean Enabled { set { base.Enabled = value; Invalidate(); } }


		new public String Text { set { base.Text = value; Invalidate(); } }

		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		new public HorizontalAlignment TextAlign { set { textAlign = value; Invalidate(); } }

		/// <summary>
		/// Defaults to Left, the first HorizontalAlignment value, which LabelText draws as Near.
		/// </summary>
		HorizontalAlignment textAlign;

		[Browsable(false)]
		new public virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Font Font { set { base.Font = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }

		/// <summary>
		/// Repaints on resize because the text is laid out in the whole client rectangle, which has
		/// just changed.
		/// </summary>
		protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }

		protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

		protected override void OnPaint(PaintEventArgs e)
		{
			SenseAPIs.SenseFont.Control.Draw.LabelText(e.Graphics, base.Text, ClientRectangle, textAlign, base.Enabled);
		}
	} //SenseLabelControl


    public partial class SensePanelComboItem : SensePanelItemBase
    {
        public SensePanelComboItem() : this(null) { }

        public SensePanelComboItem(String name) : base(name)
        {
            Items = new BindingList<Item>();
            // Any add, removal or change in the entry list repaints the item.
            Items.ListChanged += new ListChangedEventHandler(OnItemsChanged);
        }

        void OnItemsChanged(object sender, ListChangedEventArgs e)
        {
            Invalidate();
        }

        string labelText;
        int selectedIndex = -1;

        public Boolean HelpDropdownTransparency { get; set; }

        public BindingList<Item> Items { get; }

        public String LabelText
        {
            get { return labelText; }
            set { Set(ref labelText, value); }
        }

        /// <summary>
        /// -1 when nothing is selected. A new index is reported through OnSelectedIndexChanged
        /// and its value through OnSelectedValueChanged.
        /// </summary>
        public int SelectedIndex
        {
            get { return selectedIndex; }
            set
            {
                // An equal value returns before Set, so a repeat raises no events.
                if (value == selectedIndex)
                    return;
                Set(ref selectedIndex, value);
                if (OnSelectedIndexChanged != null)
                    OnSelectedIndexChanged(this, value);
                if (OnSelectedValueChanged != null)
                    OnSelectedValueChanged(this, SelectedValue);
            }
        }

        public Item SelectedItem
        {
            // −1 gives null, and SelectedText and SelectedValue then read null as well.
            get { return selectedIndex >= 0 ? Items[selectedIndex] : null; }
            set { SelectedIndex = Items.IndexOf(value); }
        }

        public String SelectedText
        {
            get { return SelectedItem == null ? null : SelectedItem.Text; }
            // Reuses the combo control's linear search: the first matching text wins, and no match
            // gives −1, clearing the selection.
            set { SelectedIndex = SenseComboControl.IndexOf(Items.Count, delegate(int i) { return Items[i].Text == value; }); }
        }

        public Object SelectedValue
        {
            get { return SelectedItem == null ? null : SelectedItem.Value; }
            // object.Equals lets null match an entry whose Value is null.
            set { SelectedIndex = SenseComboControl.IndexOf(Items.Count, delegate(int i) { return Equals(Items[i].Value, value); }); }
        }

        public event SelectedIndexChangedEventHandler OnSelectedIndexChanged;

        public event SelectedValueChangedEventHandler OnSelectedValueChanged;

        /// <summary>
        /// The toggle flag is passed along with the focus request: it opens the entries to pick.
        /// </summary>
        public void Focus(Boolean toggle)
        {
            if (toggle)
                ShowDropdown();
        }

        /// <summary>
        /// A tap offers the entries to pick, as the list's next level.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            ShowDropdown();
        }

        void ShowDropdown()
        {
            // Old entries are disposed and cleared before new ones are made, so reopening never
            // stacks entries and each child's index matches Items.
            foreach (SenseListControl.ISenseListItem child in Children)
                child.Dispose();
            Children.Clear();
            // Each child carries only its index and reads its text from Items when drawn, so
            // renamed entries show their new text.
            for (int i = 0; i < Items.Count; i++)
                Children.Add(new DropdownEntry(this, i));
            RequestShowChildren();
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            int margin = Resolution.LRMargin;
            // The arrow takes ButtonWidth at the right, and the text fills the rest after the left
            // margin.
            Rectangle arrow = new Rectangle(rect.Right - ButtonWidth, rect.Top, ButtonWidth, rect.Height);
            Rectangle text = Rectangle.FromLTRB(rect.Left + margin, rect.Top, arrow.Left, rect.Bottom);
            // With a label, it takes the top half in the small grey font and the selected text
            // moves to the bottom half; a 50 px row gives 25 px each.
            if (!String.IsNullOrEmpty(labelText))
            {
                int half = rect.Height / 2;
                SenseAPIs.SenseFont.Panel.Draw.SecondaryText(g, labelText, new Rectangle(text.X, text.Y, text.Width, half));
                text = Rectangle.FromLTRB(text.Left, text.Top + half, text.Right, text.Bottom);
            }
            // Never drawn highlighted; with no selection SelectedText is null, which DrawText
            // draws as empty.
            SenseAPIs.SenseFont.Panel.Draw.ComboText(g, SelectedText, text, false, Enabled);
            SenseAPIs.SenseImage.Control.Draw.ComboDropdownImage(g, arrow);
        }

        public delegate void SelectedIndexChangedEventHandler(Object sender, int index);

        public delegate void SelectedValueChangedEventHandler(Object sender, Object value);

        /// <summary>
        /// One entry of the open combo: a tap selects it and goes back to the combo's level.
        /// </summary>
        sealed class DropdownEntry : SensePanelItemBase
        {
            readonly SensePanelComboItem combo;
            readonly int index;

            internal DropdownEntry(SensePanelComboItem combo, int index) : base(null)
            {
                this.combo = combo;
                this.index = index;
                ButtonAnimation = true;
            }

            protected override void OnTap(int x, int y)
            {
                // Selecting first means the change events have fired before the list returns to
                // the combo's level.
                combo.SelectedIndex = index;
                RequestShowParent();
            }

            protected override void Render(Graphics g, Rectangle rect)
            {
                // The current entry gets the selection gradient and white text, the others black
                // text on a plain row, inset by the side margins.
                bool selected = index == combo.SelectedIndex;
                if (selected)
                    SenseAPIs.SenseImage.Panel.Draw.SelectedImage(g, rect);
                SenseAPIs.SenseFont.Panel.Draw.ComboText(g, combo.Items[index].Text, Rectangle.Inflate(rect, -Resolution.LRMargin, 0), selected, true);
            }
        }

        public partial class Item
        {
            /// <summary>
            /// Entry of the panel combo: Text is drawn, and Value is what SelectedValue reports and
            /// searches by.
            /// </summary>
            Object _tag;
            String _text;
            Object _value;

            public Item() { }

            public Item(String text)
            {
                _text = text;
            }

            public Item(String text, Object value)
            {
                _text = text;
                _value = value;
            }

            public Item(String text, Object value, Object tag)
            {
                _text = text;
                _value = value;
                _tag = tag;
            }

            public Boolean IsDivider { get; }

            public Object Tag
            {
                get { return _tag; }
                set { _tag = value; }
            }

            public String Text
            {
                get { return _text; }
                set { _text = value; }
            }

            public Object Value
            {
                get { return _value; }
                set { _value = value; }
            }
        }
    }
}
