using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
	/// <summary>
	/// ApplyDeviceDefaults keeps the designer from resizing the button to a device default.
	/// </summary>
	[ApplyDeviceDefaults(null, "Size", false)]
	[DesktopCompatible(true)]
	public class SenseButtonControl : Control
	{
		new public Boolean Enabled { set { } }


		new public String Text { set { } }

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

		/// <summary>
		/// Press and release are split so the pressed look can be drawn between them.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e) { }

		protected override void OnMouseUp(MouseEventArgs e) { }

		/// <summary>
		/// Focus changes are overridden so the focused look can be redrawn.
		/// </summary>
		protected override void OnGotFocus(EventArgs e) { }

		protected override void OnLostFocus(EventArgs e) { }
	} //SenseButtonControl
}
