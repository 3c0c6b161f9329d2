using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using BribeRia.SenseSDK;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SenseSDK.Tests
{
    /// <summary>
    /// The list with its finger input reachable from the tests.
    /// </summary>
    sealed class TestList : SenseListControl
    {
        public TestList()
        {
            Size = new Size(240, 200);
        }

        public void Press(int x, int y) => OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
        public void Move(int x, int y) => OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, x, y, 0));
        public void Release(int x, int y) => OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));

        public void Tap(int x, int y)
        {
            Press(x, y);
            Release(x, y);
        }

        /// <summary>
        /// A tap in the middle of the item's row at x.
        /// </summary>
        public void Tap(ISenseListItem item, int x)
        {
            Tap(x, item.ClientRectangle.Top + item.ClientRectangle.Height / 2);
        }

        /// <summary>
        /// Shows the list in a window and paints it once.
        /// </summary>
        public Bitmap Paint()
        {
            if (Parent == null)
            {
                var form = new Form { ClientSize = Size };
                form.Controls.Add(this);
                form.Show();
            }
            Refresh();
            return ListImage;
        }

        public void CloseWindow()
        {
            (Parent as Form)?.Close();
        }
    }

    static class Ui
    {
        /// <summary>
        /// Runs the window messages (the animation timers) until done, for at most three seconds.
        /// </summary>
        public static void PumpUntil(Func<bool> done)
        {
            DateTime end = DateTime.Now.AddSeconds(3);
            while (!done() && DateTime.Now < end)
            {
                Application.DoEvents();
                Thread.Sleep(5);
            }
        }

        public static bool Near(Color expected, Color actual, int tolerance = 40)
        {
            return Math.Abs(expected.R - actual.R) <= tolerance && Math.Abs(expected.G - actual.G) <= tolerance && Math.Abs(expected.B - actual.B) <= tolerance;
        }
    }
}
