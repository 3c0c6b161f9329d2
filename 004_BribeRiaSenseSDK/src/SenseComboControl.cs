using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
	/// <summary>
	/// The items list is filled in code only; it is hidden from the grid but serialized as content.
	/// </summary>
	[DesktopCompatible(true)]
	[ApplyDeviceDefaults(null, "Size", false)]
	public class SenseComboControl : Control
	{
		new public Boolean Enabled { set { } }

		/// <summary>
		/// Content serialization makes the designer write out each item, not replace the list
		/// reference.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public BindingList<Item> Items { get; }

		/// <summary>
		/// MaxDropdowns sets how many entries the drop-down list shows.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Always)]
		[Browsable(true)]
		[Category("Appearance")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[RefreshProperties(RefreshProperties.All)]
		public int MaxDropdowns { set { } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		new public Int32 SelectedIndex { set { } }

		/// <summary>
		/// A null default means a form with no selection generates no code for this property.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[DefaultValue(typeof(Object), "null")]
		public Item SelectedItem { set { } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		new public String SelectedText { set { } }

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public Object SelectedValue { set { } }

		[Browsable(false)]
		new public virtual Color BackColor { set { } }

		[Browsable(false)]
		new public virtual DockStyle Dock { set { } }

		[Browsable(false)]
		new public virtual Font Font { set { } }

		[Browsable(false)]
		new public virtual Color ForeColor { set { } }


        
		/// <summary>
		/// Text is hidden from the grid; it reflects the current selection and is not set in the
		/// designer.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Browsable(false)]
		new public virtual String Text { set { } }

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

        /// <summary>
        /// Handlers receive the new index or value directly instead of through an EventArgs object.
        /// </summary>
        public delegate void SelectedIndexChangedEventHandler(Object sender, Int32 index);

        public delegate void SelectedValueChangedEventHandler(Object sender, Object value);

		/// <summary>
		/// Calls the base method so Resize handlers still run.
		/// </summary>
		protected override void OnResize(EventArgs e) { base.OnResize(e); }

		protected override void OnPaintBackground(PaintEventArgs e) { }

		protected override void OnPaint(PaintEventArgs e) { }

		protected override void OnMouseDown(MouseEventArgs e) { }

		protected override void OnMouseUp(MouseEventArgs e) { }

		protected override void OnGotFocus(EventArgs e) { }

		protected override void OnLostFocus(EventArgs e) { }

        /// <summary>
        /// An entry pairs the text it shows with a value the caller can read back through
        /// SelectedValue.
        /// </summary>
        public class Item
        {

            public Item() { }

            public Item(String text, Object value) { }

            public Object Tag { set { } }

            public String Text { set { } }

            public Object Value { set { } }

        } //Item
	} //SenseComboControl
}
