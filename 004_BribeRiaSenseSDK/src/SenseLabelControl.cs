using System;
using System.Drawing;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;

using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;
using BribeRia.SenseSDK.Core;

namespace BribeRia.SenseSDK
{
	/// <summary>
	/// As on the other controls, ApplyDeviceDefaults stops the designer from imposing a device
	/// default size.
	/// </summary>
	[ApplyDeviceDefaults(null, "Size", false)]
	[DesktopCompatible(true)]
	public class SenseLabelControl : Control
	{
		/// <summary>
		/// Enabled and Text hide the Control members with new; only calls made through this type
		/// reach them.
		/// </summary>
		new public Boolean Enabled { set { } }


		new public String Text { set { } }

		/// <summary>
		/// No DefaultValue, so the designer always serializes the alignment.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		new public HorizontalAlignment TextAlign { set { } }

		[Browsable(false)]
		new public virtual Color BackColor { set { } }

		[Browsable(false)]
		new public virtual DockStyle Dock { set { } }

		[Browsable(false)]
		new public virtual Font Font { set { } }

		[Browsable(false)]
		new public virtual Color ForeColor { set { } }

		/// <summary>
		/// Calls the base method so Resize handlers still run.
		/// </summary>
		protected override void OnResize(EventArgs e) { base.OnResize(e); }

		protected override void OnPaintBackground(PaintEventArgs e) { }

		protected override void OnPaint(PaintEventArgs e) { }
	} //SenseLabelControl


    public partial class SensePanelComboItem
    {
        /// <summary>
        /// An entry of a list control; it gets its input and drawing calls from the parent list as
        /// plain methods, since it is not itself a Control.
        /// </summary>
        public SensePanelComboItem() { }

        public SensePanelComboItem(String name) { }

        /// <summary>
        /// Child entries use the list control's ISenseListItem type, so one entry can hold others.
        /// </summary>
        public List<SenseListControl.ISenseListItem> Children
        {
            set { }
        }

        /// <summary>
        /// The parent list assigns the area this entry occupies and draws into.
        /// </summary>
        public Rectangle ClientRectangle
        {
            set { }
        }

        public Boolean Enabled
        {
            set { }
        }

        public int Height
        {
            set { }
        }

        public Boolean HelpDropdownTransparency
        {
            set { }
        }

        public int Index
        {
            set { }
        }

        /// <summary>
        /// A BindingList, so adding or removing items raises list-changed notifications.
        /// </summary>
        public BindingList<Item> Items { get; }

        public String LabelText
        {
            set { }
        }

        public string Name
        {
            set { }
        }

        public int SelectedIndex
        {
            set { }
        }

        public Item SelectedItem
        {
            set { }
        }

        public String SelectedText
        {
            set { }
        }

        public Object SelectedValue
        {
            set { }
        }

        public Boolean ShowSeparator
        {
            set { }
        }

        public Object Tag
        {
            set { }
        }

        public Boolean Visible
        {
            set { }
        }

        public int Width
        {
            set { }
        }

        /// <summary>
        /// RequestAction and RequestParent let the entry call back to the list that hosts it.
        /// </summary>
        public event SenseListControl.RequestActionHandler RequestAction
        {
            add { }
            remove { }
        }

        public event SelectedIndexChangedEventHandler OnSelectedIndexChanged
        {
            add { }
            remove { }
        }

        public event SelectedValueChangedEventHandler OnSelectedValueChanged
        {
            add { }
            remove { }
        }

        public event SenseListControl.RequestParentHandler RequestParent
        {
            add { }
            remove { }
        }

        public void Dispose() { }

        /// <summary>
        /// The toggle flag is passed along with the focus request.
        /// </summary>
        public void Focus(Boolean toggle) { }

        public void OnHandleCreated() { }

        public void OnHandleDisposed() { }

        public void OnGotFocus(int x, int y) { }

        public void OnLostFocus(int x, int y) { }

        /// <summary>
        /// highlightItem is passed by ref so the entry can tell its caller whether to show the
        /// press highlight.
        /// </summary>
        public void OnMouseDown(int x, int y, ref Boolean highlightItem) { }

        public void OnMouseUp(int x, int y) { }

        public void OnMouseMove(int x, int y) { }

        /// <summary>
        /// Draws onto a Graphics the parent supplies; the entry holds no surface of its own.
        /// </summary>
        public void OnRender(Graphics g) { }

        public void OnResize() { }

        public delegate void SelectedIndexChangedEventHandler(Object sender, int index);

        public delegate void SelectedValueChangedEventHandler(Object sender, Object value);

        public partial class Item
        {
            public Item() { }

            /// <summary>
            /// Each constructor stores only the arguments it is given; fields it leaves out keep
            /// their default values.
            /// </summary>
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

            /// <summary>
            /// Marks an entry drawn as a divider rather than as a selectable item.
            /// </summary>
            public Boolean IsDivider { get; }

            public Object Tag
            {
                set { }
            }

            public String Text
            {
                set { }
            }

            public Object Value
            {
                set { }
            }
        }
    }
}
