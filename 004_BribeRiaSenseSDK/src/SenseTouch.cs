using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// The stand-alone controls' touch: a press shows the pressed look, and a release inside the
    /// control after a press on it is a tap.
    /// </summary>
    internal sealed class SenseTouch
    {
        readonly Control control;

        internal SenseTouch(Control control)
        {
            this.control = control;
        }

        internal bool Pressed { get; private set; }

        /// <summary>
        /// Where the finger went down.
        /// </summary>
        internal Point At { get; private set; }

        internal void Down(MouseEventArgs e)
        {
            At = e.Location;
            Pressed = control.Enabled;
            control.Invalidate();
        }

        /// <summary>
        /// The pressed look under the finger and the text after the place of the box or radio at
        /// the left, which it returns for the caller to draw the mark in.
        /// </summary>
        internal Rectangle PaintMarked(Graphics g, string text)
        {
            int side = Math.Min(control.Height - 2, Resolution.Scale(18));
            Rectangle mark = new Rectangle(1, (control.Height - side) / 2, side, side);
            if (Pressed)
                SenseAPIs.SenseImage.Panel.Draw.SelectedImage(g, control.ClientRectangle);
            SenseAPIs.SenseFont.Control.Draw.LabelText(g, text, Rectangle.FromLTRB(mark.Right + Resolution.LRMargin, 0, control.Width, control.Height), HorizontalAlignment.Left, control.Enabled);
            return mark;
        }

        /// <summary>
        /// Fills the owner with its inner text box and hands the box's events to the owner's
        /// _tb_ handlers.
        /// </summary>
        internal static void Host(Control owner, TextBox box, KeyPressEventHandler keyPress, KeyEventHandler keyDown, KeyEventHandler keyUp, EventHandler gotFocus, EventHandler lostFocus, CancelEventHandler validating, EventHandler validated, EventHandler textChanged)
        {
            box.Dock = DockStyle.Fill;
            box.KeyPress += keyPress;
            box.KeyDown += keyDown;
            box.KeyUp += keyUp;
            box.GotFocus += gotFocus;
            box.LostFocus += lostFocus;
            box.Validating += validating;
            box.Validated += validated;
            box.TextChanged += textChanged;
            owner.Controls.Add(box);
        }

        internal bool Up(MouseEventArgs e)
        {
            bool tapped = Pressed && control.ClientRectangle.Contains(e.Location);
            Pressed = false;
            control.Invalidate();
            return tapped;
        }
    }
}
