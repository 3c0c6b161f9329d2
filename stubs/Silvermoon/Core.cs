// Stand-in for Silvermoon (an OpenGL ES UI library for Windows Mobile, a renderer that cannot be
// had here): the screen draws the shown window's controls plainly onto the form with GDI+,
// raises Tick on a timer while the form is up and hands presses to the image button under them.
using System;
using System.Drawing;
using System.Windows.Forms;
using Silvermoon.Controls;
using Silvermoon.OpenGL;

namespace Silvermoon.Core
{
    public class Screen
    {
        internal static Screen Current;
        const float DeviceDpi = 192f;

        readonly Form form;
        readonly Timer timer = new Timer { Interval = 50 };
        internal Window Window;
        ImageButton pressed;

        public Renderer Renderer { get; } = new Renderer();

        public event EventHandler Tick;

        Screen(Form form)
        {
            this.form = form;
            timer.Tick += new EventHandler(OnTimerTick);
            form.Load += new EventHandler(OnFormLoad);
            form.FormClosed += new FormClosedEventHandler(OnFormClosed);
            form.MouseDown += new MouseEventHandler(OnMouseDown);
            form.MouseUp += new MouseEventHandler(OnMouseUp);
        }

        void OnTimerTick(object sender, EventArgs e)
        {
            if (Tick != null)
                Tick(this, EventArgs.Empty);
        }

        void OnFormLoad(object sender, EventArgs e)
        {
            timer.Start();
        }

        void OnFormClosed(object sender, FormClosedEventArgs e)
        {
            timer.Stop();
        }

        public static Screen Initialize(Form form)
        {
            // The scene is laid out in the pixels of a VGA device's screen: undo the scaling that
            // a desktop of another density gave the form.
            SizeF current = form.CurrentAutoScaleDimensions;
            form.AutoScaleMode = AutoScaleMode.None;
            if (current.Width > 0 && current.Height > 0)
                form.ClientSize = Size.Round(new SizeF(form.ClientSize.Width * DeviceDpi / current.Width,
                    form.ClientSize.Height * DeviceDpi / current.Height));
            Current = new Screen(form);
            return Current;
        }

        // The stand-in redraws the whole scene on every Render, so nothing is kept to invalidate.
        public void Invalidate()
        {
        }

        internal void Redraw()
        {
            if (!form.IsDisposed)
                form.Invalidate();
        }

        public void Render()
        {
            Size size = form.ClientSize;
            if (size.Width <= 0 || size.Height <= 0)
                return;
            using (Bitmap buffer = new Bitmap(size.Width, size.Height))
            {
                using (Graphics g = Graphics.FromImage(buffer))
                {
                    g.Clear(Renderer.BackgroundColor);
                    if (Window != null)
                        foreach (Controls.Control control in Window.Controls)
                            control.Render(g);
                }
                using (Graphics target = form.CreateGraphics())
                    target.DrawImageUnscaled(buffer, 0, 0);
            }
        }

        void OnMouseDown(object sender, MouseEventArgs e)
        {
            if (Window == null)
                return;
            pressed = null;
            foreach (Controls.Control control in Window.Controls)
            {
                ImageButton button = control as ImageButton;
                if (button != null && button.Bounds.Contains(e.Location))
                    pressed = button;
            }
            if (pressed != null)
                pressed.SetPressed(true);
        }

        void OnMouseUp(object sender, MouseEventArgs e)
        {
            ImageButton button = pressed;
            pressed = null;
            if (button != null)
                button.SetPressed(false);
        }
    }
}
