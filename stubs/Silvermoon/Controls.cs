// Stand-in for Silvermoon's controls: each draws its picture or text plainly at its place.
using System;
using System.Collections.Generic;
using System.Drawing;
using Silvermoon.Controls.Classes;
using Silvermoon.OpenGL;

namespace Silvermoon.Controls.Classes
{
    [Flags]
    public enum ControlFlags
    {
        Visible = 1,
        DrawBorder = 2
    }
}

namespace Silvermoon.Controls
{
    public enum InvalidationFlag
    {
        Draw,
        TransformationChanged
    }

    public class Control
    {
        public Point Location { get; set; }
        public Size Size { get; set; }
        public int Width { get { return Size.Width; } }
        public int Height { get { return Size.Height; } }
        public ControlFlags Flags { get; set; }
        public Transformation[] Transformations { get; set; }

        internal Rectangle Bounds { get { return new Rectangle(Location, Size); } }

        public void Invalidate(InvalidationFlag flag)
        {
            if (Core.Screen.Current != null)
                Core.Screen.Current.Redraw();
        }

        internal void Render(Graphics g)
        {
            System.Drawing.Drawing2D.GraphicsState state = g.Save();
            if (Transformations != null)
                foreach (Transformation transformation in Transformations)
                    transformation.Apply(g, Location);
            Draw(g);
            g.Restore(state);
        }

        protected virtual void Draw(Graphics g)
        {
        }

        protected void DrawTexture(Graphics g, Texture texture)
        {
            if (texture != null && texture.Bitmap != null)
                g.DrawImage(texture.Bitmap, Bounds);
        }
    }

    public class Window
    {
        public List<Control> Controls { get; } = new List<Control>();

        public void Show()
        {
            Core.Screen screen = Core.Screen.Current;
            if (screen == null)
                return;
            screen.Window = this;
            screen.Redraw();
        }
    }

    public class PictureBox : Control
    {
        public Texture Image { get; set; }

        protected override void Draw(Graphics g)
        {
            DrawTexture(g, Image);
        }
    }

    public class Label : Control
    {
        static readonly Font font = new Font(FontFamily.GenericSansSerif, 16f, FontStyle.Bold, GraphicsUnit.Pixel);

        public string Text { get; set; }
        public Color TextColor { get; set; }
        public Alignment Alignment { get; set; }
        public LineMode LineMode { get; set; }

        protected override void Draw(Graphics g)
        {
            using (SolidBrush brush = new SolidBrush(TextColor))
            using (StringFormat format = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                g.DrawString(Text ?? "", font, brush, Bounds, format);
        }
    }

    public class ImageButton : Control
    {
        public Texture Image { get; set; }
        public Texture PressedImage { get; set; }
        public bool IsPressed { get; private set; }

        public event EventHandler PressedChanged;

        internal void SetPressed(bool pressed)
        {
            if (IsPressed == pressed)
                return;
            IsPressed = pressed;
            if (PressedChanged != null)
                PressedChanged(this, EventArgs.Empty);
            Invalidate(InvalidationFlag.Draw);
        }

        protected override void Draw(Graphics g)
        {
            DrawTexture(g, IsPressed && PressedImage != null && PressedImage.Bitmap != null ? PressedImage : Image);
        }
    }
}
