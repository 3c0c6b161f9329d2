/*
 * Draws a push button by hand, a rounded face with centred text, and raises Click from the touch
 * helper's tap result. The SenseTouch instance tracks presses: OnMouseDown feeds it, OnPaint reads
 * its Pressed state for the face colour, and OnMouseUp asks whether the release counts as a tap.
 * The new setters repaint on every change because the drawing depends on them.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Microsoft.CompactFramework.Design;

using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
	[ApplyDeviceDefaults(null, "Size", false)]
	[DesktopCompatible(true)]
	public class SenseButtonControl : Control
	{
		readonly SenseTouch touch;

		/// <summary>
		/// Click is raised by the tap itself, so a press that slides off the button clicks nothing.
		/// </summary>
		public SenseButtonControl()
		{
			touch = new SenseTouch(this);
			SetStyle(ControlStyles.StandardClick, false);
		}
		new public Boolean Enabled { set { base.Enabled = value; Invalidate(); } }


		new public String Text { set { base.Text = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Font Font { set { base.Font = value; Invalidate(); } }

		[Browsable(false)]
		new public virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }

		protected override void OnResize(EventArgs e) { base.OnResize(e); }

		protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

		protected override void OnPaint(PaintEventArgs e)
		{
			// One pixel smaller than the control, so the outline's right and bottom edges fall
			// inside it.
			Rectangle rect = new Rectangle(0, 0, Width - 1, Height - 1);
			SenseAPIs.SenseImage.Control.Draw.ButtonImage(e.Graphics, rect, touch.Pressed, base.Enabled, base.Focused);
			SenseAPIs.SenseFont.Control.Draw.ButtonText(e.Graphics, base.Text, rect, base.Enabled, false);
		}

		protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }

		protected override void OnMouseUp(MouseEventArgs e)
		{
			// The tap result is taken before the base handler runs, so Click always follows
			// MouseUp.
			bool tapped = touch.Up(e);
			base.OnMouseUp(e);
			if (tapped)
				OnClick(EventArgs.Empty);
		}

		protected override void OnGotFocus(EventArgs e) { Invalidate(); base.OnGotFocus(e); }

		protected override void OnLostFocus(EventArgs e) { Invalidate(); base.OnLostFocus(e); }
	} //SenseButtonControl
}
