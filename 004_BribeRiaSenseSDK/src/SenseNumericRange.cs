using System;
using System.Drawing;
using System.Windows.Forms;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// The numeric controls' Minimum, Maximum and a Value kept between them, and their look: a
    /// minus button on the left, the value, a plus button on the right.
    /// </summary>
    internal sealed class SenseNumericRange
    {
        readonly Control control;
        readonly Action<int> report;
        internal int Minimum;
        internal int Maximum = 100;
        internal int Value;

        /// <summary>
        /// The control shows the range; report tells its handlers of a new value.
        /// </summary>
        internal SenseNumericRange(Control control, Action<int> report)
        {
            this.control = control;
            this.report = report;
        }

        /// <summary>
        /// Takes the range (a maximum below the minimum is raised to it), keeps the value inside
        /// it, redraws the control and reports a value that changed.
        /// </summary>
        internal void Set(int minimum, int maximum, int value)
        {
            Minimum = minimum;
            Maximum = Math.Max(minimum, maximum);
            int clamped = Math.Max(Minimum, Math.Min(Maximum, value));
            bool changed = clamped != Value;
            Value = clamped;
            control.Invalidate();
            if (changed)
                report(clamped);
        }

        /// <summary>
        /// A tap on the left half steps down, on the right half up.
        /// </summary>
        internal int Stepped(int x, int width)
        {
            return x < width / 2 ? Value - 1 : Value + 1;
        }

        internal void Paint(Graphics g, Rectangle rect, bool enabled, SenseTouch touch, bool fullScreen)
        {
            int side = Math.Min(rect.Height, rect.Width / 3);
            Rectangle left = new Rectangle(rect.Left, rect.Top, side, rect.Height);
            Rectangle right = new Rectangle(rect.Right - side, rect.Top, side, rect.Height);
            bool leftPressed = touch.Pressed && touch.At.X < rect.Width / 2;
            bool rightPressed = touch.Pressed && !leftPressed;
            Rectangle middle = Rectangle.FromLTRB(left.Right, rect.Top, right.Left, rect.Bottom);
            if (fullScreen)
            {
                SenseAPIs.SenseImage.FSControl.Draw.NumericImage(g, left, leftPressed, enabled, true);
                SenseAPIs.SenseImage.FSControl.Draw.NumericImage(g, right, rightPressed, enabled, false);
                SenseAPIs.SenseFont.FSControl.Draw.NumericText(g, Value.ToString(), middle, touch.Pressed);
            }
            else
            {
                SenseAPIs.SenseImage.Control.Draw.NumericImage(g, left, enabled, leftPressed, true);
                SenseAPIs.SenseImage.Control.Draw.NumericImage(g, right, enabled, rightPressed, false);
                SenseAPIs.SenseFont.Control.Draw.NumericText(g, Value.ToString(), middle, touch.Pressed);
            }
        }
    }
}
